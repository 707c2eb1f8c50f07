/*
 * Dialog page that edits a beam element's length, cross-section width and height, component name,
 * comment, manual flags and which of nine cross-section reference points the beam axis sits on.
 * UpdateDialogData moves values between the controls and the AECNcNodeElementProperties in Data.
 * Passing false fills the controls. Passing true writes the values back and pushes the sizes to
 * the placed beam tool, or to the original element when there is no tool. OnInitDialogPage must
 * run before the radio handler: it stores the original element, a clone of its properties, the
 * beam frame and nine offsets. OnFinishingDialogPage copies the clone back into the original
 * element when its width or height changed, and writes the manual flags on OK.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyNcStruct.CAM;
using Infragistics.Win.Misc;

using FenviVan.MelvaTix.Elements.BeamTools;
using FenviVan.MelvaTix.Elements.Beams;

using CENT = Torvolio.CyMath.Util;
using Torvolio.CyNcStruct.Lib3D;

namespace FenviVan.MelvaTix.Elements.Common
{

    /// <summary>
    /// DO NOT DELETE THIS NOTE
    /// Diese Klasse muss von CyUserDialogPage abgeleitet werden, da die Methoden zu ihrer Initialisierung
    /// benötigt werden.
    /// </summary>
    public partial class BeamMainPage : Torvolio.CyGUI.Base.CyUserDialogPage
    {
        /// <summary>
        /// Element that owns the edited properties, taken from Data's Parent in OnInitDialogPage.
        /// UpdateBeamTool and OnFinishingDialogPage write into its NcBeamProperties when no beam
        /// tool is active.
        /// </summary>
        private AECNcNodeElement mCutOutBeamOriginalComponent = null;
        /// <summary>
        /// Clone of the element's properties taken in OnInitDialogPage before any edit.
        /// OnFinishingDialogPage copies it back when width or height have drifted, and
        /// UpdateDialogData enables the reference-point group only while it is non-null.
        /// </summary>
        private AECNcNodeElementProperties mCutOutBeamProperties = null;
        /// <summary>
        /// Frame built from the beam's Bough in OnInitDialogPage; the radio handler composes its
        /// matrix with the chosen offset to reposition the axis.
        /// </summary>
        private NcPage mBeamCenter = null;
        private Label lblWidth;
        private NumericEditor numWidth;
        private Label lblHeight;
        private NumericEditor numHeight;
        private UltraGroupBox ultraGroupBoxForm;
        private Label lblComponentTitle;
        private System.Windows.Forms.ComboBox cboComponentTitle;
        private GroupBox groupBoxManual;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkManuel;
        private Label lblComment;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkCommentInList;
        private System.Windows.Forms.ComboBox cboComment;
        private RadioButton rdoRB;
        private RadioButton rdoMM;
        private RadioButton rdoLB;
        private RadioButton rdoLM;
        private RadioButton rdoRT;
        private RadioButton rdoLT;
        private RadioButton rdoMT;
        private RadioButton rdoMB;
        private RadioButton rdoRM;
        private PictureBox pictureBox1;
        private PictureBox pictureBox6;
        private PictureBox pictureBox5;
        private PictureBox pictureBox4;
        private PictureBox pictureBox2;
        private PictureBox pictureBox3;
        private UltraGroupBox groupBox;
        private NumericEditor numLenX;
        private Label labelLenX;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkCNC_Auto;
        /// <summary>
        /// Set from GetCrosssectionInfo when UpdateDialogData enables the reference-point group.
        /// </summary>
        private int mActRadio = -1;
        /// <summary>
        /// Nine offsets, indexed like GetActRadio (0 is rdoMM through 8 is rdoRM) and filled in
        /// OnInitDialogPage. The radio handler uses only their y and z components.
        /// </summary>
        private Vector3[] mTransformMatrix = new Vector3[9];
        /// <summary>
        /// Designer container; Dispose releases it only when it was created.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Runtime construction, which builds all controls at once.
        /// </summary>
        public BeamMainPage()
            : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true, no controls exist until PostInitialize runs, so no handler that
        /// touches controls may run before that.
        /// </summary>
        public BeamMainPage(bool preInitialize)
        {
            // This is for the design time support under CynCutWork Control
            if (preInitialize)
            {
                // The design-time path only loads the size and text from resources and skips
                // InitializeComponent. PostInitialize completes the setup later.
                preInitialized = true;
                // The resource manager is keyed by the runtime type, so a derived page reads its
                // own size and text entries.
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(this.GetType());
                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
                return;
            }
            // Normal path: controls are built immediately and PostInitialize is not needed.
            InitializeComponent();
        }

        /// <summary>
        /// Completes the design-time path: the base setup runs first, and then the controls skipped
        /// by the constructor are built.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // components is only non-null if the designer created it, hence the check.
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The beam tool of the placed beam, if there is one.
        /// </summary>
        private ToolBeamBase ActiveBeamTool
        {
            // Follows Data to BaseNcBeamProperties, then to its Parent BaseNcBeam, then to its
            // multiTool3D as a ToolBeamBase; a failed cast at any step gives null.
            get
            {
                BaseNcBeamProperties props = Data as BaseNcBeamProperties;
                if (props == null)
                    return null;
                BaseNcBeam beam = props.Parent as BaseNcBeam;
                if (beam == null)
                    return null;
                return beam.multiTool3D as ToolBeamBase;
            }
        }

        /// <summary>
        /// With a beam tool, it copies width and height into the tool and, when the length is
        /// editable, moves TargetPoint along the line from P1 so that its distance from P1 equals
        /// Length. Example: P1 (0,0,0), TargetPoint (2,0,0), Length 5 gives direction (1,0,0) and a
        /// new TargetPoint of (5,0,0). Without a tool, the properties are copied into the original
        /// element instead.
        /// </summary>
        private void UpdateBeamTool(Keys key)
        {
            BaseNcBeamProperties props = Data as BaseNcBeamProperties;
            if (props == null)
                return;

            ToolBeamBase tool = ActiveBeamTool;
            if (tool != null)
            {
                tool.CrossSectionWidth = props.Width;
                tool.CrossSectionHeight = props.Height;
                if (props.lenXEditable)
                {
                    Vector3 direction = tool.TargetPoint - tool.P1;
                    // When P1 and TargetPoint lie within 1e-05 of each other there is no direction
                    // to scale along, so TargetPoint is left unchanged.
                    if (direction.Length > 1e-05)
                    {
                        direction.Normalize();
                        Vector3 target = tool.P1 + direction * props.Length;
                        tool.TargetPoint.CopyValuesFrom(target);
                    }
                }
                // F5 redraws the cursor and returns before ChangeCursorStyle, so this key never
                // changes the cursor style; other keys redraw only when the style actually
                // changed.
                if (key == Keys.F5)
                {
                    tool.ShowCursorInAllViews();
                    return;
                }
                if (tool.ChangeCursorStyle(key))
                {
                    tool.ShowCursorInAllViews();
                }
            }
            else
            {
                // Without a tool or an original element there is nothing to update.
                if (mCutOutBeamOriginalComponent == null)
                    return;
                // A full copy followed by rebuilding the view object, so the edited values show on
                // the element straight away.
                mCutOutBeamOriginalComponent.NcBeamProperties.CopyValuesFrom(props);
                mCutOutBeamOriginalComponent.CreateAECNcNodeElementViewObject();
            }
        }

        #region *** Komponenten des Visual C# Windows-Formulardesigners ***

        /// <summary>
        /// Für die Dialog-Seite erforderliche Methode (nicht ändern!)
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BeamMainPage));
            this.lblWidth = new System.Windows.Forms.Label();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblHeight = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraGroupBoxForm = new Infragistics.Win.Misc.UltraGroupBox();
            this.groupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this.rdoRB = new System.Windows.Forms.RadioButton();
            this.rdoRM = new System.Windows.Forms.RadioButton();
            this.rdoMB = new System.Windows.Forms.RadioButton();
            this.rdoMM = new System.Windows.Forms.RadioButton();
            this.rdoLB = new System.Windows.Forms.RadioButton();
            this.rdoLM = new System.Windows.Forms.RadioButton();
            this.rdoRT = new System.Windows.Forms.RadioButton();
            this.rdoLT = new System.Windows.Forms.RadioButton();
            this.rdoMT = new System.Windows.Forms.RadioButton();
            this.pictureBox6 = new System.Windows.Forms.PictureBox();
            this.pictureBox5 = new System.Windows.Forms.PictureBox();
            this.pictureBox4 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblComponentTitle = new System.Windows.Forms.Label();
            this.cboComponentTitle = new System.Windows.Forms.ComboBox();
            this.groupBoxManual = new System.Windows.Forms.GroupBox();
            this.chkManuel = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.groupBoxManual.SuspendLayout();
            this.lblComment = new System.Windows.Forms.Label();
            this.chkCommentInList = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.cboComment = new System.Windows.Forms.ComboBox();
            this.numLenX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.labelLenX = new System.Windows.Forms.Label();
            this.chkCNC_Auto = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBoxForm)).BeginInit();
            this.ultraGroupBoxForm.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox)).BeginInit();
            this.groupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLenX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // numWidth
            // 
            this.numWidth.BackColor = Color.Transparent;
            this.numWidth.DecimalPlaces = -4;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MaxValue = 1000.0;
            this.numWidth.MinValue = -1000.0;
            this.numWidth.Name = "numWidth";
            this.numWidth.Value = 1.0;
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyNumericValueType_Double;
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = Color.Transparent;
            this.numHeight.DecimalPlaces = -4;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 1000.0;
            this.numHeight.MinValue = -1000.0;
            this.numHeight.Name = "numHeight";
            this.numHeight.Value = 1.0;
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyNumericValueType_Double;
            // 
            // ultraGroupBoxForm
            // 
            this.ultraGroupBoxForm.Controls.Add(this.lblHeight);
            this.ultraGroupBoxForm.Controls.Add(this.numHeight);
            this.ultraGroupBoxForm.Controls.Add(this.numWidth);
            this.ultraGroupBoxForm.Controls.Add(this.lblWidth);
            this.ultraGroupBoxForm.Controls.Add(this.groupBox);
            resources.ApplyResources(this.ultraGroupBoxForm, "ultraGroupBoxForm");
            this.ultraGroupBoxForm.Name = "ultraGroupBoxForm";
            // 
            // groupBox
            // 
            this.groupBox.Controls.Add(this.rdoRB);
            this.groupBox.Controls.Add(this.rdoRM);
            this.groupBox.Controls.Add(this.rdoMB);
            this.groupBox.Controls.Add(this.rdoMM);
            this.groupBox.Controls.Add(this.rdoLB);
            this.groupBox.Controls.Add(this.rdoLM);
            this.groupBox.Controls.Add(this.rdoRT);
            this.groupBox.Controls.Add(this.rdoLT);
            this.groupBox.Controls.Add(this.rdoMT);
            this.groupBox.Controls.Add(this.pictureBox6);
            this.groupBox.Controls.Add(this.pictureBox5);
            this.groupBox.Controls.Add(this.pictureBox4);
            this.groupBox.Controls.Add(this.pictureBox2);
            this.groupBox.Controls.Add(this.pictureBox3);
            this.groupBox.Controls.Add(this.pictureBox1);
            resources.ApplyResources(this.groupBox, "groupBox");
            this.groupBox.Name = "groupBox";
            // 
            // rdoRB
            // 
            resources.ApplyResources(this.rdoRB, "rdoRB");
            this.rdoRB.Name = "rdoRB";
            this.rdoRB.TabStop = true;
            this.rdoRB.UseVisualStyleBackColor = true;
            this.rdoRB.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoRM
            // 
            resources.ApplyResources(this.rdoRM, "rdoRM");
            this.rdoRM.Name = "rdoRM";
            this.rdoRM.TabStop = true;
            this.rdoRM.UseVisualStyleBackColor = true;
            this.rdoRM.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoMB
            // 
            resources.ApplyResources(this.rdoMB, "rdoMB");
            this.rdoMB.Name = "rdoMB";
            this.rdoMB.TabStop = true;
            this.rdoMB.UseVisualStyleBackColor = true;
            this.rdoMB.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoMM
            // 
            resources.ApplyResources(this.rdoMM, "rdoMM");
            this.rdoMM.Name = "rdoMM";
            this.rdoMM.TabStop = true;
            this.rdoMM.UseVisualStyleBackColor = true;
            this.rdoMM.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoLB
            // 
            resources.ApplyResources(this.rdoLB, "rdoLB");
            this.rdoLB.Name = "rdoLB";
            this.rdoLB.TabStop = true;
            this.rdoLB.UseVisualStyleBackColor = true;
            this.rdoLB.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoLM
            // 
            resources.ApplyResources(this.rdoLM, "rdoLM");
            this.rdoLM.Name = "rdoLM";
            this.rdoLM.TabStop = true;
            this.rdoLM.UseVisualStyleBackColor = true;
            this.rdoLM.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoRT
            // 
            resources.ApplyResources(this.rdoRT, "rdoRT");
            this.rdoRT.Name = "rdoRT";
            this.rdoRT.TabStop = true;
            this.rdoRT.UseVisualStyleBackColor = true;
            this.rdoRT.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoLT
            // 
            resources.ApplyResources(this.rdoLT, "rdoLT");
            this.rdoLT.Name = "rdoLT";
            this.rdoLT.TabStop = true;
            this.rdoLT.UseVisualStyleBackColor = true;
            this.rdoLT.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // rdoMT
            // 
            resources.ApplyResources(this.rdoMT, "rdoMT");
            this.rdoMT.Name = "rdoMT";
            this.rdoMT.TabStop = true;
            this.rdoMT.UseVisualStyleBackColor = true;
            this.rdoMT.CheckedChanged += new System.EventHandler(this.rdoHandler_CheckedChanged);
            // 
            // pictureBox6
            // 
            this.pictureBox6.BackColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.pictureBox6, "pictureBox6");
            this.pictureBox6.Name = "pictureBox6";
            this.pictureBox6.TabStop = false;
            // 
            // pictureBox5
            // 
            this.pictureBox5.BackColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.pictureBox5, "pictureBox5");
            this.pictureBox5.Name = "pictureBox5";
            this.pictureBox5.TabStop = false;
            // 
            // pictureBox4
            // 
            this.pictureBox4.BackColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.pictureBox4, "pictureBox4");
            this.pictureBox4.Name = "pictureBox4";
            this.pictureBox4.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.BackColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.pictureBox2, "pictureBox2");
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox3
            // 
            this.pictureBox3.BackColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.pictureBox3, "pictureBox3");
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.BackColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // lblComponentTitle
            // 
            resources.ApplyResources(this.lblComponentTitle, "lblComponentTitle");
            this.lblComponentTitle.Name = "lblComponentTitle";
            // 
            // cboComponentTitle
            // 
            this.cboComponentTitle.FormattingEnabled = true;
            resources.ApplyResources(this.cboComponentTitle, "cboComponentTitle");
            this.cboComponentTitle.Name = "cboComponentTitle";
            // 
            // groupBoxManual
            // 
            this.groupBoxManual.Controls.Add(this.chkCNC_Auto);
            this.groupBoxManual.Controls.Add(this.chkManuel);
            resources.ApplyResources(this.groupBoxManual, "groupBoxManual");
            this.groupBoxManual.Name = "groupBoxManual";
            this.groupBoxManual.TabStop = false;
            // 
            // chkManuel
            // 
            resources.ApplyResources(this.chkManuel, "chkManuel");
            this.chkManuel.Name = "chkManuel";
            // 
            // lblComment
            // 
            resources.ApplyResources(this.lblComment, "lblComment");
            this.lblComment.Name = "lblComment";
            // 
            // chkCommentInList
            // 
            resources.ApplyResources(this.chkCommentInList, "chkCommentInList");
            this.chkCommentInList.Name = "chkCommentInList";
            // 
            // cboComment
            // 
            this.cboComment.FormattingEnabled = true;
            resources.ApplyResources(this.cboComment, "cboComment");
            this.cboComment.Name = "cboComment";
            // 
            // numLenX
            // 
            this.numLenX.BackColor = System.Drawing.Color.Transparent;
            this.numLenX.DecimalPlaces = -4;
            resources.ApplyResources(this.numLenX, "numLenX");
            this.numLenX.MaxValue = 1000.0;
            this.numLenX.MinValue = -1000.0;
            this.numLenX.Name = "numLenX";
            this.numLenX.Value = 1.0;
            this.numLenX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyNumericValueType_Double;
            // 
            // labelLenX
            // 
            resources.ApplyResources(this.labelLenX, "labelLenX");
            this.labelLenX.Name = "labelLenX";
            // 
            // chkCNC_Auto
            // 
            resources.ApplyResources(this.chkCNC_Auto, "chkCNC_Auto");
            this.chkCNC_Auto.Name = "chkCNC_Auto";
            // 
            // BeamMainPage
            // 
            this.Controls.Add(this.labelLenX);
            this.Controls.Add(this.cboComment);
            this.Controls.Add(this.numLenX);
            this.Controls.Add(this.chkCommentInList);
            this.Controls.Add(this.lblComment);
            this.Controls.Add(this.groupBoxManual);
            this.Controls.Add(this.cboComponentTitle);
            this.Controls.Add(this.lblComponentTitle);
            this.Controls.Add(this.ultraGroupBoxForm);
            resources.ApplyResources(this, "$this");
            this.Name = "BeamMainPage";
            this.Load += new System.EventHandler(this.BeamMainPage_Load);
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBoxForm)).EndInit();
            this.ultraGroupBoxForm.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupBox)).EndInit();
            this.groupBox.ResumeLayout(false);
            this.groupBox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.groupBoxManual.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numLenX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        private void BeamMainPage_Load(object sender, EventArgs e)
        {
            // Each list is cleared before it is filled, so a repeated Load does not duplicate
            // entries. The entries are localized strings looked up by key.
            cboComponentTitle.Items.Clear();
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strBeam"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboBlockbatten"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboRoofbatten"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboRidgefishplate"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboPackingPiece"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboAngleRidge"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboCollarBeam"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboCollarSlab"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboCollarRafter"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboBracket"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboAngleBrace"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboPurlin"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboMount"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboGirt"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboGroundPlate"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboRafter"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboSheetSteel"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboLeg"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboEavesBoard"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboTrimmerJoist"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboTieBack"));
            cboComponentTitle.Items.Add(ResourceHelper.GetString("strCboTiePiece"));
            // cboComment receives four preset comments. UpdateDialogData sets and reads its Text
            // directly, so a comment need not be one of these entries.
            cboComment.Items.Clear();
            cboComment.Items.Add(ResourceHelper.GetString("strCmtNo"));
            cboComment.Items.Add(ResourceHelper.GetString("strCmtSidesPlaned"));
            cboComment.Items.Add(ResourceHelper.GetString("strCmtHeadPlaned"));
            cboComment.Items.Add(ResourceHelper.GetString("strCmtHeadContoured"));
        }
        #endregion

        private void rdoHandler_CheckedChanged(object sender, EventArgs e)
        {
            // CheckedChanged fires both for the button being unchecked and for the one being
            // checked; only the checked one acts.
            RadioButton rdo = sender as RadioButton;
            if (rdo == null)
                return;
            if (rdo.Checked == true)
            {
                AECNcNodeElementProperties props = Data as AECNcNodeElementProperties;
                // The group is disabled by SetActRadio(-1) and by UpdateDialogData when no
                // reference point applies, and then nothing is moved. UpdateDialogData enables the
                // group before calling SetActRadio, so a check change made while loading also runs
                // this transform.
                if(props!=null && groupBox.Enabled == true)
                {
                    // rdo is checked here and all nine buttons share this handler, so the index is
                    // in the range 0 to 8.
                    int actWP = GetActRadio();
                    Vector3 vMove = mTransformMatrix[actWP];
                    // The x component of the offset is dropped, so only y and z shift the Bough.
                    // The shift is combined with the beam frame stored at init.
                    Matrix34 tmt = Torvolio.CyMath.Matrix34.Translation(0, vMove.y, vMove.z) * mBeamCenter.matrix;
                    props.Bough.TransformCoordinates(true, tmt);

                    // After the coordinates are transformed, MoveAxis receives the same index, so
                    // the axis matches the chosen point.
                    AECNcNodeElement.MoveAxis(props.Bough, actWP);
                }
                // The page reports a change whenever a button becomes checked, even when the group
                // was disabled and nothing moved.
                OnDialogPageChanged(sender, e);
            }
        }

        private int GetActRadio()
        {
            // Returns -1 when no button is checked. The order of the tests fixes the index for
            // each button and must match SetActRadio and the offsets in mTransformMatrix.
            int actWP = -1;
            if (rdoMM.Checked == true)
                actWP = 0;
            else if (rdoRT.Checked == true)
                actWP = 1;
            else if (rdoLT.Checked == true)
                actWP = 2;
            else if (rdoLB.Checked == true)
                actWP = 3;
            else if (rdoRB.Checked == true)
                actWP = 4;
            else if (rdoMT.Checked == true)
                actWP = 5;
            else if (rdoLM.Checked == true)
                actWP = 6;
            else if (rdoMB.Checked == true)
                actWP = 7;
            else if (rdoRM.Checked == true)
                actWP = 8;
            return actWP;
        }

        private void SetActRadio(int act)
        {
            // Inverse of GetActRadio. Checking one button clears its siblings in the same
            // container. -1 disables the group before clearing every button, so the handler moves
            // nothing; values outside -1 to 8 change nothing.
            switch(act)
            {
                case -1:
                    groupBox.Enabled = false;
                    rdoRB.Checked = false;
                    rdoRM.Checked = false;
                    rdoLB.Checked = false;
                    rdoLT.Checked = false;
                    rdoLM.Checked = false;
                    rdoMB.Checked = false;
                    rdoMT.Checked = false;
                    rdoRT.Checked  =false;
                    rdoMM.Checked = false;
                    break;
                case 0:
                    rdoMM.Checked = true;
                    break;
                case 1:
                    rdoRT.Checked = true;
                    break;
                case 2:
                    rdoLT.Checked = true;
                    break;
                case 3:
                    rdoLB.Checked = true;
                    break;
                case 4:
                    rdoRB.Checked = true;
                    break;
                case 5:
                    rdoMT.Checked = true;
                    break;
                case 6:
                    rdoLM.Checked = true;
                    break;
                case 7:
                    rdoMB.Checked = true;
                    break;
                case 8:
                    rdoRM.Checked = true;
                    break;
            }
        }

        /// <summary>
        /// Für das Platzieren des Balkens im Raum.
        /// </summary>
        /// <returns></returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // updatingDialogData is set while the controls are being filled, so a control event
            // that calls back into this method returns NothingDone.
            if (updatingDialogData)
                return UpdateDialogDataResult.NothingDone;

            AECNcNodeElementProperties mProps = Data as AECNcNodeElementProperties;
            if (mProps == null)
                return UpdateDialogDataResult.Error;

            UpdateDialogDataResult result;
            if (updateDialogData == false)
            {
                updatingDialogData = true;

                // Length is editable only when the properties allow it. chkCNC_Auto shows the
                // inverse of the removed_CNC flag.
                numLenX.Editable = mProps.lenXEditable;
                chkManuel.Checked = mProps.IsManuel(ComponentManuelFlags.geometrical);
                bool mCNC_ModuleFlag = mProps.IsManuel(ComponentManuelFlags.removed_CNC);

                chkCNC_Auto.Checked = !mCNC_ModuleFlag;
                numLenX.Value = mProps.Length;

                // Valley boards with a straight axis show width and height swapped: the Width box
                // shows Height and the Height box shows Width. The write-back below must swap them
                // again or each confirm would exchange the two values.
                if ((mProps as BeamValleyBoardProperties) != null && mProps.WithCurvedAxis == false)
                {
                    numWidth.Value = mProps.Height;
                    numHeight.Value = mProps.Width;
                }
                else
                {
                    numWidth.Value = mProps.Width;
                    numHeight.Value = mProps.Height;
                }

                cboComponentTitle.Text = mProps.Name;
                // The current comment text and list check are passed in by ref, and whatever
                // GetComment leaves in them is shown.
                string s1 = this.cboComment.Text;
                bool b1 = this.chkCommentInList.Checked;
                mProps.GetComment(ref s1, ref b1);
                this.cboComment.Text = s1;
                this.chkCommentInList.Checked = b1;

                // noElementScreen becomes true if any sibling page is an ElementPositionPage. The
                // reference-point group is enabled only when there is no such page, a clone was
                // taken at init, and GetCrosssectionInfo succeeds.
                bool noElementScreen = false;
                foreach (CyPageNode cpn in PageNode.Parent.PageNodes)
                {
                    if (cpn.DialogPage as ElementPositionPage != null)
                    {
                        noElementScreen = true;
                        break;
                    }
                }
                if (!noElementScreen && mCutOutBeamProperties != null)
                {
                    int actWP;
                    Matrix34 m;
                    if (mProps.GetCrosssectionInfo(out actWP, out m))
                    {
                        groupBox.Enabled = true;
                        mActRadio = actWP;
                        SetActRadio(actWP);
                    }
                    else
                    {
                        groupBox.Enabled = false;
                    }
                }
                else
                {
                    groupBox.Enabled = false;
                }

                // Filling reports SetControlPropertyRecursively, while writing back reports
                // PlacementNeeded.
                result = UpdateDialogDataResult.SetControlPropertyRecursively;
            }
            else
            {
                // Length is reassigned only when it differs by at least 0.0001, so a rounding
                // difference in the editor, such as 2500 against 2500.00004, leaves it untouched.
                if (!CENT.NearEqual(mProps.Length, numLenX.Value, 0.0001))
                    mProps.Length = numLenX.Value;

                mProps.Width = numWidth.Value;
                mProps.Height = numHeight.Value;
                // The swap back applies only when the axis is not curved. A curved valley board
                // is shown unswapped and so keeps the values unswapped here as well.
                if ((mProps as BeamValleyBoardProperties) != null && mProps.WithCurvedAxis == false)
                {
                    // Example: stored Width 80 and Height 200 were shown as numWidth 200 and
                    // numHeight 80, so this writes Height back as 200 and Width as 80.
                    mProps.Height = numWidth.Value;
                    mProps.Width = numHeight.Value;
                }

                mProps.Name = cboComponentTitle.Text;
                // The comment is written with the same pair of values that GetComment filled.
                mProps.SetComment(cboComment.Text, chkCommentInList.Checked);

                result = UpdateDialogDataResult.PlacementNeeded;
                // F5 pushes the new sizes and length to the beam tool, or to the original element,
                // and redraws the cursor without changing its style.
                UpdateBeamTool(Keys.F5);
            }

            // Runs after both branches: manual editing is enabled according to the element, and it
            // is left as it was when the parent is not an AECNcNodeElement.
            AECNcNodeElement element = mProps.Parent as AECNcNodeElement;
            if (element != null)
                groupBoxManual.Enabled = element.IsManualPossible;

            showManualFlag();
            // The guard is cleared only here, after the manual-flag caption has been refreshed.
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Create the screen
        /// </summary>
        protected override void OnInitDialogPage(object sender, Torvolio.CyGUI.Base.CyInitDialogEventArgs e)
        {
            // Reset first, so a page set up again for properties without an original element does
            // not keep an earlier clone.
            mCutOutBeamProperties = null;
            System.Diagnostics.Trace.WriteLine("BeamMainPage::OnInitDialogPage");
            AECNcNodeElementProperties mProps = Data as AECNcNodeElementProperties;
            if (mProps != null)
            {
                mCutOutBeamOriginalComponent = mProps.Parent as AECNcNodeElement;
                if (mCutOutBeamOriginalComponent != null && mCutOutBeamOriginalComponent.NcBeamProperties != null)
                {
                    // The clone is taken before any edit, so that OnFinishingDialogPage has values
                    // to compare against and copy back.
                    mCutOutBeamProperties = mCutOutBeamOriginalComponent.NcBeamProperties.Clone() as AECNcNodeElementProperties;
                    Torvolio.CyNcStruct.NcNode bough = mProps.Bough;
                    mBeamCenter = new NcPage(bough, Torvolio.CyNcStruct.eRefPageTyp.eLoc_Pkt, true);
                    // One offset for each of the nine reference-point indices, looked up later by
                    // the radio handler.
                    mTransformMatrix[0] = mProps.GetCrosssectionCenterMovement(0);
                    mTransformMatrix[1] = mProps.GetCrosssectionCenterMovement(1);
                    mTransformMatrix[2] = mProps.GetCrosssectionCenterMovement(2);
                    mTransformMatrix[3] = mProps.GetCrosssectionCenterMovement(3);
                    mTransformMatrix[4] = mProps.GetCrosssectionCenterMovement(4);
                    mTransformMatrix[5] = mProps.GetCrosssectionCenterMovement(5);
                    mTransformMatrix[6] = mProps.GetCrosssectionCenterMovement(6);
                    mTransformMatrix[7] = mProps.GetCrosssectionCenterMovement(7);
                    mTransformMatrix[8] = mProps.GetCrosssectionCenterMovement(8);
                }
            }
            // All fields are set before the base handler runs.
            base.OnInitDialogPage(sender, e);
        }

        private void showManualFlag()
        {
            // The caption follows the check state and is refreshed at the end of every
            // UpdateDialogData.
            if (chkManuel.Checked)
            {
                chkManuel.Text = ResourceHelper.GetString("strGeometricalManuel1");
            }
            else
            {
                chkManuel.Text = ResourceHelper.GetString("strGeometricalManuel2");
            }
        }

        /// <summary>
        /// For the positioning of the beam in the room
        /// </summary>
        protected override void OnFinishingDialogPage(object sender, Torvolio.CyGUI.Base.CyFinishDialogEventArgs e)
        {
            // Runs only when init found an original element and cloned its properties.
            if (mCutOutBeamOriginalComponent != null && mCutOutBeamProperties != null)
            {
                // Without an active beam tool, UpdateBeamTool wrote the sizes straight into the
                // original element. If its width or height now differ from the clone, the clone's
                // values are copied back and the view is rebuilt, whatever the dialog result.
                if (ActiveBeamTool == null)
                {
                    // update orginal component directly if there is no geometrical position change 
                    // within the range of this dialog (done in OK Button).

                    AECNcNodeElementProperties mOriginalProps = mCutOutBeamOriginalComponent.NcBeamProperties;
                    if(!CENT.NearEqual(mOriginalProps.Width,mCutOutBeamProperties.Width) ||
                        !CENT.NearEqual(mOriginalProps.Height, mCutOutBeamProperties.Height))
                    {
                        mOriginalProps.CopyValuesFrom(mCutOutBeamProperties);
                        mCutOutBeamOriginalComponent.CreateAECNcNodeElementViewObject();
                    }

                    // The flags are written to Data only on OK.
                    if (e.Result == DialogResult.OK)
                    {
                        AECNcNodeElementProperties mActProps = Data as AECNcNodeElementProperties;
                        
                        if (mActProps != null)
                        {
                            // The CNC box shows the inverse of removed_CNC: a checked box clears
                            // the flag and an unchecked box sets it.
                            if(chkCNC_Auto.Checked)
                            {
                                // remove the flag
                                mActProps.RemoveManuelFlag(ComponentManuelFlags.removed_CNC);
                            }
                            else
                            {
                                // set the flag
                                mActProps.SetManuelFlag(ComponentManuelFlags.removed_CNC);
                            }

                            if (chkManuel.Checked)
                            {
                                // set the geom flag
                                mActProps.SetManuelFlag(ComponentManuelFlags.geometrical);
                            }
                            else
                            {
                                // Unchecking removes flags only when the geometrical flag is set,
                                // and then RemoveAllGeometricalFlags is used rather than clearing
                                // that single flag.
                                if (mActProps.IsManuel(ComponentManuelFlags.geometrical))
                                {
                                    mActProps.RemoveAllGeometricalFlags();
                                }
                            }
                        }
                    }
                }
            }

            // The base handler runs in every case, including cancel and the case without a clone.
            base.OnFinishingDialogPage(sender, e);
        }
    }
}
