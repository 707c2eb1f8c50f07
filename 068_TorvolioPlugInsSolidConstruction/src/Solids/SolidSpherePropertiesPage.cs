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
	#region SolidSpherePropertiesPage

	public partial class SolidSpherePropertiesPage : CsgNodeDialogPage
	{
		#region Dialog components and variables
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Label lblName;
		private Torvolio.CyGUI.Controls.NumericEditor numRadius;
		private System.Windows.Forms.Label lblRadius;
		private Torvolio.CyGUI.Controls.NumericEditor numVerticalSegments;
		private System.Windows.Forms.Label lblHorizontalSegments;
		private System.Windows.Forms.GroupBox grpParameters;
		private Torvolio.CyGUI.Controls.TransformSelector transformSelector;
		private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterial;
		private System.Windows.Forms.Label lblMaterial;
		private System.Windows.Forms.Label lblTransformation;
		private System.Windows.Forms.Label lblVerticalSegments;
		private Torvolio.CyGUI.Controls.NumericEditor numHorizontalSegments;
		private System.Windows.Forms.Label lblBounds;
		private Torvolio.CyGUI.Controls.BoundsSelector boundsSelector;
		private System.Windows.Forms.GroupBox grpCommon;
		#endregion

		public SolidSpherePropertiesPage()
				: this(false)
		{
		}

		public SolidSpherePropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				this.preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SolidSpherePropertiesPage));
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

			CsgNodeSphere node = this.treeNode as CsgNodeSphere;
			if ((this.solidProps == null) || (node == null))
				return UpdateDialogDataResult.NoSuitableData;

			this.updatingDialogData = true;
			try
			{
				if (updateDialogData == false)
				{
					this.txtName.Text = node.Name;

					this.cboMaterial.SelectedIndex = node.MaterialIndex;

					this.transformSelector.TransformationMatrix = node.Transformation;

					// Parameters
					this.numRadius.Value = node.Radius;
					this.numVerticalSegments.Value = node.VerticalSegments;
					this.numHorizontalSegments.Value = node.HorizontalSegments;

					return UpdateDialogDataResult.DialogDataUpdated;
				}
				else
				{
					node.Name = this.txtName.Text;
					this.PageNode.Text = this.txtName.Text;

					node.MaterialIndex = this.cboMaterial.SelectedIndex;

					node.Transformation.CopyValuesFrom(this.transformSelector.TransformationMatrix);

					// Parameters
					node.Radius = this.numRadius.Value;
					node.VerticalSegments = Math.Max(1, (int)Math.Round(this.numVerticalSegments.Value));
					node.HorizontalSegments = Math.Max(1, (int)Math.Round(this.numHorizontalSegments.Value));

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

				if (!(this.treeNode is CsgNodeSphere))
					throw new BaseInvalidOperationException("This page needs a node of type 'CsgNodeSphere'!");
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
				this.solidProps.PopulateMaterialComboBox(this.cboMaterial);

				CsgNodeSphere node = this.treeNode as CsgNodeSphere;
				if (node != null)
					this.cboMaterial.SelectedIndex = node.MaterialIndex;
				else this.cboMaterial.SelectedIndex = 0;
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolidSpherePropertiesPage));
			this.txtName = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.numRadius = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblRadius = new System.Windows.Forms.Label();
			this.numVerticalSegments = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHorizontalSegments = new System.Windows.Forms.Label();
			this.grpParameters = new System.Windows.Forms.GroupBox();
			this.lblVerticalSegments = new System.Windows.Forms.Label();
			this.numHorizontalSegments = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.lblBounds = new System.Windows.Forms.Label();
			this.boundsSelector = new Torvolio.CyGUI.Controls.BoundsSelector();
			this.transformSelector = new Torvolio.CyGUI.Controls.TransformSelector();
			this.cboMaterial = new Torvolio.CyGUI.Controls.MaterialComboBox();
			this.lblMaterial = new System.Windows.Forms.Label();
			this.lblTransformation = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.numRadius)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numVerticalSegments)).BeginInit();
			this.grpParameters.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHorizontalSegments)).BeginInit();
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
			// numRadius
			// 
			this.numRadius.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numRadius, "numRadius");
			this.numRadius.MinValue = 0.001D;
			this.numRadius.Name = "numRadius";
			this.numRadius.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// lblRadius
			// 
			resources.ApplyResources(this.lblRadius, "lblRadius");
			this.lblRadius.Name = "lblRadius";
			// 
			// numVerticalSegments
			// 
			this.numVerticalSegments.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numVerticalSegments, "numVerticalSegments");
			this.numVerticalSegments.MinValue = 0.001D;
			this.numVerticalSegments.Name = "numVerticalSegments";
			// 
			// lblHorizontalSegments
			// 
			resources.ApplyResources(this.lblHorizontalSegments, "lblHorizontalSegments");
			this.lblHorizontalSegments.Name = "lblHorizontalSegments";
			// 
			// grpParameters
			// 
			this.grpParameters.Controls.Add(this.lblVerticalSegments);
			this.grpParameters.Controls.Add(this.numHorizontalSegments);
			this.grpParameters.Controls.Add(this.lblHorizontalSegments);
			this.grpParameters.Controls.Add(this.numVerticalSegments);
			this.grpParameters.Controls.Add(this.lblRadius);
			this.grpParameters.Controls.Add(this.numRadius);
			resources.ApplyResources(this.grpParameters, "grpParameters");
			this.grpParameters.Name = "grpParameters";
			this.grpParameters.TabStop = false;
			// 
			// lblVerticalSegments
			// 
			resources.ApplyResources(this.lblVerticalSegments, "lblVerticalSegments");
			this.lblVerticalSegments.Name = "lblVerticalSegments";
			// 
			// numHorizontalSegments
			// 
			this.numHorizontalSegments.BackColor = System.Drawing.Color.Transparent;
			this.numHorizontalSegments.DecimalPlaces = 0;
			resources.ApplyResources(this.numHorizontalSegments, "numHorizontalSegments");
			this.numHorizontalSegments.MinValue = 0.001D;
			this.numHorizontalSegments.Name = "numHorizontalSegments";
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
			// SolidSpherePropertiesPage
			// 
			this.Controls.Add(this.grpParameters);
			this.Controls.Add(this.grpCommon);
			this.Name = "SolidSpherePropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.numRadius)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numVerticalSegments)).EndInit();
			this.grpParameters.ResumeLayout(false);
			this.grpParameters.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHorizontalSegments)).EndInit();
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	} // class SolidSpherePropertiesPage
	#endregion
} // namespace Torvolio.PlugIns.SolidConstruction.Solids
