using Torvolio.CaltaRa.Elements.OpeningConstruction;
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;


namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
  /// <summary>
  /// Control zur Bearbeitung der Mauerwerkseinstiegsparameter.
  /// </summary>
  [DefaultEvent("ParameterChanged")]
  [ToolboxItem(true)]
  public partial class CasementParameterEditor : UserControl
  {
    private Torvolio.CaltaRa.Elements.OpeningConstruction.Casement casement;
    private CasementParameterControl parameterControl;

    /// <summary>
    /// Initializes a new instance of the <see cref="CasementParameterEditor"/> class.
    /// Erzeugt ein neues CasementParameterEditor-Objekt.
    /// </summary>
    public CasementParameterEditor()
    {
      this.InitializeComponent();

      // Linking the container to the button makes the dropdown button open this popup.
      this.dropDownButton.PopupItem = this.ultraPopupControlContainer;
    }


    /// <summary>
    /// Releases the resources and event handlers of the object.
    /// Gibt die Ressourcen bzw. Ereignisbehandlungsroutinen des Objektes frei.
    /// </summary>
    /// <param name="disposing">If <see langword="true"/> releases managed and unmanaged resources,
    /// if <see langword="false"/> releases only unmanaged resources.
    /// <para>Legt fest, ob nur die unmanaged Ressourcen (<see langword="false"/>) oder die managed und 
    /// unmanaged (<see langword="true"/>) freigegeben werden soll(en).</para></param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (this.parameterControl != null))
      {
        this.parameterControl.KeyDown -= new System.Windows.Forms.KeyEventHandler(this.parameterControl_KeyDown);
        this.parameterControl.ParameterChanged -= new System.EventHandler(parameterControl_ParameterChanged);
        this.parameterControl.Dispose();
        this.parameterControl = null;
      }
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }


    /// <summary>
    /// Wird ausgelöst, wenn der Benutzer die Werten verändert hat.
    /// </summary>
    [Description("Occurs when the user changed one of the parameters.")]
    public event EventHandler ParameterChanged;

    /// <summary>
    /// Liefert oder setzt das zu bearbeitende Objekt.
    /// </summary>
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public Torvolio.CaltaRa.Elements.OpeningConstruction.Casement Casement
    {
      get { return this.casement; }
      set { this.casement = value; }
    }

    private void ultraPopupControlContainer_PopupControlOpening(object sender, CancelEventArgs e)
    {
      if (this.parameterControl == null)
      {
        // The popup control is built and wired only once. Later openings just pass it the current
        // Casement, so the KeyDown and ParameterChanged handlers are never subscribed twice.
        this.parameterControl = new CasementParameterControl();
        this.parameterControl.Casement = this.casement;
        this.parameterControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.parameterControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.parameterControl_KeyDown);
        this.parameterControl.ParameterChanged += new System.EventHandler(parameterControl_ParameterChanged);
        this.ultraPopupControlContainer.PopupControl = this.parameterControl;
      }
      else
      {
        this.parameterControl.Casement = this.casement;
      }

      // Values and layout are reloaded on every opening, so changes made to the element elsewhere
      // show up in the popup.
      this.parameterControl.SetValues();
    }

    private void ultraPopupControlContainer_PopupControlOpened(object sender, EventArgs e)
    {
      // Visibility is applied after the popup has opened; the positions were already set by
      // SetValues during Opening.
      if (this.parameterControl != null) this.parameterControl.CheckUIState();

      if (sender is Infragistics.Win.Misc.UltraPopupControlContainer)
      {
        Infragistics.Win.Misc.UltraPopupControlContainer aCont = sender as Infragistics.Win.Misc.UltraPopupControlContainer;
        // Focus moves into the popup so that its KeyDown handler receives Escape and can close it.
        if ((aCont.PopupControl != null) && (!aCont.PopupControl.ContainsFocus))
          aCont.PopupControl.Focus();
      }
    }

    private void parameterControl_KeyDown(object sender, KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Escape)
        this.ultraPopupControlContainer.Close();
    }

    private void parameterControl_ParameterChanged(object sender, EventArgs e)
    {
      // Re-raised so that listeners see the editor, not the inner control, as the sender.
      this.FireParameterChanged();
    }

    /// <summary>
    /// Löst das ParameterChanged-Ereignis aus.
    /// </summary>
    protected virtual void FireParameterChanged()
    {
      if (this.ParameterChanged != null)
        this.ParameterChanged(this, EventArgs.Empty);
    }
  }
}
