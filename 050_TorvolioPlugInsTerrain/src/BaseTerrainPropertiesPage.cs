/*
 * A property page for a BaseTerrainProperties object passed in as Data. It edits the terrain's
 * size, translation, automatic height and segment count, the top and base materials and texture
 * transforms, and the line properties, plus the LevelAboveSea value of the parent BaseTerrain's
 * foil. OnInitDialogPage fills the selectors and numNN once. UpdateDialogData copies the numeric
 * fields between Data and the editors in either direction, and OnFinishedDialogPage writes numNN
 * back unless the dialog was cancelled. Each control's change event is routed by InitializeEvents
 * to a visual, non-visual or visual-sub change handler, and the two adjust buttons rebuild a
 * texture transform from the stored width, depth and translation.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CaltaRa.Elements.Terrain;
using Infragistics.Win.UltraWinEditors;
using System.Drawing.Drawing2D;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore;

namespace Torvolio.Plugins.Terrain
{
    public class BaseTerrainPropertiesPage : CyUserDialogPage
    {
        private UltraGroupBox grpRepresentation;
        private Label lblLineProperties;
        private LinePropertiesPreview linePropertiesPreview;
        private TextureTransformSelector textureTransformSelectorBase;
        private AECMaterialSelector aecMaterialSelectorBase;
        private UltraGroupBox grpDimensions;
        private Label lblWidth;
        private Label lblDepth;
        private Label lblHeight;
        private CheckBox chkAutoHeight;
        private Label lblX;
        private Label lblY;
        private Label lblBase;
        private Label lblTop;
        private TextureTransformSelector textureTransformSelectorTop;
        private AECMaterialSelector aecMaterialSelectorTop;
        private NumericEditor numHeight;
        private NumericEditor numDepth;
        private NumericEditor numWidth;
        private Label lblSegments;
        private NumericEditor numY;
        private NumericEditor numX;
        private NumericEditor numSegments;
        /// <summary>
        /// Owns toolTip1 (created with this container) and is disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Button btnAdjustTop;
        private Button btnAdjustBase;
        private ToolTip toolTip1;
        /// <summary>
        /// Edits the parent BaseTerrain's Foil.FoilProps.LevelAboveSea rather than a
        /// BaseTerrainProperties field; its range is -100 to 10000.
        /// </summary>
        private NumericEditor numNN;
        private Label lblNN;

        public BaseTerrainPropertiesPage()
        {
            InitializeComponent();
            // Must follow InitializeComponent, because the handlers are attached to controls that
            // only exist once that method has created them.
            InitializeEvents();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            BaseTerrainProperties baseTerrainProperties = Data as BaseTerrainProperties;
            if (baseTerrainProperties != null)
            {
                // Both selectors are filled only when there are at least two materials, index 0
                // going to the base and index 1 to the top; with zero or one material they keep
                // their designer state.
                if (baseTerrainProperties.Materials.Count > 1)
                {
                    aecMaterialSelectorBase.InitializeSelection(baseTerrainProperties.Materials, 0);
                    aecMaterialSelectorTop.InitializeSelection(baseTerrainProperties.Materials, 1);
                }
            }
            if (baseTerrainProperties != null)
            {
                linePropertiesPreview.LineProperties = baseTerrainProperties.LineProps;
                textureTransformSelectorTop.TextureTransform = baseTerrainProperties.TextureTransformTop;
                textureTransformSelectorBase.TextureTransform = baseTerrainProperties.TextureTransformBase;
                BaseTerrain baseTerrain = baseTerrainProperties.Parent as BaseTerrain;
                // If the parent is not a BaseTerrain, numNN keeps its designer value of 0, and
                // OnFinishedDialogPage will not write it anywhere.
                if (baseTerrain != null)
                {
                    numNN.Value = baseTerrain.Foil.FoilProps.LevelAboveSea;
                }
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// With updateDialogData false, values flow from Data into the editors (InitFromData); with
        /// true, they flow from the editors into Data (UpdateDialogData).
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Returns None for a nested call, for example when setting an editor's Value below
            // leads back here through its ValueChanged handler.
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.None;
            }

            BaseTerrainProperties baseTerrainProperties = Data as BaseTerrainProperties;

            if (baseTerrainProperties == null)
            {
                // Returns before the flag is set, so a missing Data never leaves the page blocked.
                return UpdateDialogDataResult.Error;
            }

            updatingDialogData = true;
            UpdateDialogDataResult result;
            try
            {
                if (!updateDialogData)
                {
                    numWidth.Value = baseTerrainProperties.Width;
                    numDepth.Value = baseTerrainProperties.Depth;
                    numHeight.Value = baseTerrainProperties.Height;
                    numX.Value = baseTerrainProperties.TranslationX;
                    numY.Value = baseTerrainProperties.TranslationY;
                    chkAutoHeight.Checked = baseTerrainProperties.AutoHeight;
                    numSegments.Value = baseTerrainProperties.Segments;
                    result = UpdateDialogDataResult.InitFromData;
                }
                else
                {
                    baseTerrainProperties.Width = numWidth.Value;
                    baseTerrainProperties.Depth = numDepth.Value;
                    baseTerrainProperties.Height = numHeight.Value;
                    baseTerrainProperties.TranslationX = numX.Value;
                    baseTerrainProperties.TranslationY = numY.Value;
                    baseTerrainProperties.AutoHeight = chkAutoHeight.Checked;
                    // The cast truncates any fraction; numSegments has no decimal places and a
                    // minimum of 1, so it normally holds a whole number of at least 1.
                    baseTerrainProperties.Segments = (int)numSegments.Value;
                    result = UpdateDialogDataResult.UpdateDialogData;
                }
                // Runs in both directions so that numHeight's enabled state always matches the
                // checkbox after a copy.
                UpdateMisc();
            }
            finally
            {
                // Clearing the flag in finally means a throwing setter cannot leave every later
                // call returning None.
                updatingDialogData = false;
            }
            return result;
        }

        private void UpdateMisc()
        {
            // Height is editable only while automatic height is off.
            numHeight.Enabled = !chkAutoHeight.Checked;
        }

        private void linePropertiesPreview_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
        {
            OnNonVisualParamChanged(sender, e);
        }

        #region Mapping

        /// <summary>
        /// Reads Width, Depth and translation from Data, not from the editors, so edits not yet
        /// copied by UpdateDialogData are not used. For example, Width 100, Depth 100, TranslationX
        /// 20 and TranslationY 0 give a scale of (0.01, 0.01) and a move of ((-50-20)/100,
        /// (-50-0)/100) = (-0.7, -0.5).
        /// </summary>
        private void btnAdjustBase_Click(object sender, EventArgs e)
        {
            BaseTerrainProperties baseTerrainProperties = Data as BaseTerrainProperties;
            if (baseTerrainProperties == null)
            {
                return;
            }

            baseTerrainProperties.TextureTransformBase.Reset();
            baseTerrainProperties.TextureTransformBase.Scale(1 / baseTerrainProperties.Width, 1 / baseTerrainProperties.Depth);
            baseTerrainProperties.TextureTransformBase.Move((-0.5 * baseTerrainProperties.Width - baseTerrainProperties.TranslationX) / baseTerrainProperties.Width,
                                                        (-0.5 * baseTerrainProperties.Depth - baseTerrainProperties.TranslationY) / baseTerrainProperties.Depth);

            OnVisualSubParamChanged(this, null);
        }

        /// <summary>
        /// Applies the same reset, scale and move as btnAdjustBase_Click, but to the top texture
        /// transform.
        /// </summary>
        private void btnAdjustTop_Click(object sender, EventArgs e)
        {
            BaseTerrainProperties baseTerrainProperties = Data as BaseTerrainProperties;
            if (baseTerrainProperties == null)
            {
                return;
            }

            baseTerrainProperties.TextureTransformTop.Reset();
            baseTerrainProperties.TextureTransformTop.Scale(1 / baseTerrainProperties.Width, 1 / baseTerrainProperties.Depth);
            baseTerrainProperties.TextureTransformTop.Move((-0.5 * baseTerrainProperties.Width - baseTerrainProperties.TranslationX) / baseTerrainProperties.Width,
                                                        (-0.5 * baseTerrainProperties.Depth - baseTerrainProperties.TranslationY) / baseTerrainProperties.Depth);

            OnVisualSubParamChanged(this, null);
        }

        #endregion

        /// <summary>
        /// Attached in InitializeComponent rather than InitializeEvents; a null Data or a
        /// non-BaseTerrain parent is skipped through the ?. and as chain.
        /// </summary>
        private void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            if (e.Cancel)
            {
                return;
            }

            BaseTerrain baseTerrain = (Data as BaseTerrainProperties)?.Parent as BaseTerrain;
            if (baseTerrain != null)
            {
                baseTerrain.Foil.FoilProps.LevelAboveSea = numNN.Value;
            }
        }

        /// <summary>
        /// Width, depth and height count as visual changes; X, Y, automatic height and segments
        /// count as non-visual; material and texture selectors count as visual sub-changes.
        /// </summary>
        private void InitializeEvents()
        {
            textureTransformSelectorTop.TextureTransformed += new EventHandler(OnVisualSubParamChanged);
            aecMaterialSelectorTop.MaterialChanged += new EventHandler(OnVisualSubParamChanged);
            textureTransformSelectorBase.TextureTransformed += new EventHandler(OnVisualSubParamChanged);
            aecMaterialSelectorBase.MaterialChanged += new EventHandler(OnVisualSubParamChanged);
            linePropertiesPreview.PropertiesChanged += linePropertiesPreview_PropertiesChanged;

            numY.ValueChanged += new EventHandler(OnNonVisualParamChanged);
            numX.ValueChanged += new EventHandler(OnNonVisualParamChanged);
            numHeight.ValueChanged += new EventHandler(OnVisualParamChanged);
            numDepth.ValueChanged += new EventHandler(OnVisualParamChanged);
            numWidth.ValueChanged += new EventHandler(OnVisualParamChanged);
            chkAutoHeight.CheckedChanged += new EventHandler(OnNonVisualParamChanged);
            numSegments.ValueChanged += new System.EventHandler(OnNonVisualParamChanged);
        }

        #region Designer

        /// <summary>
        /// Designer-generated setup: layout and text come from resources, Width and Depth are
        /// limited to 1 to 100000 with a default of 100, X and Y to -1000 to 1000, Height to at
        /// least 0.01, and Segments to at least 1 with a default of 10, and automatic height starts
        /// checked.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseTerrainPropertiesPage));
            this.grpRepresentation = new Infragistics.Win.Misc.UltraGroupBox();
            this.btnAdjustTop = new System.Windows.Forms.Button();
            this.btnAdjustBase = new System.Windows.Forms.Button();
            this.textureTransformSelectorTop = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.aecMaterialSelectorTop = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.lblTop = new System.Windows.Forms.Label();
            this.lblBase = new System.Windows.Forms.Label();
            this.textureTransformSelectorBase = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.aecMaterialSelectorBase = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.lblLineProperties = new System.Windows.Forms.Label();
            this.linePropertiesPreview = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
            this.numNN = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblNN = new System.Windows.Forms.Label();
            this.numSegments = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSegments = new System.Windows.Forms.Label();
            this.numY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblY = new System.Windows.Forms.Label();
            this.lblX = new System.Windows.Forms.Label();
            this.chkAutoHeight = new System.Windows.Forms.CheckBox();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblDepth = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).BeginInit();
            this.grpRepresentation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorBase)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).BeginInit();
            this.grpDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numNN)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSegments)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpRepresentation
            // 
            this.grpRepresentation.Controls.Add(this.btnAdjustTop);
            this.grpRepresentation.Controls.Add(this.btnAdjustBase);
            this.grpRepresentation.Controls.Add(this.textureTransformSelectorTop);
            this.grpRepresentation.Controls.Add(this.aecMaterialSelectorTop);
            this.grpRepresentation.Controls.Add(this.lblTop);
            this.grpRepresentation.Controls.Add(this.lblBase);
            this.grpRepresentation.Controls.Add(this.textureTransformSelectorBase);
            this.grpRepresentation.Controls.Add(this.aecMaterialSelectorBase);
            this.grpRepresentation.Controls.Add(this.lblLineProperties);
            this.grpRepresentation.Controls.Add(this.linePropertiesPreview);
            resources.ApplyResources(this.grpRepresentation, "grpRepresentation");
            this.grpRepresentation.Name = "grpRepresentation";
            // 
            // btnAdjustTop
            // 
            resources.ApplyResources(this.btnAdjustTop, "btnAdjustTop");
            this.btnAdjustTop.Name = "btnAdjustTop";
            this.toolTip1.SetToolTip(this.btnAdjustTop, resources.GetString("btnAdjustTop.ToolTip"));
            this.btnAdjustTop.UseVisualStyleBackColor = true;
            this.btnAdjustTop.Click += new System.EventHandler(this.btnAdjustTop_Click);
            // 
            // btnAdjustBase
            // 
            resources.ApplyResources(this.btnAdjustBase, "btnAdjustBase");
            this.btnAdjustBase.Name = "btnAdjustBase";
            this.toolTip1.SetToolTip(this.btnAdjustBase, resources.GetString("btnAdjustBase.ToolTip"));
            this.btnAdjustBase.UseVisualStyleBackColor = true;
            this.btnAdjustBase.Click += new System.EventHandler(this.btnAdjustBase_Click);
            // 
            // textureTransformSelectorTop
            // 
            resources.ApplyResources(this.textureTransformSelectorTop, "textureTransformSelectorTop");
            this.textureTransformSelectorTop.Name = "textureTransformSelectorTop";
            this.textureTransformSelectorTop.TextureTransform = null;
            // 
            // aecMaterialSelectorTop
            // 
            this.aecMaterialSelectorTop.DynamicList = false;
            resources.ApplyResources(this.aecMaterialSelectorTop, "aecMaterialSelectorTop");
            this.aecMaterialSelectorTop.Name = "aecMaterialSelectorTop";
            // 
            // lblTop
            // 
            resources.ApplyResources(this.lblTop, "lblTop");
            this.lblTop.Name = "lblTop";
            // 
            // lblBase
            // 
            resources.ApplyResources(this.lblBase, "lblBase");
            this.lblBase.Name = "lblBase";
            // 
            // textureTransformSelectorBase
            // 
            resources.ApplyResources(this.textureTransformSelectorBase, "textureTransformSelectorBase");
            this.textureTransformSelectorBase.Name = "textureTransformSelectorBase";
            this.textureTransformSelectorBase.TextureTransform = null;
            // 
            // aecMaterialSelectorBase
            // 
            this.aecMaterialSelectorBase.DynamicList = false;
            resources.ApplyResources(this.aecMaterialSelectorBase, "aecMaterialSelectorBase");
            this.aecMaterialSelectorBase.Name = "aecMaterialSelectorBase";
            // 
            // lblLineProperties
            // 
            resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
            this.lblLineProperties.Name = "lblLineProperties";
            // 
            // linePropertiesPreview
            // 
            this.linePropertiesPreview.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.linePropertiesPreview, "prvLineProperties");
            this.linePropertiesPreview.Name = "prvLineProperties";
            // 
            // grpDimensions
            // 
            this.grpDimensions.Controls.Add(this.numNN);
            this.grpDimensions.Controls.Add(this.lblNN);
            this.grpDimensions.Controls.Add(this.numSegments);
            this.grpDimensions.Controls.Add(this.lblSegments);
            this.grpDimensions.Controls.Add(this.numY);
            this.grpDimensions.Controls.Add(this.numX);
            this.grpDimensions.Controls.Add(this.numHeight);
            this.grpDimensions.Controls.Add(this.numDepth);
            this.grpDimensions.Controls.Add(this.numWidth);
            this.grpDimensions.Controls.Add(this.lblY);
            this.grpDimensions.Controls.Add(this.lblX);
            this.grpDimensions.Controls.Add(this.chkAutoHeight);
            this.grpDimensions.Controls.Add(this.lblHeight);
            this.grpDimensions.Controls.Add(this.lblDepth);
            this.grpDimensions.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.grpDimensions, "grpDimensions");
            this.grpDimensions.Name = "grpDimensions";
            // 
            // numNN
            // 
            this.numNN.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numNN, "numNN");
            this.numNN.MaxValue = 10000D;
            this.numNN.MinValue = -100D;
            this.numNN.Name = "numNN";
            this.numNN.Value = 0D;
            this.numNN.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // lblNN
            // 
            resources.ApplyResources(this.lblNN, "lblNN");
            this.lblNN.Name = "lblNN";
            // 
            // numSegments
            // 
            this.numSegments.BackColor = System.Drawing.Color.Transparent;
            this.numSegments.DecimalPlaces = 0;
            resources.ApplyResources(this.numSegments, "numSegments");
            this.numSegments.MinValue = 1D;
            this.numSegments.Name = "numSegments";
            this.numSegments.Value = 10D;
            // 
            // lblSegments
            // 
            resources.ApplyResources(this.lblSegments, "lblSegments");
            this.lblSegments.Name = "lblSegments";
            // 
            // numY
            // 
            this.numY.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numY, "numY");
            this.numY.MaxValue = 1000D;
            this.numY.MinValue = -1000D;
            this.numY.Name = "numY";
            this.numY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // numX
            // 
            this.numX.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numX, "numX");
            this.numX.MaxValue = 1000D;
            this.numX.MinValue = -1000D;
            this.numX.Name = "numX";
            this.numX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MinValue = 0.01D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // numDepth
            // 
            this.numDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDepth, "numDepth");
            this.numDepth.MaxValue = 100000D;
            this.numDepth.MinValue = 1D;
            this.numDepth.Name = "numDepth";
            this.numDepth.Value = 100D;
            this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MaxValue = 100000D;
            this.numWidth.MinValue = 1D;
            this.numWidth.Name = "numWidth";
            this.numWidth.Value = 100D;
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // lblY
            // 
            resources.ApplyResources(this.lblY, "lblY");
            this.lblY.Name = "lblY";
            // 
            // lblX
            // 
            resources.ApplyResources(this.lblX, "lblX");
            this.lblX.Name = "lblX";
            // 
            // chkAutoHeight
            // 
            resources.ApplyResources(this.chkAutoHeight, "chkAutoHeight");
            this.chkAutoHeight.Checked = true;
            this.chkAutoHeight.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAutoHeight.Name = "chkAutoHeight";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.Name = "lblDepth";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // BaseTerrainPropertiesPage
            // 
            this.Controls.Add(this.grpRepresentation);
            this.Controls.Add(this.grpDimensions);
            this.Name = "BaseTerrainPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.FinishedDialogPage += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.OnFinishedDialogPage);
            ((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).EndInit();
            this.grpRepresentation.ResumeLayout(false);
            this.grpRepresentation.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorBase)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).EndInit();
            this.grpDimensions.ResumeLayout(false);
            this.grpDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numNN)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSegments)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
