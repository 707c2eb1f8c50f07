/*
 * Builds and runs a dialog page that edits the structure of a stair held in a BaseStairProperties
 * object passed as the page's Data. The page covers the stair kind chosen in a two-item image
 * combo, five thickness and distance values, and a material plus texture transform for each of
 * seven stair parts. OnInitDialogPage fills the material selectors and the combo from the data.
 * UpdateDialogData moves the numeric values between the editors and the data in either direction,
 * checking values written to the data against fixed ranges through OutOfRange and SingleValue,
 * then enables, relabels, shows or hides controls to suit straight or winder stairs. The
 * updatingDialogData flag, shared by these methods and the change handlers, keeps values set from
 * code from re-entering the update or raising a page-changed notice. Controls are built either in
 * the constructor or, on the pre-initialized path, later in PostInitialize.
 */
namespace Torvolio.PlugIns.StairConstruction
{
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Stair;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore.Graphics3D;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyMath;
    using Infragistics.Win.Misc;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Resources;
    using System.Windows.Forms;

    public partial class StairStructurePage : CyUserDialogPage
    {
        /// <summary>
        /// Decides which pair of stair types the combo maps to when writing back: true gives
        /// Straight or WinderStraight, false gives StraightQuaterTurning or WinderQuaterTurning.
        /// </summary>
        private bool landingStair;
        private Container components;
        /// <summary>
        /// Holds a label, a material selector and a texture transform selector for each stair part;
        /// InitializeControls adds all of them to this box.
        /// </summary>
        private UltraGroupBox grpMaterial;
        private TextureTransformSelector texTfrmNewel;
        private AECMaterialSelector matSlctrNewel;
        private TextureTransformSelector texTfrmHandrail;
        private AECMaterialSelector matSlctrHandrail;
        private TextureTransformSelector texTfrmStaves;
        private AECMaterialSelector matSlctrStaves;
        private Label lblHandrail;
        private Label lblStaves;
        private Label lblNewel;
        /// <summary>
        /// The CoveringNStep and FlightpanelNStringboard controls are shown for straight stairs,
        /// and the Step and Stringboard selectors declared further down are shown for winder
        /// stairs; UpdateDialogData swaps which set is visible.
        /// </summary>
        private Label lblCoveringNStep;
        private TextureTransformSelector texTfrmCoveringNStep;
        private AECMaterialSelector matSlctrCoveringNStep;
        private Label lblFlightpanelNStringboard;
        private TextureTransformSelector texTfrmFlightpanelNStringboard;
        private AECMaterialSelector matSlctrFlightpanelNStringboard;
        private Label label1;
        /// <summary>
        /// Holds the five numeric editors and their labels that UpdateDialogData reads and writes.
        /// </summary>
        private UltraGroupBox grpCommon;
        private NumericEditor numStringboardThickness;
        private NumericEditor numDistanceStepToStringboard;
        private Label lblDistanceStepToStringboard;
        private Label lblStringboardThickness;
        private NumericEditor numStepShoulder;
        private Label lblStepShoulder;
        /// <summary>
        /// One editor with two meanings: its label reads flight panel thickness for straight stairs
        /// and stringboard width for winder stairs, but its value is always stored in
        /// FlightpanelThickness.
        /// </summary>
        private NumericEditor numFlightpanelThicknessNStringboardWidth;
        /// <summary>
        /// Likewise labelled covering thickness or step thickness depending on the stair type; its
        /// value is always stored in StepThickness.
        /// </summary>
        private NumericEditor numThicknessStepNCovering;
        private Label lblFlightpanelThicknessNStringboardWidth;
        private Label lblThicknessStepNCovering;
        private TextureTransformSelector texTfrmStringboard;
        private AECMaterialSelector matSlctrStringboard;
        private TextureTransformSelector texTfrmStep;
        private AECMaterialSelector matSlctrStep;
        /// <summary>
        /// Item 0 stands for straight stairs and item 1 for winder stairs, in the order
        /// SetupCStairTypes adds them.
        /// </summary>
        private ImageComboBox cboStairType;

        /// <summary>
        /// Default page: not a landing stair, with the controls built at once.
        /// </summary>
        public StairStructurePage()
            : this(false)
        {

        }

