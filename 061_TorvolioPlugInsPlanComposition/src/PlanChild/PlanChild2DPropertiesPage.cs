/*
 * Binds a PlanChild2DProperties object to the page's controls through UpdateDialogData, which
 * either writes control values into the data or loads the data into the controls. A scale is
 * either one of six predefined values, matched to the combo box items by position, or a user value
 * in the numeric editor, chosen by chkScaleEdit. The updatingDialogData flag stops nested updates
 * while controls are being set. PropertyChanged keeps the contour and mesh choices enabled only
 * while exact representation is checked.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.PlanComposition.PlanChild {
	/// <summary>
	/// This class represents the page for modifying the properties of an object
	/// of the CyPlan project.
	/// </summary>
	public class PlanChild2DPropertiesPage : CyUserDialogPage {
		/// <summary>
		/// Indexed in step with the cboScale items, so an item's position selects its scale value.
		/// </summary>
		double[] scales;
		UltraGroupBox grpScale;
		Label lblScale;
		UltraCheckEditor chkScaleEdit;
		ComboBox cboScale;
		NumericEditor numScale;
		UltraGroupBox grpSectionOptions;
		UltraCheckEditor chkSectionHiddenLine;
		UltraGroupBox grpMeshRepr;
		UltraCheckEditor chkExactRepr;
		RadioButton rbtnContour;
		RadioButton rbtnMesh;
		UltraCheckEditor chkFixedScale;
		UltraCheckEditor chkEnhancedHiddenLine;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Creates the page with its controls; the scales are those of the cboScale items (1:1000 ... 1:25).
		/// </summary>
		public PlanChild2DPropertiesPage() {
			scales = new double[] { 1000, 500, 200, 100, 50, 25 };
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing && components != null ) {
				components.Dispose();
			}
			base.Dispose( disposing );
		} // Dispose

		/// <summary>
		/// Updates the dialog data.
		/// </summary>
		/// <param name="updateDialogData">True when the method should update the dialog data object.</param>
		/// <returns>True if the update was successful; otherwise false.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
			// sanity checks
			if (updatingDialogData) {
				// A call made while an update is still running returns at once, so control changes
				// raised by setting values do not write back into the data.
				return UpdateDialogDataResult.Undefined;
			}

			PlanChild2DProperties castedDlgData = Data as PlanChild2DProperties;
			if (castedDlgData == null) {
				return UpdateDialogDataResult.DialogDataUnassigned;
			}

			if (castedDlgData.SectionView) {
				grpSectionOptions.Visible = true;
				chkSectionHiddenLine.Visible = true;
			}
			updatingDialogData = true;
			UpdateDialogDataResult result;
			if (updateDialogData) {
				// Updating data ...
				int index = cboScale.SelectedIndex;
				// With no selection the first predefined scale is used, so an unchecked user scale
				// stores 1000.
				if (index < 0) {
					index = 0;
				}

				if (chkScaleEdit.Checked) {
					// User Scale
					castedDlgData.Scale = numScale.Value;
				}
				else {
					// Get one of the predefined scales
					castedDlgData.Scale = scales[index];
				}
				castedDlgData.FixedScale = chkFixedScale.Checked;
				castedDlgData.Exact3DObjects = chkExactRepr.Checked;
				// Only the contour choice is stored; mesh is its opposite when the controls are
				// loaded.
				castedDlgData.Contour3DObjects = rbtnContour.Checked;
				
				// Section settings are written only for section views, so other objects keep their
				// stored values.
				if (castedDlgData.SectionView) {
					castedDlgData.SectionHiddenLine = chkSectionHiddenLine.Checked;
					castedDlgData.EnhancedHiddenLine = chkEnhancedHiddenLine.Checked;
				}

				result = UpdateDialogDataResult.ControlsUpdated;
			} // if update requested
			else {
				// Setting controls ...
				cboScale.SelectedIndex = FindScaleItem(castedDlgData.Scale);
				numScale.Value = castedDlgData.Scale;
				// A scale missing from the list, such as 75, gives index -1, so the user scale box
				// is checked and shows 75.
				if (cboScale.SelectedIndex < 0) {
					chkScaleEdit.Checked = true;
				}

				chkFixedScale.Checked = castedDlgData.FixedScale;

				chkExactRepr.Checked = castedDlgData.Exact3DObjects;
				if (! castedDlgData.Exact3DObjects) {
					rbtnContour.Enabled = false;
					rbtnMesh.Enabled = false;
				}
				rbtnContour.Checked = castedDlgData.Contour3DObjects;
				rbtnMesh.Checked = !castedDlgData.Contour3DObjects;

				if (castedDlgData.SectionView) {
					chkSectionHiddenLine.Checked = castedDlgData.SectionHiddenLine;
					chkEnhancedHiddenLine.Checked = castedDlgData.EnhancedHiddenLine;
				}
				result = UpdateDialogDataResult.DataStructureUpdated;
			} // if setting controls

			// this code is executed either way
			cboScale.Enabled = !chkScaleEdit.Checked;
			numScale.Enabled = chkScaleEdit.Checked;

			updatingDialogData = false;
			return result;
		} // UpdateDialogData

		/// <summary>
		/// Linear search with a near-equality test, so 50.0 gives index 4; -1 means no predefined
		/// scale matches.
		/// </summary>
		int FindScaleItem(double scl) {
			for (int i = 0; i < scales.Length; i++) {
				if (Util.NearEqual(scales[i], scl)) {
					return i;
				}
			}

			return -1;
		} // FindScaleItem

		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PlanChild2DPropertiesPage));
			this.grpScale = new Infragistics.Win.Misc.UltraGroupBox();
			this.chkFixedScale = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.chkScaleEdit = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.cboScale = new System.Windows.Forms.ComboBox();
			this.lblScale = new System.Windows.Forms.Label();
			this.numScale = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpSectionOptions = new Infragistics.Win.Misc.UltraGroupBox();
			this.chkSectionHiddenLine = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.grpMeshRepr = new Infragistics.Win.Misc.UltraGroupBox();
			this.chkExactRepr = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.rbtnContour = new System.Windows.Forms.RadioButton();
			this.rbtnMesh = new System.Windows.Forms.RadioButton();
			this.chkEnhancedHiddenLine = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			((System.ComponentModel.ISupportInitialize)(this.grpScale)).BeginInit();
			this.grpScale.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkFixedScale)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkScaleEdit)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numScale)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpSectionOptions)).BeginInit();
			this.grpSectionOptions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkSectionHiddenLine)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpMeshRepr)).BeginInit();
			this.grpMeshRepr.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkExactRepr)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEnhancedHiddenLine)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpScale
			// 
			this.grpScale.Controls.Add(this.chkFixedScale);
			this.grpScale.Controls.Add(this.chkScaleEdit);
			this.grpScale.Controls.Add(this.cboScale);
			this.grpScale.Controls.Add(this.lblScale);
			this.grpScale.Controls.Add(this.numScale);
			resources.ApplyResources(this.grpScale, "grpScale");
			this.grpScale.Name = "grpScale";
			// 
			// chkFixedScale
			// 
			resources.ApplyResources(this.chkFixedScale, "chkFixedScale");
			this.chkFixedScale.Name = "chkFixedScale";
			// 
			// chkScaleEdit
			// 
			resources.ApplyResources(this.chkScaleEdit, "chkScaleEdit");
			this.chkScaleEdit.Name = "chkScaleEdit";
			// 
			// cboScale
			// 
			this.cboScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboScale, "cboScale");
			this.cboScale.Items.AddRange(new object[] {
            resources.GetString("cboScale.Items"),
            resources.GetString("cboScale.Items1"),
            resources.GetString("cboScale.Items2"),
            resources.GetString("cboScale.Items3"),
            resources.GetString("cboScale.Items4"),
            resources.GetString("cboScale.Items5")});
			this.cboScale.Name = "cboScale";
			// 
			// lblScale
			// 
			resources.ApplyResources(this.lblScale, "lblScale");
			this.lblScale.Name = "lblScale";
			// 
			// numScale
			// 
			this.numScale.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numScale, "numScale");
			this.numScale.MaxValue = 10000;
			this.numScale.MinValue = 1;
			this.numScale.Name = "numScale";
			// 
			// grpSectionOptions
			// 
			this.grpSectionOptions.Controls.Add(this.chkSectionHiddenLine);
			this.grpSectionOptions.Controls.Add(this.chkEnhancedHiddenLine);
			resources.ApplyResources(this.grpSectionOptions, "grpSectionOptions");
			this.grpSectionOptions.Name = "grpSectionOptions";
			// 
			// chkSectionHiddenLine
			// 
			resources.ApplyResources(this.chkSectionHiddenLine, "chkSectionHiddenLine");
			this.chkSectionHiddenLine.Name = "chkSectionHiddenLine";
			// 
			// grpMeshRepr
			// 
			this.grpMeshRepr.Controls.Add(this.chkExactRepr);
			this.grpMeshRepr.Controls.Add(this.rbtnContour);
			this.grpMeshRepr.Controls.Add(this.rbtnMesh);
			resources.ApplyResources(this.grpMeshRepr, "grpMeshRepr");
			this.grpMeshRepr.Name = "grpMeshRepr";
			// 
			// chkExactRepr
			// 
			resources.ApplyResources(this.chkExactRepr, "chkExactRepr");
			this.chkExactRepr.Name = "chkExactRepr";
			this.chkExactRepr.CheckedChanged += new System.EventHandler(this.PropertyChanged);
			// 
			// rbtnContour
			// 
			resources.ApplyResources(this.rbtnContour, "rbtnContour");
			this.rbtnContour.Name = "rbtnContour";
			// 
			// rbtnMesh
			// 
			resources.ApplyResources(this.rbtnMesh, "rbtnMesh");
			this.rbtnMesh.Name = "rbtnMesh";
			this.rbtnMesh.TabStop = true;
			// 
			// chkEnhancedHiddenLine
			// 
			resources.ApplyResources(this.chkEnhancedHiddenLine, "chkEnhancedHiddenLine");
			this.chkEnhancedHiddenLine.Name = "chkEnhancedHiddenLine";
			// 
			// PlanChild2DPropertiesPage
			// 
			this.Controls.Add(this.grpSectionOptions);
			this.Controls.Add(this.grpMeshRepr);
			this.Controls.Add(this.grpScale);
			this.Name = "PlanChild2DPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpScale)).EndInit();
			this.grpScale.ResumeLayout(false);
			this.grpScale.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkFixedScale)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkScaleEdit)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numScale)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpSectionOptions)).EndInit();
			this.grpSectionOptions.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.chkSectionHiddenLine)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEnhancedHiddenLine)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpMeshRepr)).EndInit();
			this.grpMeshRepr.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.chkExactRepr)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Handles chkExactRepr changes; it also tells the dialog that the page has changed.
		/// </summary>
		private void PropertyChanged(object sender, EventArgs e) {
			rbtnContour.Enabled = chkExactRepr.Checked;
			rbtnMesh.Enabled = chkExactRepr.Checked;
			OnDialogPageChanged(sender, e);
		}
	} // PlanChild2DPropertiesPage
} // Torvolio.PlugIns.PlanComposition.PlanChild
