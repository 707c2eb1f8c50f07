/*
 * Shows the layers of the layout type chosen on the first page, lets the user edit that layout
 * through LayoutPropertiesControl and choose a CenterlineAdjustmentType. OnPageActivated takes
 * selectedWallType from the first wizard page, fills the layer grid, hands the layout to the
 * control and records the locked layer's Guid. Each LayoutChanged refills the grid and, by
 * matching that Guid, stores the locked layer's new position in LockedLayerNewIndex.
 * UpdateDialogData moves AdjustmentType between the four radio buttons and the target, guarded by
 * updatingDialogData.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Layer;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
	/// <summary>
	/// Second page of the wizard for editing wall layouts, select a new layer.
	/// </summary>
	public class WallChangeLayoutWizardPage2 : CyWizardPage
	{
		#region Private fields

		/// <summary>
		/// Layout type being edited, read again from the first page on activation and on every
		/// UpdateDialogData call.
		/// </summary>
		private WallLayoutType target;

		/// <summary>
		/// Guid of the layer locked on the first page, captured on activation. Layers are matched
		/// by Guid instead of by index because editing can change their positions.
		/// </summary>
		internal Guid lockedLayerGuid;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public WallChangeLayoutWizardPage2()
		{
			InitializeComponent();

			// Subscribed once here, so each edit in the layout control refills the layer grid;
			// target must already be set by OnPageActivated when the event is raised.
			this.layoutControl.LayoutChanged += this.OnLayoutChanged;
		}

		#endregion

		#region Event handlers

		private void OnLayoutChanged(object sender, EventArgs e)
		{
			this.dgvLayout.Rows.Clear();

			BaseLayoutProperties layoutProperties = this.target.LayoutProps;

			Unit u = (Unit)GlobalConfig.Units[1].Clone();

			foreach(BaseLayer layer in layoutProperties.Layers)
			{
				// Width is converted to the display unit and rounded, as in OnPageActivated.
				this.dgvLayout.Rows.Add(new object[] { layer.Name, Util.Round(u.GetDefaultValue(layer.Width), u.DefaultDescription.DecimalPlaces), false });

				// Example: the locked layer sat at index 1 and an inserted layer moves it to row
				// 2, so the check mark and LockedLayerNewIndex both become 2. If no layer matches,
				// LockedLayerNewIndex keeps its previous value.
				if(this.lockedLayerGuid == layer.LayerGuid)
				{
					((DataGridViewCheckBoxCell)this.dgvLayout.Rows[this.dgvLayout.Rows.Count - 1].Cells[2]).Value = true;
					this.target.LockedLayerNewIndex = this.dgvLayout.Rows.Count - 1;
				}
			}
		}

		#endregion

		#region Class overrides

		/// <summary>
		/// Called when the page is activated.
		/// </summary>
		/// <param name="sender">The source wizard.</param>
		/// <param name="cea">The selection args.</param>
		public override void OnPageActivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
		{
			// WizardPages[0] must be WallChangeLayoutWizardPage1, otherwise the cast throws.
			WallChangeLayoutWizardPage1 parentPage = (WallChangeLayoutWizardPage1)this.ParentWizard.WizardPages[0];

			this.target = parentPage.selectedWallType;

			Unit u = (Unit)GlobalConfig.Units[1].Clone();

			this.dgvLayout.Rows.Clear();

			BaseLayoutProperties layoutProperties = this.target.LayoutProps;

			for(int i = 0; i < layoutProperties.Layers.Count; i++)
			{
				BaseLayer layer = layoutProperties.Layers[i];

				this.dgvLayout.Rows.Add(new object[] { layer.Name, Util.Round(u.GetDefaultValue(layer.Width), u.DefaultDescription.DecimalPlaces), i == target.LockedLayerIndex });
			}

			this.layoutControl.Initialize(this.target.LayoutProps);
			// A LockedLayerIndex of -1 means no lock, which gives a null LockedLayer and leaves
			// lockedLayerGuid at Guid.Empty.
			this.layoutControl.LockedLayer = this.target.LockedLayerIndex > -1 ? layoutProperties.Layers[this.target.LockedLayerIndex] : null;

			this.lockedLayerGuid = this.layoutControl.LockedLayer != null ? this.layoutControl.LockedLayer.LayerGuid : Guid.Empty;
			// The flag makes the CheckedChanged raised by optLayer return DataUpdateIgnored, so
			// target.AdjustmentType is not overwritten while the button is set up. optLayer is
			// usable only when a layer is locked.
			this.updatingDialogData = true;
			this.optLayer.Enabled = this.target.LockedLayerIndex > -1;
			this.optLayer.Checked = this.target.LockedLayerIndex > -1;
			this.updatingDialogData = false;

			// The radio buttons are then set from target.AdjustmentType, which decides the final
			// checked state, optLayer's included.
			this.UpdateDialogData(/* updateDialogData = */false);
		}

		/// <summary>
		/// Called if UpdateDialogData() was invoked by the CyGUI framework.
		/// Setting the resulting value works as follows:
		/// 0 if data update should be ignored
		/// 1 if the update failed
		/// 2 if the value was set or the control enabled properly
		/// 3 if the parameter updateDialogData == true and the item could not be set.
		/// 4 if the parameter updateDialogData == false and the data is not synchronized.
		/// </summary>
		/// <param name="updateDialogData">if true the data moves from the dialog into the data object, otherwise the dialog values get set.</param>
		/// <returns>The status flag.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if(this.updatingDialogData)
			{
				return UpdateDialogDataResult.DataUpdateIgnored;
			}

			WallChangeLayoutWizardPage1 parentPage = (WallChangeLayoutWizardPage1)this.ParentWizard.WizardPages[0];

			this.target = parentPage.selectedWallType;

			// Without a chosen layout type on the first page, nothing is written and ValueNotSet
			// is returned.
			if(this.target == null)
			{
				return UpdateDialogDataResult.ValueNotSet;
			}

			this.updatingDialogData = true;

			UpdateDialogDataResult result;

			if(updateDialogData)
			{
				// Buttons are tested in the order Axis, Inner, Layer, and when none of them is
				// checked the type falls back to Outer.
				this.target.AdjustmentType = this.optAxis.Checked ? CenterlineAdjustmentType.Axis : this.optInner.Checked ? CenterlineAdjustmentType.Inner : this.optLayer.Checked ? CenterlineAdjustmentType.Layer : CenterlineAdjustmentType.Outer;

				result = UpdateDialogDataResult.ValueSet;
			}
			else
			{
				this.optAxis.Checked = target.AdjustmentType == CenterlineAdjustmentType.Axis;
				this.optInner.Checked = target.AdjustmentType == CenterlineAdjustmentType.Inner;
				this.optLayer.Checked = target.AdjustmentType == CenterlineAdjustmentType.Layer;
				this.optOuter.Checked = target.AdjustmentType == CenterlineAdjustmentType.Outer;

				result = UpdateDialogDataResult.DataSyncNecessary;
			}

			this.updatingDialogData = false;

			return result;
		}

		private void LayerDataGridView_CellClick(object sender, DataGridViewCellEventArgs e)
		{
		}

		/// <summary>
		/// Raised for each of the four buttons whose state changes, writing the current choice into
		/// target.
		/// </summary>
		private void RadioButton_CheckedChanged(object sender, EventArgs e)
		{
			this.UpdateDialogData(/* updateDialogData = */true);
		}

		/// <summary>
		/// Releases resources.
		/// </summary>
		/// <param name="disposing">True, if all resources shall be released.</param>
		protected override void Dispose(bool disposing)
		{
			if(disposing && (this.components != null))
			{
				this.components.Dispose();
			}

			base.Dispose(disposing);
		}

		#endregion

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WallChangeLayoutWizardPage2));
			this.dgvLayout = new System.Windows.Forms.DataGridView();
			this.clmLayerName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.clmWidth = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.clmLockLayer = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.grpLayout = new System.Windows.Forms.GroupBox();
			this.optAxis = new System.Windows.Forms.RadioButton();
			this.optLayer = new System.Windows.Forms.RadioButton();
			this.optOuter = new System.Windows.Forms.RadioButton();
			this.optInner = new System.Windows.Forms.RadioButton();
			this.grpEditLayout = new System.Windows.Forms.GroupBox();
			this.layoutControl = new Torvolio.PlugIns.ConstructionalParts.Layer.LayoutPropertiesControl();
			((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).BeginInit();
			this.grpLayout.SuspendLayout();
			this.grpEditLayout.SuspendLayout();
			this.SuspendLayout();
			// 
			// dgvLayout
			// 
			this.dgvLayout.AllowUserToAddRows = false;
			this.dgvLayout.AllowUserToDeleteRows = false;
			this.dgvLayout.AllowUserToResizeColumns = false;
			this.dgvLayout.AllowUserToResizeRows = false;
			this.dgvLayout.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
			this.dgvLayout.BackgroundColor = System.Drawing.SystemColors.ControlLight;
			this.dgvLayout.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.dgvLayout.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvLayout.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmLayerName,
            this.clmWidth,
            this.clmLockLayer});
			resources.ApplyResources(this.dgvLayout, "dgvLayout");
			this.dgvLayout.MultiSelect = false;
			this.dgvLayout.Name = "dgvLayout";
			this.dgvLayout.ReadOnly = true;
			this.dgvLayout.RowHeadersVisible = false;
			this.dgvLayout.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.LayerDataGridView_CellClick);
			// 
			// clmLayerName
			// 
			resources.ApplyResources(this.clmLayerName, "clmLayerName");
			this.clmLayerName.Name = "clmLayerName";
			this.clmLayerName.ReadOnly = true;
			// 
			// clmWidth
			// 
			resources.ApplyResources(this.clmWidth, "clmWidth");
			this.clmWidth.Name = "clmWidth";
			this.clmWidth.ReadOnly = true;
			// 
			// clmLockLayer
			// 
			resources.ApplyResources(this.clmLockLayer, "clmLockLayer");
			this.clmLockLayer.Name = "clmLockLayer";
			this.clmLockLayer.ReadOnly = true;
			this.clmLockLayer.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.clmLockLayer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// grpLayout
			// 
			this.grpLayout.Controls.Add(this.optAxis);
			this.grpLayout.Controls.Add(this.optLayer);
			this.grpLayout.Controls.Add(this.optOuter);
			this.grpLayout.Controls.Add(this.optInner);
			this.grpLayout.Controls.Add(this.dgvLayout);
			resources.ApplyResources(this.grpLayout, "grpLayout");
			this.grpLayout.Name = "grpLayout";
			this.grpLayout.TabStop = false;
			// 
			// optAxis
			// 
			resources.ApplyResources(this.optAxis, "optAxis");
			this.optAxis.Name = "optAxis";
			this.optAxis.TabStop = true;
			this.optAxis.UseVisualStyleBackColor = true;
			this.optAxis.CheckedChanged += new System.EventHandler(this.RadioButton_CheckedChanged);
			// 
			// optLayer
			// 
			resources.ApplyResources(this.optLayer, "optLayer");
			this.optLayer.Name = "optLayer";
			this.optLayer.TabStop = true;
			this.optLayer.UseVisualStyleBackColor = true;
			this.optLayer.CheckedChanged += new System.EventHandler(this.RadioButton_CheckedChanged);
			// 
			// optOuter
			// 
			resources.ApplyResources(this.optOuter, "optOuter");
			this.optOuter.Name = "optOuter";
			this.optOuter.TabStop = true;
			this.optOuter.UseVisualStyleBackColor = true;
			this.optOuter.CheckedChanged += new System.EventHandler(this.RadioButton_CheckedChanged);
			// 
			// optInner
			// 
			resources.ApplyResources(this.optInner, "optInner");
			this.optInner.Name = "optInner";
			this.optInner.TabStop = true;
			this.optInner.UseVisualStyleBackColor = true;
			this.optInner.CheckedChanged += new System.EventHandler(this.RadioButton_CheckedChanged);
			// 
			// grpEditLayout
			// 
			this.grpEditLayout.Controls.Add(this.layoutControl);
			resources.ApplyResources(this.grpEditLayout, "grpEditLayout");
			this.grpEditLayout.Name = "grpEditLayout";
			this.grpEditLayout.TabStop = false;
			// 
			// layoutControl
			// 
			resources.ApplyResources(this.layoutControl, "layoutControl");
			this.layoutControl.LockedLayer = null;
			this.layoutControl.Name = "layoutControl";
			// 
			// WallChangeLayoutWizardPage2
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpEditLayout);
			this.Controls.Add(this.grpLayout);
			this.Name = "WallChangeLayoutWizardPage2";
			((System.ComponentModel.ISupportInitialize)(this.dgvLayout)).EndInit();
			this.grpLayout.ResumeLayout(false);
			this.grpLayout.PerformLayout();
			this.grpEditLayout.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		private DataGridView dgvLayout;
		private GroupBox grpLayout;
		private GroupBox grpEditLayout;
		private RadioButton optAxis;
		private RadioButton optLayer;
		private RadioButton optOuter;
		private RadioButton optInner;
		private LayoutPropertiesControl layoutControl;
		private DataGridViewTextBoxColumn clmLayerName;
		private DataGridViewTextBoxColumn clmWidth;
		private DataGridViewCheckBoxColumn clmLockLayer;

		/// <summary>
		/// Required property for Designer support - do not modify
		/// the contents of this property with the code editor.
		/// </summary>
		private IContainer components = null;

		#endregion
	}
}
