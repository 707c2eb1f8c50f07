/*
 * A dialog page that shows and edits the water settings in TerrainElementWaterProperties. One
 * group holds representation: line, fill, material and texture transform. Another holds name,
 * width, height, height below ground, and the element's area and volume. OnInitDialogPage loads
 * the previews and selectors, plus area and total volume when the settings belong to an existing
 * TerrainElementWater. UpdateDialogData then copies name, width and heights in the direction its
 * flag chooses. Line and fill edits are passed on through OnNonVisualParamChanged.
 */
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;

namespace Torvolio.Plugins.Terrain
{
    public partial class TerrainElementRiverPropertiesPage : CyUserDialogPage
    {
        private Infragistics.Win.Misc.UltraGroupBox grpRepresentation;
        private System.Windows.Forms.Label lblMaterial;
        private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
        private Torvolio.CaltaRa.Materials.AECMaterialSelector aecMaterialSelector;
        private Torvolio.CyCore.Graphics2D.FillPropertiesPreview prvFillProperties;
        private System.Windows.Forms.Label lblFill;
        private System.Windows.Forms.Label lblLineProperties;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
        private Infragistics.Win.Misc.UltraGroupBox grpProperties;
        private System.Windows.Forms.Label lblWidth;
        /// <summary>
        /// Width editor, limited in InitializeComponent to values from 0.1 to 5000000.
        /// </summary>
        private CyGUI.Controls.NumericEditor numWidth;
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        /// <summary>
        /// The volume and area editors are filled only in OnInitDialogPage. UpdateDialogData never
        /// writes them back.
        /// </summary>
        private System.Windows.Forms.Label lblVolume;
        private CyGUI.Controls.NumericEditor numVolume;
        private System.Windows.Forms.Label lblArea;
        private CyGUI.Controls.NumericEditor numArea;
        private System.Windows.Forms.Label label2;
        private CyGUI.Controls.NumericEditor numHeightBelowGround;
        private System.Windows.Forms.Label label1;
        private CyGUI.Controls.NumericEditor numHeight;

        public TerrainElementRiverPropertiesPage()
        {
            InitializeComponent();

            // Runs after InitializeComponent so the helper's resources apply to controls that
            // already exist.
            ResourceHelper.ApplyResources(this);
        }

        #region Designer Code

