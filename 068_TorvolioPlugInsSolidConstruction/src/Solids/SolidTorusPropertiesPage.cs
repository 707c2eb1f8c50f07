/*
 * Edits a torus CSG node through a dialog page: its name, one material, a transformation, the
 * torus and tube radii, and the segment counts around the torus and around the tube. On
 * initialization, the SolidProperties taken from Data fills the material combo. After that,
 * UpdateDialogData copies values from the page to the node or from the node to the page, depending
 * on its flag. UpdateMaterialCombos and UpdateDialogData share the updatingDialogData flag, so an
 * UpdateDialogData call made while either one runs returns Unchanged.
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
	/// UI page for an AEC 'torus' solid.
	/// </summary>
	public partial class SolidTorusPropertiesPage : CsgNodeDialogPage {
		private TextBox txtName;
		private Label lblName;
		private NumericEditor numTorusRadius;
		private Label lblTorusRadius;
		/// <summary>
		/// Holds TorusSegments; InitializeComponent gives it a minimum and a starting value of 4.
		/// </summary>
		private NumericEditor numTorusSegments;
		private Label lblTorusSegments;
		private GroupBox grpParameters;
		private TransformSelector transformSelector;
		private MaterialComboBox cboMaterial;
		private Label lblMaterial;
		private Label lblTransformation;
		private Label lblTubeRadius;
		private NumericEditor numTubeRadius;
		private Label lblSegments;
		/// <summary>
		/// Holds TubeSegments rather than a general count; it shows no decimals and, like
		/// numTorusSegments, has a minimum and a starting value of 4.
		/// </summary>
		private NumericEditor numSegments;
		private Label lblBounds;
		private BoundsSelector boundsSelector;
		private GroupBox grpCommon;

		/// <summary>
		/// Initializes a new instance of <see cref="SolidTorusPropertiesPage"/>.
		/// </summary>
		public SolidTorusPropertiesPage() : this(false) {
		}
		/// <summary>
		/// With preInitialize set, only the page size and title come from resources, and
		/// PostInitialize builds the controls later.
		/// </summary>
		public SolidTorusPropertiesPage(bool preInitialize) {
			if (preInitialize) {
				preInitialized = true;
				ResourceManager rm = new ResourceManager(typeof(SolidTorusPropertiesPage));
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
			// Data must be a SolidProperties; anything else, null included, throws. The combo is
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
			// If solidProps is not set yet, or the node is not a CsgNodeTorus, this returns
			// Inaccessible without touching any control.
			CsgNodeTorus node = treeNode as CsgNodeTorus;
			if (solidProps == null || node == null) {
				return UpdateDialogDataResult.Inaccessible;
			}
			updatingDialogData = true;
			try {
				if (updateDialogData) {			// Update node from dialog.
					node.Name = txtName.Text;
					PageNode.Text = txtName.Text;   // Update tree
					node.MaterialIndex = cboMaterial.SelectedIndex;
					// The selector's values are copied into the node's existing matrix; the
					// page-side branch instead hands node.Transformation to the selector.
					node.Transformation.CopyValuesFrom(transformSelector.TransformationMatrix);
					// Both radius editors have MinValue 0.001 set in InitializeComponent.
					node.TubeRadius = numTubeRadius.Value;
					node.TorusRadius = numTorusRadius.Value;
					// The int cast drops any fraction, so an editor value of 6.7 stores 6
					// segments.
					node.TorusSegments = (int)numTorusSegments.Value;
					node.TubeSegments = (int)numSegments.Value;
					return UpdateDialogDataResult.ChangedModel;
				}
				else {							// Update dialog from node.
					txtName.Text = node.Name;
					cboMaterial.SelectedIndex = node.MaterialIndex;
					transformSelector.TransformationMatrix = node.Transformation;
					numTorusRadius.Value = node.TorusRadius;
					numTubeRadius.Value = node.TubeRadius;
					numTorusSegments.Value = node.TorusSegments;
					numSegments.Value = node.TubeSegments;
					return UpdateDialogDataResult.ChangedPage;
				}
			}
			finally {
				// Runs on both returns and when a setter throws, so the flag is lowered in every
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
				// The check runs after the base setter has stored the value, and null fails it
				// too.
				if (!(treeNode is CsgNodeTorus)) {
					throw new BaseInvalidOperationException("This page needs a node of type 'CsgNodeTorus'!");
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
			// Before OnInitDialogPage there is no material source, so the combo is left as it is.
			if (solidProps == null) {
				return;
			}
			updatingDialogData = true;
			try {
				solidProps.PopulateMaterialComboBox(cboMaterial);
				// A torus node's MaterialIndex picks the entry; e.g. index 2 selects the third
				// material. Without such a node, entry 0 is chosen.
				if (treeNode is CsgNodeTorus node) {
					cboMaterial.SelectedIndex = node.MaterialIndex;
				} else {
					cboMaterial.SelectedIndex = 0;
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
			ComponentResourceManager resources = new ComponentResourceManager(typeof(SolidTorusPropertiesPage));
			this.txtName = new TextBox();
			this.lblName = new Label();
			this.numTorusRadius = new NumericEditor();
			this.lblTorusRadius = new Label();
			this.numTorusSegments = new NumericEditor();
			this.lblTorusSegments = new Label();
			this.grpParameters = new GroupBox();
			this.lblSegments = new Label();
			this.numSegments = new NumericEditor();
			this.lblTubeRadius = new Label();
			this.numTubeRadius = new NumericEditor();
			this.grpCommon = new GroupBox();
			this.lblBounds = new Label();
			this.boundsSelector = new BoundsSelector();
			this.transformSelector = new TransformSelector();
			this.cboMaterial = new MaterialComboBox();
			this.lblMaterial = new Label();
			this.lblTransformation = new Label();
			((System.ComponentModel.ISupportInitialize)(this.numTorusRadius)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numTorusSegments)).BeginInit();
			this.grpParameters.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numTubeRadius)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numSegments)).BeginInit();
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
			// numTorusRadius
			// 
			this.numTorusRadius.BackColor = Color.Transparent;
			resources.ApplyResources(this.numTorusRadius, "numTorusRadius");
			this.numTorusRadius.MinValue = 0.001D;
			this.numTorusRadius.Name = "numTorusRadius";
			this.numTorusRadius.ValueType = NumericValueType.Distance;
			// 
			// lblTorusRadius
			// 
			resources.ApplyResources(this.lblTorusRadius, "lblTorusRadius");
			this.lblTorusRadius.Name = "lblTorusRadius";
			// 
			// numTorusSegments
			// 
			this.numTorusSegments.BackColor = Color.Transparent;
			resources.ApplyResources(this.numTorusSegments, "numTorusSegments");
			this.numTorusSegments.MinValue = 4D;
			this.numTorusSegments.Name = "numTorusSegments";
			this.numTorusSegments.Value = 4D;
			// 
			// lblTorusSegments
			// 
			resources.ApplyResources(this.lblTorusSegments, "lblTorusSegments");
			this.lblTorusSegments.Name = "lblTorusSegments";
			// 
			// grpParameters
			// 
			this.grpParameters.Controls.Add(this.lblTubeRadius);
			this.grpParameters.Controls.Add(this.numTubeRadius);
			this.grpParameters.Controls.Add(this.lblSegments);
			this.grpParameters.Controls.Add(this.numSegments);
			this.grpParameters.Controls.Add(this.lblTorusSegments);
			this.grpParameters.Controls.Add(this.numTorusSegments);
			this.grpParameters.Controls.Add(this.lblTorusRadius);
			this.grpParameters.Controls.Add(this.numTorusRadius);
			resources.ApplyResources(this.grpParameters, "grpParameters");
			this.grpParameters.Name = "grpParameters";
			this.grpParameters.TabStop = false;
			// 
			// lblSegments
			// 
			resources.ApplyResources(this.lblSegments, "lblSegments");
			this.lblSegments.Name = "lblSegments";
			// 
			// numSegments
			// 
			this.numSegments.BackColor = Color.Transparent;
			this.numSegments.DecimalPlaces = 0;
			resources.ApplyResources(this.numSegments, "numSegments");
			this.numSegments.MinValue = 4D;
			this.numSegments.Name = "numSegments";
			this.numSegments.Value = 4D;
			// 
			// lblTubeRadius
			// 
			resources.ApplyResources(this.lblTubeRadius, "lblTubeRadius");
			this.lblTubeRadius.Name = "lblTubeRadius";
			// 
			// numTubeRadius
			// 
			this.numTubeRadius.BackColor = Color.Transparent;
			resources.ApplyResources(this.numTubeRadius, "numTubeRadius");
			this.numTubeRadius.MinValue = 0.001D;
			this.numTubeRadius.Name = "numTubeRadius";
			this.numTubeRadius.ValueType = NumericValueType.Distance;
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.lblBounds);
			this.grpCommon.Controls.Add(this.boundsSelector);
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
			// SolidTorusPropertiesPage
			// 
			this.Controls.Add(this.grpParameters);
			this.Controls.Add(this.grpCommon);
			this.Name = "SolidTorusPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.numTorusRadius)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numTorusSegments)).EndInit();
			this.grpParameters.ResumeLayout(false);
			this.grpParameters.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numTubeRadius)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numSegments)).EndInit();
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