        public StairStructurePage(bool landingStair)
            : this(landingStair, false)
        {

        }

        /// <summary>
        /// With preInitialize the controls are not created here. Only the page size and caption are
        /// read from the resources under the $this keys, and PostInitialize builds the controls
        /// later. landingStair is assigned after either branch.
        /// </summary>
        public StairStructurePage(bool landingStair, bool preInitialize)
        {
            this.landingStair = false;
            this.components = null;
            if (preInitialize)
            {
                this.preInitialized = true;
                // Reads the same $this resources that InitializeControls later applies to the
                // page, so the size and caption match before and after the controls exist.
                ResourceManager rm = new ResourceManager(typeof(StairStructurePage));
                this.preInitSize = (Size)rm.GetObject("$this.Size");
                this.preInitText = rm.GetString("$this.Text");
            }
            else
            {
                InitializeControls();
            }
            this.landingStair = landingStair;
        }

        /// <summary>
        /// Disposes the component container only when called with disposing true and the container
        /// has been set, then always lets the base release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Fills the page only when Data is a BaseStairProperties with at least one material.
        /// Otherwise the controls keep their designer defaults and only the base handler runs. The
        /// flag stays raised for the whole block so change events fired while the selectors are
        /// filled are ignored.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            BaseStairProperties props = this.Data as BaseStairProperties;
            if ((props != null) && (props.Materials.Count > 0))
            {
                this.updatingDialogData = true;
                SetupCStairTypes(props);
                // Materials and texture transforms share one index per part: 0 handrail, 1 newel,
                // 2 staves, 3 covering, 4 step, 5 stringboard, 6 flight panel. All seven pairs are
                // loaded, including the ones hidden for the current stair type, so a type switch
                // shows values that are already loaded.
                this.matSlctrHandrail.InitializeSelection(props.Materials, 0);
                this.matSlctrNewel.InitializeSelection(props.Materials, 1);
                this.matSlctrStaves.InitializeSelection(props.Materials, 2);
                this.texTfrmHandrail.TextureTransform = props.TextureTransformList[0];
                this.texTfrmNewel.TextureTransform = props.TextureTransformList[1];
                this.texTfrmStaves.TextureTransform = props.TextureTransformList[2];
                this.matSlctrCoveringNStep.InitializeSelection(props.Materials, 3);
                this.matSlctrFlightpanelNStringboard.InitializeSelection(props.Materials, 6);
                this.texTfrmCoveringNStep.TextureTransform = props.TextureTransformList[3];
                this.texTfrmFlightpanelNStringboard.TextureTransform = props.TextureTransformList[6];
                this.matSlctrStep.InitializeSelection(props.Materials, 4);
                this.matSlctrStringboard.InitializeSelection(props.Materials, 5);
                this.texTfrmStep.TextureTransform = props.TextureTransformList[4];
                this.texTfrmStringboard.TextureTransform = props.TextureTransformList[5];
                this.updatingDialogData = false;
            }
            // The base handler runs after the page has been filled, whether or not the block above
            // ran.
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// With updateDialogData false, copies the five values from the data into the editors. With
        /// true, checks each editor value, stores it in the data and echoes the stored value back
        /// into the editor. In both directions the combo selection is first written to StairType
        /// and the handrail flags, and the control layout is then matched to the stair type.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call made while the flag is set, for example from a change event raised by the
            // editor assignments below, returns Ok at once and changes nothing.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.Ok;
            }

            BaseStairProperties props = (this.Data as BaseStairProperties);
            // Fails before the flag is raised, so later calls are not blocked.
            if (props == null)
            {
                return UpdateDialogDataResult.Failed;
            }

            this.updatingDialogData = true;

            // Index 0 means straight with non-wooden handrails on both sides, and index 1 means
            // winder with wooden handrails. Any other index, such as -1 when nothing is selected,
            // leaves StairType and the handrails as they are.
            if (cboStairType.SelectedIndex == 0)
            {
                props.HandrailLeft.WoodenHandrail = false;
                props.HandrailRight.WoodenHandrail = false;
                if (this.landingStair)
                {
                    props.StairType = eStairType.Straight;
                }
                else
                {
                    props.StairType = eStairType.StraightQuaterTurning;
                }
            }
            else if (cboStairType.SelectedIndex == 1)
            {
                props.HandrailLeft.WoodenHandrail = true;
                props.HandrailRight.WoodenHandrail = true;
                if (this.landingStair)
                {
                    props.StairType = eStairType.WinderStraight;
                }
                else
                {
                    props.StairType = eStairType.WinderQuaterTurning;
                }
            }