        /// <summary>
        /// Builds the two group boxes with layout and text from the page's resources. It also wires
        /// the previews' PropertiesChanged events to OnFillChanged and OnLineChanged.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TerrainElementRiverPropertiesPage));
            this.grpRepresentation = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblMaterial = new System.Windows.Forms.Label();
            this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.prvFillProperties = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.lblFill = new System.Windows.Forms.Label();
            this.lblLineProperties = new System.Windows.Forms.Label();
            this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.grpProperties = new Infragistics.Win.Misc.UltraGroupBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.lblVolume = new System.Windows.Forms.Label();
            this.numVolume = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblArea = new System.Windows.Forms.Label();
            this.numArea = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label2 = new System.Windows.Forms.Label();
            this.numHeightBelowGround = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label1 = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWidth = new System.Windows.Forms.Label();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            ((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).BeginInit();
            this.grpRepresentation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpProperties)).BeginInit();
            this.grpProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numVolume)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numArea)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightBelowGround)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpRepresentation
            // 
            this.grpRepresentation.Controls.Add(this.lblMaterial);
            this.grpRepresentation.Controls.Add(this.textureTransformSelector);
            this.grpRepresentation.Controls.Add(this.aecMaterialSelector);
            this.grpRepresentation.Controls.Add(this.prvFillProperties);
            this.grpRepresentation.Controls.Add(this.lblFill);
            this.grpRepresentation.Controls.Add(this.lblLineProperties);
            this.grpRepresentation.Controls.Add(this.prvLineProperties);
            resources.ApplyResources(this.grpRepresentation, "grpRepresentation");
            this.grpRepresentation.Name = "grpRepresentation";
            // 
            // lblMaterial
            // 
            resources.ApplyResources(this.lblMaterial, "lblMaterial");
            this.lblMaterial.Name = "lblMaterial";
            // 
            // textureTransformSelector
            // 
            resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
            this.textureTransformSelector.Name = "textureTransformSelector";
            this.textureTransformSelector.TextureTransform = null;
            // 
            // aecMaterialSelector
            // 
            this.aecMaterialSelector.DynamicList = false;
            resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
            this.aecMaterialSelector.Name = "aecMaterialSelector";
            // 
            // prvFillProperties
            // 
            this.prvFillProperties.Cursor = System.Windows.Forms.Cursors.Hand;
            this.prvFillProperties.FillProperties = null;
            resources.ApplyResources(this.prvFillProperties, "prvFillProperties");
            this.prvFillProperties.Name = "prvFillProperties";
            this.prvFillProperties.PropertiesChanged += this.OnFillChanged;
            // 
            // lblFill
            // 
            resources.ApplyResources(this.lblFill, "lblFill");
            this.lblFill.Name = "lblFill";
            // 
            // lblLineProperties
            // 
            resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
            this.lblLineProperties.Name = "lblLineProperties";
            // 
            // prvLineProperties
            // 
            this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
            this.prvLineProperties.Name = "prvLineProperties";
            this.prvLineProperties.PropertiesChanged += this.OnLineChanged;
            // 
            // grpProperties
            // 
            this.grpProperties.Controls.Add(this.txtName);
            this.grpProperties.Controls.Add(this.lblName);
            this.grpProperties.Controls.Add(this.lblVolume);
            this.grpProperties.Controls.Add(this.numVolume);
            this.grpProperties.Controls.Add(this.lblArea);
            this.grpProperties.Controls.Add(this.numArea);
            this.grpProperties.Controls.Add(this.label2);
            this.grpProperties.Controls.Add(this.numHeightBelowGround);
            this.grpProperties.Controls.Add(this.label1);
            this.grpProperties.Controls.Add(this.numHeight);
            this.grpProperties.Controls.Add(this.lblWidth);
            this.grpProperties.Controls.Add(this.numWidth);
            resources.ApplyResources(this.grpProperties, "grpProperties");
            this.grpProperties.Name = "grpProperties";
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
            // lblVolume
            // 
            resources.ApplyResources(this.lblVolume, "lblVolume");
            this.lblVolume.Name = "lblVolume";
            // 
            // numVolume
            // 
            this.numVolume.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numVolume, "numVolume");
            this.numVolume.MaxValue = 500000000D;
            this.numVolume.Name = "numVolume";
            this.numVolume.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Volume;
            // 
            // lblArea
            // 
            resources.ApplyResources(this.lblArea, "lblArea");
            this.lblArea.Name = "lblArea";
            // 
            // numArea
            // 
            this.numArea.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numArea, "numArea");
            this.numArea.MaxValue = 500000000D;
            this.numArea.Name = "numArea";
            this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DistanceSquared;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // numHeightBelowGround
            // 
            this.numHeightBelowGround.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeightBelowGround, "numHeightBelowGround");
            this.numHeightBelowGround.MaxValue = 500000000D;
            this.numHeightBelowGround.Name = "numHeightBelowGround";
            this.numHeightBelowGround.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 500000000D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MaxValue = 5000000D;
            this.numWidth.MinValue = 0.1D;
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            // 
            // TerrainElementRiverPropertiesPage
            // 
            this.Controls.Add(this.grpRepresentation);
            this.Controls.Add(this.grpProperties);
            this.Name = "TerrainElementRiverPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).EndInit();
            this.grpRepresentation.ResumeLayout(false);
            this.grpRepresentation.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpProperties)).EndInit();
            this.grpProperties.ResumeLayout(false);
            this.grpProperties.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numVolume)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numArea)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightBelowGround)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #region Dispose

        protected override void Dispose(bool disposing)
        {
            // The designer components are released only on an explicit Dispose, and the base class
            // then disposes the rest.
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Protected Methods
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // Data is expected to be TerrainElementWaterProperties. Anything else leaves these
            // controls unfilled, but the base init still runs.
            TerrainElementWaterProperties page = Data as TerrainElementWaterProperties;

            if (page != null)
            {
                prvLineProperties.LineProperties = page.LineProps;
                prvFillProperties.FillProperties = page.FillProps;

                // Material --------------------------------------------------------
                if (page.Materials.Count > 0)
                    aecMaterialSelector.InitializeSelection(
                        page.Materials, 0);

                textureTransformSelector.TextureTransform = page.TextureTransform;

                // Properties-------------------------------------------------------- -
                TerrainElementWater wPath = page.Parent as TerrainElementWater;
                // Area and volume are shown only when the settings belong to an existing water
                // element.
                if (wPath != null)
                {
                    // The editor shows total volume as above-ground plus below-ground, e.g. 120 +
                    // 30 = 150.
                    numVolume.Value = wPath.VolumeAboveGround + wPath.VolumeBelowGround;
                    numArea.Value = wPath.Area;
                }
            }

            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Calls that arrive while an update is already running return NoChange and copy
            // nothing.
            if (updatingDialogData)
                return UpdateDialogDataResult.NoChange;

            updatingDialogData = true;

            var page = Data as TerrainElementWaterProperties;
            if (page == null)
            {
                // The flag must be cleared on every exit, otherwise all later updates would return
                // NoOperation.
                updatingDialogData = false;
                return UpdateDialogDataResult.Error;
            }

            UpdateDialogDataResult result;

            // false copies the settings into the controls, and true copies the controls back into
            // the settings.
            if (!updateDialogData)
            {
                numWidth.Value = page.Width;
                numHeight.Value = page.Height;
                numHeightBelowGround.Value = page.HeightBelowGround;
                txtName.Text = page.ObjectName;
                result = UpdateDialogDataResult.UpdatedDialog;
            }
            else
            {
                // Editor values are cast to double. Area and volume are not written back.
                page.Width = (double)numWidth.Value;
                page.Height = (double)numHeight.Value;
                page.HeightBelowGround = (double)numHeightBelowGround.Value;
                page.ObjectName = txtName.Text;
                result = UpdateDialogDataResult.UpdatedData;
            }

            updatingDialogData = false;
            return result;
        }

        #endregion

        #region Events
        private void OnFillChanged(
            object sender,
            CyGUI.Drawing.PropertiesPreviewEventArgs e)
        {
            // Fill edits are reported as a non-visual parameter change.
            OnNonVisualParamChanged(sender, e);
        }

        private void OnLineChanged(
            object sender,
            CyGUI.Drawing.PropertiesPreviewEventArgs e)
        {
            // Line edits are reported the same way as fill edits.
            OnNonVisualParamChanged(sender, e);
        }
        #endregion



    }
}
