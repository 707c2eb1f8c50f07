/*
 * Windows Forms panel that edits a BaseGridProperties object: column and row spacing, element
 * size, horizontal alignment, field layout, and the profile files and flags of the mounting
 * system. UpdateDialog(true) loads Props into the editors. Every editor change calls
 * UpdateDialog(false), which writes all editor values back into Props and raises GridDataChanged.
 * The blockEvents flag stops the writes made during either pass from re-entering UpdateDialog.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Grids;
using Torvolio.CyMath;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTree;

namespace Torvolio.CaltaRa.Elements.Grids
{
	public class SurfaceGridControl : System.Windows.Forms.UserControl
	{
		#region control overrides
		/// <summary>
		/// Disposes the designer component container only on an explicit dispose, then lets the
		/// base release the controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
				components?.Dispose();

			base.Dispose(disposing);
		}
		#endregion
		#region method - Initialization
		/// <summary>
		/// Designer layout of three group boxes whose texts and positions come from the resource
		/// file. Every option set, numeric editor and check box is wired to OnPropertiesChanged and
		/// both profile selectors to OnFileChanged, while cboAssemblySystems gets no handler here.
		/// </summary>
		private void InitializeComponent()
		{
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SurfaceGridControl));
			Infragistics.Win.ValueListItem valueListItem13 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem14 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem15 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem16 = new Infragistics.Win.ValueListItem();
			this.grpColumnSettings = new System.Windows.Forms.GroupBox();
			this.optFieldLayout = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.lblElementWidth = new System.Windows.Forms.Label();
			this.numElementWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.optAlignmentX = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.label1 = new System.Windows.Forms.Label();
			this.numDistanceY = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpRowSettings = new System.Windows.Forms.GroupBox();
			this.lblElementHeight = new System.Windows.Forms.Label();
			this.numElementHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblDistanceX = new System.Windows.Forms.Label();
			this.numDistanceX = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpMountingSystem = new System.Windows.Forms.GroupBox();
			this.chkUseHorizontalProfiles = new System.Windows.Forms.CheckBox();
			this.chkUseVerticalProfiles = new System.Windows.Forms.CheckBox();
			this.lblMountingSystem = new System.Windows.Forms.Label();
			this.cboAssemblySystems = new Torvolio.CyGUI.Controls.UniqueStringObjectComboBox();
			this.catalogFileSelectorProfileH = new Torvolio.CyGUI.Controls.CatalogFileSelector();
			this.catalogFileSelectorProfileV = new Torvolio.CyGUI.Controls.CatalogFileSelector();
			this.grpColumnSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.optFieldLayout)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.optAlignmentX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).BeginInit();
			this.grpRowSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).BeginInit();
			this.grpMountingSystem.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpColumnSettings
			// 
			this.grpColumnSettings.Controls.Add(this.optFieldLayout);
			this.grpColumnSettings.Controls.Add(this.lblElementWidth);
			this.grpColumnSettings.Controls.Add(this.numElementWidth);
			this.grpColumnSettings.Controls.Add(this.optAlignmentX);
			this.grpColumnSettings.Controls.Add(this.label1);
			this.grpColumnSettings.Controls.Add(this.numDistanceY);
			resources.ApplyResources(this.grpColumnSettings, "grpColumnSettings");
			this.grpColumnSettings.Name = "grpColumnSettings";
			this.grpColumnSettings.TabStop = false;
			// 
			// optFieldLayout
			// 
			this.optFieldLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem3.DataValue = "ValueListItem1";
			resources.ApplyResources(valueListItem3, "valueListItem3");
			valueListItem3.ForceApplyResources = "";
			valueListItem13.DataValue = "Default Item";
			resources.ApplyResources(valueListItem13, "valueListItem13");
			valueListItem13.ForceApplyResources = "";
			this.optFieldLayout.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem3,
            valueListItem13});
			resources.ApplyResources(this.optFieldLayout, "optFieldLayout");
			this.optFieldLayout.Name = "optFieldLayout";
			this.optFieldLayout.ValueChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// lblElementWidth
			// 
			resources.ApplyResources(this.lblElementWidth, "lblElementWidth");
			this.lblElementWidth.Name = "lblElementWidth";
			// 
			// numElementWidth
			// 
			this.numElementWidth.BackColor = System.Drawing.Color.Transparent;
			this.numElementWidth.LabelWidth = 24;
			resources.ApplyResources(this.numElementWidth, "numElementWidth");
			this.numElementWidth.Name = "numElementWidth";
			this.numElementWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numElementWidth.ValueChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// optAlignmentX
			// 
			this.optAlignmentX.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem14.DataValue = "Default Item";
			resources.ApplyResources(valueListItem14, "valueListItem14");
			valueListItem14.ForceApplyResources = "";
			valueListItem15.DataValue = "ValueListItem1";
			resources.ApplyResources(valueListItem15, "valueListItem15");
			valueListItem15.ForceApplyResources = "";
			valueListItem16.DataValue = "ValueListItem2";
			resources.ApplyResources(valueListItem16, "valueListItem16");
			valueListItem16.ForceApplyResources = "";
			this.optAlignmentX.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem14,
            valueListItem15,
            valueListItem16});
			resources.ApplyResources(this.optAlignmentX, "optAlignmentX");
			this.optAlignmentX.Name = "optAlignmentX";
			this.optAlignmentX.ValueChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// numDistanceY
			// 
			this.numDistanceY.BackColor = System.Drawing.Color.Transparent;
			this.numDistanceY.LabelWidth = 24;
			resources.ApplyResources(this.numDistanceY, "numDistanceY");
			this.numDistanceY.MaxValue = 1000D;
			this.numDistanceY.Name = "numDistanceY";
			this.numDistanceY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numDistanceY.ValueChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// grpRowSettings
			// 
			this.grpRowSettings.Controls.Add(this.lblElementHeight);
			this.grpRowSettings.Controls.Add(this.numElementHeight);
			this.grpRowSettings.Controls.Add(this.lblDistanceX);
			this.grpRowSettings.Controls.Add(this.numDistanceX);
			resources.ApplyResources(this.grpRowSettings, "grpRowSettings");
			this.grpRowSettings.Name = "grpRowSettings";
			this.grpRowSettings.TabStop = false;
			// 
			// lblElementHeight
			// 
			resources.ApplyResources(this.lblElementHeight, "lblElementHeight");
			this.lblElementHeight.Name = "lblElementHeight";
			// 
			// numElementHeight
			// 
			this.numElementHeight.BackColor = System.Drawing.Color.Transparent;
			this.numElementHeight.LabelWidth = 24;
			resources.ApplyResources(this.numElementHeight, "numElementHeight");
			this.numElementHeight.Name = "numElementHeight";
			this.numElementHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numElementHeight.ValueChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// lblDistanceX
			// 
			resources.ApplyResources(this.lblDistanceX, "lblDistanceX");
			this.lblDistanceX.Name = "lblDistanceX";
			// 
			// numDistanceX
			// 
			this.numDistanceX.BackColor = System.Drawing.Color.Transparent;
			this.numDistanceX.LabelWidth = 24;
			resources.ApplyResources(this.numDistanceX, "numDistanceX");
			this.numDistanceX.MaxValue = 1000D;
			this.numDistanceX.Name = "numDistanceX";
			this.numDistanceX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numDistanceX.ValueChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// grpMountingSystem
			// 
			this.grpMountingSystem.Controls.Add(this.chkUseHorizontalProfiles);
			this.grpMountingSystem.Controls.Add(this.chkUseVerticalProfiles);
			this.grpMountingSystem.Controls.Add(this.lblMountingSystem);
			this.grpMountingSystem.Controls.Add(this.cboAssemblySystems);
			this.grpMountingSystem.Controls.Add(this.catalogFileSelectorProfileH);
			this.grpMountingSystem.Controls.Add(this.catalogFileSelectorProfileV);
			resources.ApplyResources(this.grpMountingSystem, "grpMountingSystem");
			this.grpMountingSystem.Name = "grpMountingSystem";
			this.grpMountingSystem.TabStop = false;
			// 
			// chkUseHorizontalProfiles
			// 
			resources.ApplyResources(this.chkUseHorizontalProfiles, "chkUseHorizontalProfiles");
			this.chkUseHorizontalProfiles.Name = "chkUseHorizontalProfiles";
			this.chkUseHorizontalProfiles.UseVisualStyleBackColor = true;
			this.chkUseHorizontalProfiles.CheckedChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// chkUseVerticalProfiles
			// 
			resources.ApplyResources(this.chkUseVerticalProfiles, "chkUseVerticalProfiles");
			this.chkUseVerticalProfiles.Name = "chkUseVerticalProfiles";
			this.chkUseVerticalProfiles.UseVisualStyleBackColor = true;
			this.chkUseVerticalProfiles.CheckedChanged += new System.EventHandler(this.OnPropertiesChanged);
			// 
			// lblMountingSystem
			// 
			resources.ApplyResources(this.lblMountingSystem, "lblMountingSystem");
			this.lblMountingSystem.Name = "lblMountingSystem";
			// 
			// cboAssemblySystems
			// 
			this.cboAssemblySystems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboAssemblySystems.FormattingEnabled = true;
			resources.ApplyResources(this.cboAssemblySystems, "cboAssemblySystems");
			this.cboAssemblySystems.Name = "cboAssemblySystems";
			// 
			// catalogFileSelectorProfileH
			// 
			this.catalogFileSelectorProfileH.DisplayFilter = null;
			resources.ApplyResources(this.catalogFileSelectorProfileH, "catalogFileSelectorProfileH");
			this.catalogFileSelectorProfileH.Name = "catalogFileSelectorProfileH";
			this.catalogFileSelectorProfileH.SplitButton = false;
			this.catalogFileSelectorProfileH.UseVisualStyleBackColor = true;
			this.catalogFileSelectorProfileH.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnFileChanged);
			// 
			// catalogFileSelectorProfileV
			// 
			this.catalogFileSelectorProfileV.DisplayFilter = null;
			resources.ApplyResources(this.catalogFileSelectorProfileV, "catalogFileSelectorProfileV");
			this.catalogFileSelectorProfileV.Name = "catalogFileSelectorProfileV";
			this.catalogFileSelectorProfileV.SplitButton = false;
			this.catalogFileSelectorProfileV.UseVisualStyleBackColor = true;
			this.catalogFileSelectorProfileV.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnFileChanged);
			// 
			// SurfaceGridControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpMountingSystem);
			this.Controls.Add(this.grpColumnSettings);
			this.Controls.Add(this.grpRowSettings);
			this.Name = "SurfaceGridControl";
			this.grpColumnSettings.ResumeLayout(false);
			this.grpColumnSettings.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.optFieldLayout)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.optAlignmentX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).EndInit();
			this.grpRowSettings.ResumeLayout(false);
			this.grpRowSettings.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).EndInit();
			this.grpMountingSystem.ResumeLayout(false);
			this.grpMountingSystem.PerformLayout();
			this.ResumeLayout(false);
		}
		#endregion
		#region variables
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1805:DoNotInitializeUnnecessarily")]
		private BaseGridProperties mostProps = null;
		/// <summary>
		/// Reentrancy guard for UpdateDialog, set while control values or properties are being
		/// written.
		/// </summary>
		private bool blockEvents = false;
		/// <summary>
		/// Raised with null event args after UpdateDialog(false) has written the editors into
		/// Props.
		/// </summary>
		public EventHandler GridDataChanged;
		#endregion
		#region code
		private System.ComponentModel.IContainer components = null;
		private GroupBox grpColumnSettings;
		private UltraOptionSet optFieldLayout;
		private Label lblElementWidth;
		private NumericEditor numElementWidth;
		private UltraOptionSet optAlignmentX;
		private Label label1;
		private NumericEditor numDistanceY;
		private GroupBox grpRowSettings;
		private Label lblElementHeight;
		private NumericEditor numElementHeight;
		private Label lblDistanceX;
		private NumericEditor numDistanceX;
		private GroupBox grpMountingSystem;
		private CatalogFileSelector catalogFileSelectorProfileH;
		private CatalogFileSelector catalogFileSelectorProfileV;
		private Label lblMountingSystem;
		private UniqueStringObjectComboBox cboAssemblySystems;
		private CheckBox chkUseHorizontalProfiles;
		private CheckBox chkUseVerticalProfiles;
		#endregion
		#region event
		/// <summary>
		/// The profile category can only be assigned after InitializeComponent has created the
		/// selectors.
		/// </summary>
		public SurfaceGridControl()
		{
			InitializeComponent();
			catalogFileSelectorProfileV.FileTypeCategory = Torvolio.PrilaZo.IO.IOManager.IOCategories[AECCategoryType.Profiles];
			catalogFileSelectorProfileH.FileTypeCategory = Torvolio.PrilaZo.IO.IOManager.IOCategories[AECCategoryType.Profiles];
		}
		private void OnPropertiesChanged(object s, EventArgs e)
		{
			UpdateDialog(false);
		}
		private void OnFileChanged(object s, Torvolio.CyGUI.Controls.FileChangedEventArgs e)
		{
			UpdateDialog(false);
		}
		#endregion
		#region properties
		public BaseGridProperties Props
		{
			get
			{
				return mostProps;
			}
			set
			{
				mostProps = value;
			}
		}
		#endregion
		#region method - Update Dialog
		/// <summary>
		/// Returns at once while blockEvents is set or Props is null; either early return also
		/// skips the enable update at the end.
		/// </summary>
		public void UpdateDialog(bool updateDialog)
		{
			if (blockEvents) return;
			blockEvents = true;
			try
			{
				if (Props == null) return;
				if (updateDialog)
				{
					// The editor shows the sum of both halves, so halves of 0.1 and 0.3 display as
					// 0.4.
					numDistanceX.Value = mostProps.ElementDistanceX[0] + Props.ElementDistanceX[1];
					numDistanceY.Value = mostProps.ElementDistanceY[0] + Props.ElementDistanceY[1];
					numElementWidth.Value = mostProps.ElementWidth;
					numElementHeight.Value = mostProps.ElementHeight;
					optAlignmentX.CheckedIndex = (int)Props.AlignmentX;
					optFieldLayout.CheckedIndex = mostProps.AverageGridY ? 1 : 0;
					catalogFileSelectorProfileV.File = mostProps.ProfileFileV;
					catalogFileSelectorProfileH.File = mostProps.ProfileFileH;
					chkUseHorizontalProfiles.Checked = mostProps.UseHorizontalProfiles;
					chkUseVerticalProfiles.Checked = mostProps.UseVerticalProfiles;
				}
				else
				{
					// Each spacing is split evenly: an editor value of 0.4 stores 0.2 in both
					// halves, so unequal halves become equal after any edit.
					mostProps.ElementDistanceX[0] = numDistanceX.Value / 2.0;
					mostProps.ElementDistanceX[1] = numDistanceX.Value / 2.0;
					mostProps.ElementDistanceY[0] = numDistanceY.Value / 2.0;
					mostProps.ElementDistanceY[1] = numDistanceY.Value / 2.0;
					// reset control values
					numDistanceY.Value = mostProps.ElementDistanceY[0] + Props.ElementDistanceY[1];
					mostProps.ProfileFileV = catalogFileSelectorProfileV.File;
					mostProps.ProfileFileH = catalogFileSelectorProfileH.File;
					mostProps.ElementWidth = numElementWidth.Value;
					mostProps.ElementHeight = numElementHeight.Value;
					// Index 0 means AverageGridY false and any other index means true, matching
					// the load branch.
					mostProps.AverageGridY = optFieldLayout.CheckedIndex == 0 ? false : true;
					mostProps.AlignmentX = (GridAlignment)optAlignmentX.CheckedIndex;
					mostProps.UseHorizontalProfiles = chkUseHorizontalProfiles.Checked;
					mostProps.UseVerticalProfiles = chkUseVerticalProfiles.Checked;

					if (GridDataChanged != null) GridDataChanged(this, null);
				}
			}
			finally
			{
				blockEvents = false;
			}
			// The alignment options are enabled only while field layout index 0 is selected.
			optAlignmentX.Enabled = optFieldLayout.CheckedIndex == 0;
		}
		#endregion
	}
}
