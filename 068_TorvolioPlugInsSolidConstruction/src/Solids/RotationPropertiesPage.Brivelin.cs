namespace Torvolio.PlugIns.SolidConstruction.Solids
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    
    using Torvolio.PrilaZo;
    
    using Controls = Torvolio.CyGUI.Controls;
    
    public partial class RotationPropertiesPage : CsgNodeDialogPage
    {
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.GroupBox grpParameters;
        private Torvolio.CyGUI.Controls.TransformSelector transformSelector;
        private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterial;
        private System.Windows.Forms.Label lblMaterial;
        private System.Windows.Forms.Label lblTransformation;
        private System.Windows.Forms.Label lblSegments;
        private Torvolio.CyGUI.Controls.NumericEditor numSegments;
        private System.Windows.Forms.Label lblAngle;
        private Torvolio.CyGUI.Controls.NumericEditor numAngle;
        private System.Windows.Forms.Label lblBounds;
        private Torvolio.CyGUI.Controls.BoundsSelector boundsSelector;
        private System.Windows.Forms.GroupBox grpCommon;

        #region Construction and Destruction

        public RotationPropertiesPage() : this(false)
        {
        }
        
        public RotationPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
            	preInitialized = true;
                
            	System.Resources.ResourceManager resources = new
            	    System.Resources.ResourceManager(typeof(RotationPropertiesPage));
            	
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
                 
            Torvolio.CySolid.Csg.CsgNodeRotation node = this.treeNode as Torvolio.CySolid.Csg.CsgNodeRotation;
            if (this.solidProps == null || node == null)  return Torvolio.CyGUI.Base.UpdateDialogDataResult.ErrorCancel;
            
            this.updatingDialogData = true;
            try
            {
                if (!updateDialogData)
                {
                    this.txtName.Text = node.Name;

                    // materials...
                    this.cboMaterial.SelectedIndex = node.MaterialIndex;
                    
                    // primitive...
                    this.transformSelector.TransformationMatrix = node.Transformation;
                    this.numSegments.Value = node.Segments;
                    this.numAngle.Value    = node.Angle;
                    
                    return Torvolio.CyGUI.Base.UpdateDialogDataResult.Ok;
                }
                else
                {
                    node.Name       = this.txtName.Text;
                    this.PageNode.Text = this.txtName.Text;

                    // materials...
                    node.MaterialIndex = this.cboMaterial.SelectedIndex;
                    
                    // primitive...
                    node.Transformation.CopyValuesFrom(
                        this.transformSelector.TransformationMatrix);
                    
                    node.Segments = (int)this.numSegments.Value;
                    node.Angle    = this.numAngle.Value;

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
                
                if (!(this.treeNode is Torvolio.CySolid.Csg.CsgNodeRotation))
                {
                    throw new BaseInvalidOperationException("This page needs a node of type " +
                      "'CsgNodeRotation'!");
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
                // material comboboxes...
                this.solidProps.PopulateMaterialComboBox(this.cboMaterial);

                Torvolio.CySolid.Csg.CsgNodeRotation node = this.treeNode as Torvolio.CySolid.Csg.CsgNodeRotation;
                if (node != null)
                {
                    this.cboMaterial.SelectedIndex = node.MaterialIndex;
                }
                else
                {
                    this.cboMaterial.SelectedIndex = 0;
                }
            }
            finally  { this.updatingDialogData = false; }
        }
        
        #endregion


        #region Component Designer generated code

        private void InitializeControls()
        {
            System.ComponentModel.ComponentResourceManager resources =
                new System.ComponentModel.ComponentResourceManager(typeof(RotationPropertiesPage));
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.grpParameters = new System.Windows.Forms.GroupBox();
            this.lblAngle = new System.Windows.Forms.Label();
            this.numAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSegments = new System.Windows.Forms.Label();
            this.numSegments = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpCommon = new System.Windows.Forms.GroupBox();
            this.lblBounds = new System.Windows.Forms.Label();
            this.boundsSelector = new Torvolio.CyGUI.Controls.BoundsSelector();
            this.transformSelector = new Torvolio.CyGUI.Controls.TransformSelector();
            this.cboMaterial = new Torvolio.CyGUI.Controls.MaterialComboBox();
            this.lblMaterial = new System.Windows.Forms.Label();
            this.lblTransformation = new System.Windows.Forms.Label();
            this.grpParameters.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).BeginInit();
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
            // grpParameters
            // 
            this.grpParameters.Controls.Add(this.lblAngle);
            this.grpParameters.Controls.Add(this.numAngle);
            this.grpParameters.Controls.Add(this.lblSegments);
            this.grpParameters.Controls.Add(this.numSegments);
            resources.ApplyResources(this.grpParameters, "grpParameters");
            this.grpParameters.Name = "grpParameters";
            this.grpParameters.TabStop = false;
            // 
            // lblAngle
            // 
            resources.ApplyResources(this.lblAngle, "lblAngle");
            this.lblAngle.Name = "lblAngle";
            // 
            // numAngle
            // 
            this.numAngle.BackColor = System.Drawing.Color.Transparent;
            this.numAngle.DecimalPlaces = 0;
            resources.ApplyResources(this.numAngle, "numAngle");
            this.numAngle.MaxValue = 6.283185307179586;
            this.numAngle.MinValue = 0.017453292519943295;
            this.numAngle.Name = "numAngle";
            this.numAngle.Value = 6.283185307179586;
            this.numAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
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
            this.numSegments.MaxValue = 256d;
            this.numSegments.MinValue = 4d;
            this.numSegments.Name = "numSegments";
            this.numSegments.Value = 4d;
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
            // RotationPropertiesPage
            // 
            this.Controls.Add(this.grpParameters);
            this.Controls.Add(this.grpCommon);
            this.Name = "RotationPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.grpParameters.ResumeLayout(false);
            this.grpParameters.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSegments)).EndInit();
            this.grpCommon.ResumeLayout(false);
            this.grpCommon.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion


    }
}
