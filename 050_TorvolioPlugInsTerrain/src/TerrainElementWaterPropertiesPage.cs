/*
 * A property page for a water terrain element. It has a representation group with line and fill
 * previews, a material selector and a texture transform, and a properties group with name, volume,
 * area, height and height below ground. OnInitDialogPage fills the representation controls from
 * the page data, and fills volume and area from the water element that owns that data.
 * UpdateDialogData moves only height, height below ground and name between the controls and the
 * data, in the direction its flag chooses. Edits in the line and fill previews are reported to the
 * base page as non-visual parameter changes.
 */
namespace Torvolio.Plugins.Terrain
{
    using Torvolio.CaltaRa.Elements.Terrain;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore.Graphics2D;
    using Torvolio.CyCore.Graphics3D;
    using Torvolio.CyCore.Hatchures;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyGUI.Drawing;
    using Torvolio.CyMath;
    using Infragistics.Win.Misc;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class TerrainElementWaterPropertiesPage : CyUserDialogPage
    {
        private UltraGroupBox grpRepresentation;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
        private System.Windows.Forms.Label lblFill;
        private System.Windows.Forms.Label lblLineProperties;
        private Torvolio.CyCore.Graphics2D.FillPropertiesPreview prvFillProperties;
        private System.Windows.Forms.Label lblMaterial;
        private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
        private Torvolio.CaltaRa.Materials.AECMaterialSelector aecMaterialSelector;
        private IContainer components;
        private UltraGroupBox grpProperties;
        private TextBox txtName;
        private Label lblName;
        private Label lblVolume;
        private NumericEditor numVolume;
        private Label lblArea;
        private NumericEditor numArea;
        private Label label2;
        private NumericEditor numHeightBelowGround;
        private Label label1;
        private NumericEditor numHeight;

        /// <summary>
        /// Resources are applied after InitializeComponent because the controls they target must
        /// already exist.
        /// </summary>
        public TerrainElementWaterPropertiesPage()
        {
            InitializeComponent();
            ResourceHelper.ApplyResources(this);
        }

        protected override void Dispose(bool disposing)
        {
            // The null check covers the case where no component container was created, leaving
            // only the base disposal.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the control tree inside BeginInit/SuspendLayout and EndInit/ResumeLayout pairs,
        /// so layout and initialization run once after every control is added and has its localized
        /// resources. Each numeric editor is capped at 50,000000.0, and its ValueType selects the
        /// kind of unit it shows.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager manager = new ComponentResourceManager(typeof(Torvolio.Plugins.Terrain.TerrainElementWaterPropertiesPage));
            this.grpRepresentation = new UltraGroupBox();
            this.lblMaterial = new System.Windows.Forms.Label();
            this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.prvFillProperties = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
            this.lblFill = new System.Windows.Forms.Label();
            this.lblLineProperties = new System.Windows.Forms.Label();
            this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.grpProperties = new UltraGroupBox();
            this.txtName = new TextBox();
            this.lblName = new Label();
            this.lblVolume = new Label();
            this.numVolume = new NumericEditor();
            this.lblArea = new Label();
            this.numArea = new NumericEditor();
            this.label2 = new Label();
            this.numHeightBelowGround = new NumericEditor();
            this.label1 = new Label();
            this.numHeight = new NumericEditor();
            this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            ((ISupportInitialize) this.grpRepresentation).BeginInit();
            this.grpRepresentation.SuspendLayout();
            ((ISupportInitialize) this.grpProperties).BeginInit();
            this.grpProperties.SuspendLayout();
            ((ISupportInitialize) this.numVolume).BeginInit();
            ((ISupportInitialize) this.numArea).BeginInit();
            ((ISupportInitialize) this.numHeightBelowGround).BeginInit();
            ((ISupportInitialize) this.numHeight).BeginInit();
            ((ISupportInitialize) this.aecMaterialSelector).BeginInit();
            ((ISupportInitialize) this).BeginInit();
            this.SuspendLayout();
            this.grpRepresentation.Controls.Add(this.lblMaterial);
            this.grpRepresentation.Controls.Add(this.textureTransformSelector);
            this.grpRepresentation.Controls.Add(this.aecMaterialSelector);
            this.grpRepresentation.Controls.Add(this.prvFillProperties);
            this.grpRepresentation.Controls.Add(this.lblFill);
            this.grpRepresentation.Controls.Add(this.lblLineProperties);
            this.grpRepresentation.Controls.Add(this.prvLineProperties);
            manager.ApplyResources(this.grpRepresentation, "grpRepresentation");
            this.grpRepresentation.Name = "grpRepresentation";
            manager.ApplyResources(this.lblMaterial, "lblMaterial");
            this.lblMaterial.Name = "lblMaterial";
            manager.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
            this.textureTransformSelector.Name = "textureTransformSelector";
            this.textureTransformSelector.TextureTransform = null;
            this.prvFillProperties.Cursor = Cursors.Hand;
            this.prvFillProperties.FillProperties = null;
            manager.ApplyResources(this.prvFillProperties, "prvFillProperties");
            this.prvFillProperties.Name = "prvFillProperties";
            this.prvFillProperties.PropertiesChanged += this.prvFillProperties_PropertiesChanged;
            manager.ApplyResources(this.lblFill, "lblFill");
            this.lblFill.Name = "lblFill";
            manager.ApplyResources(this.lblLineProperties, "lblLineProperties");
            this.lblLineProperties.Name = "lblLineProperties";
            this.prvLineProperties.Cursor = Cursors.Hand;
            manager.ApplyResources(this.prvLineProperties, "prvLineProperties");
            this.prvLineProperties.Name = "prvLineProperties";
            this.prvLineProperties.PropertiesChanged += this.prvLineProperties_PropertiesChanged;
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
            manager.ApplyResources(this.grpProperties, "grpProperties");
            this.grpProperties.Name = "grpProperties";
            manager.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            manager.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            manager.ApplyResources(this.lblVolume, "lblVolume");
            this.lblVolume.Name = "lblVolume";
            this.numVolume.BackColor = System.Drawing.Color.Transparent;
            manager.ApplyResources(this.numVolume, "numVolume");
            this.numVolume.MaxValue = 50000000.0;
            this.numVolume.Name = "numVolume";
            this.numVolume.ValueType = NumericValueType.Volume;
            manager.ApplyResources(this.lblArea, "lblArea");
            this.lblArea.Name = "lblArea";
            this.numArea.BackColor = System.Drawing.Color.Transparent;
            manager.ApplyResources(this.numArea, "numArea");
            this.numArea.MaxValue = 50000000.0;
            this.numArea.Name = "numArea";
            this.numArea.ValueType = NumericValueType.Area;
            manager.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.numHeightBelowGround.BackColor = System.Drawing.Color.Transparent;
            manager.ApplyResources(this.numHeightBelowGround, "numHeightBelowGround");
            this.numHeightBelowGround.MaxValue = 50000000.0;
            this.numHeightBelowGround.Name = "numHeightBelowGround";
            this.numHeightBelowGround.ValueType = NumericValueType.Length;
            manager.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            manager.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 50000000.0;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = NumericValueType.Length;
            this.aecMaterialSelector.DynamicList = false;
            manager.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
            this.aecMaterialSelector.Name = "aecMaterialSelector";
            base.Controls.Add(this.grpProperties);
            base.Controls.Add(this.grpRepresentation);
            this.Name = "TerrainElementWaterPropertiesPage";
            manager.ApplyResources(this, "$this");
            ((ISupportInitialize) this.grpRepresentation).EndInit();
            this.grpRepresentation.ResumeLayout(false);
            this.grpRepresentation.PerformLayout();
            ((ISupportInitialize) this.grpProperties).EndInit();
            this.grpProperties.ResumeLayout(false);
            this.grpProperties.PerformLayout();
            ((ISupportInitialize) this.numVolume).EndInit();
            ((ISupportInitialize) this.numArea).EndInit();
            ((ISupportInitialize) this.numHeightBelowGround).EndInit();
            ((ISupportInitialize) this.numHeight).EndInit();
            ((ISupportInitialize) this.aecMaterialSelector).EndInit();
            ((ISupportInitialize) this).EndInit();
            this.ResumeLayout(false);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // If Data is not water properties, no control is filled, but the base handler still
            // runs.
            TerrainElementWaterProperties properties = base.Data as TerrainElementWaterProperties;
            if (properties != null)
            {
                this.prvLineProperties.LineProperties = properties.LineProps;
                this.prvFillProperties.FillProperties = properties.FillProps;
                // The selector is only initialized for a non-empty material list, and it selects
                // the first entry.
                if (properties.Materials.Count > 0)
                {
                    this.aecMaterialSelector.InitializeSelection(properties.Materials, 0);
                }
                this.textureTransformSelector.TextureTransform = properties.TextureTransform;
                TerrainElementWater parent = properties.Parent as TerrainElementWater;
                if (parent != null)
                {
                    // The displayed volume is the sum of both parts; for example, 120 above ground
                    // and 30 below gives 150.
                    this.numVolume.Value = parent.VolumeAboveGround + parent.VolumeBelowGround;
                    this.numArea.Value = parent.Area;
                }
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Both preview handlers forward the change unchanged to the base page's non-visual change
        /// handling.
        /// </summary>
        private void prvFillProperties_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
        {
            base.OnNonVisualParamChanged(sender, e);
        }

        private void prvLineProperties_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
        {
            base.OnNonVisualParamChanged(sender, e);
        }

        /// <summary>
        /// With updateDialogData true, control values are copied into the data and Update is
        /// returned; with false, the data is copied into the controls and Reload is returned.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Setting a control value can raise change events that call back in here; the flag
            // turns such a nested call into a NoOperation instead of a second copy.
            if (base.updatingDialogData)
            {
                return UpdateDialogDataResult.Error;
            }
            base.updatingDialogData = true;
            TerrainElementWaterProperties data = base.Data as TerrainElementWaterProperties;
            if (data == null)
            {
                // The flag must be cleared on every return, or all later updates would stop with
                // NoOperation.
                base.updatingDialogData = false;
                // Without water properties there is nothing to copy, so the call returns Warning.
                return UpdateDialogDataResult.Warning;
            }
            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                // Volume and area are display values only; they are never written back here.
                data.Height = this.numHeight.Value;
                data.HeightBelowGround = this.numHeightBelowGround.Value;
                data.ObjectName = this.txtName.Text;
                result = UpdateDialogDataResult.Update;
            }
            else
            {
                this.numHeight.Value = data.Height;
                this.numHeightBelowGround.Value = data.HeightBelowGround;
                this.txtName.Text = data.ObjectName;
                result = UpdateDialogDataResult.Reload;
            }
            base.updatingDialogData = false;
            return result;
        }
    }
}
