/*
 * Lets the user pick a casement's type, its hinge placement and whether it opens outside, using
 * two option sets and a check box, and writes each pick straight into the assigned Casement.
 * RefreshControls loads the casement into the controls while settingElement is set, so the change
 * events this raises are ignored. After a user change, the handlers update the casement, let
 * ValidateHinge decide whether the hinge display must be reloaded, and raise TypeChanged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements.OpeningConstruction;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	/// <summary>
	/// Zeigt den Typ eines Casements an und lässt ihn einstellen.
	/// </summary>
	public class CasementTypeControl : UserControl
	{
    // ------------------------------
    #region Variables

		private bool settingElement;
		private System.ComponentModel.IContainer components;
		
		#endregion
    
    // ------------------------------
    #region Controls

		private System.Windows.Forms.GroupBox grpType;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optType;
		private System.Windows.Forms.GroupBox grpHinge;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optHinge;
		private System.Windows.Forms.CheckBox chkOpensOutside;
		#endregion

    // ------------------------------
    #region Construction Finish
    public CasementTypeControl() {
		  InitializeComponent();
		}
		#endregion
		
    // ------------------------------
    #region Events
		[Description("Occurs when the user changed one of the type parameters.")]
		public event EventHandler TypeChanged;
		#endregion

    // ------------------------------
    #region Properties

		/// <summary>
		/// The casement being visualized.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Casement Casement {
			get {return casement;}
			// Assigning doesn't update the display; RefreshControls must be called afterwards, as
			// the editor does each time its popup opens.
			set {casement=value;}
		}
		private Casement casement;

		#endregion

    // ------------------------------
    #region Private Methods
		
		/// <summary>
		/// Setzt die Anzeige auf die Werte des Casements.
		/// </summary>
		internal void RefreshControls() {
			// With no casement assigned, the controls keep whatever they showed before.
			if (casement==null) return;
			
			// Makes the change handlers return early, so loading neither writes the values back
			// nor raises TypeChanged.
			settingElement=true;
			
			try {
				// The option items carry int data values 0 to 13 for the type and 0 to 3 for the
				// hinge, and the enum is cast to int to select one.
				optType.Value  =(Int32)casement.Type;
				optHinge.Value =(Int32)casement.Hinge;
				chkOpensOutside.Checked=casement.OpensOutside;
			} finally {
				settingElement=false;
			}
		}
		
		/// <summary>
		/// Löst das TypeChanged-Ereignis aus.
		/// </summary>
		protected virtual void FireTypeChanged() {
			if (TypeChanged!=null) TypeChanged(this,EventArgs.Empty);
		}
		#endregion

    // ------------------------------
    #region Event Handlers

		private void optType_ValueChanged(object sender, System.EventArgs e) {
			if (settingElement || casement==null) return;
			
			casement.Type=(CasementType)optType.Value;
			// When ValidateHinge returns true, optHinge is reloaded from the casement under the
			// guard, so optHinge_ValueChanged ignores that reload.
			if (casement.ValidateHinge()) {
				// Scharnier wurde angepasst:
				settingElement=true;
				try {
					this.optHinge.Value=(Int32)casement.Hinge;
				} finally {
					settingElement=false;
				}
			}
			
			// Raised on every accepted type pick, whether or not the hinge was changed.
			FireTypeChanged();
		}

		private void optHinge_ValueChanged(object sender, System.EventArgs e) {
			if (settingElement || casement==null) return;
			
			// Kept so that TypeChanged fires only if the hinge ends up different; a pick that
			// ValidateHinge turns back into the old value raises nothing.
			HingePlacement oldHinge=casement.Hinge;
			casement.Hinge=(HingePlacement)optHinge.Value;
			
			if (casement.ValidateHinge()) {
				// Scharnier wurde angepasst:
				settingElement=true;
				try {
					this.optHinge.Value=(Int32)casement.Hinge;
				} finally {
					settingElement=false;
				}
			}
			
			if (casement.Hinge!=oldHinge) FireTypeChanged();
		}

		private void chkOpensOutside_CheckedChanged(object sender, System.EventArgs e) {
			if (settingElement || casement==null) return;
			
			casement.OpensOutside=this.chkOpensOutside.Checked;
			
			FireTypeChanged();
		}
		#endregion

    // ------------------------------
    #region Clean up

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && (components!=null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}
    #endregion

    // ------------------------------
    #region Windows Form Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      Infragistics.Win.ValueListItem valueListItem19 = new Infragistics.Win.ValueListItem();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CasementTypeControl));
      Infragistics.Win.ValueListItem valueListItem20 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem21 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem22 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem23 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem24 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem25 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem26 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem27 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem28 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem29 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem30 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem31 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem32 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem33 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem34 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem35 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem36 = new Infragistics.Win.ValueListItem();
      this.grpType = new System.Windows.Forms.GroupBox();
      this.optType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.grpHinge = new System.Windows.Forms.GroupBox();
      this.optHinge = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.chkOpensOutside = new System.Windows.Forms.CheckBox();
      this.grpType.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.optType)).BeginInit();
      this.grpHinge.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.optHinge)).BeginInit();
      this.SuspendLayout();
      // 
      // grpType
      // 
      this.grpType.Controls.Add(this.optType);
      resources.ApplyResources(this.grpType, "grpType");
      this.grpType.Name = "grpType";
      this.grpType.TabStop = false;
      // 
      // optType
      // 
      this.optType.BackColor = System.Drawing.Color.Transparent;
      this.optType.BackColorInternal = System.Drawing.Color.Transparent;
      this.optType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      valueListItem19.DataValue = ((int)(0));
      resources.ApplyResources(valueListItem19, "valueListItem19");
      valueListItem20.DataValue = ((int)(1));
      resources.ApplyResources(valueListItem20, "valueListItem20");
      valueListItem21.DataValue = ((int)(2));
      resources.ApplyResources(valueListItem21, "valueListItem21");
      valueListItem22.DataValue = ((int)(3));
      resources.ApplyResources(valueListItem22, "valueListItem22");
      valueListItem23.DataValue = ((int)(4));
      resources.ApplyResources(valueListItem23, "valueListItem23");
      valueListItem24.DataValue = ((int)(5));
      resources.ApplyResources(valueListItem24, "valueListItem24");
      valueListItem25.DataValue = ((int)(6));
      resources.ApplyResources(valueListItem25, "valueListItem25");
      valueListItem26.DataValue = ((int)(7));
      resources.ApplyResources(valueListItem26, "valueListItem26");
      valueListItem27.DataValue = ((int)(8));
      resources.ApplyResources(valueListItem27, "valueListItem27");
      valueListItem28.DataValue = ((int)(9));
      resources.ApplyResources(valueListItem28, "valueListItem28");
      valueListItem29.DataValue = ((int)(10));
      resources.ApplyResources(valueListItem29, "valueListItem29");
      valueListItem30.DataValue = ((int)(11));
      resources.ApplyResources(valueListItem30, "valueListItem30");
      valueListItem31.DataValue = ((int)(12));
      resources.ApplyResources(valueListItem31, "valueListItem31");
      valueListItem32.DataValue = ((int)(13));
      resources.ApplyResources(valueListItem32, "valueListItem32");
      this.optType.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem19,
            valueListItem20,
            valueListItem21,
            valueListItem22,
            valueListItem23,
            valueListItem24,
            valueListItem25,
            valueListItem26,
            valueListItem27,
            valueListItem28,
            valueListItem29,
            valueListItem30,
            valueListItem31,
            valueListItem32});
      this.optType.ItemSpacingHorizontal = 8;
      this.optType.ItemSpacingVertical = 4;
      resources.ApplyResources(this.optType, "optType");
      this.optType.Name = "optType";
      this.optType.TextIndentation = 2;
      this.optType.ValueChanged += new System.EventHandler(this.optType_ValueChanged);
      // 
      // grpHinge
      // 
      this.grpHinge.Controls.Add(this.optHinge);
      resources.ApplyResources(this.grpHinge, "grpHinge");
      this.grpHinge.Name = "grpHinge";
      this.grpHinge.TabStop = false;
      // 
      // optHinge
      // 
      this.optHinge.BackColor = System.Drawing.Color.Transparent;
      this.optHinge.BackColorInternal = System.Drawing.Color.Transparent;
      this.optHinge.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      valueListItem33.DataValue = ((int)(0));
      resources.ApplyResources(valueListItem33, "valueListItem33");
      valueListItem34.DataValue = ((int)(1));
      resources.ApplyResources(valueListItem34, "valueListItem34");
      valueListItem35.DataValue = ((int)(2));
      resources.ApplyResources(valueListItem35, "valueListItem35");
      valueListItem36.DataValue = ((int)(3));
      resources.ApplyResources(valueListItem36, "valueListItem36");
      this.optHinge.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem33,
            valueListItem34,
            valueListItem35,
            valueListItem36});
      this.optHinge.ItemSpacingHorizontal = 24;
      this.optHinge.ItemSpacingVertical = 4;
      resources.ApplyResources(this.optHinge, "optHinge");
      this.optHinge.Name = "optHinge";
      this.optHinge.TextIndentation = 2;
      this.optHinge.ValueChanged += new System.EventHandler(this.optHinge_ValueChanged);
      // 
      // chkOpensOutside
      // 
      resources.ApplyResources(this.chkOpensOutside, "chkOpensOutside");
      this.chkOpensOutside.Name = "chkOpensOutside";
      this.chkOpensOutside.UseVisualStyleBackColor = true;
      this.chkOpensOutside.CheckedChanged += new System.EventHandler(this.chkOpensOutside_CheckedChanged);
      // 
      // $this
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.chkOpensOutside);
      this.Controls.Add(this.grpHinge);
      this.Controls.Add(this.grpType);
      this.Name = "CasementTypeControl";
      this.grpType.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.optType)).EndInit();
      this.grpHinge.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.optHinge)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

    } 
    #endregion

  }
}
