/*
 * Dialog page for a terrace's properties, with a representation group and a properties group. The
 * representation group holds line and fill previews, a material selector and a texture transform.
 * The properties group holds name, height, height below ground, volume and area. OnInitDialogPage
 * fills the representation controls from Data, and the volume and area from the terrace that owns
 * those properties. UpdateDialogData moves height, height below ground and name between Data and
 * the controls in the direction its flag selects, and a guard flag stops nested calls. Edits in
 * either preview are passed on as non-visual changes, while volume and area only flow from the
 * element into the controls.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

using uia = Infragistics.Win;
using uim = Infragistics.Win.Misc;
using uic = Infragistics.Shared;
using uie = Infragistics.Win.UltraWinEditors;

namespace Torvolio.Plugins.Terrain
{
    /// <exclude></exclude>
    public partial class TerrainElementTerracePropertiesPage : Torvolio.CyGUI.Base.CyUserDialogPage
    {
        private Infragistics.Win.Misc.UltraGroupBox grpRepresentation;
        private Torvolio.CyCore.Graphics2D.FillPropertiesPreview prvFillProperties;
        private System.Windows.Forms.Label lblFill;
        private System.Windows.Forms.Label lblLineProperties;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
        private System.Windows.Forms.Label lblMaterial;
        private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
        private Torvolio.CaltaRa.Materials.AECMaterialSelector aecMaterialSelector;
        /// <summary>
        /// Disposed in Dispose when it is set.
        /// </summary>
        private IContainer components;
        private Infragistics.Win.Misc.UltraGroupBox grpProperties;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.Label lblVolume;
        /// <summary>
        /// Filled in OnInitDialogPage with above-ground plus below-ground volume; never written
        /// back.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numVolume;
        private System.Windows.Forms.Label lblArea;
        /// <summary>
        /// Filled from the terrace area in OnInitDialogPage; never written back.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numArea;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// Exchanged with HeightBelowGround in both directions by UpdateDialogData.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numHeightBelowGround;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Exchanged with Height in both directions by UpdateDialogData.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;

        public TerrainElementTerracePropertiesPage()
        {
            // InitializeComponent must run first, because EventHookup subscribes to preview
            // controls that it creates.
            InitializeComponent();
            EventHookup();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, Torvolio.CyGUI.Base.CyInitDialogEventArgs e)
        {
            // When Data holds some other type, nothing on the page is filled, but the base handler
            // still runs.
            var aecProps = Data as Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerraceProperties;
            if (aecProps != null)
            {
                prvLineProperties.LineProperties = aecProps.LineProps;
                prvFillProperties.FillProperties = aecProps.FillProps;

                // The material selector is initialised only when there is at least one material,
                // and with the first material.
                if (aecProps.Materials.Count > 0)
                    aecMaterialSelector.InitializeSelection(aecProps.Materials, 0);
                // Always assigned when the properties are present, even when no material was
                // selected above.
                textureTransformSelector.TextureTransform = aecProps.TextureTransform;

                // Volume and area come from the owning terrace, not from the properties: with 12
                // above ground and 3 below, the volume box shows 15.
                var terrace = aecProps.Parent as Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerrace;
                if(terrace != null)
                {
                    numVolume.Value = terrace.VolumeAboveGround + terrace.VolumeBelowGround;
                    numArea.Value = terrace.Area;
                }
            }

            // The base handler runs after the controls are set.
            base.OnInitDialogPage(sender, e);
        }

        protected override Torvolio.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Only update, if not already done.
            if (updatingDialogData == true)
                return Torvolio.CyGUI.Base.UpdateDialogDataResult.Continue;

            // Set before any work, so a nested call made while this one runs returns Continue at
            // once.
            updatingDialogData = true;

            var terraceProps = Data as Torvolio.CaltaRa.Elements.Terrain.TerrainElementTerraceProperties;
            if (terraceProps == null)
            {
                // Clear the flag before leaving, or every later update would return NoOperation
                // without doing anything.
                updatingDialogData = false;
                return Torvolio.CyGUI.Base.UpdateDialogDataResult.Error;
            }

            var result = Torvolio.CyGUI.Base.UpdateDialogDataResult.Continue;

            // false copies the data into the controls and reports UpdateControls; true copies the
            // controls into the data and reports Update.
            if (updateDialogData == false)
            {
                // Data -> Controls
                numHeight.Value = terraceProps.Height;
                numHeightBelowGround.Value = terraceProps.HeightBelowGround;
                txtName.Text = terraceProps.ObjectName;
                result = Torvolio.CyGUI.Base.UpdateDialogDataResult.UpdateControls;
            }
            else
            {
                // Controls -> Data
                terraceProps.Height = numHeight.Value;
                terraceProps.HeightBelowGround = numHeightBelowGround.Value;
                terraceProps.ObjectName = txtName.Text;
                result = Torvolio.CyGUI.Base.UpdateDialogDataResult.Update;
            }

            // Cleared in both directions, so later updates are not skipped.
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Both preview handlers pass non-visual changes to the page, so the dialog learns about
        /// line or fill edits.
        /// </summary>
        /// <summary>
        /// Line and fill edits are reported through the non-visual change path.
        /// </summary>
        private void EventHookup()
        {
            prvLineProperties.PropertiesChanged += pvLineProperties_NonVisualParamChanged;
            prvFillProperties.PropertiesChanged += pvLinesFillProperties_NonVisualParamChanged;
        }

        /// <summary>
        /// Both handlers pass the original sender and arguments unchanged to
        /// OnNonVisualParamChanged.
        /// </summary>
        void pvLinesFillProperties_NonVisualParamChanged(object sender, Torvolio.CyGUI.Drawing.PropertiesPreviewEventArgs e)
        {
            OnNonVisualParamChanged(sender, e);
        }

        void pvLineProperties_NonVisualParamChanged(object sender, Torvolio.CyGUI.Drawing.PropertiesPreviewEventArgs e)
        {
            OnNonVisualParamChanged(sender, e);
        }


        #region Component Designer generated code
        /// <summary>
        /// Designer layout: ApplyResources supplies positions and texts from the page's resources.
        /// The four numeric editors get a maximum of 5E+09 and volume, area or length units. Each
        /// BeginInit and SuspendLayout is matched by an EndInit and ResumeLayout at the end.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TerrainElementTerracePropertiesPage));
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
            ((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).BeginInit();
            this.grpRepresentation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpProperties)).BeginInit();
            this.grpProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numVolume)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numArea)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightBelowGround)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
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
            this.numVolume.MaxValue = 5E+09;
            this.numVolume.Name = "numVolume";
            this.numVolume.ValueType = Torvolio.CyGUI.Controls.NumericValueType.VolumeUnits;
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
            this.numArea.MaxValue = 5E+09;
            this.numArea.Name = "numArea";
            this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.AreaUnits;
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
            this.numHeightBelowGround.MaxValue = 5E+09;
            this.numHeightBelowGround.Name = "numHeightBelowGround";
            this.numHeightBelowGround.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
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
            this.numHeight.MaxValue = 5E+09;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // TerrainElementTerracePropertiesPage
            // 
            this.Controls.Add(this.grpProperties);
            this.Controls.Add(this.grpRepresentation);
            this.Name = "TerrainElementTerracePropertiesPage";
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
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
