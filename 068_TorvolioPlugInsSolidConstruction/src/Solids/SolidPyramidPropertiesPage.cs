/*
 * Edits a pyramid CSG node through a dialog page: its name, a main and a bottom material, a
 * transformation, and its width, depth and height. On initialization the page takes a
 * SolidProperties object from Data and fills both material combos from it. After that,
 * UpdateDialogData copies values from the page to the node or from the node to the page, depending
 * on its flag. UpdateDialogData and UpdateMaterialCombos both raise the updatingDialogData flag,
 * so an UpdateDialogData call made while either one runs returns Unchanged.
 */
namespace Torvolio.PlugIns.SolidConstruction.Solids {
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Resources;
	using System.Windows.Forms;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;
	using Torvolio.PrilaZo;
	using Torvolio.CaltaRa.Elements.SolidConstruction;
	using Torvolio.CySolid;
	using Torvolio.CySolid.Csg;

	/// <summary>
	/// UI page for an AEC 'pyramid' solid.
	/// </summary>
	public partial class SolidPyramidPropertiesPage : CsgNodeDialogPage {
		/// <summary>
		/// When the page writes to the node, this text becomes both the node name and the PageNode
		/// label.
		/// </summary>
		private TextBox txtName;
		private Label lblName;
		private NumericEditor numWidth;
		private Label lblWidth;
		private NumericEditor numDepth;
		private Label lblDepth;
		private NumericEditor numHeight;
		private Label lblHeight;
		private GroupBox grpParameters;
		private TransformSelector transformSelector;
		private MaterialComboBox cboMaterial;
		private Label lblMaterial;
		private Label lblTransformation;
		private Label lblBounds;
		private BoundsSelector boundsSelector;
		private Label lblMaterialBottom;
		/// <summary>
		/// Holds the node's BottomMatIndex; cboMaterial holds its MaterialIndex.
		/// </summary>
		private MaterialComboBox cboMaterialBottom;
		private GroupBox grpCommon;

		/// <summary>
		/// Initializes a new instance of <see cref="SolidPyramidPropertiesPage"/>.
		/// </summary>
		public SolidPyramidPropertiesPage() : this(false) {
		}
		/// <summary>
		/// With preInitialize set, no controls are built here: only the page size and title are
		/// read from resources into preInitSize and preInitText, and the controls are built later
		/// by PostInitialize.
		/// </summary>
		public SolidPyramidPropertiesPage(bool preInitialize) {
			if (preInitialize) {
				preInitialized = true;
				ResourceManager rm = new ResourceManager(typeof(SolidPyramidPropertiesPage));
				preInitSize = (Size)rm.GetObject("$this.Size");
				preInitText = rm.GetString("$this.Text");
			}
			else {
				InitializeComponent();
			}
		}

		/// <summary>
		/// Initializes all widgets of this dialog page.
		/// </summary>
		public override void PostInitialize() {
			base.PostInitialize();
			InitializeComponent();
		}

