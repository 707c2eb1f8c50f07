namespace Torvolio.CyGUI.Drawing;

#region Using

using Torvolio.CyGUI.Base;
#endregion

/// <summary>
/// <para>Event argument for a <see cref="PropertiesChanged"/> event.
/// Needed to change the <see cref="FillProperties"/> object.</para>
/// <para>Properties are changed if a user manipulated by own the preview control.</para>
/// </summary>
public class PropertiesPreviewEventArgs : System.EventArgs
{
  #region Constructors

  /// <summary>
  /// Initializes a new instance of the <see cref="PropertiesPreviewEventArgs"/> class.
  /// </summary>
  /// <param name="data">The <see cref="FillProperties"/> object.</param>
  public PropertiesPreviewEventArgs(CyDialogData data)
  {
    // The data is passed on to PropertiesChanged handlers so they can take over the object the
    // user changed in the preview.
    Data = data;
  }
  #endregion

  #region Properties

  /// <summary>
  /// Gets or sets data as a <see cref="CyDialogData"/> object.
  /// </summary>
  public CyDialogData Data { get; set; }
  #endregion
}

/// <summary>
/// <para>A control for previewing a derived <see cref="CyDialogData"/> object.</para>
/// </summary>
public abstract class PropertiesPreview : System.Windows.Forms.Control
{
  #region Fields

  /// <summary>
  /// The derived <see cref="CyDialogData"/> object.
  /// </summary>
  protected CyDialogData data;

  /// <summary>
  /// Defaults to Bump, which matches the DefaultValue attribute on BorderStyle so the designer does
  /// not serialise it.
  /// </summary>
  private System.Windows.Forms.Border3DStyle borderStyle;
  #endregion


  /// <summary>
  /// Initializes a new instance of the
  /// <see cref="PropertiesPreview"/>
  /// class.
  /// </summary>
  public PropertiesPreview()
  {
    // All painting happens in OnPaint with double buffering, so there is no separate background
    // erase and no flicker.
    SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, true);
    SetStyle(System.Windows.Forms.ControlStyles.UserPaint, true);
    SetStyle(System.Windows.Forms.ControlStyles.DoubleBuffer, true);
    // ResizeRedraw repaints the whole control on resize so the border follows the new size.
    SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, true);

    // Set defaults
    Cursor = System.Windows.Forms.Cursors.Hand;
    borderStyle = System.Windows.Forms.Border3DStyle.Bump;
  }

  #region Properties

  /// <summary>
  /// Gets or sets the border style for the view control.
  /// </summary>
  [System.ComponentModel.Description("BorderStyle")]
  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("Appearance")]
  [System.ComponentModel.DefaultValue(typeof(System.Windows.Forms.Border3DStyle), "Bump")]
  public System.Windows.Forms.Border3DStyle BorderStyle
  {
    get => borderStyle;
    set
    {
      borderStyle = value;
      // Invalidate makes a new border style show at once.
      Invalidate();
    }
  }
  #endregion

  #region Events

  /// <summary>
  /// Occurs when the attached properties have been changed.
  /// </summary>
  [System.ComponentModel.Description("Occurs when the attached properties have been changed.")]
  public event PropertiesChangedEventHandler? PropertiesChanged;

  /// <summary>
  /// Raises the <see cref="PropertiesChanged"/> event.
  /// </summary>
  /// <param name="e">A <see cref="PropertiesPreviewEventArgs"/> that contains the event data.</param>
  protected virtual void OnPropertiesChanged(PropertiesPreviewEventArgs e)
  {
    // The handler list is tested for null before raising, so raising with no subscriber does
    // nothing.
    if (PropertiesChanged != null)
      PropertiesChanged(this, e);
  }
  #endregion

  #region Overrides

  /// <summary>
  /// Raises the <see cref="Control.Paint"/> event.
  /// </summary>
  /// <param name="e">A <see cref="PaintEventArgs"/> that contains the point data.</param>
  protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
  {
    // The border is drawn around the whole client area, even during a partial repaint.
    System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, borderStyle);
    base.OnPaint(e);
  }
  #endregion
}
