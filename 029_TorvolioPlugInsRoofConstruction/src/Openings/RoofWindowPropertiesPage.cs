/*
 * Binds a roof window properties object to a Windows Forms page in both directions.
 * UpdateDialogData writes the control values into the properties when its flag is true and loads
 * them back into the controls otherwise. Either way it then enables or disables the dependent
 * controls. Parapet and clearance heights are shown relative to the Z of the parent's working
 * plane, which is re-read on every call. Reveal type and angle are stored per side, and the side
 * combo box chooses which slot the reveal controls show. Picking a catalog file can replace width
 * and height with the model's measured extents.
 */
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.RoofConstruction.Openings
{
	/// <summary>
	/// Property page: Tool Settings -> Roof Window
	/// </summary>
	public class RoofWindowPropertiesPage : CyUserDialogPage
	{
        private GroupBox grpDimensions;
        private Label lblHeight;
        private Label lblWidth;
        private GroupBox grpElement;
        private Label lblFile;
        private NumericEditor edtClearanceHeight;
        private NumericEditor edtParapetHeight;
        private NumericEditor edtHeight;
        private NumericEditor edtWidth;
        private UltraOptionSet optHeight;
        private CatalogFileSelector catalogFileSelector;
        private NumericEditor edtRevealAngle;
        private UltraOptionSet optRevealSide;
        private ComboBox cbRevealSide;
        private Label lblRevealSide;
        private GroupBox grpReveal;
        private UltraCheckEditor chkAlwaysHorizontal;
        private UltraCheckEditor chkAlwaysVertical;
        /// <summary>
        /// Z of the parent's working plane point, refreshed by each UpdateDialogData call. It
        /// converts between the absolute heights held in the properties and the plane-relative
        /// heights shown on the page.
        /// </summary>
        private double roofCreasePosZ;
        
		public RoofWindowPropertiesPage()
		{
			InitializeComponent();
			
			initiallyFocusedControl = edtWidth;
			
			// Limits the file selector to the file type category registered for built-in elements.
			catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.BuiltInElement];
			
			// Set event handlers
			edtWidth.ValueChanged += OnVisualSubParamChanged;
			edtHeight.ValueChanged += OnVisualSubParamChanged;
			
			optHeight.ValueChanged += OnNonVisualParamChanged;
			edtParapetHeight.ValueChanged += OnNonVisualParamChanged;
			edtClearanceHeight.ValueChanged += OnNonVisualParamChanged;
			
			catalogFileSelector.FileChanged += OnFileChanged;
			// A side change writes nothing; it reloads the reveal controls for the newly chosen
			// side.
			cbRevealSide.SelectedIndexChanged += CbRevealSideOnSelectedIndexChanged;
			optRevealSide.ValueChanged += OnNonVisualParamChanged;
			edtRevealAngle.ValueChanged += OnNonVisualParamChanged;
			chkAlwaysHorizontal.CheckedChanged += OnNonVisualParamChanged;
			chkAlwaysVertical.CheckedChanged += OnNonVisualParamChanged;
		}
		
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard. Setting control values below raises their change events, and those
			// would otherwise call back into this method in the middle of an update.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.ParamsEqual;
			}
			
			var props = Data as BaseRoofWindowProperties;
			if (props == null)
			{
                return UpdateDialogDataResult.Failed;
			}

            var parent = props.Parent as BaseObject;
            roofCreasePosZ = parent.Foil.WorkingPlane.PlanePoint.z;
			
			updatingDialogData = true;
			UpdateDialogDataResult result;
			
			// Calculate the current side
			int index = cbRevealSide.SelectedIndex;
			// With no side chosen yet (index -1), the first entry is selected. The change event
			// this raises returns early because the flag is already set.
			if (index < 0)
			{
				cbRevealSide.SelectedIndex = 0;
				index = 0;
			}
			// The combo index is cast straight to the side enum, so the entry order must match the
			// enum order. The same index is the slot used in RevealTypes and RevealAngles.
			var side = (BaseRoofWindowProperties.RevealSide)index;
			
			if (updateDialogData )
			{
				props.Width = edtWidth.Value;
				props.Height = edtHeight.Value;
				
				props.HeightPosition = (BaseRoofWindowProperties.HeightPositionType)optHeight.Value;
				// Heights are stored as absolute values. With the plane at z 3.0, a shown parapet
				// height of 0.9 is stored as 3.9, and loading subtracts the same 3.0.
				props.ParapetHeight = edtParapetHeight.Value + roofCreasePosZ;
				props.ClearanceHeight = edtClearanceHeight.Value + roofCreasePosZ;
				
				props.ObjectFile = catalogFileSelector.File;
				
				// Only the selected side's slot is written; the other sides keep their stored
				// values.
				props.RevealTypes[(int)side] = (int)optRevealSide.Value;
				props.RevealAngles[(int)side] = edtRevealAngle.Value;
                props.RevealTopHorizontal = chkAlwaysHorizontal.Checked;
                props.RevealBottomVertical = chkAlwaysVertical.Checked;
				
				result = UpdateDialogDataResult.ParamsAssigned;
			}
			else
			{
				edtWidth.Value = props.Width;
				edtHeight.Value = props.Height;
				
				optHeight.Value = (int)props.HeightPosition;
                edtParapetHeight.Value = props.ParapetHeight - roofCreasePosZ;
                edtClearanceHeight.Value = props.ClearanceHeight - roofCreasePosZ;
				
				catalogFileSelector.File = props.ObjectFile;

				optRevealSide.Value = props.RevealTypes[(int)side];
				edtRevealAngle.Value = props.RevealAngles[(int) side];
                chkAlwaysHorizontal.Checked = props.RevealTopHorizontal;
                chkAlwaysVertical.Checked = props.RevealBottomVertical;
				
				result = UpdateDialogDataResult.ParamsRetrieved;
			}
			// Runs in both directions, so control enablement follows the values just written or
			// just loaded.
			UpdateSubControlsState(props, side);

			updatingDialogData = false;
			return result;
		}
		
		#region Private Member Functions
		
		private void CbRevealSideOnSelectedIndexChanged(object sender, System.EventArgs args)
		{
		    UpdateDialogData(false);
		}
		
		private void OnFileChanged(object sender, FileChangedEventArgs args)
		{
			// When the selector asks for the object size, the model is loaded and its world
			// extents are rounded to four decimals. The x extent becomes width and z becomes
			// height, and setting the editors fires their change handlers.
			if (args.UseObjectSize)
			{
				var sceneNode = SceneManager.LoadSceneNode(args.FileName);
				if (sceneNode != null)
				{
					var extents = sceneNode.GetWorldExtends();
					if (extents != null)
					{
						edtWidth.Value = Util.Round(extents.x, 4);
						edtHeight.Value = Util.Round(extents.z, 4);
					}
				}
			}
			
			// Reports a page change even when no size was taken, so the new file choice itself is
			// signalled.
			OnDialogPageChanged(this, null);
		}
		
		private void UpdateSubControlsState(BaseRoofWindowProperties props, BaseRoofWindowProperties.RevealSide side)
		{
		    // Update the controls with the current values
			edtParapetHeight.Enabled = props.HeightPosition == BaseRoofWindowProperties.HeightPositionType.eParapet;
			edtClearanceHeight.Enabled = props.HeightPosition == BaseRoofWindowProperties.HeightPositionType.eClearance;
			// The angle is editable only for a free reveal type. The always-horizontal box applies
			// only to the top side, and always-vertical only to the bottom side.
			edtRevealAngle.Enabled = props.RevealTypes[(int)side] == (int)BaseRoofWindowProperties.RevealType.eRevealFree;
			chkAlwaysHorizontal.Enabled = side == BaseRoofWindowProperties.RevealSide.eTop;
		    chkAlwaysVertical.Enabled = side == BaseRoofWindowProperties.RevealSide.eBottom;
		}

		#endregion
		
		#region Windows Forms Designer generated code
		
		private void InitializeComponent()
		{
            Infragistics.Win.ValueListItem valueListItem6 = new Infragistics.Win.ValueListItem();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofWindowPropertiesPage));
            Infragistics.Win.ValueListItem valueListItem7 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem8 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem9 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem10 = new Infragistics.Win.ValueListItem();
            this.grpDimensions = new System.Windows.Forms.GroupBox();
            this.optHeight = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.edtClearanceHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtParapetHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.grpElement = new System.Windows.Forms.GroupBox();
            this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
            this.lblFile = new System.Windows.Forms.Label();
            this.grpReveal = new System.Windows.Forms.GroupBox();
            this.chkAlwaysHorizontal = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.chkAlwaysVertical = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.edtRevealAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optRevealSide = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.lblRevealSide = new System.Windows.Forms.Label();
            this.cbRevealSide = new System.Windows.Forms.ComboBox();
            this.grpDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.optHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtClearanceHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtParapetHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).BeginInit();
            this.grpElement.SuspendLayout();
            this.grpReveal.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtRevealAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.optRevealSide)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpDimensions
            // 
            this.grpDimensions.Controls.Add(this.optHeight);
            this.grpDimensions.Controls.Add(this.edtClearanceHeight);
            this.grpDimensions.Controls.Add(this.edtParapetHeight);
            this.grpDimensions.Controls.Add(this.edtHeight);
            this.grpDimensions.Controls.Add(this.edtWidth);
            this.grpDimensions.Controls.Add(this.lblHeight);
            this.grpDimensions.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.grpDimensions, "grpDimensions");
            this.grpDimensions.Name = "grpDimensions";
            // 
            // optHeight
            // 
            this.optHeight.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem6.DataValue = 0;
            resources.ApplyResources(valueListItem6, "valueListItem6");
            valueListItem7.DataValue = 1;
            resources.ApplyResources(valueListItem7, "valueListItem7");
            valueListItem8.DataValue = 2;
            resources.ApplyResources(valueListItem8, "valueListItem8");
            this.optHeight.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem6,
            valueListItem7,
            valueListItem8});
            this.optHeight.ItemSpacingVertical = 6;
            resources.ApplyResources(this.optHeight, "optHeight");
            this.optHeight.Name = "optHeight";
            this.optHeight.TextIndentation = 2;
            // 
            // edtClearanceHeight
            // 
            this.edtClearanceHeight.BackColor = System.Drawing.Color.Transparent;
            this.edtClearanceHeight.LabelWidth = 24;
            resources.ApplyResources(this.edtClearanceHeight, "edtClearanceHeight");
            this.edtClearanceHeight.Name = "edtClearanceHeight";
            this.edtClearanceHeight.Value = 1D;
            this.edtClearanceHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // edtParapetHeight
            // 
            this.edtParapetHeight.BackColor = System.Drawing.Color.Transparent;
            this.edtParapetHeight.LabelWidth = 24;
            resources.ApplyResources(this.edtParapetHeight, "edtParapetHeight");
            this.edtParapetHeight.Name = "edtParapetHeight";
            this.edtParapetHeight.Value = 1D;
            this.edtParapetHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // edtHeight
            // 
            this.edtHeight.BackColor = System.Drawing.Color.Transparent;
            this.edtHeight.LabelWidth = 24;
            resources.ApplyResources(this.edtHeight, "edtHeight");
            this.edtHeight.Name = "edtHeight";
            this.edtHeight.Value = 1D;
            this.edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // edtWidth
            // 
            this.edtWidth.BackColor = System.Drawing.Color.Transparent;
            this.edtWidth.LabelWidth = 24;
            resources.ApplyResources(this.edtWidth, "edtWidth");
            this.edtWidth.Name = "edtWidth";
            this.edtWidth.Value = 1D;
            this.edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // grpElement
            // 
            this.grpElement.Controls.Add(this.catalogFileSelector);
            this.grpElement.Controls.Add(this.lblFile);
            resources.ApplyResources(this.grpElement, "grpElement");
            this.grpElement.Name = "grpElement";
            // 
            // catalogFileSelector
            // 
            this.catalogFileSelector.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.Openings;
            resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
            this.catalogFileSelector.Name = "catalogFileSelector";
            this.catalogFileSelector.SplitButton = false;
            // 
            // lblFile
            // 
            resources.ApplyResources(this.lblFile, "lblFile");
            this.lblFile.Name = "lblFile";
            // 
            // grpReveal
            // 
            this.grpReveal.Controls.Add(this.chkAlwaysHorizontal);
            this.grpReveal.Controls.Add(this.chkAlwaysVertical);
            this.grpReveal.Controls.Add(this.edtRevealAngle);
            this.grpReveal.Controls.Add(this.optRevealSide);
            this.grpReveal.Controls.Add(this.lblRevealSide);
            this.grpReveal.Controls.Add(this.cbRevealSide);
            resources.ApplyResources(this.grpReveal, "grpReveal");
            this.grpReveal.Name = "grpReveal";
            // 
            // chkAlwaysHorizontal
            // 
            resources.ApplyResources(this.chkAlwaysHorizontal, "chkAlwaysHorizontal");
            this.chkAlwaysHorizontal.Name = "chkAlwaysHorizontal";
            // 
            // chkAlwaysVertical
            // 
            resources.ApplyResources(this.chkAlwaysVertical, "chkAlwaysVertical");
            this.chkAlwaysVertical.Name = "chkAlwaysVertical";
            // 
            // edtRevealAngle
            // 
            this.edtRevealAngle.BackColor = System.Drawing.Color.Transparent;
            this.edtRevealAngle.LabelWidth = 24;
            resources.ApplyResources(this.edtRevealAngle, "numAngle");
            this.edtRevealAngle.Name = "numAngle";
            this.edtRevealAngle.Value = 1D;
            this.edtRevealAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.AngleInDegree;
            // 
            // optRevealSide
            // 
            this.optRevealSide.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem9.DataValue = 0;
            resources.ApplyResources(valueListItem9, "valueListItem9");
            valueListItem10.DataValue = 1;
            resources.ApplyResources(valueListItem10, "valueListItem10");
            this.optRevealSide.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem9,
            valueListItem10});
            this.optRevealSide.ItemSpacingVertical = 2;
            resources.ApplyResources(this.optRevealSide, "optRevealSide");
            this.optRevealSide.Name = "optRevealSide";
            // 
            // lblRevealSide
            // 
            resources.ApplyResources(this.lblRevealSide, "lblRevealSide");
            this.lblRevealSide.Name = "lblRevealSide";
            // 
            // cbRevealSide
            // 
            this.cbRevealSide.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cbRevealSide, "cboRevealSide");
            this.cbRevealSide.Items.AddRange(new object[] {
            resources.GetString("cboRevealSide.Items"),
            resources.GetString("cboRevealSide.Items1"),
            resources.GetString("cboRevealSide.Items2"),
            resources.GetString("cboRevealSide.Items3")});
            this.cbRevealSide.Name = "cboRevealSide";
            // 
            // RoofWindowPropertiesPage
            // 
            this.Controls.Add(this.grpReveal);
            this.Controls.Add(this.grpElement);
            this.Controls.Add(this.grpDimensions);
            this.Name = "RoofWindowPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.grpDimensions.ResumeLayout(false);
            this.grpDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.optHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtClearanceHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtParapetHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).EndInit();
            this.grpElement.ResumeLayout(false);
            this.grpElement.PerformLayout();
            this.grpReveal.ResumeLayout(false);
            this.grpReveal.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtRevealAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.optRevealSide)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

		}
		
		#endregion
	}
}
