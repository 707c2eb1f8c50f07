using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyPlugIn;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
	#region SolidConePropertiesPage

	public partial class SolidConePropertiesPage : CsgNodeDialogPage
	{
		#region Dialog components and variables
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Label lblName;
		private Torvolio.CyGUI.Controls.NumericEditor numBottomRadius;
		private System.Windows.Forms.Label lblButtomRadius;
		private Torvolio.CyGUI.Controls.NumericEditor numHeight;
		private System.Windows.Forms.Label lblHeight;
		private System.Windows.Forms.GroupBox grpParameters;
		private Torvolio.CyGUI.Controls.TransformSelector transformSelector;
		private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterial;
		private System.Windows.Forms.Label lblMaterial;
		private System.Windows.Forms.Label lblTransformation;
		private System.Windows.Forms.Label lblSegments;
		private Torvolio.CyGUI.Controls.NumericEditor numSegments;
		private System.Windows.Forms.Label lblTopRadius;
		private Torvolio.CyGUI.Controls.NumericEditor numTopRadius;
		private System.Windows.Forms.Label lblBounds;
		private Torvolio.CyGUI.Controls.BoundsSelector boundsSelector;
		private System.Windows.Forms.Label lblMaterialBottom;
		private System.Windows.Forms.Label lblMaterialTop;
		private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialBottom;
		private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialTop;
		private System.Windows.Forms.GroupBox grpCommon;
		#endregion

		public SolidConePropertiesPage()
				: this(false)
		{
		}

		public SolidConePropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				this.preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SolidConePropertiesPage));
				this.preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
				this.preInitText = resources.GetString("$this.Text");
			}
			else InitializeComponent();
		}

		public override void PostInitialize()
		{
			base.PostInitialize();

			InitializeComponent();
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			this.solidProps = this.Data as SolidProperties;
			if (this.solidProps == null)
				throw new BaseInvalidOperationException("This page is intended for 'SolidConstructionProperties' only!");

			this.UpdateMaterialCombos();

			base.OnInitDialogPage(sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (this.updatingDialogData)
				return UpdateDialogDataResult.DataNotUpdated;

			CsgNodeCone node = this.treeNode as CsgNodeCone;
			if ((this.solidProps == null) || (node == null))
				return UpdateDialogDataResult.NoSuitableData;

			this.updatingDialogData = true;
			try
			{
				if (updateDialogData == false)
				{
					this.txtName.Text = node.Name;

					this.cboMaterial.SelectedIndex = node.MaterialIndex;
					this.cboMaterialTop.SelectedIndex = node.TopMatIndex;
					this.cboMaterialBottom.SelectedIndex = node.BottomMatIndex;

					this.transformSelector.TransformationMatrix = node.Transformation;

					// Parameters
					this.numBottomRadius.Value = node.BottomRadius;
					this.numTopRadius.Value = node.TopRadius;
					this.numHeight.Value = node.Height;
					this.numSegments.Value = node.Segments;

					return UpdateDialogDataResult.DialogDataUpdated;
				}
				else
				{
					node.Name = this.txtName.Text;
					this.PageNode.Text = this.txtName.Text;

					node.MaterialIndex = this.cboMaterial.SelectedIndex;
					node.TopMatIndex = this.cboMaterialTop.SelectedIndex;
					node.BottomMatIndex = this.cboMaterialBottom.SelectedIndex;

					node.Transformation.CopyValuesFrom(this.transformSelector.TransformationMatrix);

					// Parameters
					node.TopRadius = this.numTopRadius.Value;
					node.BottomRadius = this.numBottomRadius.Value;
					node.Height = this.numHeight.Value;
					node.Segments = (int)this.numSegments.Value;

					return UpdateDialogDataResult.DataUpdated;
				}
			}
			finally
			{
				this.updatingDialogData = false;
			}
		}

		#region Component Designer-Properties

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override CsgTreeNode TreeNode
		{
			set
			{
				base.TreeNode = value;

				if (!(this.treeNode is CsgNodeCone))
					throw new BaseInvalidOperationException("This page needs a node of type 'CsgNodeCone'!");
			}

			get
			{
				return this.treeNode;
			}
		}

		#endregion

		#region Abstract Methods

		protected override Torvolio.CyGUI.Controls.BoundsSelector BoundsSelector
		{
			get
			{
				return this.boundsSelector;
			}
		}

		protected override Torvolio.CyGUI.Controls.TransformSelector TransformSelector
		{
			get
			{
				return this.transformSelector;
			}
		}

		public override void UpdateMaterialCombos()
		{
			if (this.solidProps == null)
				return;

			this.updatingDialogData = true;
			try
			{
				CsgNodeCone node = this.treeNode as CsgNodeCone;

				this.solidProps.PopulateMaterialComboBox(this.cboMaterial);
				if (node != null)
					this.cboMaterial.SelectedIndex = node.MaterialIndex;
				else this.cboMaterial.SelectedIndex = 0;

				this.solidProps.PopulateMaterialComboBox(this.cboMaterialTop);
				if (node != null)
					this.cboMaterialTop.SelectedIndex = node.TopMatIndex;
				else this.cboMaterialTop.SelectedIndex = 0;

				this.solidProps.PopulateMaterialComboBox(this.cboMaterialBottom);
				if (node != null)
					this.cboMaterialBottom.SelectedIndex = node.BottomMatIndex;
				else this.cboMaterialBottom.SelectedIndex = 0;
			}
			finally
			{
				this.updatingDialogData = false;
			}
		}

		#endregion
		#region Automatically Generated Code: do not edit!

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolidConePropertiesPage));
			this.txtName = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.numBottomRadius = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblButtomRadius = new System.Windows.Forms.Label();
			this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHeight = new System.Windows.Forms.Label();
			this.grpParameters = new System.Windows.Forms.GroupBox();
			this.lblTopRadius = new System.Windows.Forms.Label();
			this.numTopRadius = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblSegments = new System.Windows.Forms.Label();
			this.numSegments = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.lblBounds = new System.Windows.Forms.Label();
			this.boundsSelector = new Torvolio.CyGUI.Controls.BoundsSelector();
			this.lblMaterialBottom = new System.Windows.Forms.Label();
			this.lblMaterialTop = new System.Windows.Forms.Label();
			this.cboMaterialBottom = new Torvolio.CyGUI.Controls.MaterialComboBox();
			this.cboMaterialTop = new Torvolio.CyGUI.Controls.MaterialComboBox();
			this.transformSelector = new Torvolio.CyGUI.Controls.TransformSelector();
			this.cboMaterial = new Torvolio.CyGUI.Controls.MaterialComboBox();
			this.lblMaterial = new System.Windows.Forms.Label();
			this.lblTransformation = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.numBottomRadius)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			this.grpParameters.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numTopRadius)).BeginInit();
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
			// numBottomRadius
			// 
			this.numBottomRadius.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numBottomRadius, "numBottomRadius");
			this.numBottomRadius.MinValue = 0.001D;
			this.numBottomRadius.Name = "numBottomRadius";
			this.numBottomRadius.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// lblButtomRadius
			// 
			resources.ApplyResources(this.lblButtomRadius, "lblButtomRadius");
			this.lblButtomRadius.Name = "lblButtomRadius";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MinValue = 0.001D;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// grpParameters
			// 
			this.grpParameters.Controls.Add(this.lblTopRadius);
			this.grpParameters.Controls.Add(this.numTopRadius);
			this.grpParameters.Controls.Add(this.lblSegments);
			this.grpParameters.Controls.Add(this.numSegments);
			this.grpParameters.Controls.Add(this.lblHeight);
			this.grpParameters.Controls.Add(this.numHeight);
			this.grpParameters.Controls.Add(this.lblButtomRadius);
			this.grpParameters.Controls.Add(this.numBottomRadius);
			resources.ApplyResources(this.grpParameters, "grpParameters");
			this.grpParameters.Name = "grpParameters";
			this.grpParameters.TabStop = false;
			// 
			// lblTopRadius
			// 
			resources.ApplyResources(this.lblTopRadius, "lblTopRadius");
			this.lblTopRadius.Name = "lblTopRadius";
			// 
			// numTopRadius
			// 
			this.numTopRadius.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numTopRadius, "numTopRadius");
			this.numTopRadius.Name = "numTopRadius";
			this.numTopRadius.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// lblSegments
			// 
			resources.ApplyResources(this.lblSegments, "lblSegments");
			this.lblSegments.Name = "lblSegments";
			// 
			// numSegments
			// 
			this.numSegments.BackColor = System.Drawing.Color.Transparent;
			this.numSegments.DecimalPlaces = 0;
			resources.ApplyResources(this.numSegments, "numSegments");
			this.numSegments.MinValue = 3D;
			this.numSegments.Name = "numSegments";
			this.numSegments.Value = 3D;
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.lblBounds);
			this.grpCommon.Controls.Add(this.boundsSelector);
			this.grpCommon.Controls.Add(this.lblMaterialBottom);
			this.grpCommon.Controls.Add(this.lblMaterialTop);
			this.grpCommon.Controls.Add(this.cboMaterialBottom);
			this.grpCommon.Controls.Add(this.cboMaterialTop);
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
			// lblMaterialTop
			// 
			resources.ApplyResources(this.lblMaterialTop, "lblMaterialTop");
			this.lblMaterialTop.Name = "lblMaterialTop";
			// 
			// cboMaterialBottom
			// 
			this.cboMaterialBottom.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboMaterialBottom.DropDownHeight = 274;
			this.cboMaterialBottom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMaterialBottom.DropDownWidth = 180;
			resources.ApplyResources(this.cboMaterialBottom, "cboMaterialBottom");
			this.cboMaterialBottom.Name = "cboMaterialBottom";
			// 
			// cboMaterialTop
			// 
			this.cboMaterialTop.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboMaterialTop.DropDownHeight = 274;
			this.cboMaterialTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMaterialTop.DropDownWidth = 180;
			resources.ApplyResources(this.cboMaterialTop, "cboMaterialTop");
			this.cboMaterialTop.Name = "cboMaterialTop";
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
			this.cboMaterial.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboMaterial.DropDownHeight = 274;
			this.cboMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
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
			// SolidConePropertiesPage
			// 
			this.Controls.Add(this.grpParameters);
			this.Controls.Add(this.grpCommon);
			this.Name = "SolidConePropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.numBottomRadius)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			this.grpParameters.ResumeLayout(false);
			this.grpParameters.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numTopRadius)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numSegments)).EndInit();
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);


		}
		#endregion
	} // class SolidConePropertiesPage
	#endregion
} // namespace Torvolio.PlugIns.SolidConstruction.Solids
