/*
 * Builds the cylinder properties page's controls. Radius and height editors are distance values
 * with a minimum of 0.001. The segment count editor shows no decimals and has a minimum of 1, and
 * all three editors sit in the parameters group. Name, materials, transformation and bounds go in
 * the common group. Layout and editor initialization stay suspended until the resources are
 * applied.
 */
namespace Torvolio.PlugIns.SolidConstruction.Solids
{
	partial class SolidCylinderPropertiesPage
	{
		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolidCylinderPropertiesPage));
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.numRadius = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRadius = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.grpParameters = new System.Windows.Forms.GroupBox();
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
            ((System.ComponentModel.ISupportInitialize)(this.numRadius)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            this.grpParameters.SuspendLayout();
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
            this.grpParameters.Controls.Add(this.lblSegments);
            this.grpParameters.Controls.Add(this.numSegments);
            this.grpParameters.Controls.Add(this.lblHeight);
            this.grpParameters.Controls.Add(this.numHeight);
            this.grpParameters.Controls.Add(this.lblRadius);
            this.grpParameters.Controls.Add(this.numRadius);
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
            this.numSegments.BackColor = System.Drawing.Color.Transparent;
            this.numSegments.DecimalPlaces = 0;
            resources.ApplyResources(this.numSegments, "numSegments");
            this.numSegments.MinValue = 1D;
            this.numSegments.Name = "numSegments";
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
            // SolidCylinderPropertiesPage
            // 
            this.Controls.Add(this.grpParameters);
            this.Controls.Add(this.grpCommon);
            this.Name = "SolidCylinderPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numRadius)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            this.grpParameters.ResumeLayout(false);
            this.grpParameters.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSegments)).EndInit();
            this.grpCommon.ResumeLayout(false);
            this.grpCommon.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

		}

		#endregion

        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private Torvolio.CyGUI.Controls.NumericEditor numRadius;
        private System.Windows.Forms.Label lblRadius;
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.GroupBox grpParameters;
        private System.Windows.Forms.GroupBox grpCommon;
        private System.Windows.Forms.Label lblMaterial;
        private System.Windows.Forms.Label lblTransformation;
        private System.Windows.Forms.Label lblSegments;
        /// <summary>
        /// UpdateDialogData casts this editor's value to int to set the node's segment count.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numSegments;
        private System.Windows.Forms.Label lblBounds;
        private Torvolio.CyGUI.Controls.BoundsSelector boundsSelector;
        private System.Windows.Forms.Label lblMaterialBottom;
        private System.Windows.Forms.Label lblMaterialTop;
        private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialBottom;
        private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialTop;
        private Torvolio.CyGUI.Controls.TransformSelector transformSelector;
        private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterial;
	}
}
