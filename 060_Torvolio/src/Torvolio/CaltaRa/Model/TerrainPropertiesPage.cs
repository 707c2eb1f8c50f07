/*
 * Shows and edits the base height of a TerrainProperties held in Data through one numeric editor.
 * OnInitDialogPage loads the value, and UpdateDialogData copies it from data to editor or back,
 * depending on its flag.
 */
using System;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;


namespace Torvolio.CaltaRa.Model
{
	public class TerrainPropertiesPage : CyUserDialogPage
	{


		public TerrainPropertiesPage()
		{
			InitializeComponent();
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) { components.Dispose(); }
			}
			base.Dispose(disposing);
		}


		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			TerrainProperties tp = this.Data as TerrainProperties;
			if (tp != null)
			{
				this.numBaseHeight.Value = tp.BaseHeight;
			}
			base.OnInitDialogPage(sender, e);
		}


		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard: a nested call made while the value is being copied returns Nothing.
			if (this.updatingDialogData)
			{
				return UpdateDialogDataResult.Nothing;
			}
			this.updatingDialogData = true;
			TerrainProperties tp = this.Data as TerrainProperties;
			if (tp == null)
			{
				// The flag must be cleared on this early exit too, otherwise every later call
				// would stop at the guard.
				this.updatingDialogData = false;
				return UpdateDialogDataResult.NotSpecified;
			}
			UpdateDialogDataResult result;
			if (!updateDialogData)
			{	// Update the UI
				this.numBaseHeight.Value = tp.BaseHeight;
				result = UpdateDialogDataResult.UpdatedControlPanel;
			}
			else
			{	// Update the data
				tp.BaseHeight = this.numBaseHeight.Value;
				result = UpdateDialogDataResult.UpdatedControlPanelData;
			}
			this.updatingDialogData = false;
			return result;
		}


		#region Windows designer generated code

		private System.ComponentModel.IContainer components = null;
		private Infragistics.Win.Misc.UltraGroupBox grpCommon;
		/// <summary>
		/// InitializeComponent sets this editor's MinValue to -11000 and MaxValue to 9000, with a
		/// length value type.
		/// </summary>
		private CyGUI.Controls.NumericEditor numBaseHeight;
		private System.Windows.Forms.Label lblBaseHeight;
		///<summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		///</summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TerrainPropertiesPage));
			this.grpCommon = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblBaseHeight = new System.Windows.Forms.Label();
			this.numBaseHeight = new CyGUI.Controls.NumericEditor();
			((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
			this.grpCommon.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numBaseHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.lblBaseHeight);
			this.grpCommon.Controls.Add(this.numBaseHeight);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			// 
			// lblBaseHeight
			// 
			resources.ApplyResources(this.lblBaseHeight, "lblBaseHeight");
			this.lblBaseHeight.Name = "lblBaseHeight";
			// 
			// numBaseHeight
			// 
			this.numBaseHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numBaseHeight, "numBaseHeight");
			this.numBaseHeight.MaxValue = 9000;
			this.numBaseHeight.MinValue = -11000;
			this.numBaseHeight.Name = "numBaseHeight";
			this.numBaseHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// TerrainPropertiesPage
			// 
			this.Controls.Add(this.grpCommon);
			this.Name = "TerrainPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
			this.grpCommon.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numBaseHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion Windows designer generated code

	}
}
