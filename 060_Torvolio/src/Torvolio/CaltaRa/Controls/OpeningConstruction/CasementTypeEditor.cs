/*
 * Shows the assigned casement's type description on a drop-down button whose popup holds a
 * CasementTypeControl for editing the type. The popup control is created on the first opening and
 * reused afterwards, receiving the current casement and a refresh on every opening. Changes made
 * in the popup update the button text and are passed on as this editor's TypeChanged, and Escape
 * closes the popup.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements.OpeningConstruction;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	/// <summary>
	/// Stellt ein Control zur Anzeige und Einstellung des
	/// Typs eines Casements zur Verfügung.
	/// </summary>

	[ToolboxItem(true)]
	[DefaultEvent("TypeChanged")]
	public class CasementTypeEditor : UserControl
	{
    // ------------------------------
    #region Variables
    private System.ComponentModel.IContainer components;
    private CasementTypeControl casementTypeControl;
    #endregion
    
    // ------------------------------
    #region Controls
    private Infragistics.Win.Misc.UltraDropDownButton btnDropdown;
    private Infragistics.Win.Misc.UltraPopupControlContainer popupContainer;
    #endregion
    
    // ------------------------------
    #region Construction Finish
    public CasementTypeEditor() {
      InitializeComponent();

      // Links the button to the popup container, whose Opening event then builds or refreshes the
      // popup content.
      this.btnDropdown.PopupItem = this.popupContainer;
    }
    #endregion

    // ------------------------------
    #region Clean up
    protected override void Dispose(bool disposing) {
      if (disposing && components!=null) {
        components.Dispose();
      }
      // The popup control is not added to components, so it is disposed separately here and the
      // field cleared.
      if (disposing && casementTypeControl!=null) {
        casementTypeControl.Dispose();
        casementTypeControl=null;
      }
      base.Dispose(disposing);
    }
    #endregion

    // ------------------------------
    #region Events
    [Description("Occurs when the user changed one of the parameters.")]
    public event EventHandler TypeChanged;
    #endregion

    // ------------------------------
    #region Properties

    /// <summary>
    /// The casement being visualized.
    /// </summary>
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Browsable(false)]
    public Casement Casement
    {
      get { return casement; }
      set
      {
        casement = value;
        // Refreshes the button text at once; assigning null leaves the previous text in place.
        SetInfoText();
      }
    }
    private Casement casement;
    #endregion

    // ------------------------------
    #region EVENT-HANDLING

    private void popupContainer_Opening(object sender, System.ComponentModel.CancelEventArgs e)
    {
      // Popup-Control anlegen, falls ncht vorhanden:
      if (casementTypeControl==null)
      {
        // The handlers are attached only in this branch, so reusing the control never subscribes
        // them twice.
        casementTypeControl=new CasementTypeControl();
        casementTypeControl.Casement=casement;
        casementTypeControl.BorderStyle=BorderStyle.FixedSingle;
        casementTypeControl.KeyDown+=new KeyEventHandler(casementTypeControl_KeyDown);
        casementTypeControl.TypeChanged+=new EventHandler(casementTypeControl_TypeChanged);
                
        popupContainer.PopupControl= casementTypeControl;
      }
      else {
        // Passed on every opening, so a Casement reassigned since the last opening is picked up.
        casementTypeControl.Casement=casement;
      }
      // Reloads the controls from the casement each time the popup opens.
      casementTypeControl.RefreshControls();
    }

    /// <summary>
    /// Gibt den Fokus.
    /// </summary>
    private void popupContainer_Opened(object sender, EventArgs e){
      Infragistics.Win.Misc.UltraPopupControlContainer container=sender as Infragistics.Win.Misc.UltraPopupControlContainer;
      // Moves focus into the popup unless it already holds it.
      if (container!=null && container.PopupControl!=null && !container.PopupControl.ContainsFocus) container.PopupControl.Focus();
    }
    private void casementTypeControl_KeyDown(object sender, KeyEventArgs e) {
      // Escape => Dialog schließen:
      if (e.KeyCode==Keys.Escape) popupContainer.Close();
    }

    /// <summary>
    /// The button text is updated before listeners are notified, so they already see the new
    /// description.
    /// </summary>
    private void casementTypeControl_TypeChanged(object sender, EventArgs e) {
      SetInfoText();
      FireTypeChanged();
    }
    #endregion

    // ------------------------------
    #region Private
    /// <summary>
    /// Setzt den Anzeigetext auf den Namen des eingestellten Casement-Typs.
    /// </summary>
    private void SetInfoText()
    {
      if (casement==null)
      {
        return;
      }
      btnDropdown.Text=casement.GetTypeDescription();
    }
    /// <summary>
    /// Löst das TypeChanged-Ereignis aus.
    /// </summary>
    protected virtual void FireTypeChanged() {
      if (TypeChanged!=null) TypeChanged(this, EventArgs.Empty);
    }
    #endregion

    #region Windows Form Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CasementTypeEditor));
      this.btnDropdown = new Infragistics.Win.Misc.UltraDropDownButton();
      this.popupContainer = new Infragistics.Win.Misc.UltraPopupControlContainer(this.components);
      this.SuspendLayout();
      // 
      // btnDropdown
      // 
      this.btnDropdown.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button;
      resources.ApplyResources(this.btnDropdown, "dropDownButton");
      this.btnDropdown.Name = "dropDownButton";
      this.btnDropdown.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly;
      this.btnDropdown.WrapText = false;
      // 
      // popupContainer
      // 
      this.popupContainer.Opening += new System.ComponentModel.CancelEventHandler(this.popupContainer_Opening);
      this.popupContainer.Opened += new System.EventHandler(this.popupContainer_Opened);
      // 
      // CasementTypeEditor
      // 
      this.Controls.Add(this.btnDropdown);
      this.Name = "CasementTypeEditor";
      resources.ApplyResources(this, "$this");
      this.ResumeLayout(false);

    }
    #endregion
  }
}
