namespace Torvolio.CyGUI.Drawing;

#region Using

using System.Windows.Forms;
using System.ComponentModel;
#endregion

[ToolboxItem(true)]
public class PenStyleComboBox : ComboBox, ISupportInitialize
{
  /// <summary>
  /// Initializes a new instance of the <see cref="PenStyleComboBox"/> class
  /// </summary>
  public PenStyleComboBox()
  {
    // A non-editable list with owner drawing, so every entry is shown as a drawn line rather than
    // as text.
    DropDownStyle = ComboBoxStyle.DropDownList;
    DrawMode = DrawMode.OwnerDrawVariable;
  }

  #region ISupportInitialize Members

  /// <summary>
  /// On BeginInit does nothing
  /// </summary>
  public void BeginInit()
  {
  }

  /// <summary>
  /// On EndInit fills the control with <see cref="PenStyle"/> values
  /// </summary>
  public void EndInit()
  {
    Initialize();
  }

  #endregion

  private void Initialize()
  {
    // Clearing first lets EndInit be called repeatedly to reload the list without duplicating
    // entries.
    Items.Clear();
    foreach (var v in System.Enum.GetValues(typeof(PenStyle)))
    {
      Items.Add(v);
    }
  }

  #region Properties

  /// <summary>
  /// Gets or sets the currently selected item in the <see cref="PenStyleComboBox"/> as a <see cref="PenStyle"/> value.
  /// </summary>
  [DefaultValue(typeof(PenStyle), "Solid")]
  [Browsable(false)]
  [Description("Retrieves the currently selected PenStyle.")]
  public PenStyle SelectedPenStyle
  {
    // With nothing selected the getter reports Solid, matching the declared default value.
    get => SelectedItem == null ? PenStyle.Solid : (PenStyle)SelectedItem;
    set
    {
      // Only assigns when the value differs, avoiding a redundant SelectedIndexChanged.
      if (SelectedItem == null || ((PenStyle)SelectedItem) != value)
        SelectedItem = value;
    }
  }

  #endregion

  #region Overrides

  [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
  public new ObjectCollection Items => base.Items;

  /// <summary>
  /// Raises the OnDrawItem event with specified <see cref="DrawItemEventArgs"/>
  /// </summary>
  /// <param name="e"> A <see cref="DrawItemEventArgs"/> that contains the event data. </param>
  protected override void OnDrawItem(DrawItemEventArgs e)
  {
    // Index is -1 when the combo draws an empty edit area; only real items are painted.
    if (e.Index > -1)
    {
      if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
        e.Graphics.FillRectangle(System.Drawing.Brushes.LightSteelBlue, e.Bounds);
      else
        e.Graphics.FillRectangle(System.Drawing.Brushes.White, e.Bounds);

      // A fixed black, 0.5-wide solid line is used so entries differ only by their dash style.
      LineProperties propertyDefinition = new()
        {
          LineColor = System.Drawing.Color.Black,
          LineStyle = LineStyle.Solid,
          Width = 0.5f,
          PenStyle = (PenStyle)Items[e.Index]
        };
      // The pen may be null, in which case only the background is drawn.
      using (System.Drawing.Pen? pen = propertyDefinition.CreatePen(e.Graphics))
      {
        if (pen != null)
        {
          // The line runs through the vertical middle; for a 16-pixel item it sits at Top + 8.
          e.Graphics.DrawLine(pen, e.Bounds.Left, e.Bounds.Top + (int)(0.5 * e.Bounds.Height),
          e.Bounds.Right, e.Bounds.Top + (int)(0.5 * e.Bounds.Height));
        }
      }
    }
    base.OnDrawItem(e);
  }
  #endregion
}
