namespace Torvolio.PlugIns.SolidConstruction.Solids
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    
    using Torvolio.PrilaZo;
    
    using Controls = Torvolio.CyGUI.Controls;
    
    public partial class SolidWedgePropertiesPage : CsgNodeDialogPage
    {
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private Torvolio.CyGUI.Controls.NumericEditor numWidth;
        private System.Windows.Forms.Label lblWidth;
        private Torvolio.CyGUI.Controls.NumericEditor numDepth;
        private System.Windows.Forms.Label lblDepth;
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.GroupBox grpParameters;
        private Torvolio.CyGUI.Controls.TransformSelector transformSelector;
        private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterial;
        private System.Windows.Forms.Label lblMaterial;
        private System.Windows.Forms.Label lblTransformation;
        private System.Windows.Forms.Label lblBounds;
        private Torvolio.CyGUI.Controls.BoundsSelector boundsSelector;
        private System.Windows.Forms.Label lblMaterialBottom;
        private System.Windows.Forms.Label lblMaterialTop;
        private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialBottom;
        private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialTop;
        private System.Windows.Forms.GroupBox grpCommon;

        #region Construction and Destruction

        public SolidWedgePropertiesPage() : this(false)
        {
        }
        
        public SolidWedgePropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
            	preInitialized = true;
                
            	System.Resources.ResourceManager resources = new
            	    System.Resources.ResourceManager(typeof(SolidWedgePropertiesPage));
            	
            	this.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
                this.preInitText = resources.GetString("$this.Text");
            }
            else  InitializeControls();
            
        }
        
        #endregion


        public override void PostInitialize()
        {
            base.PostInitialize();
            
            InitializeControls();
        }
        
        protected override void OnInitDialogPage(object sender, Torvolio.CyGUI.Base.CyInitDialogEventArgs e)
        {
            this.solidProps = this.Data as Torvolio.CaltaRa.Elements.SolidConstruction.SolidProperties;
            if (solidProps == null)
            {
                throw new BaseInvalidOperationException("This page is intended for " +
                 "'SolidConstructionProperties' only!");
            }

            // material comboboxes...            
            this.UpdateMaterialCombos();
            
            base.OnInitDialogPage(sender, e);
        }
        
        protected override Torvolio.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(
          bool updateDialogData)
        {
            if (this.updatingDialogData)  return 0;
                 
            Torvolio.CySolid.Csg.CsgNodeWedge node = this.treeNode as Torvolio.CySolid.Csg.CsgNodeWedge;
            if (this.solidProps == null || node == null)  return Torvolio.CyGUI.Base.UpdateDialogDataResult.ErrorCancel;
            
            this.updatingDialogData = true;
            try
            {
                if (!updateDialogData)
                {
                    this.txtName.Text = node.Name;

                    // materials...
                    this.cboMaterial.SelectedIndex       = node.MaterialIndex;
                    this.cboMaterialTop.SelectedIndex    = node.TopMatIndex;
                    this.cboMaterialBottom.SelectedIndex = node.BottomMatIndex;
                    
                    // wedge...
                    this.transformSelector.TransformationMatrix = node.Transformation;
                    this.numWidth.Value  = node.Width;
                    this.numDepth.Value  = node.Depth;
                    this.numHeight.Value = node.Height;
                    
                    return Torvolio.CyGUI.Base.UpdateDialogDataResult.Ok;
                }
                else
                {
                    node.Name = this.txtName.Text;
                    this.PageNode.Text = this.txtName.Text;

                    // materials...
                    node.MaterialIndex    = this.cboMaterial.SelectedIndex;
                    node.TopMatIndex      = this.cboMaterialTop.SelectedIndex;
                    node.BottomMatIndex   = this.cboMaterialBottom.SelectedIndex;
                    
                    // wedge...
                    node.Transformation.CopyValuesFrom(
                        this.transformSelector.TransformationMatrix);
                    
                    node.Width  = this.numWidth.Value;
                    node.Depth  = this.numDepth.Value;
                    node.Height = this.numHeight.Value;

                    return Torvolio.CyGUI.Base.UpdateDialogDataResult.NeedUpdateView;
                }
            }
            finally  { this.updatingDialogData = false; }
        }


        #region Properties

        public override Torvolio.CySolid.Csg.CsgTreeNode TreeNode
        {
            get  { return this.treeNode; }
            set
            {
                base.TreeNode = value;
                
                if (!(this.treeNode is Torvolio.CySolid.Csg.CsgNodeWedge))
                {
                    throw new BaseInvalidOperationException("This page needs a node of type " +
                      "'CsgNodeWedge'!");
                }
            }
        }
        
        protected override Torvolio.CyGUI.Controls.BoundsSelector BoundsSelector
        {
            get  { return this.boundsSelector; }
        }

        protected override Torvolio.CyGUI.Controls.TransformSelector TransformSelector
        {
            get  { return this.transformSelector; }
        }


        #endregion
        
        
        #region Methods

        public override void UpdateMaterialCombos()
        {
            if (this.solidProps == null)  return;
            
            this.updatingDialogData = true;
            try
            {
                Torvolio.CySolid.Csg.CsgNodeWedge node = this.treeNode as Torvolio.CySolid.Csg.CsgNodeWedge;

                // material comboboxes...
                this.solidProps.PopulateMaterialComboBox(this.cboMaterial);
                if (node != null)
                {
                    this.cboMaterial.SelectedIndex = node.MaterialIndex;
                }
                else
                {
                    this.cboMaterial.SelectedIndex = 0;
                }
                    
                this.solidProps.PopulateMaterialComboBox(this.cboMaterialTop);
                if (node != null)
                {
                    this.cboMaterialTop.SelectedIndex = node.TopMatIndex;
                }
                else
                {
                    this.cboMaterialTop.SelectedIndex = 0;
                }
                   
                this.solidProps.PopulateMaterialComboBox(this.cboMaterialBottom);
                if (node != null)
                {
                    this.cboMaterialBottom.SelectedIndex = node.BottomMatIndex;
                }
                else
                {
                    this.cboMaterialBottom.SelectedIndex = 0;
                }
            }
            finally  { this.updatingDialogData = false; }
        }
        
        #endregion


        #region Component Designer generated code

        private void InitializeControls()
        {
            System.ComponentModel.ComponentResourceManager resources =
                new System.ComponentModel.ComponentResourceManager(typeof(SolidWedgePropertiesPage));
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWidth = new System.Windows.Forms.Label();
            this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDepth = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.grpParameters = new System.Windows.Forms.GroupBox();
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
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MinValue = 0.001;
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // numDepth
            // 
            this.numDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDepth, "numDepth");
            this.numDepth.MinValue = 0.001;
            this.numDepth.Name = "numDepth";
            this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.Name = "lblDepth";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MinValue = 0.001;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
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
            // SolidWedgePropertiesPage
            // 
            this.Controls.Add(this.grpParameters);
            this.Controls.Add(this.grpCommon);
            this.Name = "SolidWedgePropertiesPage";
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

        #endregion


    }
}