		/// <summary>
		/// Initializes dialog page content with pointed properties.
		/// </summary>
		/// <param name="sender">The sender object.</param>
		/// <param name="e">An event data object.</param>
		protected override void OnInitDialogPage(Object sender, CyInitDialogEventArgs e) {
			// Data must be a SolidProperties; anything else, null included, throws. The combos are
			// filled before the base handler runs.
			solidProps = Data as SolidProperties;
			if (solidProps == null) {
				throw new BaseInvalidOperationException("This page is intended for 'SolidConstructionProperties' only!");
			}
			UpdateMaterialCombos();
			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Up- or downloads dialog page data.
		/// </summary>
		/// <param name="updateDialogData">Indicating the direction of updating.</param>
		/// <returns>Value informing whether data actually had been updated.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(Boolean updateDialogData) {
			if (updatingDialogData) {
				return UpdateDialogDataResult.Unchanged;			// Prevent deep recursions.
			}
			// If OnInitDialogPage has not set solidProps, or the node is not a CsgNodePyramid,
			// this returns Inaccessible without touching any control.
			CsgNodePyramid node = treeNode as CsgNodePyramid;
			if (solidProps == null || node == null) {
				return UpdateDialogDataResult.Inaccessible;
			}
			updatingDialogData = true;
			try {
				if (updateDialogData) {			// Update node from dialog.
					node.Name = txtName.Text;
					PageNode.Text = txtName.Text;   // Update tree
					node.MaterialIndex = cboMaterial.SelectedIndex;
					node.BottomMatIndex = cboMaterialBottom.SelectedIndex;
					// The selector's values are copied into the node's existing matrix, while the
					// page-side branch below hands node.Transformation itself to the selector.
					node.Transformation.CopyValuesFrom(transformSelector.TransformationMatrix);
					// InitializeComponent sets MinValue 0.001 on numWidth, numDepth and numHeight,
					// which is the page's lower limit for these sizes.
					node.Width = numWidth.Value;
					node.Depth = numDepth.Value;
					node.Height = numHeight.Value;
					return UpdateDialogDataResult.ChangedModel;
				}
				else {							// Update dialog from node.
					txtName.Text = node.Name;
					cboMaterial.SelectedIndex = node.MaterialIndex;
					cboMaterialBottom.SelectedIndex = node.BottomMatIndex;
					transformSelector.TransformationMatrix = node.Transformation;
					numWidth.Value = node.Width;
					numDepth.Value = node.Depth;
					numHeight.Value = node.Height;
					return UpdateDialogDataResult.ChangedPage;
				}
			}
			finally {
				// Runs on both returns and when any setter throws, so the flag is lowered in every
				// case.
				updatingDialogData = false;
			}
		}

		/// <summary>
		/// Gets or sets the tree node which belongs to this page.
		/// </summary>
		public override CsgTreeNode TreeNode {
			get { return treeNode; }
			set {
				base.TreeNode = value;
				// The check runs after the base setter, so it tests the value already stored in
				// treeNode; null also fails the is test and throws.
				if (!(treeNode is CsgNodePyramid)) {
					throw new BaseInvalidOperationException("This page needs a node of type 'CsgNodePyramid'!");
				}
			}
		}

		/// <summary>
		/// Gets the boundary selector control.
		/// </summary>
		protected override BoundsSelector BoundsSelector {
			get { return boundsSelector; }
		}

		/// <summary>
		/// Gets the transformation selector control.
		/// </summary>
		protected override TransformSelector TransformSelector {
			get { return transformSelector; }
		}

		/// <summary>
		/// Updates material combos with available materials from database.
		/// </summary>
		public override void UpdateMaterialCombos() {
			// Before OnInitDialogPage there is no material source, so the combos are left as they
			// are.
			if (solidProps == null) {
				return;
			}
			updatingDialogData = true;
			try {
				CsgNodePyramid node = treeNode as CsgNodePyramid;
				solidProps.PopulateMaterialComboBox(cboMaterial);
				// A node with MaterialIndex 3 gets the fourth entry selected; with no pyramid
				// node, entry 0 is chosen.
				if (node != null) {
					cboMaterial.SelectedIndex = node.MaterialIndex;
				} else {
					cboMaterial.SelectedIndex = 0;
				}
				solidProps.PopulateMaterialComboBox(cboMaterialBottom);
				if (node != null) {
					cboMaterialBottom.SelectedIndex = node.BottomMatIndex;
				} else {
					cboMaterialBottom.SelectedIndex = 0;
				}
			}
			finally {
				updatingDialogData = false;
			}
		}

