/*
 * Property page for a CSG plane node. It shows the node's name, material, transformation and
 * width/depth/height in editor controls and displays the plane normal. Construction either builds
 * the controls at once or only reads the page size and title from resources, leaving control
 * creation to PostInitialize. OnInitDialogPage takes the SolidProperties from Data and fills the
 * material list before the base handler runs. UpdateDialogData copies values between node and
 * controls in either direction, and the invert button flips the plane in place.
 */
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
	public partial class SolidPlanePropertiesPage : CsgNodeDialogPage
	{
		private TextBox txtName;

		private Label lblName;

		private NumericEditor numWidth;

		private Label lblWidth;

		private NumericEditor numDepth;

		private Label lblDepth;

		private NumericEditor numHeight;

		private Label lblHeight;

		private GroupBox grpRepresentation;

		private TransformSelector transformSelector;

		private MaterialComboBox cboMaterial;

		private Label lblMaterial;

		private Label lblTransformation;

		private BoundsSelector boundsSelector;

		private Label lblBounds;

		private GroupBox grpParameters;

		private Label lblNormal;

		private Label lblNormalValues;

		private Button btnInvertDirection;

		private GroupBox grpCommon;

		public override CsgTreeNode TreeNode
		{
			get
			{
				return treeNode;
			}
			set
			{
				base.TreeNode = value;
				// The base setter runs first, so a node that is not a CsgNodePlane has already
				// been handed to base.TreeNode when the exception is thrown.
				if (!(treeNode is CsgNodePlane))
				{
					throw new BaseInvalidOperationException("This page needs a node of type 'CsgNodePlane'!");
				}
			}
		}

		protected override BoundsSelector BoundsSelector
		{
			get
			{
				return boundsSelector;
			}
		}

		protected override TransformSelector TransformSelector
		{
			get
			{
				return transformSelector;
			}
		}

		public SolidPlanePropertiesPage()
			: this(false)
		{
		}

		/// <summary>
		/// With preInitialize true, only the page size and text are read from resources, and no
		/// controls exist until PostInitialize calls InitializeComponent.
		/// </summary>
		public SolidPlanePropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				base.preInitialized = true;
				ResourceManager resourceManager = new ResourceManager(typeof(SolidPlanePropertiesPage));
				base.preInitSize = ((Size)resourceManager.GetObject("$this.Size"));
				base.preInitText = resourceManager.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}
		}

		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeComponent();
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			solidProps = (base.Data as SolidProperties);
			if (solidProps == null)
			{
				throw new BaseInvalidOperationException("This page is intended for 'SolidConstructionProperties' only!");
			}
			// Fills the material list before the base handler runs, so it already holds entries
			// when the base code continues.
			UpdateMaterialCombos();
			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// The flag is set for the whole of each transfer and by UpdateMaterialCombos, so any
			// call made in the meantime does nothing.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.Nothing;
			}
			CsgNodePlane csgNodePlane = treeNode as CsgNodePlane;
			if (solidProps == null || csgNodePlane == null)
			{
				return UpdateDialogDataResult.Canceled;
			}
			updatingDialogData = true;
			UpdateDialogDataResult result;
			try
			{
				// False copies node values into the controls and returns Display. True writes the
				// controls back into the node and the page's tree entry text, and returns Data.
				if (!updateDialogData)
				{
					txtName.Text = csgNodePlane.Name;
					cboMaterial.SelectedIndex = csgNodePlane.MaterialIndex;
					transformSelector.TransformationMatrix = csgNodePlane.Transformation;
					numWidth.Value = csgNodePlane.Width;
					numDepth.Value = csgNodePlane.Depth;
					numHeight.Value = csgNodePlane.Height;
					result = UpdateDialogDataResult.Display;
				}
				else
				{
					csgNodePlane.Name = txtName.Text;
					base.PageNode.Text = txtName.Text;
					csgNodePlane.MaterialIndex = cboMaterial.SelectedIndex;
					// Copies values into the node's existing matrix instead of replacing the
					// Transformation object.
					csgNodePlane.Transformation.CopyValuesFrom(transformSelector.TransformationMatrix);
					csgNodePlane.Width = numWidth.Value;
					csgNodePlane.Depth = numDepth.Value;
					csgNodePlane.Height = numHeight.Value;
					result = UpdateDialogDataResult.Data;
				}
				// Refreshed in both directions, with three decimals, so a normal of (0, 0, 1)
				// shows "x/y/z 0.000 / 0.000 / 1.000".
				lblNormalValues.Text = $"x/y/z {csgNodePlane.Plane.Normal.x:0.000} / {csgNodePlane.Plane.Normal.y:0.000} / {csgNodePlane.Plane.Normal.z:0.000}";
			}
			finally
			{
				// Clears the guard even if a control or node setter throws, so later transfers are
				// not blocked.
				updatingDialogData = false;
			}
			return result;
		}

		public override void UpdateMaterialCombos()
		{
			if (solidProps == null)
			{
				return;
			}
			// Guards the repopulation, so that changing SelectedIndex here is not taken as a user
			// edit by UpdateDialogData.
			updatingDialogData = true;
			try
			{
				CsgNodePlane csgNodePlane = treeNode as CsgNodePlane;
				solidProps.PopulateMaterialComboBox(cboMaterial);
				if (csgNodePlane != null)
				{
					cboMaterial.SelectedIndex = csgNodePlane.MaterialIndex;
				}
				else
				{
					// Without a plane node, the first material entry is selected.
					cboMaterial.SelectedIndex = 0;
				}
			}
			finally
			{
				updatingDialogData = false;
			}
		}

		private void btnInvertDirection_Click(object sender, EventArgs e)
		{
			CsgNodePlane csgNodePlane = treeNode as CsgNodePlane;
			if (csgNodePlane != null)
			{
				// Inverting the normal and negating D keep the same plane with its orientation
				// reversed: a normal of (0,0,1) with D 2 becomes (0,0,-1) with D -2, and both
				// terms change sign together.
				csgNodePlane.Plane.Normal.Invert();
				csgNodePlane.Plane.D = 0.0 - csgNodePlane.Plane.D;
				// The node is changed directly rather than through UpdateDialogData, so the change
				// is reported through OnDialogPageChanged.
				OnDialogPageChanged(sender, e);
			}
		}

		/// <summary>
		/// Creates and lays out the controls from resources, with layout suspended until all are
		/// placed. Width, depth and height take length values with a minimum of 0.001, and the
		/// invert button's click handler is attached here.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(SolidPlanePropertiesPage));
			txtName = new TextBox();
			lblName = new Label();
			numWidth = new NumericEditor();
			lblWidth = new Label();
			numDepth = new NumericEditor();
			lblDepth = new Label();
			numHeight = new NumericEditor();
			lblHeight = new Label();
			grpRepresentation = new GroupBox();
			grpCommon = new GroupBox();
			lblBounds = new Label();
			boundsSelector = new BoundsSelector();
			transformSelector = new TransformSelector();
			cboMaterial = new MaterialComboBox();
			lblMaterial = new Label();
			lblTransformation = new Label();
			grpParameters = new GroupBox();
			btnInvertDirection = new Button();
			lblNormalValues = new Label();
			lblNormal = new Label();
			((ISupportInitialize)numWidth).BeginInit();
			((ISupportInitialize)numDepth).BeginInit();
			((ISupportInitialize)numHeight).BeginInit();
			grpRepresentation.SuspendLayout();
			grpCommon.SuspendLayout();
			grpParameters.SuspendLayout();
			((ISupportInitialize)this).BeginInit();
			SuspendLayout();
			componentResourceManager.ApplyResources(txtName, "txtName");
			txtName.Name = "txtName";
			componentResourceManager.ApplyResources(lblName, "lblName");
			lblName.Name = "lblName";
			numWidth.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numWidth, "numWidth");
			numWidth.MinValue = 0.001;
			numWidth.Name = "numWidth";
			numWidth.ValueType = NumericValueType.Length;
			componentResourceManager.ApplyResources(lblWidth, "lblWidth");
			lblWidth.Name = "lblWidth";
			numDepth.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numDepth, "numDepth");
			numDepth.MinValue = 0.001;
			numDepth.Name = "numDepth";
			numDepth.ValueType = NumericValueType.Length;
			componentResourceManager.ApplyResources(lblDepth, "lblDepth");
			lblDepth.Name = "lblDepth";
			numHeight.BackColor = Color.Transparent;
			componentResourceManager.ApplyResources(numHeight, "numHeight");
			numHeight.MinValue = 0.001;
			numHeight.Name = "numHeight";
			numHeight.ValueType = NumericValueType.Length;
			componentResourceManager.ApplyResources(lblHeight, "lblHeight");
			lblHeight.Name = "lblHeight";
			grpRepresentation.Controls.Add(lblHeight);
			grpRepresentation.Controls.Add(numHeight);
			grpRepresentation.Controls.Add(lblDepth);
			grpRepresentation.Controls.Add(numDepth);
			grpRepresentation.Controls.Add(lblWidth);
			grpRepresentation.Controls.Add(numWidth);
			componentResourceManager.ApplyResources(grpRepresentation, "grpRepresentation");
			grpRepresentation.Name = "grpRepresentation";
			grpRepresentation.TabStop = false;
			grpCommon.Controls.Add(lblBounds);
			grpCommon.Controls.Add(boundsSelector);
			grpCommon.Controls.Add(transformSelector);
			grpCommon.Controls.Add(cboMaterial);
			grpCommon.Controls.Add(lblMaterial);
			grpCommon.Controls.Add(lblTransformation);
			grpCommon.Controls.Add(txtName);
			grpCommon.Controls.Add(lblName);
			componentResourceManager.ApplyResources(grpCommon, "grpCommon");
			grpCommon.Name = "grpCommon";
			grpCommon.TabStop = false;
			componentResourceManager.ApplyResources(lblBounds, "lblBounds");
			lblBounds.Name = "lblBounds";
			componentResourceManager.ApplyResources(boundsSelector, "boundsSelector");
			boundsSelector.Name = "boundsSelector";
			boundsSelector.SplitButton = false;
			boundsSelector.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(transformSelector, "transformSelector");
			transformSelector.Name = "transformSelector";
			transformSelector.SplitButton = false;
			transformSelector.UseVisualStyleBackColor = true;
			cboMaterial.DrawMode = DrawMode.OwnerDrawVariable;
			cboMaterial.DropDownHeight = 274;
			cboMaterial.DropDownStyle = ComboBoxStyle.DropDownList;
			cboMaterial.DropDownWidth = 180;
			componentResourceManager.ApplyResources(cboMaterial, "cboMaterial");
			cboMaterial.Name = "cboMaterial";
			componentResourceManager.ApplyResources(lblMaterial, "lblMaterial");
			lblMaterial.Name = "lblMaterial";
			componentResourceManager.ApplyResources(lblTransformation, "lblTransformation");
			lblTransformation.Name = "lblTransformation";
			grpParameters.Controls.Add(btnInvertDirection);
			grpParameters.Controls.Add(lblNormalValues);
			grpParameters.Controls.Add(lblNormal);
			componentResourceManager.ApplyResources(grpParameters, "grpParameters");
			grpParameters.Name = "grpParameters";
			grpParameters.TabStop = false;
			componentResourceManager.ApplyResources(btnInvertDirection, "btnInvertDirection");
			btnInvertDirection.Name = "btnInvertDirection";
			btnInvertDirection.UseVisualStyleBackColor = true;
			btnInvertDirection.Click += new EventHandler(btnInvertDirection_Click);
			componentResourceManager.ApplyResources(lblNormalValues, "lblNormalValues");
			lblNormalValues.Name = "lblNormalValues";
			componentResourceManager.ApplyResources(lblNormal, "lblNormal");
			lblNormal.Name = "lblNormal";
			Controls.Add(grpParameters);
			Controls.Add(grpRepresentation);
			Controls.Add(grpCommon);
			base.Name = "SolidPlanePropertiesPage";
			componentResourceManager.ApplyResources(this, "$this");
			((ISupportInitialize)numWidth).EndInit();
			((ISupportInitialize)numDepth).EndInit();
			((ISupportInitialize)numHeight).EndInit();
			grpRepresentation.ResumeLayout(false);
			grpRepresentation.PerformLayout();
			grpCommon.ResumeLayout(false);
			grpCommon.PerformLayout();
			grpParameters.ResumeLayout(false);
			grpParameters.PerformLayout();
			((ISupportInitialize)this).EndInit();
			ResumeLayout(false);
		}
	}
}
