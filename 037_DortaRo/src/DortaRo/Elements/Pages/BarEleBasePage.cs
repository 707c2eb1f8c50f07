/*
 * Property page for a bar element that edits cross-section width, height and length, and lets the
 * user pick one of nine positions for the cross-section once its size differs from the reference
 * size. OnInitDialogPage keeps the parent element, a clone of its properties and nine movement
 * vectors taken from the bough. UpdateDialogData(false) fills the controls from Data;
 * UpdateDialogData(true) writes them back and calls OnDataModified, which feeds either the active
 * 3D tool or the element's view object. Checking a radio button moves the bough by the stored
 * vector for that index. If the dialog ends without OK and no tool is present,
 * OnFinishingDialogPage restores Data and the element from the clone.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

using Infragistics.Win;
using Infragistics.Shared;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Controls;

namespace DortaRo.Elements.Pages
{
    public partial class BarEleBasePage : CyUserDialogPage
    {
        #region Members
        /// <summary>
        /// Parent element of Data, set in OnInitDialogPage; stays null when that parent is not an
        /// IBarNcBaseElement.
        /// </summary>
        IBarNcBaseElement ele;
        /// <summary>
        /// Clone of the element's properties taken at init; OnFinishingDialogPage copies it back
        /// when the result is not OK, and InitCrossectionC only runs while it is non-null.
        /// </summary>
        IBarNcBaseProperties props;
        /// <summary>
        /// Movement vectors indexed 0..8, the same indices GetSectPosition returns; only their y
        /// and z parts are used when a position is picked.
        /// </summary>
        private Vector3[] points = new Vector3[9];

        /// <summary>
        /// Cross-section index reported by GetCrosssectionInfo. While it is -1, Highlight keeps
        /// boxChangeCrossSection disabled.
        /// </summary>
        private int currentCrossSecPoint = -1;

        /// <summary>
        /// Built from the bough at init. Its sizeY and sizeZ serve as the reference width and
        /// height to detect a size change, and its matrix positions the picked movement.
        /// </summary>
        private NcPage refPage;
        private System.ComponentModel.Container components = null;

        #region UI-Elements
        private UltraGroupBox boxCrossSection;
        private NumericEditor numHeight;
        private Label lblHeight;
        private Label lblWidth;
        private NumericEditor numWidth;
        private Label labelLenght;
        private UltraGroupBox groupBox;
        private System.Windows.Forms.PictureBox pictureBox6;
        private System.Windows.Forms.PictureBox pictureBox5;
        private System.Windows.Forms.PictureBox pictureBox4;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.RadioButton rdoRB;
        private System.Windows.Forms.RadioButton rdoRM;
        private System.Windows.Forms.RadioButton rdoLB;
        private System.Windows.Forms.RadioButton rdoLM;
        private System.Windows.Forms.RadioButton rdoMB;
        private System.Windows.Forms.RadioButton rdoMM;
        private System.Windows.Forms.RadioButton rdoLT;
        private System.Windows.Forms.RadioButton rdoRT;
        private System.Windows.Forms.RadioButton rdoMT;
        private Infragistics.Win.Misc.UltraGroupBox boxChangeCrossSection;
        private Infragistics.Win.Misc.UltraLabel textNote;
        private Infragistics.Win.Misc.UltraButton btDeleteEdits;
        private Infragistics.Win.Misc.UltraGroupBox boxManuelProcessing;
        private NumericEditor numLenght;
        #endregion
        #endregion

        #region Constructors
        public BarEleBasePage()
            : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true, only size and text are read from resources and the controls are
        /// built later in PostInitialize; otherwise InitializeComponent runs at once.
        /// </summary>
        public BarEleBasePage(bool preInitialize)
        {
            if (preInitialize)
            {
                preInitialized = true;
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(GetType());
                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
            }
            else
                InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }
        #endregion

        #region CyPage-Overrides
        public override void PostInitialize()
        {
            base.PostInitialize();
            // Controls are created after the base post-initialisation has run.
            InitializeComponent();
        }

        /// <summary>
        /// Walks Data, then its parent element, then that element's Tool3D. Returns null as soon as
        /// any cast in that chain fails.
        /// </summary>
        private global::DortaRo.Elements.BarTools.BarToolBase BarEleTool
        {
            get
            {
                IBarNcBaseProperties prop = Data as IBarNcBaseProperties;
                if (prop == null)
                    return null;

                IBarNcBaseElement eleParent = ((AECProperties)prop).Parent as IBarNcBaseElement;
                if (eleParent == null)
                    return null;

                return eleParent.Tool3D as global::DortaRo.Elements.BarTools.BarToolBase;
            }
        }

        /// <summary>
        /// With a tool, the new width and height go to the tool. F5 only refreshes the cursor,
        /// while any other key first asks ChangeCursorStyle and, if that returns true, reloads the
        /// controls before the refresh. Without a tool, the element takes the edited values and
        /// rebuilds its view object.
        /// </summary>
        void OnDataModified(Keys key)
        {
            IBarNcBaseProperties prop = Data as IBarNcBaseProperties;
            if (prop == null)
                return;

            BarTools.BarToolBase tool = BarEleTool;
            if (tool != null)
            {
                tool.CrossSectionWidth = prop.Width;
                tool.CrossSectionHeight = prop.Height;
                if (key == Keys.F5)
                    tool.ShowCursorInAllViews();
                else
                {
                    if (tool.ChangeCursorStyle(key))
                    {
                        UpdateDialogData(false);
                        tool.ShowCursorInAllViews();
                    }
                }
            }
            else if (ele != null)
            {
                // Copies the whole property set, not just the sizes, so length and bough edits
                // also reach the element.
                ele.IBarNcBaseProperties.CopyValuesFrom(prop as AECProperties);
                ele.CreateBarNcBaseElementViewObject();
            }
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            try
            {
                textNote.Text = Torvolio.PlugIns.RoofConsEx.ResourceHelper.GetString("strCrossSectionTextNote");
                IBarNcBaseProperties prop = Data as IBarNcBaseProperties;


                // Returning here also skips base.OnInitDialogPage at the end.
                if (prop == null)
                    return;

                if (prop != null)
                {
                    ele = ((AECProperties)prop).Parent as IBarNcBaseElement;
                    if (ele != null)
                    {
                        // The clone is taken before any edit on this page so that a cancel can
                        // restore it. The null-conditional leaves props null when the element has
                        // no properties.
                        props = ele.IBarNcBaseProperties?.Clone() as IBarNcBaseProperties;
                        refPage = new NcPage(prop.Bough, eRefPageTyp.center, true);
                        // One movement vector per position index 0..8; Rdo_CheckedChanged looks
                        // them up with the index from GetSectPosition.
                        points[0] = prop.GetCrosssectionCenterMovement(0);
                        points[1] = prop.GetCrosssectionCenterMovement(1);
                        points[2] = prop.GetCrosssectionCenterMovement(2);
                        points[3] = prop.GetCrosssectionCenterMovement(3);
                        points[4] = prop.GetCrosssectionCenterMovement(4);
                        points[5] = prop.GetCrosssectionCenterMovement(5);
                        points[6] = prop.GetCrosssectionCenterMovement(6);
                        points[7] = prop.GetCrosssectionCenterMovement(7);
                        points[8] = prop.GetCrosssectionCenterMovement(8);

                        // The delete button is enabled only when the element currently has edits.
                        btDeleteEdits.Enabled = ele.HasEdits();
                    }
                }
            }
            catch
            {
            }
            // Any exception during setup is swallowed above, so the base initialisation still
            // runs.
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Returns -1 when no button is checked. The switches in SetRadioBntByWH group these
        /// indices by the first letter of the button name into {2,6,3}, {5,0,7} and {1,8,4}, and by
        /// the second letter into {2,5,1}, {6,0,8} and {3,7,4}.
        /// </summary>
        private int GetSectPosition()
        {
            int posI = -1;

            if (rdoMM.Checked)
                posI = 0;
            else if (rdoRT.Checked)
                posI = 1;
            else if (rdoLT.Checked)
                posI = 2;
            else if (rdoLB.Checked)
                posI = 3;
            else if (rdoRB.Checked)
                posI = 4;
            else if (rdoMT.Checked)
                posI = 5;
            else if (rdoLM.Checked)
                posI = 6;
            else if (rdoMB.Checked)
                posI = 7;
            else if (rdoRM.Checked)
                posI = 8;

            return posI;
        }

        /// <summary>
        /// Shows buttons according to which dimension differs from refPage by more than 0.0001.
        /// Nothing changed hides all nine, both changed shows all nine, and a single change shows
        /// only the three buttons that share a group with the current selection. Example: sizeY 0.2
        /// and Width 0.2, sizeZ 0.25 and Height 0.3, with rdoLM checked (index 6), leave only LT,
        /// LM and LB visible.
        /// </summary>
        private void SetRadioBntByWH()
        {
            IBarNcBaseProperties prop = Data as IBarNcBaseProperties;
            if (prop == null)
                return;

            bool isWChange = Math.Abs(refPage.sizeY - prop.Width) > 0.0001 ? true : false;
            bool isHChange = Math.Abs(refPage.sizeZ - prop.Height) > 0.0001 ? true : false;

            if (isWChange == false && isHChange == false)
            {
                rdoLT.Visible = false;
                rdoLM.Visible = false;
                rdoLB.Visible = false;
                rdoMB.Visible = false;
                rdoMM.Visible = false;
                rdoMT.Visible = false;
                rdoRT.Visible = false;
                rdoRB.Visible = false;
                rdoRM.Visible = false;
            }
            else if (isWChange == true && isHChange == true)
            {
                rdoLT.Visible = true;
                rdoLM.Visible = true;
                rdoLB.Visible = true;
                rdoMB.Visible = true;
                rdoMM.Visible = true;
                rdoMT.Visible = true;
                rdoRT.Visible = true;
                rdoRB.Visible = true;
                rdoRM.Visible = true;
            }

            else if (isHChange == true && isWChange == false)
            {
                rdoLT.Visible = false;
                rdoLM.Visible = false;
                rdoLB.Visible = false;
                rdoMB.Visible = false;
                rdoMM.Visible = false;
                rdoMT.Visible = false;
                rdoRT.Visible = false;
                rdoRB.Visible = false;
                rdoRM.Visible = false;
                // If nothing is checked, posI is -1, no case matches and all buttons stay hidden.
                int posI = GetSectPosition();

                switch (posI)
                {
                    case 2:
                    case 6:
                    case 3:
                        rdoLT.Visible = true;
                        rdoLM.Visible = true;
                        rdoLB.Visible = true;
                        break;
                    case 7:
                    case 0:
                    case 5:
                        rdoMT.Visible = true;
                        rdoMM.Visible = true;
                        rdoMB.Visible = true;
                        break;
                    case 4:
                    case 8:
                    case 1:
                        rdoRT.Visible = true;
                        rdoRM.Visible = true;
                        rdoRB.Visible = true;
                        break;
                }
            }

            else if (isHChange == false && isWChange == true)
            {
                rdoLT.Visible = false;
                rdoLM.Visible = false;
                rdoLB.Visible = false;
                rdoMB.Visible = false;
                rdoMM.Visible = false;
                rdoMT.Visible = false;
                rdoRT.Visible = false;
                rdoRB.Visible = false;
                rdoRM.Visible = false;

                // Width-only change: the visible three are those sharing the second letter of the
                // checked button.
                int posI = GetSectPosition();
                switch (posI)
                {
                    case 3:
                    case 7:
                    case 4:
                        rdoRB.Visible = true;
                        rdoMB.Visible = true;
                        rdoLB.Visible = true;
                        break;

                    case 6:
                    case 0:
                    case 8:
                        rdoRM.Visible = true;
                        rdoMM.Visible = true;
                        rdoLM.Visible = true;
                        break;

                    case 2:
                    case 5:
                    case 1:
                        rdoRT.Visible = true;
                        rdoMT.Visible = true;
                        rdoLT.Visible = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Index -1 disables groupBox and unchecks all buttons; values outside -1..8 do nothing.
        /// Checking a button raises CheckedChanged, so Rdo_CheckedChanged also runs and moves the
        /// bough if groupBox is enabled at that moment.
        /// </summary>
        private void SetRadioBtnByPosition(int i)
        {
            switch (i)
            {
                default:
                    return;
                case -1:
                    groupBox.Enabled = false;
                    rdoLT.Checked = false;
                    rdoLM.Checked = false;
                    rdoLB.Checked = false;
                    rdoMB.Checked = false;
                    rdoMM.Checked = false;
                    rdoMT.Checked = false;
                    rdoRT.Checked = false;
                    rdoRB.Checked = false;
                    rdoRM.Checked = false;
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
        /// Restoring happens only when the result is not OK, a clone exists and no 3D tool is
        /// attached. Data is reset from the clone, the controls are reloaded, and the element gets
        /// the restored values and a rebuilt view.
        /// </summary>
        protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            if (e.Result != DialogResult.OK && ele != null && props != null)
            {
                if (BarEleTool == null)
                {
                    IBarNcBaseProperties prop = Data as IBarNcBaseProperties;
                    if (prop != null)
                    {
                        prop.CopyValuesFrom(props as CyDialogData);
                        UpdateDialogData(false);

                        ele.IBarNcBaseProperties.CopyValuesFrom(prop as CyDialogData);
                        ele.CreateBarNcBaseElementViewObject();
                    }
                }
            }
            
            base.OnFinishingDialogPage(sender, e);
        }

        /// <summary>
        /// updatingDialogData blocks re-entry while controls are being filled, since setting
        /// control values can call back into this method. It returns Nothing on re-entry, Error
        /// without properties, Success after loading controls, and Update after storing them.
        /// </summary>
        protected override Torvolio.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.Nothing;

            IBarNcBaseProperties bouProps = Data as IBarNcBaseProperties;
            if (bouProps == null)
                return UpdateDialogDataResult.Error;
            UpdateDialogDataResult result;
            if (!updateDialogData)
            {
                updatingDialogData = true;
                numHeight.Value = bouProps.Height;
                numWidth.Value = bouProps.Width;
                numLenght.Value = bouProps.Length;
                InitCrossectionC(bouProps);
                Highlight(bouProps);
 
                // The manual-geometry flag alone decides whether the manual-processing box and the
                // delete button are usable.
                bool isActive = bouProps.IsManuel(ComponentManuelFlags.ManuelGeom);
                boxManuelProcessing.Enabled = isActive;
                btDeleteEdits.Enabled = isActive;
                result = UpdateDialogDataResult.Success;
            }
            else
            {
                try
                {
                    bouProps.Height = numHeight.Value;
                    bouProps.Width = numWidth.Value;
                    bouProps.Length = numLenght.Value;
                    Highlight(bouProps);
                    // F5 makes OnDataModified only refresh the cursor, with no cursor-style
                    // change.
                    OnDataModified(Keys.F5);
                }
                catch (Exception ex)
                {
                    // Only the stack trace is logged, and the result is still Update.
                    Logging.Log(this, ex.StackTrace, LoggingType.Error);
                }

                result = UpdateDialogDataResult.Update;
            }
            // The flag is cleared on both branches before returning.
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Enables the cross-section change box only when a cross-section index is known and width
        /// or height no longer matches refPage, and then updates which radio buttons are visible.
        /// </summary>
        private void Highlight(IBarNcBaseProperties prop)
        {
            if (currentCrossSecPoint >= 0)
            {
                if (!Util.NearEqual(refPage.sizeY, prop.Width) ||
                   !Util.NearEqual(refPage.sizeZ, prop.Height))
                {
                    boxChangeCrossSection.Enabled = true;
                    SetRadioBntByWH();
                }
                else
                {
                    boxChangeCrossSection.Enabled = false;
                }
            }
            else
                boxChangeCrossSection.Enabled = false;
        }

        /// <summary>
        /// When any sibling page in the parent node is a BarElePositionPage, the change box stays
        /// disabled. Otherwise, given a saved clone, a successful GetCrosssectionInfo stores the
        /// index and checks its button.
        /// </summary>
        private void InitCrossectionC(IBarNcBaseProperties prop)
        {
            bool isPositionPage = false;
            foreach (CyPageNode iPN in PageNode.Parent.PageNodes)
            {
                if (iPN.DialogPage as BarElePositionPage != null)
                {
                    isPositionPage = true;
                    break;
                }
            }

            if (isPositionPage == false && props!=null)
            {
                int posI = -1;
                Matrix34 m;
                if (prop.GetCrosssectionInfo(out posI, out m))
                {
                    boxChangeCrossSection.Enabled = true;
                    currentCrossSecPoint = posI;
                    SetRadioBtnByPosition(posI);
                }
                else
                    boxChangeCrossSection.Enabled = false;
            }
            else
                boxChangeCrossSection.Enabled = false;

        }

        #endregion

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BarEleBasePage));
            this.boxCrossSection = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblHeight = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWidth = new System.Windows.Forms.Label();
            this.labelLenght = new System.Windows.Forms.Label();
            this.numLenght = new Torvolio.CyGUI.Controls.NumericEditor();
            this.groupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this.rdoRM = new System.Windows.Forms.RadioButton();
            this.rdoRB = new System.Windows.Forms.RadioButton();
            this.rdoLT = new System.Windows.Forms.RadioButton();
            this.rdoLM = new System.Windows.Forms.RadioButton();
            this.rdoMM = new System.Windows.Forms.RadioButton();
            this.rdoMB = new System.Windows.Forms.RadioButton();
            this.rdoRT = new System.Windows.Forms.RadioButton();
            this.rdoMT = new System.Windows.Forms.RadioButton();
            this.rdoLB = new System.Windows.Forms.RadioButton();
            this.pictureBox6 = new System.Windows.Forms.PictureBox();
            this.pictureBox5 = new System.Windows.Forms.PictureBox();
            this.pictureBox4 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.boxChangeCrossSection = new Infragistics.Win.Misc.UltraGroupBox();
            this.textNote = new Infragistics.Win.Misc.UltraLabel();
            this.btDeleteEdits = new Infragistics.Win.Misc.UltraButton();
            this.boxManuelProcessing = new Infragistics.Win.Misc.UltraGroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.boxCrossSection)).BeginInit();
            this.boxCrossSection.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLenght)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox)).BeginInit();
            this.groupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.boxChangeCrossSection)).BeginInit();
            this.boxChangeCrossSection.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxManuelProcessing)).BeginInit();
            this.boxManuelProcessing.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // boxCrossSection
            // 
            this.boxCrossSection.Controls.Add(this.lblHeight);
            this.boxCrossSection.Controls.Add(this.numHeight);
            this.boxCrossSection.Controls.Add(this.numWidth);
            this.boxCrossSection.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.boxCrossSection, "boxCrossSection");
            this.boxCrossSection.Name = "boxCrossSection";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.DecimalPlaces = -4;
            this.numHeight.LabelWidth = 40;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 10000D;
            this.numHeight.MinValue = 0.001D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.DecimalPlaces = -4;
            this.numWidth.LabelWidth = 40;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MaxValue = 10000D;
            this.numWidth.MinValue = 0.001D;
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // labelLenght
            // 
            resources.ApplyResources(this.labelLenght, "labelLenght");
            this.labelLenght.Name = "labelLenght";
            // 
            // numLenght
            // 
            this.numLenght.BackColor = System.Drawing.Color.Transparent;
            this.numLenght.DecimalPlaces = -4;
            this.numLenght.LabelWidth = 40;
            resources.ApplyResources(this.numLenght, "numLenght");
            this.numLenght.MaxValue = 10000D;
            this.numLenght.MinValue = 0.001D;
            this.numLenght.Name = "numLenght";
            this.numLenght.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // groupBox
            // 
            this.groupBox.Controls.Add(this.rdoRM);
            this.groupBox.Controls.Add(this.rdoRB);
            this.groupBox.Controls.Add(this.rdoLT);
            this.groupBox.Controls.Add(this.rdoLM);
            this.groupBox.Controls.Add(this.rdoMM);
            this.groupBox.Controls.Add(this.rdoMB);
            this.groupBox.Controls.Add(this.rdoRT);
            this.groupBox.Controls.Add(this.rdoMT);
            this.groupBox.Controls.Add(this.rdoLB);
            this.groupBox.Controls.Add(this.pictureBox6);
            this.groupBox.Controls.Add(this.pictureBox5);
            this.groupBox.Controls.Add(this.pictureBox4);
            this.groupBox.Controls.Add(this.pictureBox2);
            this.groupBox.Controls.Add(this.pictureBox3);
            this.groupBox.Controls.Add(this.pictureBox1);
            resources.ApplyResources(this.groupBox, "groupBox");
            this.groupBox.Name = "groupBox";
            // 
            // rdoRM
            // 
            resources.ApplyResources(this.rdoRM, "rdoRM");
            this.rdoRM.Name = "rdoRM";
            this.rdoRM.TabStop = true;
            this.rdoRM.UseVisualStyleBackColor = true;
            this.rdoRM.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoRB
            // 
            resources.ApplyResources(this.rdoRB, "rdoRB");
            this.rdoRB.Name = "rdoRB";
            this.rdoRB.TabStop = true;
            this.rdoRB.UseVisualStyleBackColor = true;
            this.rdoRB.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoLT
            // 
            resources.ApplyResources(this.rdoLT, "rdoLT");
            this.rdoLT.Name = "rdoLT";
            this.rdoLT.TabStop = true;
            this.rdoLT.UseVisualStyleBackColor = true;
            this.rdoLT.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoLM
            // 
            resources.ApplyResources(this.rdoLM, "rdoLM");
            this.rdoLM.Name = "rdoLM";
            this.rdoLM.TabStop = true;
            this.rdoLM.UseVisualStyleBackColor = true;
            this.rdoLM.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoMM
            // 
            resources.ApplyResources(this.rdoMM, "rdoMM");
            this.rdoMM.Name = "rdoMM";
            this.rdoMM.TabStop = true;
            this.rdoMM.UseVisualStyleBackColor = true;
            this.rdoMM.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoMB
            // 
            resources.ApplyResources(this.rdoMB, "rdoMB");
            this.rdoMB.Name = "rdoMB";
            this.rdoMB.TabStop = true;
            this.rdoMB.UseVisualStyleBackColor = true;
            this.rdoMB.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoRT
            // 
            resources.ApplyResources(this.rdoRT, "rdoRT");
            this.rdoRT.Name = "rdoRT";
            this.rdoRT.TabStop = true;
            this.rdoRT.UseVisualStyleBackColor = true;
            this.rdoRT.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoMT
            // 
            resources.ApplyResources(this.rdoMT, "rdoMT");
            this.rdoMT.Name = "rdoMT";
            this.rdoMT.TabStop = true;
            this.rdoMT.UseVisualStyleBackColor = true;
            this.rdoMT.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
            // 
            // rdoLB
            // 
            resources.ApplyResources(this.rdoLB, "rdoLB");
            this.rdoLB.Name = "rdoLB";
            this.rdoLB.TabStop = true;
            this.rdoLB.UseVisualStyleBackColor = true;
            this.rdoLB.CheckedChanged += new System.EventHandler(this.Rdo_CheckedChanged);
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
            // boxChangeCrossSection
            // 
            this.boxChangeCrossSection.Controls.Add(this.textNote);
            this.boxChangeCrossSection.Controls.Add(this.groupBox);
            resources.ApplyResources(this.boxChangeCrossSection, "boxChangeCrossSection");
            this.boxChangeCrossSection.Name = "boxChangeCrossSection";
            // 
            // textNote
            // 
            resources.ApplyResources(this.textNote, "textNote");
            this.textNote.Name = "textNote";
            // 
            // btDeleteEdits
            // 
            resources.ApplyResources(this.btDeleteEdits, "btDeleteEdits");
            this.btDeleteEdits.Name = "btDeleteEdits";
            this.btDeleteEdits.Click += new System.EventHandler(this.DeleteEdits_Click);
            // 
            // boxManuelProcessing
            // 
            this.boxManuelProcessing.Controls.Add(this.btDeleteEdits);
            resources.ApplyResources(this.boxManuelProcessing, "boxManuelProcessing");
            this.boxManuelProcessing.Name = "boxManuelProcessing";
            // 
            // BarEleBasePage
            // 
            this.Controls.Add(this.boxManuelProcessing);
            this.Controls.Add(this.boxChangeCrossSection);
            this.Controls.Add(this.labelLenght);
            this.Controls.Add(this.numLenght);
            this.Controls.Add(this.boxCrossSection);
            resources.ApplyResources(this, "$this");
            this.Name = "BarEleBasePage";
            this.Load += new System.EventHandler(this.OnLoad);
            ((System.ComponentModel.ISupportInitialize)(this.boxCrossSection)).EndInit();
            this.boxCrossSection.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLenght)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupBox)).EndInit();
            this.groupBox.ResumeLayout(false);
            this.groupBox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.boxChangeCrossSection)).EndInit();
            this.boxChangeCrossSection.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.boxManuelProcessing)).EndInit();
            this.boxManuelProcessing.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        #region  EVENTs
        /// <summary>
        /// Each new selection fires this once for the button being unchecked and once for the one
        /// being checked; only the checked event is acted on.
        /// </summary>
        private void Rdo_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton rdo = sender as RadioButton;
            if (rdo == null)
                return;

            if (rdo.Checked)
            {
                IBarNcBaseProperties prop = Data as IBarNcBaseProperties;
                if (prop != null)
                {
                    if (groupBox.Enabled)
                    {
                        // A button is checked here, so posI is in 0..8 and indexes points
                        // directly.
                        int posI = GetSectPosition();
                        Vector3 mo = points[posI];
                        // Only the y and z of the movement are used, so the bough shifts within
                        // the cross-section plane relative to refPage.matrix. MoveAxis then
                        // applies the index to the bough.
                        Matrix34 mW = Matrix34.Translation(0, mo.y, mo.z) * refPage.matrix;
                        prop.Bough.TransformCoordinates(true, mW);
                        global::DortaRo.Elements.BarElements.BarNcBaseElement.MoveAxis(prop.Bough, posI);
                        
                    }
                }

                // The page-changed notification goes out for every checked button, even when
                // groupBox is disabled and the bough was not moved.
                this.OnDialogPageChanged(sender, e);
            }
        }

        /// <summary>
        /// Adds nothing beyond the base behaviour.
        /// </summary>
        public override void OnPageActivating(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            base.OnPageActivating(sender, psea);
        }

        private void OnLoad(object sender, EventArgs e)
        {
            // On load, the current control values are written into Data, which also triggers
            // OnDataModified.
            this.UpdateDialogData(true);
        }
        #endregion

        /// <summary>
        /// Removes the element's edits for the bough and clears all geometric flags on the
        /// properties; the controls are not refreshed here.
        /// </summary>
        private void DeleteEdits_Click(object sender, EventArgs e)
        {
            IBarNcBaseProperties prop = Data as IBarNcBaseProperties;
            if (prop != null && ele != null)
            {
                ele.RemoveEdits(prop.Bough);
                prop.RemoveAllGeometricalFlags();
            }
        }
    }
}
