/*
 * Edits a chimney's settings on a dialog page: width, depth and rotation, a fixed or above-ridge
 * height, flues and ventilation, outer and per-story inner materials with their texture
 * transforms, the line style and an optional 2D symbol. OnInitDialogPage fills the material,
 * texture and story controls from the BaseChimneyProperties held in Data. UpdateDialogData then
 * copies the remaining values between the controls and that object, in either direction. The
 * updatingDialogData flag is shared by these methods and the story handler, so that control
 * changes made by the code itself are not taken as user edits. OnFinishingDialogPage checks that
 * the flues fit before an OK is accepted.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCore;
using Torvolio.CySolid;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;

namespace Torvolio.PlugIns.ConstructionalParts.Chimney
{
    public partial class ChimneyPropertiesPage : Torvolio.CyGUI.Base.CyUserDialogPage
    {
        #region Ui components

        private Infragistics.Win.Misc.UltraGroupBox grpGeometry;
        private Infragistics.Win.Misc.UltraGroupBox grpDimensions;
        private RadioButton optHeightFixed;
        private Label lblHeight;
        private NumericEditor edtRotation;
        private Label lblRotation;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox1;
        private Label label5;
        private NumericEditor edtDepth;
        private NumericEditor edtWidth;
        private Label label6;
        private CheckBox chkVentilation;
        private NumericEditor edtFlueDimension;
        private NumericEditor edtFluesCount;
        private Label lblDiameter;
        private Label label2;
        private AECMaterialSelector aecMaterialSelector1;
        private AECMaterialSelector aecMaterialSelector2;
        private TextureTransformSelector innerTextureTransformSelector;
        private TextureTransformSelector outerTextureTransformSelector;
        private View2DControl view2DControl1;
        private Infragistics.Win.Misc.UltraButton btnLoadSymbol;
        private CheckBox chkWithSymbol;
        private ToolTip toolTip1;
        private ComboBox cboStories;
        private Infragistics.Win.Misc.UltraGroupBox grpInnerMaterials;
        private Infragistics.Win.Misc.UltraGroupBox grpMaterialOutside;
        private Infragistics.Win.Misc.UltraGroupBox grpMaterial;
        private Label lblSelectStory;
        private CheckBox chkAllStories;
        private Label lblLineProperties;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
        private RadioButton optHeightAboveRidge;
        private NumericEditor edtHeightAboveRidge;
        private NumericEditor edtHeightFixed;
        private System.ComponentModel.IContainer components;

        #endregion

        #region Constructors

        public ChimneyPropertiesPage()
            : this(false)
        {
        }

        /// <summary>
        /// With preInitialize set, only the page size and caption are read from the resources and
        /// no controls are built; PostInitialize builds them later by calling InitializeDialog.
        /// Without it, the controls are built at once.
        /// </summary>
        public ChimneyPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                // get designer generated data with the 1st initialization
                preInitialized = true;
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ChimneyPropertiesPage));
                this.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
                this.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                InitializeDialog();
            }
        }

        #endregion

        #region Implementation

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        public override void PostInitialize()
        {
            base.PostInitialize();

            InitializeDialog();
        }

        /// <summary>
        /// Keeps the enabled states in line with the option buttons and check boxes. It must run
        /// after any change to those controls, and only after the dialog values have been written.
        /// </summary>
        /// <summary>
        /// Builds the controls and connects their change events: sizes and options change the
        /// chimney's shape, the line style only its drawing.
        /// </summary>
        private void InitializeDialog()
        {
            InitializeComponent();
            EventHandler visual = new EventHandler(this.OnVisualParamChanged);
            edtWidth.ValueChanged += visual;
            edtDepth.ValueChanged += visual;
            edtRotation.ValueChanged += visual;
            edtFluesCount.ValueChanged += visual;
            edtFlueDimension.ValueChanged += visual;
            edtHeightFixed.ValueChanged += visual;
            edtHeightAboveRidge.ValueChanged += visual;
            optHeightAboveRidge.CheckedChanged += visual;
            chkVentilation.CheckedChanged += visual;
            chkAllStories.CheckedChanged += visual;
            // The symbol handler is subscribed before the shared handler, so the symbol is added
            // to the preview before OnVisualParamChanged runs for the same click.
            chkWithSymbol.CheckedChanged += new EventHandler(this.chkWithSymbol_CheckedChanged);
            chkWithSymbol.CheckedChanged += visual;
            aecMaterialSelector1.MaterialChanged += new EventHandler(this.OnMaterialChanged);
            aecMaterialSelector2.MaterialChanged += new EventHandler(this.OnMaterialChanged);
            innerTextureTransformSelector.TextureTransformed += new EventHandler(this.OnTextureTransformed);
            outerTextureTransformSelector.TextureTransformed += new EventHandler(this.OnTextureTransformed);
            // The anonymous delegate forwards the preview's PropertiesPreviewEventArgs event to
            // the non-visual handler.
            prvLineProperties.PropertiesChanged += delegate(object sender, Torvolio.CyGUI.Drawing.PropertiesPreviewEventArgs e) { OnNonVisualParamChanged(sender, e); };
        }

        void UpdateUI()
        {
            // The above-ridge button decides the height mode, and the fixed button is forced to
            // its opposite.
            optHeightFixed.Checked = !optHeightAboveRidge.Checked;

            edtHeightAboveRidge.Enabled = optHeightAboveRidge.Checked;
            edtHeightFixed.Enabled = optHeightFixed.Checked;

            view2DControl1.Enabled = chkWithSymbol.Checked;
            btnLoadSymbol.Enabled = chkWithSymbol.Checked;

            // The story box is only touched once chkAllStories has been enabled by
            // OnInitDialogPage, which happens only for buildings with more than one story.
            if (chkAllStories.Enabled)
                cboStories.Enabled = !chkAllStories.Checked;

            // The line-style preview and its label are enabled only while no symbol is used.
            this.prvLineProperties.Enabled = !this.chkWithSymbol.Checked;

            lblLineProperties.Enabled = this.prvLineProperties.Enabled;
        }

        #endregion

        #region Handling of the chimney properties dialog component

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            BaseChimneyProperties props = this.Data as BaseChimneyProperties;
            if (props == null)
                return;

            // Set while the selectors and the story list are filled, so that
            // cboStories_SelectedIndexChanged ignores the SelectedIndex = 0 assignment below.
            this.updatingDialogData = true;

            // initialize material selectors
            if (props.Materials.Count > 0)
                aecMaterialSelector1.InitializeSelection(props.Materials, 0);	// outside

            // Materials index 0 holds the outside material and index 1 the first inner one. Each
            // selector is set up only when its entry exists. The texture transforms below follow
            // the same layout: 0 is outer and 1 is inner.
            if (props.Materials.Count > 1)
                aecMaterialSelector2.InitializeSelection(props.Materials, 1);	// inside

            this.prvLineProperties.LineProperties = props.LineProps;

            // texture transforms
            if (props.TextureTransformList.Count > 0)
                outerTextureTransformSelector.TextureTransform = props.TextureTransformList[0];

            if (props.TextureTransformList.Count > 1)
                innerTextureTransformSelector.TextureTransform = props.TextureTransformList[1];

            //get parent (BaseChimney)

            BaseChimney baseChimney = this.Data.Parent as BaseChimney;
            if (baseChimney != null)
            {
                // Story names come from the current building of the chimney's document, so combo
                // index i matches building.Stories[i].
                BBuilding building = AECManager.GetEnvironment(baseChimney.Document).CurrentBuilding;

                // With one story the story controls keep their designer state and the list stays
                // empty.
                if (building.Stories.Count > 1)
                {
                    cboStories.Enabled = true;
                    lblSelectStory.Enabled = true;
                    chkAllStories.Enabled = true;

                    //fill combobox
                    for (int i = 0; i < building.Stories.Count; i++)
                    {
                        cboStories.Items.Add(building.Stories[i].Props.ObjectName);
                    }

                    //select first item
                    cboStories.SelectedIndex = 0;
                }
            }

            updatingDialogData = false;

            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A nested call, for example from a change event raised while this method writes the
            // controls, returns None and changes nothing.
            if (updatingDialogData)
                return UpdateDialogDataResult.None;

            BaseChimneyProperties props = this.Data as BaseChimneyProperties;
            if (props == null)
                return UpdateDialogDataResult.NotSupported;

            updatingDialogData = true;

            UpdateDialogDataResult result;

            if (updateDialogData)
            {
                // -1 means no story is stored. Otherwise the combo index is kept; for example,
                // chkAllStories checked with the third story selected stores 2.
                props.DefaultMaterialStoryID = chkAllStories.Checked ? cboStories.SelectedIndex : -1;

                props.Width = edtWidth.Value;
                props.Depth = edtDepth.Value;

                // Only the height of the chosen mode is written, and the other one keeps its
                // earlier value. FixedHeight records which of the two applies.
                if (optHeightFixed.Checked)
                {
                    props.Height = edtHeightFixed.Value;
                    props.FixedHeight = true;
                }
                else
                {
                    props.RidgeHeight = edtHeightAboveRidge.Value;
                    props.FixedHeight = false;
                }

                props.Rotation = edtRotation.Value;

                props.WithVentilation = chkVentilation.Checked;
                props.FlueDimension = edtFlueDimension.Value;
                // The cast drops any fraction; the editor shows no decimals and has a minimum of
                // 1.
                props.FluesCount = (int)edtFluesCount.Value;

                props.UseSymbol = chkWithSymbol.Checked;

                result = UpdateDialogDataResult.UpdateObject;
            }
            else
            {
                // This is the reverse direction: each stored value is loaded into its control.
                optHeightFixed.Checked = props.FixedHeight;

                edtWidth.Value = props.Width;
                edtDepth.Value = props.Depth;

                edtHeightFixed.Value = props.Height;
                edtHeightAboveRidge.Value = props.RidgeHeight;

                edtRotation.Value = props.Rotation;

                chkVentilation.Checked = props.WithVentilation;
                edtFlueDimension.Value = props.FlueDimension;
                edtFluesCount.Value = props.FluesCount;

                chkWithSymbol.Checked = props.UseSymbol;

                chkAllStories.Checked = props.DefaultMaterialStoryID >= 0;
                // A stored index outside the list, such as 5 with three stories, still checks
                // chkAllStories but leaves the selection as it was.
                if (props.DefaultMaterialStoryID >= 0 && props.DefaultMaterialStoryID < cboStories.Items.Count)
                    cboStories.SelectedIndex = props.DefaultMaterialStoryID;

                result = UpdateDialogDataResult.UpdateDialog;
            }

            // Runs in both directions after the values are in place, so the enabled states match
            // them.
            UpdateUI();

            updatingDialogData = false;

            return result;
        }

        protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            BaseChimneyProperties props = Data as BaseChimneyProperties;
            // The checks read the stored properties, not the editors, so the values must already
            // have been written by UpdateDialogData. Cancel and other results skip validation.
            if (props != null && e.Result == DialogResult.OK)
            {
                // The width must exceed all flues plus the ventilation width when ventilation is
                // on. For example, 2 flues of 0.2 with a ventilation width of 0.1 need more than
                // 0.5: a width of 0.5 is rejected and 0.51 passes.
                if (props.Width <= props.FluesCount * props.FlueDimension + (props.WithVentilation ? props.VentilationWidth : 0))
                {
                    MessageBox.Show(ResourceHelper.GetString("msgChimneyWidthToSmall"));
                    this.edtWidth.Focus();
                    // Cancelling keeps the page open, with the editor for the failing value
                    // focused.
                    e.Cancel = true;
                }
                else if (props.Depth <= props.FlueDimension)
                {
                    MessageBox.Show(ResourceHelper.GetString("msgChimneyDepthToSmall"));
                    this.edtDepth.Focus();
                    e.Cancel = true;
                }
            }
            base.OnFinishingDialogPage(sender, e);
        }

        private void btnLoadSymbol_Click(object sender, EventArgs e)
        {
            BaseChimneyProperties props = Data as BaseChimneyProperties;
            if (props == null)
                return;
            
            try
            {
                CyOpenFileDialog dlg = new CyOpenFileDialog(CyFileType.Symbol3D);
                // The dialog opens in the default path registered for 3D symbol files.
                dlg.InitialFolder = new FileSystemFolder(IOManager.IORegistry[CyFileType.Symbol3D].DefaultPaths.GetDefaultPath());
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    props.SymbolFile = dlg.ChosenFile;
                    view2DControl1.Visible = true;
                    view2DControl1.ClearView();
                    // The preview is cleared first, so it shows only the newly loaded symbol.
                    view2DControl1.Add(props.Symbol, true, false);
                    view2DControl1.BackColor = this.BackColor;
                    // Reports the change so that the page reacts to the new symbol file.
                    OnDialogPageChanged(sender, e);
                }
            }
            catch (Exception x)
            {
                // Any failure while choosing or loading the symbol is only logged at debugging
                // level; the user sees no message.
                Logging.Log(this, "btnLoadSymbol_Click", x, LoggingType.Debugging);
            }
        }

        private void cboStories_SelectedIndexChanged(object sender, EventArgs e)
        {
            if(updatingDialogData)
                return;

            BaseChimneyProperties props = Data as BaseChimneyProperties;
            
            if (props != null)
            {
                // Index 0 of Materials is the outside material, so story i maps to material i + 1.
                // For example, the second story (index 1) uses material 2, and with only two
                // materials it is clamped to 1.
                int storyIdx = cboStories.SelectedIndex + 1;
                
                if (storyIdx < 0)
                    storyIdx = 0;
                
                if (storyIdx >= props.Materials.Count)
                    storyIdx = props.Materials.Count - 1;
                
                aecMaterialSelector2.InitializeSelection(props.Materials, storyIdx);
                // The texture list is read with the same index as the materials.
                innerTextureTransformSelector.TextureTransform = props.TextureTransformList[storyIdx];
            }
        }

        private void chkWithSymbol_CheckedChanged(object sender, EventArgs e)
        {
            BaseChimneyProperties props = Data as BaseChimneyProperties;
            if (props != null && props.Symbol != null)
            {
                // This runs on every change of the check box, whether it is checked or cleared,
                // and adds the stored symbol to the preview whenever one exists.
                view2DControl1.Add(((BaseChimneyProperties)Data).Symbol, true, false);
            }
        }

        #endregion

        #region Layout Design

        /// <summary>
        /// This method doesn't work with the forms designer. It is called by the InitializeDialog method.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChimneyPropertiesPage));
            this.grpGeometry = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblLineProperties = new System.Windows.Forms.Label();
            this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.chkWithSymbol = new System.Windows.Forms.CheckBox();
            this.btnLoadSymbol = new Infragistics.Win.Misc.UltraButton();
            this.view2DControl1 = new Torvolio.CyCore.V2D.View2DControl();
            this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
            this.edtHeightAboveRidge = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.edtWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.edtHeightFixed = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optHeightFixed = new System.Windows.Forms.RadioButton();
            this.optHeightAboveRidge = new System.Windows.Forms.RadioButton();
            this.lblHeight = new System.Windows.Forms.Label();
            this.edtRotation = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRotation = new System.Windows.Forms.Label();
            this.grpMaterial = new Infragistics.Win.Misc.UltraGroupBox();
            this.grpInnerMaterials = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkAllStories = new System.Windows.Forms.CheckBox();
            this.lblSelectStory = new System.Windows.Forms.Label();
            this.aecMaterialSelector2 = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.innerTextureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.cboStories = new System.Windows.Forms.ComboBox();
            this.grpMaterialOutside = new Infragistics.Win.Misc.UltraGroupBox();
            this.aecMaterialSelector1 = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.outerTextureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkVentilation = new System.Windows.Forms.CheckBox();
            this.edtFlueDimension = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDiameter = new System.Windows.Forms.Label();
            this.edtFluesCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label2 = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.grpGeometry)).BeginInit();
            this.grpGeometry.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).BeginInit();
            this.grpDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeightAboveRidge)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeightFixed)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtRotation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpMaterial)).BeginInit();
            this.grpMaterial.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpInnerMaterials)).BeginInit();
            this.grpInnerMaterials.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpMaterialOutside)).BeginInit();
            this.grpMaterialOutside.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtFlueDimension)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtFluesCount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpGeometry
            // 
            this.grpGeometry.Controls.Add(this.lblLineProperties);
            this.grpGeometry.Controls.Add(this.prvLineProperties);
            this.grpGeometry.Controls.Add(this.chkWithSymbol);
            this.grpGeometry.Controls.Add(this.btnLoadSymbol);
            this.grpGeometry.Controls.Add(this.view2DControl1);
            resources.ApplyResources(this.grpGeometry, "grpRepresentation");
            this.grpGeometry.Name = "grpRepresentation";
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
            // chkWithSymbol
            // 
            resources.ApplyResources(this.chkWithSymbol, "chkWithSymbol");
            this.chkWithSymbol.Name = "chkWithSymbol";
            // 
            // btnLoadSymbol
            // 
            this.btnLoadSymbol.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2003ToolbarButton;
            resources.ApplyResources(this.btnLoadSymbol, "btnLoadSymbol");
            this.btnLoadSymbol.Name = "btnLoadSymbol";
            this.btnLoadSymbol.Click += new System.EventHandler(this.btnLoadSymbol_Click);
            // 
            // view2DControl1
            // 
            this.view2DControl1.BackColor = System.Drawing.SystemColors.Control;
            this.view2DControl1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.view2DControl1, "view2DControl");
            this.view2DControl1.Name = "view2DControl";
            // 
            // grpDimensions
            // 
            this.grpDimensions.Controls.Add(this.edtHeightAboveRidge);
            this.grpDimensions.Controls.Add(this.edtDepth);
            this.grpDimensions.Controls.Add(this.edtWidth);
            this.grpDimensions.Controls.Add(this.label5);
            this.grpDimensions.Controls.Add(this.label6);
            this.grpDimensions.Controls.Add(this.edtHeightFixed);
            this.grpDimensions.Controls.Add(this.optHeightFixed);
            this.grpDimensions.Controls.Add(this.optHeightAboveRidge);
            this.grpDimensions.Controls.Add(this.lblHeight);
            this.grpDimensions.Controls.Add(this.edtRotation);
            this.grpDimensions.Controls.Add(this.lblRotation);
            resources.ApplyResources(this.grpDimensions, "grpDimensions");
            this.grpDimensions.Name = "grpDimensions";
            // 
            // edtHeightAboveRidge
            // 
            this.edtHeightAboveRidge.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtHeightAboveRidge, "edtHeightAboveRidge");
            this.edtHeightAboveRidge.MaxValue = 10D;
            this.edtHeightAboveRidge.Name = "edtHeightAboveRidge";
            this.edtHeightAboveRidge.Value = 1D;
            this.edtHeightAboveRidge.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Metric;
            // 
            // edtDepth
            // 
            this.edtDepth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtDepth, "edtDepth");
            this.edtDepth.Name = "edtDepth";
            this.edtDepth.Value = 1D;
            this.edtDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Metric;
            // 
            // edtWidth
            // 
            this.edtWidth.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtWidth, "edtWidth");
            this.edtWidth.Name = "edtWidth";
            this.edtWidth.Value = 1D;
            this.edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Metric;
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "lblDepth");
            this.label5.Name = "lblDepth";
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "lblWidth");
            this.label6.Name = "lblWidth";
            // 
            // edtHeightFixed
            // 
            this.edtHeightFixed.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtHeightFixed, "edtHeightFixed");
            this.edtHeightFixed.MinValue = 0.01D;
            this.edtHeightFixed.Name = "edtHeightFixed";
            this.edtHeightFixed.Value = 1D;
            this.edtHeightFixed.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Metric;
            // 
            // optHeightFixed
            // 
            resources.ApplyResources(this.optHeightFixed, "optHeightFixed");
            this.optHeightFixed.Name = "optHeightFixed";
            // 
            // optHeightAboveRidge
            // 
            this.optHeightAboveRidge.Checked = true;
            resources.ApplyResources(this.optHeightAboveRidge, "optHeightAboveRidge");
            this.optHeightAboveRidge.Name = "optHeightAboveRidge";
            this.optHeightAboveRidge.TabStop = true;
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // edtRotation
            // 
            this.edtRotation.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtRotation, "edtRotation");
            this.edtRotation.MaxValue = 6.283185D;
            this.edtRotation.Name = "edtRotation";
            this.edtRotation.Value = 1D;
            this.edtRotation.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
            // 
            // lblRotation
            // 
            resources.ApplyResources(this.lblRotation, "lblRotation");
            this.lblRotation.Name = "lblRotation";
            // 
            // grpMaterial
            // 
            this.grpMaterial.Controls.Add(this.grpInnerMaterials);
            this.grpMaterial.Controls.Add(this.grpMaterialOutside);
            resources.ApplyResources(this.grpMaterial, "grpMaterial");
            this.grpMaterial.Name = "grpMaterial";
            // 
            // grpInnerMaterials
            // 
            this.grpInnerMaterials.Controls.Add(this.chkAllStories);
            this.grpInnerMaterials.Controls.Add(this.lblSelectStory);
            this.grpInnerMaterials.Controls.Add(this.aecMaterialSelector2);
            this.grpInnerMaterials.Controls.Add(this.innerTextureTransformSelector);
            this.grpInnerMaterials.Controls.Add(this.cboStories);
            resources.ApplyResources(this.grpInnerMaterials, "grpInnerMaterials");
            this.grpInnerMaterials.Name = "grpInnerMaterials";
            // 
            // chkAllStories
            // 
            resources.ApplyResources(this.chkAllStories, "chkAllStories");
            this.chkAllStories.Name = "chkAllStories";
            // 
            // lblSelectStory
            // 
            resources.ApplyResources(this.lblSelectStory, "lblSelectStory");
            this.lblSelectStory.Name = "lblSelectStory";
            // 
            // aecMaterialSelector2
            // 
            resources.ApplyResources(this.aecMaterialSelector2, "aecInnerMaterialSelector");
            this.aecMaterialSelector2.Name = "aecInnerMaterialSelector";
            // 
            // innerTextureTransformSelector
            // 
            resources.ApplyResources(this.innerTextureTransformSelector, "innerTextureTransformSelector");
            this.innerTextureTransformSelector.Name = "innerTextureTransformSelector";
            this.innerTextureTransformSelector.TextureTransform = null;
            // 
            // cboStories
            // 
            resources.ApplyResources(this.cboStories, "cboStories");
            this.cboStories.FormattingEnabled = true;
            this.cboStories.Name = "cboStories";
            this.cboStories.SelectedIndexChanged += new System.EventHandler(this.cboStories_SelectedIndexChanged);
            // 
            // grpMaterialOutside
            // 
            this.grpMaterialOutside.Controls.Add(this.aecMaterialSelector1);
            this.grpMaterialOutside.Controls.Add(this.outerTextureTransformSelector);
            resources.ApplyResources(this.grpMaterialOutside, "grpMaterialOutside");
            this.grpMaterialOutside.Name = "grpMaterialOutside";
            // 
            // aecMaterialSelector1
            // 
            resources.ApplyResources(this.aecMaterialSelector1, "aecOuterMaterialSelector");
            this.aecMaterialSelector1.Name = "aecOuterMaterialSelector";
            // 
            // outerTextureTransformSelector
            // 
            resources.ApplyResources(this.outerTextureTransformSelector, "outerTextureTransformSelector");
            this.outerTextureTransformSelector.Name = "outerTextureTransformSelector";
            this.outerTextureTransformSelector.TextureTransform = null;
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.chkVentilation);
            this.ultraGroupBox1.Controls.Add(this.edtFlueDimension);
            this.ultraGroupBox1.Controls.Add(this.lblDiameter);
            this.ultraGroupBox1.Controls.Add(this.edtFluesCount);
            this.ultraGroupBox1.Controls.Add(this.label2);
            resources.ApplyResources(this.ultraGroupBox1, "ultraGroupBox1");
            this.ultraGroupBox1.Name = "ultraGroupBox1";
            // 
            // chkVentilation
            // 
            resources.ApplyResources(this.chkVentilation, "chkVentilation");
            this.chkVentilation.Name = "chkVentilation";
            // 
            // edtFlueDimension
            // 
            this.edtFlueDimension.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtFlueDimension, "edtFlueDimension");
            this.edtFlueDimension.MinValue = 0.01D;
            this.edtFlueDimension.Name = "edtFlueDimension";
            this.edtFlueDimension.Value = 1D;
            this.edtFlueDimension.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Metric;
            // 
            // lblDiameter
            // 
            resources.ApplyResources(this.lblDiameter, "lblDiameter");
            this.lblDiameter.Name = "lblDiameter";
            // 
            // edtFluesCount
            // 
            this.edtFluesCount.BackColor = System.Drawing.Color.Transparent;
            this.edtFluesCount.DecimalPlaces = 0;
            resources.ApplyResources(this.edtFluesCount, "edtFluesCount");
            this.edtFluesCount.MinValue = 1D;
            this.edtFluesCount.Name = "edtFluesCount";
            this.edtFluesCount.Value = 1D;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // ChimneyPropertiesPage
            // 
            this.Controls.Add(this.ultraGroupBox1);
            this.Controls.Add(this.grpMaterial);
            this.Controls.Add(this.grpGeometry);
            this.Controls.Add(this.grpDimensions);
            this.Name = "ChimneyPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpGeometry)).EndInit();
            this.grpGeometry.ResumeLayout(false);
            this.grpGeometry.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).EndInit();
            this.grpDimensions.ResumeLayout(false);
            this.grpDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeightAboveRidge)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtHeightFixed)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtRotation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpMaterial)).EndInit();
            this.grpMaterial.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpInnerMaterials)).EndInit();
            this.grpInnerMaterials.ResumeLayout(false);
            this.grpInnerMaterials.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpMaterialOutside)).EndInit();
            this.grpMaterialOutside.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.edtFlueDimension)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtFluesCount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