            UpdateDialogDataResult result;
            if (!updateDialogData)
            {
                numStepShoulder.Value = props.StepShoulder;
                numThicknessStepNCovering.Value = props.StepThickness;
                numFlightpanelThicknessNStringboardWidth.Value = props.FlightpanelThickness;
                numStringboardThickness.Value = props.StringboardThickness;
                numDistanceStepToStringboard.Value = props.DistanceStepToStringboard;
                // This branch fills the editors from the data and reports DisplayToData to the
                // caller.
                result = UpdateDialogDataResult.DisplayToData;
            }
            else
            {
                // Each value is checked against fixed limits that can differ from the editor
                // limits: numStepShoulder accepts up to 0.10, but anything above 0.05 brings the
                // message. For example, 0.08 shows strMaxText followed by 0.05; Yes stores 0.08
                // and No stores 0.05. The checks run in this order, so several out-of-range values
                // give one message after another.
                props.StepShoulder = OutOfRange(numStepShoulder.Value, 0, 0.05);
                props.StepThickness = OutOfRange(numThicknessStepNCovering.Value, 0, 0.1);
                props.FlightpanelThickness = OutOfRange(numFlightpanelThicknessNStringboardWidth.Value, 0.01, 0.3);
                props.StringboardThickness = OutOfRange(numStringboardThickness.Value, 0.01, 0.2);
                props.DistanceStepToStringboard = OutOfRange(numDistanceStepToStringboard.Value, 0, 0.1);

                // Writing the stored values back makes the editors show any value that OutOfRange
                // replaced with a limit.
                numStepShoulder.Value = props.StepShoulder;
                numThicknessStepNCovering.Value = props.StepThickness;
                numFlightpanelThicknessNStringboardWidth.Value = props.FlightpanelThickness;
                numStringboardThickness.Value = props.StringboardThickness;
                numDistanceStepToStringboard.Value = props.DistanceStepToStringboard;

                result = UpdateDialogDataResult.DataToDisplay;
            }

            // Straight types disable the stringboard thickness and distance inputs, relabel the
            // shared editors and labels for covering and flight panel, and show the covering and
            // flight panel material pairs instead of the step and stringboard pairs.
            if ((props.StairType == eStairType.StraightQuaterTurning) || (props.StairType == eStairType.Straight))
            {
                lblDistanceStepToStringboard.Enabled = false;
                lblStringboardThickness.Enabled = false;
                numStringboardThickness.Enabled = false;
                numDistanceStepToStringboard.Enabled = false;
                // Label texts come from ResourceHelper by key on every update, so they follow the
                // current stair type each time.
                lblThicknessStepNCovering.Text = ResourceHelper.GetString("strCoveringThickness");
                lblFlightpanelThicknessNStringboardWidth.Text = ResourceHelper.GetString("strFlightpanelThickness");
                lblCoveringNStep.Text = ResourceHelper.GetString("strCovering");
                lblFlightpanelNStringboard.Text = ResourceHelper.GetString("strFlightpanel");
                matSlctrCoveringNStep.Visible = true;
                matSlctrFlightpanelNStringboard.Visible = true;
                texTfrmCoveringNStep.Visible = true;
                texTfrmFlightpanelNStringboard.Visible = true;
                matSlctrStep.Visible = false;
                matSlctrStringboard.Visible = false;
                texTfrmStep.Visible = false;
                texTfrmStringboard.Visible = false;
            }
            else if ((props.StairType == eStairType.WinderQuaterTurning) || (props.StairType == eStairType.WinderStraight))
            {
                lblDistanceStepToStringboard.Enabled = true;
                lblStringboardThickness.Enabled = true;
                numStringboardThickness.Enabled = true;
                numDistanceStepToStringboard.Enabled = true;
                lblThicknessStepNCovering.Text = ResourceHelper.GetString("strStepThickness");
                lblFlightpanelThicknessNStringboardWidth.Text = ResourceHelper.GetString("strStringboardWidth");
                lblCoveringNStep.Text = ResourceHelper.GetString("strSteps");
                lblFlightpanelNStringboard.Text = ResourceHelper.GetString("strStringboard");
                matSlctrCoveringNStep.Visible = false;
                matSlctrFlightpanelNStringboard.Visible = false;
                texTfrmCoveringNStep.Visible = false;
                texTfrmFlightpanelNStringboard.Visible = false;
                matSlctrStep.Visible = true;
                matSlctrStringboard.Visible = true;
                texTfrmStep.Visible = true;
                texTfrmStringboard.Visible = true;
            }

