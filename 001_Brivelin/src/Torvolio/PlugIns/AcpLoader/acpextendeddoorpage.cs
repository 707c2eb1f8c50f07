/*
 * Windows Forms page that edits one AcpExtendedDoorData: the catalog file, door overlap and
 * rebate, frame type, width, depth, reveal depth, frame material and texture transform.
 * OnInitDialogPage binds the material and transform selectors before base initialisation.
 * UpdateDialogData moves values in either direction and is guarded against re-entry. After every
 * update, UpdateFrameControls relabels and enables the frame fields to match the chosen frame
 * type.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.AcpLoader
{
	// Custom dialog page for an AecDoor extended property.
	public class AcpExtendedDoorPage : CyUserDialogPage
	{
		#region Data
		private GroupBox grpDoor;
		private Label lblFile;
		private CatalogFileSelector fleCatalog;
		private Label lblDoorOverlap;
		private NumericEditor numDoorOverlap;
		private NumericEditor numDoorRebate;
		private GroupBox grpDivider;
		private TextureTransformSelector transformSelector;
		private AECMaterialSelector materialSelector;
		private Label lblMaterial;
		private Label lblFrameWidth;
		private UltraOptionSet optFrameType;
		private NumericEditor numRevealDepth;
		private NumericEditor numFrameDepth;
		private NumericEditor numFrameWidth;
		private Label lblRevealDepth;
		private Label lblFrameDepth;
		private Label lblDoorRebate;
		private Label lblFrameType;
		#endregion
		/// <summary>
		/// Holds a single material. OnInitDialogPage seeds it only while it is empty, so a repeated
		/// init adds no second entry. Write-back then copies entry 0 into the data's FrameMaterial.
		/// </summary>
		private readonly AECMaterialList materialList;

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			AcpExtendedDoorData data = Data as AcpExtendedDoorData;
			if (data != null) {
				if (materialList.Count == 0) {
					materialList.Add(data.FrameMaterial);
				}
				materialSelector.InitializeSelection(materialList, 0);
				transformSelector.TextureTransform = data.FrameTexTransform;
			}
			base.OnInitDialogPage (sender, e);
		}
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A call that arrives while an update is running returns DataUpdateCalled and touches
			// neither the data nor the controls.
			if (updatingDialogData) {
				return UpdateDialogDataResult.DataUpdateCalled;
			}
			AcpExtendedDoorData data = Data as AcpExtendedDoorData;
			if (data == null) {
				return UpdateDialogDataResult.InvalidData;
			}
			updatingDialogData = true;
			UpdateDialogDataResult returnValue;
			// True copies the controls into the data; false pushes the data into the controls.
			if (updateDialogData) {
				data.ObjectFile = fleCatalog.File;
				data.DoorOverlap = numDoorOverlap.Value;
				data.DoorRebate = numDoorRebate.Value;
				// The three option items carry values 0, 1 and 2, so the checked index maps
				// straight onto the enum. For example, index 2 becomes (DoorFrameType)2.
				data.FrameType = (DoorFrameType)optFrameType.CheckedIndex;
				data.FrameWidth = numFrameWidth.Value;
				data.FrameDepth = numFrameDepth.Value;
				data.RevealDepth = numRevealDepth.Value;
				// Values are copied into the existing FrameMaterial object, and the list entry is
				// cast to AECMaterial.
				data.FrameMaterial.CopyValuesFrom(materialList[0] as AECMaterial);
				returnValue = UpdateDialogDataResult.DataUpdated;
			} else {
				fleCatalog.File = data.ObjectFile;
				numDoorOverlap.Value = data.DoorOverlap;
				numDoorRebate.Value = data.DoorRebate;
				optFrameType.CheckedIndex = (int)data.FrameType;
				numFrameWidth.Value = data.FrameWidth;
				numFrameDepth.Value = data.FrameDepth;
				numRevealDepth.Value = data.RevealDepth;
				returnValue = UpdateDialogDataResult.ControlsUpdated;
			}
			// Runs after either direction so labels and enabled states follow the current frame
			// type.
			UpdateFrameControls();
			updatingDialogData = false;
			return returnValue;
		}
		private void UpdateFrameControls()
		{
			if (optFrameType.CheckedIndex == (int)DoorFrameType.Enclosing) {
				lblFrameWidth.Text = ResourceHelper.GetString("strEnclosingFrameWidth");
				lblFrameDepth.Text = ResourceHelper.GetString("strEnclosingFrameDepth");
			} else {
				lblFrameWidth.Text = ResourceHelper.GetString("strBlockFrameWidth");
				lblFrameDepth.Text = ResourceHelper.GetString("strBlockFrameDepth");
			}
			// Index 0 disables width and depth, and any higher index enables them; reveal depth is
			// enabled only for Enclosing. For example, index 0 disables all three fields.
			lblFrameWidth.Enabled = (optFrameType.CheckedIndex > 0);
			numFrameWidth.Enabled = (optFrameType.CheckedIndex > 0);
			lblFrameDepth.Enabled = (optFrameType.CheckedIndex > 0);
			numFrameDepth.Enabled = (optFrameType.CheckedIndex > 0);
			lblRevealDepth.Enabled = (optFrameType.CheckedIndex == (int)DoorFrameType.Enclosing);
			numRevealDepth.Enabled = (optFrameType.CheckedIndex == (int)DoorFrameType.Enclosing);
		}
		/// <summary>
		/// Builds the layout from resources between BeginInit/SuspendLayout and
		/// EndInit/ResumeLayout. Width, depth and reveal editors are limited to 0.001 to 1, rebate
		/// to -1 to 1, and overlap to a maximum of 1.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(AcpExtendedDoorPage));
			ValueListItem valueListItem1 = new ValueListItem();
			ValueListItem valueListItem2 = new ValueListItem();
			ValueListItem valueListItem3 = new ValueListItem();
			this.grpDoor = new GroupBox();
			this.lblFrameType = new Label();
			this.transformSelector = new TextureTransformSelector();
			this.materialSelector = new AECMaterialSelector();
			this.lblMaterial = new Label();
			this.lblFrameWidth = new Label();
			this.optFrameType = new UltraOptionSet();
			this.numRevealDepth = new NumericEditor();
			this.numFrameDepth = new NumericEditor();
			this.numFrameWidth = new NumericEditor();
			this.lblRevealDepth = new Label();
			this.lblFrameDepth = new Label();
			this.grpDivider = new GroupBox();
			this.lblDoorRebate = new Label();
			this.numDoorRebate = new NumericEditor();
			this.lblDoorOverlap = new Label();
			this.numDoorOverlap = new NumericEditor();
			this.fleCatalog = new CatalogFileSelector();
			this.lblFile = new Label();
			this.grpDoor.SuspendLayout();
			((ISupportInitialize)(this.materialSelector)).BeginInit();
			((ISupportInitialize)(this.optFrameType)).BeginInit();
			((ISupportInitialize)(this.numRevealDepth)).BeginInit();
			((ISupportInitialize)(this.numFrameDepth)).BeginInit();
			((ISupportInitialize)(this.numFrameWidth)).BeginInit();
			((ISupportInitialize)(this.numDoorRebate)).BeginInit();
			((ISupportInitialize)(this.numDoorOverlap)).BeginInit();
			((ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpDoor
			// 
			this.grpDoor.Controls.Add(this.lblFrameType);
			this.grpDoor.Controls.Add(this.transformSelector);
			this.grpDoor.Controls.Add(this.materialSelector);
			this.grpDoor.Controls.Add(this.lblMaterial);
			this.grpDoor.Controls.Add(this.lblFrameWidth);
			this.grpDoor.Controls.Add(this.optFrameType);
			this.grpDoor.Controls.Add(this.numRevealDepth);
			this.grpDoor.Controls.Add(this.numFrameDepth);
			this.grpDoor.Controls.Add(this.numFrameWidth);
			this.grpDoor.Controls.Add(this.lblRevealDepth);
			this.grpDoor.Controls.Add(this.lblFrameDepth);
			this.grpDoor.Controls.Add(this.grpDivider);
			this.grpDoor.Controls.Add(this.lblDoorRebate);
			this.grpDoor.Controls.Add(this.numDoorRebate);
			this.grpDoor.Controls.Add(this.lblDoorOverlap);
			this.grpDoor.Controls.Add(this.numDoorOverlap);
			this.grpDoor.Controls.Add(this.fleCatalog);
			this.grpDoor.Controls.Add(this.lblFile);
			resources.ApplyResources(this.grpDoor, "grpDoor");
			this.grpDoor.Name = "grpDoor";
			this.grpDoor.TabStop = false;
			// 
			// lblFrameType
			// 
			resources.ApplyResources(this.lblFrameType, "lblFrameType");
			this.lblFrameType.Name = "lblFrameType";
			// 
			// transformSelector
			// 
			resources.ApplyResources(this.transformSelector, "transformSelector");
			this.transformSelector.Name = "transformSelector";
			this.transformSelector.TextureTransform = null;
			// 
			// materialSelector
			// 
			resources.ApplyResources(this.materialSelector, "materialSelector");
			this.materialSelector.Name = "materialSelector";
			// 
			// lblMaterial
			// 
			resources.ApplyResources(this.lblMaterial, "lblMaterial");
			this.lblMaterial.Name = "lblMaterial";
			// 
			// lblFrameWidth
			// 
			resources.ApplyResources(this.lblFrameWidth, "lblFrameWidth");
			this.lblFrameWidth.Name = "lblFrameWidth";
			// 
			// optFrameType
			// 
			this.optFrameType.BackColor = System.Drawing.Color.Transparent;
			this.optFrameType.BackColorInternal = System.Drawing.Color.Transparent;
			this.optFrameType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem1.DataValue = 0;
			resources.ApplyResources(valueListItem1, "valueListItem1");
			valueListItem2.DataValue = 1;
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem3.DataValue = 2;
			resources.ApplyResources(valueListItem3, "valueListItem3");
			this.optFrameType.Items.AddRange(new ValueListItem[] { valueListItem1, valueListItem2, valueListItem3 });
			this.optFrameType.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optFrameType, "optFrameType");
			this.optFrameType.Name = "optFrameType";
			this.optFrameType.TextIndentation = 2;
			// 
			// numRevealDepth
			// 
			this.numRevealDepth.BackColor = System.Drawing.Color.Transparent;
			this.numRevealDepth.LabelWidth = 24;
			resources.ApplyResources(this.numRevealDepth, "numRevealDepth");
			this.numRevealDepth.MaxValue = 1;
			this.numRevealDepth.MinValue = 0.001;
			this.numRevealDepth.Name = "numRevealDepth";
			this.numRevealDepth.Value = 1;
			this.numRevealDepth.ValueType = NumericValueType.Measure;
			// 
			// numFrameDepth
			// 
			this.numFrameDepth.BackColor = System.Drawing.Color.Transparent;
			this.numFrameDepth.LabelWidth = 24;
			resources.ApplyResources(this.numFrameDepth, "numFrameDepth");
			this.numFrameDepth.MaxValue = 1;
			this.numFrameDepth.MinValue = 0.001;
			this.numFrameDepth.Name = "numFrameDepth";
			this.numFrameDepth.Value = 1;
			this.numFrameDepth.ValueType = NumericValueType.Measure;
			// 
			// numFrameWidth
			// 
			this.numFrameWidth.BackColor = System.Drawing.Color.Transparent;
			this.numFrameWidth.LabelWidth = 24;
			resources.ApplyResources(this.numFrameWidth, "numFrameWidth");
			this.numFrameWidth.MaxValue = 1;
			this.numFrameWidth.MinValue = 0.001;
			this.numFrameWidth.Name = "numFrameWidth";
			this.numFrameWidth.Value = 1;
			this.numFrameWidth.ValueType = NumericValueType.Measure;
			// 
			// lblRevealDepth
			// 
			resources.ApplyResources(this.lblRevealDepth, "lblRevealDepth");
			this.lblRevealDepth.Name = "lblRevealDepth";
			// 
			// lblFrameDepth
			// 
			resources.ApplyResources(this.lblFrameDepth, "lblFrameDepth");
			this.lblFrameDepth.Name = "lblFrameDepth";
			// 
			// grpDivider
			// 
			resources.ApplyResources(this.grpDivider, "grpDivider");
			this.grpDivider.Name = "grpDivider";
			this.grpDivider.TabStop = false;
			// 
			// lblDoorRebate
			// 
			resources.ApplyResources(this.lblDoorRebate, "lblDoorRebate");
			this.lblDoorRebate.Name = "lblDoorRebate";
			// 
			// numDoorRebate
			// 
			this.numDoorRebate.BackColor = System.Drawing.Color.Transparent;
			this.numDoorRebate.LabelWidth = 24;
			resources.ApplyResources(this.numDoorRebate, "numDoorRebate");
			this.numDoorRebate.MaxValue = 1;
			this.numDoorRebate.MinValue = -1;
			this.numDoorRebate.Name = "numDoorRebate";
			this.numDoorRebate.Value = 1;
			this.numDoorRebate.ValueType = NumericValueType.Measure;
			// 
			// lblDoorOverlap
			// 
			resources.ApplyResources(this.lblDoorOverlap, "lblDoorOverlap");
			this.lblDoorOverlap.Name = "lblDoorOverlap";
			// 
			// numDoorOverlap
			// 
			this.numDoorOverlap.BackColor = System.Drawing.Color.Transparent;
			this.numDoorOverlap.LabelWidth = 24;
			resources.ApplyResources(this.numDoorOverlap, "numDoorOverlap");
			this.numDoorOverlap.MaxValue = 1;
			this.numDoorOverlap.Name = "numDoorOverlap";
			this.numDoorOverlap.Value = 1;
			this.numDoorOverlap.ValueType = NumericValueType.Measure;
			// 
			// fleCatalog
			// 
			this.fleCatalog.Category = CatalogCategoryType.Doors;
			resources.ApplyResources(this.fleCatalog, "catalogFileSelector");
			this.fleCatalog.Name = "catalogFileSelector";
			this.fleCatalog.SplitButton = false;
			// 
			// lblFile
			// 
			resources.ApplyResources(this.lblFile, "lblFile");
			this.lblFile.Name = "lblFile";
			// 
			// AcpExtendedDoorPage
			// 
			this.Controls.Add(this.grpDoor);
			this.Name = "AcpExtendedDoorPage";
			resources.ApplyResources(this, "$this");
			this.grpDoor.ResumeLayout(false);
			this.grpDoor.PerformLayout();
			((ISupportInitialize)(this.materialSelector)).EndInit();
			((ISupportInitialize)(this.optFrameType)).EndInit();
			((ISupportInitialize)(this.numRevealDepth)).EndInit();
			((ISupportInitialize)(this.numFrameDepth)).EndInit();
			((ISupportInitialize)(this.numFrameWidth)).EndInit();
			((ISupportInitialize)(this.numDoorRebate)).EndInit();
			((ISupportInitialize)(this.numDoorOverlap)).EndInit();
			((ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