		/// <summary>
		/// Initializes the dialog box, locates all visible controls onto it.
		/// </summary>
		void InitializeComponent() {
			ComponentResourceManager resources = new ComponentResourceManager(typeof(SolidPyramidPropertiesPage));
			this.txtName = new TextBox();
			this.lblName = new Label();
			this.numWidth = new NumericEditor();
			this.lblWidth = new Label();
			this.numDepth = new NumericEditor();
			this.lblDepth = new Label();
			this.numHeight = new NumericEditor();
			this.lblHeight = new Label();
			this.grpParameters = new GroupBox();
			this.grpCommon = new GroupBox();
			this.lblBounds = new Label();
			this.boundsSelector = new BoundsSelector();
			this.lblMaterialBottom = new Label();
			this.cboMaterialBottom = new MaterialComboBox();
			this.transformSelector = new TransformSelector();
			this.cboMaterial = new MaterialComboBox();
			this.lblMaterial = new Label();
			this.lblTransformation = new Label();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			this.grpParameters.SuspendLayout();
			this.grpCommon.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// numWidth
			// 
			this.numWidth.BackColor = Color.Transparent;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.MinValue = 0.001D;
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = NumericValueType.Distance;
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// numDepth
			// 
			this.numDepth.BackColor = Color.Transparent;
			resources.ApplyResources(this.numDepth, "numDepth");
			this.numDepth.MinValue = 0.001D;
			this.numDepth.Name = "numDepth";
			this.numDepth.ValueType = NumericValueType.Distance;
			// 
			// lblDepth
			// 
			resources.ApplyResources(this.lblDepth, "lblDepth");
			this.lblDepth.Name = "lblDepth";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MinValue = 0.001D;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = NumericValueType.Distance;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// grpParameters
			// 
			this.grpParameters.Controls.Add(this.lblHeight);
			this.grpParameters.Controls.Add(this.numHeight);
			this.grpParameters.Controls.Add(this.lblDepth);
			this.grpParameters.Controls.Add(this.numDepth);
			this.grpParameters.Controls.Add(this.lblWidth);
			this.grpParameters.Controls.Add(this.numWidth);
			resources.ApplyResources(this.grpParameters, "grpParameters");
			this.grpParameters.Name = "grpParameters";
			this.grpParameters.TabStop = false;
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.lblBounds);
			this.grpCommon.Controls.Add(this.boundsSelector);
			this.grpCommon.Controls.Add(this.lblMaterialBottom);
			this.grpCommon.Controls.Add(this.cboMaterialBottom);
			this.grpCommon.Controls.Add(this.transformSelector);
			this.grpCommon.Controls.Add(this.cboMaterial);
			this.grpCommon.Controls.Add(this.lblMaterial);
			this.grpCommon.Controls.Add(this.lblTransformation);
			this.grpCommon.Controls.Add(this.txtName);
			this.grpCommon.Controls.Add(this.lblName);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// lblBounds
			// 
			resources.ApplyResources(this.lblBounds, "lblBounds");
			this.lblBounds.Name = "lblBounds";
			// 
			// boundsSelector
			// 
			resources.ApplyResources(this.boundsSelector, "boundsSelector");
			this.boundsSelector.Name = "boundsSelector";
			this.boundsSelector.SplitButton = false;
			this.boundsSelector.UseVisualStyleBackColor = true;
			// 
			// lblMaterialBottom
			// 
			resources.ApplyResources(this.lblMaterialBottom, "lblMaterialBottom");
			this.lblMaterialBottom.Name = "lblMaterialBottom";
			// 
			// cboMaterialBottom
			// 
			this.cboMaterialBottom.DrawMode = DrawMode.OwnerDrawVariable;
			this.cboMaterialBottom.DropDownHeight = 274;
			this.cboMaterialBottom.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboMaterialBottom.DropDownWidth = 180;
			resources.ApplyResources(this.cboMaterialBottom, "cboMaterialBottom");
			this.cboMaterialBottom.Name = "cboMaterialBottom";
			// 
			// transformSelector
			// 
			resources.ApplyResources(this.transformSelector, "transformSelector");
			this.transformSelector.Name = "transformSelector";
			this.transformSelector.SplitButton = false;
			this.transformSelector.UseVisualStyleBackColor = true;
			// 
			// cboMaterial
			// 
			this.cboMaterial.DrawMode = DrawMode.OwnerDrawVariable;
			this.cboMaterial.DropDownHeight = 274;
			this.cboMaterial.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboMaterial.DropDownWidth = 180;
			resources.ApplyResources(this.cboMaterial, "cboMaterial");
			this.cboMaterial.Name = "cboMaterial";
			// 
			// lblMaterial
			// 
			resources.ApplyResources(this.lblMaterial, "lblMaterial");
			this.lblMaterial.Name = "lblMaterial";
			// 
			// lblTransformation
			// 
			resources.ApplyResources(this.lblTransformation, "lblTransformation");
			this.lblTransformation.Name = "lblTransformation";
			// 
			// SolidPyramidPropertiesPage
			// 
			this.Controls.Add(this.grpParameters);
			this.Controls.Add(this.grpCommon);
			this.Name = "SolidPyramidPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			this.grpParameters.ResumeLayout(false);
			this.grpParameters.PerformLayout();
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
