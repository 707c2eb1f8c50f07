/*
 * A property page for a solar panel's width, height, depth, catalog model file, position type,
 * depth offset and peak power. The constructor routes editor events to the base page's change
 * handlers. UpdateDialogData copies values between the controls and BaseSolarPanelProperties in
 * either direction, guarded by updatingDialogData. OnFileChanged loads the chosen model file. It
 * can take its extents as dimensions and pulls panel type, peak power, position type and product
 * information from it, then signals a page change.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
	public class SolarPanelPropertiesPage : CyUserDialogPage
	{
		// ======= private members =======
		#region private members

		#region GUI support

		#region Designer generations

		private GroupBox grpDimensions;

		private Label lblDepth;

		private NumericEditor edtDepth;

		private NumericEditor edtHeight;

		private Label lblHeight;

		private NumericEditor edtWidth;

		private Label lblWidth;

		private GroupBox grpElement;

		private Label lblFile;

		private CatalogFileSelector catalogFileSelector;

		private GroupBox grpPosition;

		private ComboBox cboPositionType;

		private Label lblPositionType;

		private Label lblPeakPower;

		private NumericEditor numPeakPower;

		private Label lblDepthOffset;

		private NumericEditor edtDepthOffset;

		private Label lblCompanyValue;

		private Label lblCompany;

		private Label lblProductValue;

		private Label lblProduct;

		private Label lblProductLink;

		private Label lblCompanyLink;

		private CyLinkLabel lnkProductLink;

		private CyLinkLabel lnkCompanyLink;

		private PdfChunkButton btnPDF;

		#endregion
		
		#endregion
		
		#endregion
		
		// ======= construction =======

		public SolarPanelPropertiesPage()
		{
			// This call is required by the Windows Form Designer.
			InitializeComponent();

			initiallyFocusedControl = edtWidth;
			
			// Limits the selector to files of the solar panel module IO category.
			this.catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.SolarPanelModule];
			// Dimensions and peak power report as visual sub-parameter changes. Position type and
			// depth offset report as non-visual changes. Every numeric editor's ValueChanging goes
			// to the page-changing handler.
			this.edtWidth.ValueChanged += new System.EventHandler(this.OnVisualSubParamChanged);
			this.edtWidth.ValueChanging += new System.EventHandler(this.OnDialogPageChanging);
			this.edtHeight.ValueChanged += new System.EventHandler(this.OnVisualSubParamChanged);
			this.edtHeight.ValueChanging += new System.EventHandler(this.OnDialogPageChanging);
			this.edtDepth.ValueChanged += new System.EventHandler(this.OnVisualSubParamChanged);
			this.edtDepth.ValueChanging += new System.EventHandler(this.OnDialogPageChanging);
			this.catalogFileSelector.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnFileChanged);
			this.cboPositionType.SelectedIndexChanged += new System.EventHandler(this.OnNonVisualParamChanged);
			this.edtDepthOffset.ValueChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.edtDepthOffset.ValueChanging += new EventHandler(this.OnDialogPageChanging);
			this.numPeakPower.ValueChanged += new EventHandler(this.OnVisualSubParamChanged);
			this.numPeakPower.ValueChanging += new EventHandler(this.OnDialogPageChanging);
		}
		
		
		// ======= setup methods =======
		
		#region GUI
		
		/// <summary>
		/// Called by the designer library (don't modify!).
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarPanelPropertiesPage));
			this.grpDimensions = new GroupBox();
			this.lblDepth = new Label();
			this.edtDepth = new NumericEditor();
			this.edtHeight = new NumericEditor();
			this.edtWidth = new NumericEditor();
			this.lblHeight = new Label();
			this.lblWidth = new Label();
			this.grpElement = new GroupBox();
			this.lblPeakPower = new Label();
			this.numPeakPower = new NumericEditor();
			this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
			this.lblFile = new Label();
			this.btnPDF = new Torvolio.CyGUI.Controls.PdfChunkButton();
			this.lnkCompanyLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
			this.lnkProductLink = new Torvolio.CyGUI.Controls.CyLinkLabel();
			this.lblCompanyLink = new Label();
			this.lblProductLink = new Label();
			this.lblCompanyValue = new Label();
			this.lblCompany = new Label();
			this.lblProductValue = new Label();
			this.lblProduct = new Label();
			this.grpPosition = new GroupBox();
			this.lblDepthOffset = new Label();
			this.edtDepthOffset = new NumericEditor();
			this.lblPositionType = new Label();
			this.cboPositionType = new ComboBox();
			this.grpDimensions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtWidth)).BeginInit();
			this.grpElement.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).BeginInit();
			this.grpPosition.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtDepthOffset)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add(this.lblDepth);
			this.grpDimensions.Controls.Add(this.edtDepth);
			this.grpDimensions.Controls.Add(this.edtHeight);
			this.grpDimensions.Controls.Add(this.edtWidth);
			this.grpDimensions.Controls.Add(this.lblHeight);
			this.grpDimensions.Controls.Add(this.lblWidth);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name = "grpDimensions";
			this.grpDimensions.TabStop = false;
			// 
			// lblDepth
			// 
			resources.ApplyResources(this.lblDepth, "lblDepth");
			this.lblDepth.Name = "lblDepth";
			// 
			// edtDepth
			// 
			this.edtDepth.BackColor = System.Drawing.Color.Transparent;
			this.edtDepth.LabelWidth = 24;
			resources.ApplyResources(this.edtDepth, "edtDepth");
			this.edtDepth.Name = "edtDepth";
			this.edtDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Dimension;
			// 
			// edtHeight
			// 
			this.edtHeight.BackColor = System.Drawing.Color.Transparent;
			this.edtHeight.LabelWidth = 24;
			resources.ApplyResources(this.edtHeight, "edtHeight");
			this.edtHeight.Name = "edtHeight";
			this.edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Dimension;
			// 
			// edtWidth
			// 
			this.edtWidth.BackColor = System.Drawing.Color.Transparent;
			this.edtWidth.LabelWidth = 24;
			resources.ApplyResources(this.edtWidth, "edtWidth");
			this.edtWidth.Name = "edtWidth";
			this.edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Dimension;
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
			this.grpElement.Controls.Add(this.lblPeakPower);
			this.grpElement.Controls.Add(this.numPeakPower);
			this.grpElement.Controls.Add(this.catalogFileSelector);
			this.grpElement.Controls.Add(this.lblFile);
			this.grpElement.Controls.Add(this.btnPDF);
			this.grpElement.Controls.Add(this.lnkCompanyLink);
			this.grpElement.Controls.Add(this.lnkProductLink);
			this.grpElement.Controls.Add(this.lblCompanyLink);
			this.grpElement.Controls.Add(this.lblProductLink);
			this.grpElement.Controls.Add(this.lblCompanyValue);
			this.grpElement.Controls.Add(this.lblCompany);
			this.grpElement.Controls.Add(this.lblProductValue);
			this.grpElement.Controls.Add(this.lblProduct);
			resources.ApplyResources(this.grpElement, "grpElement");
			this.grpElement.Name = "grpElement";
			this.grpElement.TabStop = false;
			// 
			// lblPeakPower
			// 
			resources.ApplyResources(this.lblPeakPower, "lblPeakPower");
			this.lblPeakPower.Name = "lblPeakPower";
			// 
			// numPeakPower
			// 
			this.numPeakPower.BackColor = System.Drawing.Color.Transparent;
			this.numPeakPower.LabelWidth = 24;
			resources.ApplyResources(this.numPeakPower, "numPeakPower");
			this.numPeakPower.MaxValue = 10000D;
			this.numPeakPower.Name = "numPeakPower";
			this.numPeakPower.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Power;
			// 
			// catalogFileSelector
			// 
			this.catalogFileSelector.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.SolarPanelModule;
			resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
			this.catalogFileSelector.Name = "catalogFileSelector";
			this.catalogFileSelector.SplitButton = false;
			// 
			// lblFile
			// 
			resources.ApplyResources(this.lblFile, "lblFile");
			this.lblFile.Name = "lblFile";
			// 
			// btnPDF
			// 
			resources.ApplyResources(this.btnPDF, "btnPDF");
			this.btnPDF.Name = "btnPDF";
			// 
			// lnkCompanyLink
			// 
			resources.ApplyResources(this.lnkCompanyLink, "lnkCompanyLink");
			this.lnkCompanyLink.Name = "lnkCompanyLink";
			// 
			// lnkProductLink
			// 
			resources.ApplyResources(this.lnkProductLink, "lnkProductLink");
			this.lnkProductLink.Name = "lnkProductLink";
			// 
			// lblCompanyLink
			// 
			resources.ApplyResources(this.lblCompanyLink, "lblCompanyLink");
			this.lblCompanyLink.BackColor = System.Drawing.Color.Transparent;
			this.lblCompanyLink.Name = "lblCompanyLink";
			// 
			// lblProductLink
			// 
			resources.ApplyResources(this.lblProductLink, "lblProductLink");
			this.lblProductLink.BackColor = System.Drawing.Color.Transparent;
			this.lblProductLink.Name = "lblProductLink";
			// 
			// lblCompanyValue
			// 
			resources.ApplyResources(this.lblCompanyValue, "lblCompanyValue");
			this.lblCompanyValue.BackColor = System.Drawing.Color.Transparent;
			this.lblCompanyValue.Name = "lblCompanyValue";
			// 
			// lblCompany
			// 
			resources.ApplyResources(this.lblCompany, "lblCompany");
			this.lblCompany.BackColor = System.Drawing.Color.Transparent;
			this.lblCompany.Name = "lblCompany";
			// 
			// lblProductValue
			// 
			resources.ApplyResources(this.lblProductValue, "lblProductValue");
			this.lblProductValue.BackColor = System.Drawing.Color.Transparent;
			this.lblProductValue.Name = "lblProductValue";
			// 
			// lblProduct
			// 
			resources.ApplyResources(this.lblProduct, "lblProduct");
			this.lblProduct.BackColor = System.Drawing.Color.Transparent;
			this.lblProduct.Name = "lblProduct";
			// 
			// grpPosition
			// 
			this.grpPosition.Controls.Add(this.lblDepthOffset);
			this.grpPosition.Controls.Add(this.edtDepthOffset);
			this.grpPosition.Controls.Add(this.lblPositionType);
			this.grpPosition.Controls.Add(this.cboPositionType);
			resources.ApplyResources(this.grpPosition, "grpPosition");
			this.grpPosition.Name = "grpPosition";
			this.grpPosition.TabStop = false;
			// 
			// lblDepthOffset
			// 
			resources.ApplyResources(this.lblDepthOffset, "lblDepthOffset");
			this.lblDepthOffset.Name = "lblDepthOffset";
			// 
			// edtDepthOffset
			// 
			this.edtDepthOffset.BackColor = System.Drawing.Color.Transparent;
			this.edtDepthOffset.LabelWidth = 24;
			resources.ApplyResources(this.edtDepthOffset, "edtDepthOffset");
			this.edtDepthOffset.Name = "edtDepthOffset";
			this.edtDepthOffset.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Dimension;
			// 
			// lblPositionType
			// 
			resources.ApplyResources(this.lblPositionType, "lblPositionType");
			this.lblPositionType.Name = "lblPositionType";
			// 
			// cboPositionType
			// 
			this.cboPositionType.DropDownStyle = ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboPositionType, "cboPositionType");
			this.cboPositionType.Items.AddRange(new object[] {resources.GetString("cboPositionType.Items"), resources.GetString("cboPositionType.Items1")});
			this.cboPositionType.Name = "cboPositionType";
			// 
			// SolarPanelPropertiesPage
			// 
			this.Controls.Add(this.grpPosition);
			this.Controls.Add(this.grpElement);
			this.Controls.Add(this.grpDimensions);
			this.Name = "SolarPanelPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.grpDimensions.ResumeLayout(false);
			this.grpDimensions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtWidth)).EndInit();
			this.grpElement.ResumeLayout(false);
			this.grpElement.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numPeakPower)).EndInit();
			this.grpPosition.ResumeLayout(false);
			this.grpPosition.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtDepthOffset)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		
		// ======= io methods =======
		
		// dialog data update
		
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// The flag is set while this method writes controls or data, so a nested call during
			// that time returns at once.
			if (this.updatingDialogData)
				return UpdateDialogDataResult.CancelledOrNoData;
			
			BaseSolarPanelProperties properties = this.Data as BaseSolarPanelProperties;
			if (properties == null)
				return UpdateDialogDataResult.NoData;
			this.updatingDialogData = true;
			UpdateDialogDataResult result;
			int positionType = this.cboPositionType.SelectedIndex;
			// An unselected combo gives -1; it is forced to index 0 so the cast to the position
			// type enum below gets a valid value.
			if (positionType < 0)
			{
				this.cboPositionType.SelectedIndex = 0;
				positionType = 0;
			}

			// True copies controls into the properties and returns OK; false loads the properties
			// into the controls and returns Synchronized.
			if (updateDialogData)
			{
				properties.Width				= this.edtWidth.Value;
				properties.Height				= this.edtHeight.Value;
				properties.Depth				= this.edtDepth.Value;
				properties.ObjectFile			= this.catalogFileSelector.File;
				// The combo's item order is taken as the enum's value order, so item 0 maps to
				// enum value 0.
				properties.PositionType			= (BaseSolarPanelProperties.RoofPanelPositionType)positionType;
				properties.DepthOffset			= this.edtDepthOffset.Value;
				properties.PeakPower			= this.numPeakPower.Value;
				result = UpdateDialogDataResult.OK;
			}
			else
			{
				this.edtWidth.Value				= properties.Width;
				this.edtHeight.Value			= properties.Height;
				this.edtDepth.Value				= properties.Depth;
				this.catalogFileSelector.File	= properties.ObjectFile;
				this.cboPositionType.SelectedIndex = (int)properties.PositionType;
				this.edtDepthOffset.Value		= properties.DepthOffset;
				this.numPeakPower.Value			= properties.PeakPower;
				result = UpdateDialogDataResult.Synchronized;
			}

			// Runs after either direction: peak power is editable only for PV panels.
			this.lblPeakPower.Enabled = properties.PanelType == BaseRoofPanelProperties.RoofPanelType.PV;
			this.numPeakPower.Enabled = properties.PanelType == BaseRoofPanelProperties.RoofPanelType.PV;
			
			// The depth offset editor is disabled when the offset comes from outside the panel
			// properties (IsExternalOffset).
			this.lblDepthOffset.Enabled = !properties.IsExternalOffset;
			this.edtDepthOffset.Enabled = !properties.IsExternalOffset;
			if (properties.FileInfo != null)
			{
				this.lblProductValue.Text = properties.FileInfo.Product;
				this.lnkProductLink.SetValues(properties.FileInfo.ProductLink, properties.FileInfo.ProductLinkText);
				this.lblCompanyValue.Text = properties.FileInfo.Company;
				this.lnkCompanyLink.SetValues(properties.FileInfo.CompanyLink, properties.FileInfo.CompanyLinkText);
			}
			else
			{
				// Without file info the product and company fields are blanked, so values from an
				// earlier file are not left showing.
				this.lblProductValue.Text = "";
				this.lnkProductLink.SetValues("", "");
				this.lblCompanyValue.Text = "";
				this.lnkCompanyLink.SetValues("", "");
			}
			if (properties.PdfChunk != this.btnPDF.PdfChunk)
				this.btnPDF.PdfChunk = properties.PdfChunk;
			this.updatingDialogData = false;
			return result;
		}
		
		
		// ======= operations =======

		private void OnFileChanged(object sender, FileChangedEventArgs e)
		{
			// The scene node can be null; each use below checks for that.
			ISceneNode sceneNode = SceneManager.LoadSceneNode(e.FileName);
			if (e.UseObjectSize && sceneNode != null)
			{
				Vector3 boundingBox = sceneNode.GetWorldExtends();
				if (boundingBox != null)
				{
					// Extents are rounded to 4 decimals, e.g. 1.65432 becomes 1.6543, and only
					// applied when the event asks for the object size.
					this.edtWidth.Value		= Util.Round(boundingBox.x, 4);
					this.edtHeight.Value	= Util.Round(boundingBox.y, 4);
					this.edtDepth.Value		= Util.Round(boundingBox.z, 4);
				}
			}
			if (sceneNode != null)
			{
				// When the model carries a roof panel chunk, its panel type goes straight into
				// Data while peak power and position type go to the controls.
				BaseRoofPanelContour roofPanel = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(sceneNode);
				if (roofPanel != null)
				{
					BaseSolarPanelProperties properties = this.Data as BaseSolarPanelProperties;
					if (properties != null)
						properties.PanelType = roofPanel.PanelType;
					this.numPeakPower.Value = roofPanel.PeakPower;
					this.cboPositionType.SelectedIndex = (int)roofPanel.PositionType;
				}
				BaseSolarPanelProperties panelProperties = this.Data as BaseSolarPanelProperties;
				if (panelProperties != null)
					panelProperties.UpdateObjectFileInfoFromSceneNode(sceneNode);
			}
			// Raised on every file change, whether or not a model could be loaded.
			base.OnDialogPageChanged(this, null);
		}
	}
}