            this.updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Creates every control, applies layout and text from the page's resources, and nests the
        /// controls: part rows in grpMaterial, numeric editors and labels in grpCommon, and both
        /// groups plus the combo and label1 on the page. All BeginInit and SuspendLayout calls come
        /// before any property is set and are matched by EndInit and ResumeLayout at the end, so
        /// layout and initialization-sensitive properties are applied together.
        /// </summary>
        private void InitializeControls()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StairStructurePage));
            this.grpMaterial = new UltraGroupBox();
            this.texTfrmFlightpanelNStringboard = new TextureTransformSelector();
            this.matSlctrFlightpanelNStringboard = new AECMaterialSelector();
            this.texTfrmStringboard = new TextureTransformSelector();
            this.matSlctrStringboard = new AECMaterialSelector();
            this.lblFlightpanelNStringboard = new Label();
            this.texTfrmStep = new TextureTransformSelector();
            this.matSlctrStep = new AECMaterialSelector();
            this.lblCoveringNStep = new Label();
            this.texTfrmCoveringNStep = new TextureTransformSelector();
            this.matSlctrCoveringNStep = new AECMaterialSelector();
            this.lblStaves = new Label();
            this.texTfrmStaves = new TextureTransformSelector();
            this.matSlctrStaves = new AECMaterialSelector();
            this.lblNewel = new Label();
            this.texTfrmNewel = new TextureTransformSelector();
            this.matSlctrNewel = new AECMaterialSelector();
            this.lblHandrail = new Label();
            this.texTfrmHandrail = new TextureTransformSelector();
            this.matSlctrHandrail = new AECMaterialSelector();
            this.cboStairType = new ImageComboBox();
            this.label1 = new Label();
            this.grpCommon = new UltraGroupBox();
            this.numStringboardThickness = new NumericEditor();
            this.numStepShoulder = new NumericEditor();
            this.numDistanceStepToStringboard = new NumericEditor();
            this.lblDistanceStepToStringboard = new Label();
            this.lblStringboardThickness = new Label();
            this.lblStepShoulder = new Label();
            this.numFlightpanelThicknessNStringboardWidth = new NumericEditor();
            this.numThicknessStepNCovering = new NumericEditor();
            this.lblFlightpanelThicknessNStringboardWidth = new Label();
            this.lblThicknessStepNCovering = new Label();
            ((ISupportInitialize)this.grpMaterial).BeginInit();
            this.grpMaterial.SuspendLayout();
            ((ISupportInitialize)this.matSlctrFlightpanelNStringboard).BeginInit();
            ((ISupportInitialize)this.matSlctrStringboard).BeginInit();
            ((ISupportInitialize)this.matSlctrStep).BeginInit();
            ((ISupportInitialize)this.matSlctrCoveringNStep).BeginInit();
            ((ISupportInitialize)this.matSlctrStaves).BeginInit();
            ((ISupportInitialize)this.matSlctrNewel).BeginInit();
            ((ISupportInitialize)this.matSlctrHandrail).BeginInit();
            ((ISupportInitialize)this.grpCommon).BeginInit();
            this.grpCommon.SuspendLayout();
            ((ISupportInitialize)this.numStringboardThickness).BeginInit();
            ((ISupportInitialize)this.numStepShoulder).BeginInit();
            ((ISupportInitialize)this.numDistanceStepToStringboard).BeginInit();
            ((ISupportInitialize)this.numFlightpanelThicknessNStringboardWidth).BeginInit();
            ((ISupportInitialize)this.numThicknessStepNCovering).BeginInit();
            ((ISupportInitialize)this).BeginInit();
            this.SuspendLayout();
            this.grpMaterial.Controls.Add(this.texTfrmStringboard);
            this.grpMaterial.Controls.Add(this.matSlctrStringboard);
            this.grpMaterial.Controls.Add(this.texTfrmStep);
            this.grpMaterial.Controls.Add(this.matSlctrStep);
            this.grpMaterial.Controls.Add(this.lblFlightpanelNStringboard);
            this.grpMaterial.Controls.Add(this.texTfrmFlightpanelNStringboard);
            this.grpMaterial.Controls.Add(this.matSlctrFlightpanelNStringboard);
            this.grpMaterial.Controls.Add(this.lblCoveringNStep);
            this.grpMaterial.Controls.Add(this.texTfrmCoveringNStep);
            this.grpMaterial.Controls.Add(this.matSlctrCoveringNStep);
            this.grpMaterial.Controls.Add(this.lblStaves);
            this.grpMaterial.Controls.Add(this.texTfrmStaves);
            this.grpMaterial.Controls.Add(this.matSlctrStaves);
            this.grpMaterial.Controls.Add(this.lblNewel);
            this.grpMaterial.Controls.Add(this.texTfrmNewel);
            this.grpMaterial.Controls.Add(this.matSlctrNewel);
            this.grpMaterial.Controls.Add(this.lblHandrail);
            this.grpMaterial.Controls.Add(this.texTfrmHandrail);
            this.grpMaterial.Controls.Add(this.matSlctrHandrail);
            resources.ApplyResources(this.grpMaterial, "grpMaterial");
            this.grpMaterial.Name = "grpMaterial";
            resources.ApplyResources(this.texTfrmFlightpanelNStringboard, "texTfrmFlightpanelNStringboard");
            this.texTfrmFlightpanelNStringboard.Name = "texTfrmFlightpanelNStringboard";
            // Each texture transform starts as null; OnInitDialogPage later assigns the entry from
            // the data's TextureTransformList.
            this.texTfrmFlightpanelNStringboard.TextureTransform = null;
            resources.ApplyResources(this.matSlctrFlightpanelNStringboard, "matSlctrFlightpanelNStringboard");
            this.matSlctrFlightpanelNStringboard.Name = "matSlctrFlightpanelNStringboard";
            resources.ApplyResources(this.texTfrmStringboard, "texTfrmStringboard");
            this.texTfrmStringboard.Name = "texTfrmStringboard";
            this.texTfrmStringboard.TextureTransform = null;
            resources.ApplyResources(this.matSlctrStringboard, "matSlctrStringboard");
            this.matSlctrStringboard.Name = "matSlctrStringboard";
            resources.ApplyResources(this.lblFlightpanelNStringboard, "lblFlightpanelNStringboard");
            this.lblFlightpanelNStringboard.Name = "lblFlightpanelNStringboard";
            resources.ApplyResources(this.texTfrmStep, "texTfrmStep");
            this.texTfrmStep.Name = "texTfrmStep";
            this.texTfrmStep.TextureTransform = null;
            resources.ApplyResources(this.matSlctrStep, "matSlctrStep");
            this.matSlctrStep.Name = "matSlctrStep";
            resources.ApplyResources(this.lblCoveringNStep, "lblCoveringNStep");
            this.lblCoveringNStep.Name = "lblCoveringNStep";
            resources.ApplyResources(this.texTfrmCoveringNStep, "texTfrmCoveringNStep");
            this.texTfrmCoveringNStep.Name = "texTfrmCoveringNStep";
            this.texTfrmCoveringNStep.TextureTransform = null;
            resources.ApplyResources(this.matSlctrCoveringNStep, "matSlctrCoveringNStep");
            this.matSlctrCoveringNStep.Name = "matSlctrCoveringNStep";
            resources.ApplyResources(this.lblStaves, "lblStaves");
            this.lblStaves.Name = "lblStaves";
            resources.ApplyResources(this.texTfrmStaves, "texTfrmStaves");
            this.texTfrmStaves.Name = "texTfrmStaves";
            this.texTfrmStaves.TextureTransform = null;
            resources.ApplyResources(this.matSlctrStaves, "matSlctrStaves");
            this.matSlctrStaves.Name = "matSlctrStaves";
            resources.ApplyResources(this.lblNewel, "lblNewel");
            this.lblNewel.Name = "lblNewel";
            resources.ApplyResources(this.texTfrmNewel, "texTfrmNewel");
            this.texTfrmNewel.Name = "texTfrmNewel";
            this.texTfrmNewel.TextureTransform = null;
            resources.ApplyResources(this.matSlctrNewel, "matSlctrNewel");
            this.matSlctrNewel.Name = "matSlctrNewel";
            resources.ApplyResources(this.lblHandrail, "lblHandrail");
            this.lblHandrail.Name = "lblHandrail";
            resources.ApplyResources(this.texTfrmHandrail, "texTfrmHandrail");
            this.texTfrmHandrail.Name = "texTfrmHandrail";
            this.texTfrmHandrail.TextureTransform = null;
            resources.ApplyResources(this.matSlctrHandrail, "matSlctrHandrail");
            this.matSlctrHandrail.Name = "matSlctrHandrail";
            // Owner-draw mode lets ImageComboBox draw each item's bitmap with its text, and
            // DropDownList limits the user to picking one of the added items.
            this.cboStairType.DrawMode = DrawMode.OwnerDrawVariable;
            this.cboStairType.DropDownHeight = 160;
            this.cboStairType.DropDownStyle = ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboStairType, "cboStairType");
            this.cboStairType.Name = "cboStairType";
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.grpCommon.Controls.Add(this.numStringboardThickness);
            this.grpCommon.Controls.Add(this.numStepShoulder);
            this.grpCommon.Controls.Add(this.numDistanceStepToStringboard);
            this.grpCommon.Controls.Add(this.lblDistanceStepToStringboard);
            this.grpCommon.Controls.Add(this.lblStringboardThickness);
            this.grpCommon.Controls.Add(this.lblStepShoulder);
            this.grpCommon.Controls.Add(this.numFlightpanelThicknessNStringboardWidth);
            this.grpCommon.Controls.Add(this.numThicknessStepNCovering);
            this.grpCommon.Controls.Add(this.lblFlightpanelThicknessNStringboardWidth);
            this.grpCommon.Controls.Add(this.lblThicknessStepNCovering);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            this.numStringboardThickness.BackColor = Color.Transparent;
            this.numStringboardThickness.DecimalPlaces = -4;
            resources.ApplyResources(this.numStringboardThickness, "numStringboardThickness");
            // The editor allows 0.001 to 10, wider than the 0.01 to 0.2 that UpdateDialogData
            // accepts without asking.
            this.numStringboardThickness.MaxValue = 10.0;
            this.numStringboardThickness.MinValue = 1E-3;
            this.numStringboardThickness.Name = "numStringboardThickness";
            this.numStringboardThickness.Value = 1.0;
            this.numStringboardThickness.ValueType = NumericValueType.Real;
            this.numStepShoulder.BackColor = Color.Transparent;
            this.numStepShoulder.DecimalPlaces = -4;
            resources.ApplyResources(this.numStepShoulder, "numStepShoulder");
            this.numStepShoulder.MaxValue = 0.10;
            this.numStepShoulder.Name = "numStepShoulder";
            this.numStepShoulder.Value = 0.10;
            this.numStepShoulder.ValueType = NumericValueType.Real;
            // This editor's change event is the only one this method wires; its handler raises the
            // page-changed notice for user edits.
            this.numStepShoulder.ValueChanged += new EventHandler(this.numStepShoulder_ValueChanged);
            this.numDistanceStepToStringboard.BackColor = Color.Transparent;
            this.numDistanceStepToStringboard.DecimalPlaces = -4;
            resources.ApplyResources(this.numDistanceStepToStringboard, "numDistanceStepToStringboard");
            this.numDistanceStepToStringboard.MaxValue = 10.0;
            this.numDistanceStepToStringboard.Name = "numDistanceStepToStringboard";
            this.numDistanceStepToStringboard.Value = 1.0;
            this.numDistanceStepToStringboard.ValueType = NumericValueType.Real;
            resources.ApplyResources(this.lblDistanceStepToStringboard, "lblDistanceStepToStringboard");
            this.lblDistanceStepToStringboard.Name = "lblDistanceStepToStringboard";
            resources.ApplyResources(this.lblStringboardThickness, "lblStringboardThickness");
            this.lblStringboardThickness.Name = "lblStringboardThickness";
            resources.ApplyResources(this.lblStepShoulder, "lblStepShoulder");
            this.lblStepShoulder.Name = "lblStepShoulder";
            this.numFlightpanelThicknessNStringboardWidth.BackColor = Color.Transparent;
            this.numFlightpanelThicknessNStringboardWidth.DecimalPlaces = -4;
            resources.ApplyResources(this.numFlightpanelThicknessNStringboardWidth, "numFlightpanelThicknessNStringboardWidth");
            // The editor allows 0.1 to 0.5, while UpdateDialogData asks about values outside 0.01
            // to 0.3, so 0.4 passes the editor and still brings the maximum message.
            this.numFlightpanelThicknessNStringboardWidth.MaxValue = 0.5;
            this.numFlightpanelThicknessNStringboardWidth.MinValue = 0.1;
            this.numFlightpanelThicknessNStringboardWidth.Name = "numFlightpanelThicknessNStringboardWidth";
            this.numFlightpanelThicknessNStringboardWidth.Value = 0.5;
            this.numFlightpanelThicknessNStringboardWidth.ValueType = NumericValueType.Real;
            this.numThicknessStepNCovering.BackColor = Color.Transparent;
            this.numThicknessStepNCovering.DecimalPlaces = -4;
            resources.ApplyResources(this.numThicknessStepNCovering, "numThicknessStepNCovering");
            // The editor allows 0.001 to 0.25, while UpdateDialogData asks about values above 0.1.
            this.numThicknessStepNCovering.MaxValue = 0.25;
            this.numThicknessStepNCovering.MinValue = 1E-3;
            this.numThicknessStepNCovering.Name = "numThicknessStepNCovering";
            this.numThicknessStepNCovering.Value = 0.25;
            this.numThicknessStepNCovering.ValueType = NumericValueType.Real;
            resources.ApplyResources(this.lblFlightpanelThicknessNStringboardWidth, "lblFlightpanelThicknessNStringboardWidth");
            this.lblFlightpanelThicknessNStringboardWidth.Name = "lblFlightpanelThicknessNStringboardWidth";
            resources.ApplyResources(this.lblThicknessStepNCovering, "lblThicknessStepNCovering");
            this.lblThicknessStepNCovering.Name = "lblThicknessStepNCovering";
            // The groups, label and combo are placed directly on the page; their positions come
            // from the resources applied above.
            this.Controls.Add(this.grpCommon);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.grpMaterial);
            this.Controls.Add(this.cboStairType);
            this.Name = "StairStructurePage";
            // Applies the $this resources, such as size and caption, to the page itself.
            resources.ApplyResources(this, "$this");
            ((ISupportInitialize)this.grpMaterial).EndInit();
            this.grpMaterial.ResumeLayout(false);
            ((ISupportInitialize)this.matSlctrFlightpanelNStringboard).EndInit();
            ((ISupportInitialize)this.matSlctrStringboard).EndInit();
            ((ISupportInitialize)this.matSlctrStep).EndInit();
            ((ISupportInitialize)this.matSlctrCoveringNStep).EndInit();
            ((ISupportInitialize)this.matSlctrStaves).EndInit();
            ((ISupportInitialize)this.matSlctrNewel).EndInit();
            ((ISupportInitialize)this.matSlctrHandrail).EndInit();
            ((ISupportInitialize)this.grpCommon).EndInit();
            this.grpCommon.ResumeLayout(false);
            ((ISupportInitialize)this.numStringboardThickness).EndInit();
            ((ISupportInitialize)this.numStepShoulder).EndInit();
            ((ISupportInitialize)this.numDistanceStepToStringboard).EndInit();
            ((ISupportInitialize)this.numFlightpanelThicknessNStringboardWidth).EndInit();
            ((ISupportInitialize)this.numThicknessStepNCovering).EndInit();
            ((ISupportInitialize)this).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Returns the value unchanged, with no message, when it lies between min and max
        /// inclusive. Otherwise it shows a Yes/No warning whose text is strMinText or strMaxText
        /// followed by the limit that was crossed. For example, -0.01 with min 0 shows the minimum
        /// message; answering No returns 0.
        /// </summary>
        private double OutOfRange(double value, double min, double max)
        {
            DialogResult result = DialogResult.None;
            // Each limit is appended using the default ToString formatting of the double.
            String strMin = ResourceHelper.GetString("strMinText") + min.ToString();
            string strMax = ResourceHelper.GetString("strMaxText") + max.ToString();
            string strCaption = ResourceHelper.GetString("strMessCaption");
            MessageBoxButtons messageButtons = MessageBoxButtons.YesNo;
            MessageBoxIcon icon = MessageBoxIcon.Exclamation;
            MessageBoxDefaultButton defButton = MessageBoxDefaultButton.Button1;
            if (value < min)
            {
                result = MessageBox.Show(strMin, strCaption, messageButtons, icon, defButton);
            }
            else if (value > max)
            {
                result = MessageBox.Show(strMax, strCaption, messageButtons, icon, defButton);
            }
            else
            {
                return value;
            }

            // Yes keeps the out-of-range value as entered; No, or any other result, returns
            // SingleValue's result, which for out-of-range input is the crossed limit.
            if (result == DialogResult.Yes)
            {
                return value;
            }
            else
            {
                return SingleValue(value, min, max);
            }
        }

        /// <summary>
        /// For a value below min or above max, returns that limit, which gives the clamped value
        /// used by OutOfRange when the user answers No.
        /// </summary>
        private double SingleValue(double value, double min, double max)
        {
            if (value < min)
            {
                return min;
            }
            else if (value > max)
            {
                return max;
            }
            double lessValue = value - min;
            double moreValue = value - max;
            if (lessValue < moreValue)
            {
                return lessValue;
            }
            else if (lessValue == moreValue)
            {
                return lessValue;
            }
            else
            {
                return moreValue;
            }
        }

        /// <summary>
        /// Adds the straight and winder items in that order, so indexes 0 and 1 match the mapping
        /// in UpdateDialogData. It then selects the item that fits the data's StairType. Each item
        /// covers two stair types, which is why landingStair is needed to tell them apart when
        /// writing back. A type outside the four leaves the selection unchanged.
        /// </summary>
        private void SetupCStairTypes(BaseStairProperties props)
        {
            // Each item carries its text and bitmap, both loaded from resources by key, plus the
            // tag string.
            ImageComboBoxItem tagCStraightStair = new ImageComboBoxItem(ResourceHelper.GetString("strStairType01"),
                ResourceHelper.LoadBitmap("imgStairType01"), "tag");
            ImageComboBoxItem tagCWinderStair = new ImageComboBoxItem(ResourceHelper.GetString("strStairType02"),
                ResourceHelper.LoadBitmap("imgStairType02"), "tag");
            this.cboStairType.Items.Add(tagCStraightStair);
            this.cboStairType.Items.Add(tagCWinderStair);
            if ((props.StairType == eStairType.StraightQuaterTurning) ||
                (props.StairType == eStairType.Straight))
            {
                this.cboStairType.SelectedIndex = 0;
            }
            else if ((props.StairType == eStairType.WinderQuaterTurning) ||
            (props.StairType == eStairType.WinderStraight))
            {
                this.cboStairType.SelectedIndex = 1;
            }
        }

        /// <summary>
        /// Raises the page-changed notice for user edits, passing this page and no event arguments,
        /// and does nothing while the page itself is setting values.
        /// </summary>
        private void tfrmStructure_ValueChanged(object sender, EventArgs e)
        {
            if (this.updatingDialogData)
            {
                return;
            }
            this.OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// Like the handler above, this one checks updatingDialogData, so values assigned from code
        /// do not raise the page-changed notification.
        /// </summary>
        private void numStepShoulder_ValueChanged(object sender, EventArgs e)
        {
            if (this.updatingDialogData)
            {
                return;
            }
            this.OnDialogPageChanged(this, null);
        }

        /// <summary>
        /// Second stage of the pre-initialized path: the base runs first, then the controls are
        /// created.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            this.InitializeControls();
        }
    }
}
