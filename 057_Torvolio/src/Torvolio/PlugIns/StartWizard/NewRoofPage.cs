/*
 * A wizard page where the user picks a roof for the new plan, sees it in a 3D preview above the
 * story walls with a north arrow, and stores the choices in NewRoofData. OnPageActivated collects
 * plan and story data from the wizard's other dialog data, resets page state, builds the first
 * preview and copies its section creases into the data. UpdateDialogData(true) stores control
 * values, sums the story heights below the roof and rebuilds the preview through
 * CreatePreviewObject and CreateRoofSections. The updatingDialogData flag blocks re-entry while
 * controls are written. loStyleProps caches the roof sections until a type change clears it. On
 * finish an attic story may be appended.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyNcStruct.Solids;
using Torvolio.Preview;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.PlugIns.RoofConstruction;
using ProjectWizard;

namespace Torvolio.PlugIns.StartWizard
{
    /// <summary>
    /// Wizard step "Roof" <p>
    /// Konkrete Dialogseite fuer den Sapcewizard
    /// </summary>
    public sealed class NewRoofPage : CyWizardPage
    {
        #region members

        /// <summary>
        /// Set in OnPageActivated from the wizard's dialog data. While it is null,
        /// CreatePreviewObject returns at once and builds no preview.
        /// </summary>
        private NewPlanData loNewPlanData;
        /// <summary>
        /// Cleared at each activation and filled again from the dialog data. CreatePreviewObject
        /// also fetches it again. The story heights it holds make up the vertical offsets of roof
        /// and walls.
        /// </summary>
        private NewStoryData loNewStoryData;
        private NewRoofData loNewRoofData;
        /// <summary>
        /// Roof section picked in the preview in user-defined mode. It is null in global mode and
        /// whenever the pick hit no section. UpdateDialogData edits this section directly.
        /// </summary>
        private RoofSection loCurrentSection;

        /// <summary>
        /// Material the picked node had before it was highlighted. PickObject puts it back onto
        /// every highlighted node at the next pick.
        /// </summary>
        private IMaterial loMaterial;
        /// <summary>
        /// Created on the first successful pick as green with transparency 0.1, then reused for
        /// every later highlight.
        /// </summary>
        private IMaterial loHighlightMaterial;

        /// <summary>
        /// Index into loStyleProps.RoofSections of the section whose values the controls show.
        /// PickObject and CreateRoofSections set it. ChangeControlEnableState shows it, counted
        /// from one, in the group title.
        /// </summary>
        private int lnSectionIndex;
        /// <summary>
        /// Crease of the current section that pitch, overhang and height refer to. It follows
        /// cboCurrentCrease and starts at 0.
        /// </summary>
        private int lnCreaseIndex;
        /// <summary>
        /// First gable or main section found by CreateRoofSections on a type change. Its overhang
        /// is loaded into numOverhang.
        /// </summary>
        private int lnFaceIndex;
        /// <summary>
        /// Copy of the preview camera taken before the scene is cleared. It is copied back after
        /// the rebuild so the user's view survives each refresh.
        /// </summary>
        private ICameraNode loCameraNode;

        /// <summary>
        /// Roof type most recently chosen by radio button or section combo. UpdateDialogData
        /// compares it with loNewRoofData.RoofType to decide whether the type changed.
        /// </summary>
        private RoofWizardType lnNewRoofType;

        /// <summary>
        /// Roof style whose sections are edited and rendered. Null forces CreatePreviewObject to
        /// derive fresh sections from a temporary BaseRoofShape.
        /// </summary>
        private RoofStyleProperties loStyleProps;
        /// <summary>
        /// Preview nodes currently shown with the highlight material. They are cleared on each pick
        /// and when leaving user-defined mode.
        /// </summary>
        private readonly List<ISceneNode> loSelectedNodes = new List<ISceneNode>();
        /// <summary>
        /// Set once the user edits the ridge height in numHeight. From then on the preview is
        /// shifted to match the typed height instead of reporting the measured one, and
        /// numSectionHeight is disabled.
        /// </summary>
        private bool lbHeightDirty;
        /// <summary>
        /// True only for the first ridge-height edit (heightChanged sets it to the inverse of
        /// lbHeightDirty). CreatePreviewObject resets it.
        /// </summary>
        private bool lbSizeDirty;
        /// <summary>
        /// Last ridge height seen. heightChanged subtracts it from the new value to get the change
        /// in height.
        /// </summary>
        private double lnOldTotalHeight;
        /// <summary>
        /// Sum of all ridge-height edits the user has made. It is kept inside numSectionHeight and
        /// subtracted again wherever a relative section height is needed.
        /// </summary>
        private double lnRoofOffset;
        /// <summary>
        /// Crease height of the reference section read in CreateRoofSections. After a type change
        /// it refills the height controls and loNewRoofData.Height.
        /// </summary>
        private double lnCurrentStoryHeight;
        /// <summary>
        /// True only while OnPageActivated builds the first preview. It stops CreateRoofSections
        /// from shifting purlins and eaves on that build.
        /// </summary>
        private bool lbFirst;
        /// <summary>
        /// Sum of the story heights below the roof. numSectionHeight shows an absolute height that
        /// includes this sum, so code subtracts it to get the roof's own height.
        /// </summary>
        private double lnTotalSectionHeight;
        /// <summary>
        /// Alignment in degrees currently applied to the north arrow, so that OnValueChanged
        /// rotates by the difference only.
        /// </summary>
        private int lnCurrentIndex;
        /// <summary>
        /// North arrow model loaded into the preview by CreatePreviewObject. Null until walls have
        /// been drawn once.
        /// </summary>
        private ISceneNode loNorthArrowObject;
        /// <summary>
        /// Group that holds walls, floor and roof. CreatePreviewObject makes it the preview's
        /// current object.
        /// </summary>
        private IGroupNode loGroup;

        private BaseRoofShapeEx loRoof;
        /// <summary>
        /// Copy of the application's base roof-shape properties, made on each pitched-roof preview
        /// and exposed through NewRoofProps.
        /// </summary>
        private RoofShapeProperties lrRoofProps;
        /// <summary>
        /// Turn step from 0 to 3. The turn button counts it down with wrap-around, and
        /// CreateRoofSections uses it to pick gable or main sections.
        /// </summary>
        private int lnRoomType;
        /// <summary>
        /// Section that a Pitch roof turns into its asymmetrical double-pitch section. It is kept
        /// between calls so the old main section's height can be read first.
        /// </summary>
        private int lnMainSectionIndex;
        /// <summary>
        /// True only during the turn button's UpdateDialogData call. It keeps CreateRoofSections
        /// from resetting the turn step and from shifting purlins.
        /// </summary>
        private bool lbTurning;

        /// <summary>
        /// Designer component container, disposed in Dispose when it exists.
        /// </summary>
        private IContainer components;
        private Panel panelRoof;
        private GroupBox grpRoofType;
        private RadioButton optHippedRoof;
        private RadioButton optMansardEx;
        private Label label2;
        private NumericEditor numPitch;
        private Label label3;
        private NumericEditor numOverhang;
        private Label label1;
        private NumericEditor numericEditor3;
        private NumericEditor num;
        private GroupBox grpCommon;
        private NumericEditor numHeight;
        private Label lblRoofHeight;
        private Label lblStoryName;
        private ComboBox cboStories;
        private Label lblHeight;
        private NumericEditor numSectionHeight;
        private RadioButton optGableEnd;
        private RadioButton optPartialHip;
        private RadioButton optHippedHole;
        private RadioButton optMansard;
        private CheckBox chkUserDefined;
        private GroupBox grpRoofSettings;
        private GroupBox grpUserDefindef;
        private RoofSectionTypeComboBox cboRoofSectionType;
        private Label lblCurrentCrease;
        private ComboBox cboCurrentCrease;
        private RadioButton optFlatRoof;
        private RadioButton optPitchRoof;
        private NumericEditor numRafterDistance;
        private Label lblRafterDistance;
        private RadioButton optAttic;
        private Label lblRelativeSectionHeight;
        private NumericEditor numRelativeSectionHeight;
        private ComboBox cboAlignment;
        internal TorvolioPreview Preview;
        private Panel pnlPreview;
        private Label lblAlignment;
        private CheckBox chkHallConstruction;
        private Button btnTurnRight;
        private Label lblSubStructure;
        private Infragistics.Win.UltraWinEditors.UltraOptionSet optSubStructureMaterial;
        private CheckBox chkAttikaRoof;

        #endregion members

        #region properties

        /// <summary>
        /// Null until CreatePreviewObject has built a pitched roof once. Flat and attic types leave
        /// the previous value in place.
        /// </summary>
        internal RoofShapeProperties NewRoofProps
        {
            get
            {
                return lrRoofProps;
            }
        }

        #endregion properties

        #region methods

        /// <summary>
        /// Constructor of the wizard page
        /// </summary>
        public NewRoofPage()
        {
            // Control events are wired after InitializeComponent so the designer's initial values
            // raise no page-change events. The radio buttons, numHeight and cboAlignment get their
            // own handlers inside InitializeComponent.
            InitializeComponent();
            cboStories.SelectedIndexChanged += OnWizardPageChanged;
            numSectionHeight.ValueChanged += OnWizardPageChanged;
            numPitch.ValueChanged      += OnWizardPageChanged;
            numOverhang.ValueChanged   += OnWizardPageChanged;
            numRafterDistance.ValueChanged += OnWizardPageChanged;
            chkUserDefined.CheckedChanged += OnWizardPageChanged;
            cboRoofSectionType.SelectedIndexChanged += OnWizardPageChanged;
            Dock = DockStyle.Fill;
            // The section combo is filled before index 0 is selected. Its index is later cast
            // straight to RoofWizardType and RoofSectionType, so the item order must match those
            // enums.
            cboRoofSectionType.InitializeContent();
            cboRoofSectionType.SelectedIndex = 0;
            
            // Tags tie each radio button to a RoofWizardType. SelectRadioButton, GetSelectedRadio
            // and OnRoofTypeChanged cast them back, so every radio button in grpRoofType needs
            // one. This also replaces the string Tag the designer gives optHippedRoof.
            optHippedHole.Tag   = RoofWizardType.HippedGableEndWithHole;
            optGableEnd.Tag   = RoofWizardType.GableEnd;
            optPartialHip.Tag   = RoofWizardType.HippedGableEnd;
            optHippedRoof.Tag      = RoofWizardType.Hipped;
            optMansard.Tag     = RoofWizardType.Mansard;
            optMansardEx.Tag   = RoofWizardType.MansardEx;
            optPitchRoof.Tag     = RoofWizardType.Pitch;
            optFlatRoof.Tag      = RoofWizardType.Flat;
            optAttic.Tag      = RoofWizardType.Attic;
            optSubStructureMaterial.ValueChanged += OnWizardPageChanged;
            numRelativeSectionHeight.ValueChanged += OnWizardPageChanged;
            chkAttikaRoof.CheckedChanged += OnWizardPageChanged;

            lnCreaseIndex = 0;
        }

        /// <summary>
        /// Initialization of the roof page. 
        /// </summary> 
        /// <param name="sender">Object that raised the event.</param> 
        /// <param name="e">Depicts the contents of a InitDialogPage event.</param> 
        /// <remarks>
        /// The OnInitDialogPage method touches the dialog page once before its 
        /// (possible) first display to determine the content and the appearance 
        /// of the dialog page. 
        /// The header of the dialog page is extended dynamically and the 
        /// alignment list is filled.
        /// </remarks>
        protected override void OnInitDialogPage(object sender,
            CyInitDialogEventArgs e)
        {
            // The page's position, counted from one, and the page count are the first two format
            // arguments put in front of the title. On the third of five pages they are 3 and 5.
            Text = string.Format(ResourceHelper.GetString("strTitlePages"), 
                ParentWizard.WizardPages.IndexOf(this) + 1,
                ParentWizard.WizardPages.Count) + 
                Text;

            cboAlignment.Items.Clear();
            // Fills 72 entries in 5-degree steps, 0 up to 355. Index times 5 gives degrees, which
            // OnValueChanged and the readback's Alignment / 5 both rely on.
            for (int lnAngle = 0; lnAngle < 360; lnAngle += 5)
            {
                cboAlignment.Items.Add(NorthArrowProperties.GetFormattedDirection(Util.DegreesToRadians(lnAngle), false));
            }
            cboAlignment.SelectedIndex = 0;
        }

        /// <summary>
        /// Update the dialog with given data
        /// </summary>
        /// <param name="updateDialogData">[in] Indicates the direction of transfer and 
        /// the validation activity of data transfer.</param>
        /// <returns>Value that specifies if the update was 
        /// successful or if errors were found.</returns>
        /// <remarks>
        /// If updateDialogData is true, the values of the dialog controls are transferred 
        /// into the data, otherwise the data is transferred back into the dialog controls.
        /// </remarks>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Control writes in this method and its callees raise value-change events that would
            // come back in here. The flag makes those nested calls return at once.
            if (updatingDialogData)
                return UpdateDialogDataResult.UpdateOk;

            // Data of another type ends the call with UpdateError before the guard is set.
            loNewRoofData = Data as NewRoofData;
            if (loNewRoofData == null)
                return UpdateDialogDataResult.UpdateError;
            
            // The guard is cleared again at the end by ChangeControlEnableState.
            updatingDialogData = true;
            
            UpdateDialogDataResult lnResult;
            
            if (updateDialogData)
            {
                #region update

                // Option 0 of the substructure set means wooden construction and option 1 the
                // other material, as in the readback.
                loNewRoofData.IsWoodenConstruction = optSubStructureMaterial.CheckedIndex == 0;
                // The section list is rebuilt after the preview at the end of this branch.
                loNewRoofData.SectionPropertiesList.Clear();
                loNewRoofData.RafterDistance = numRafterDistance.Value;
                loNewRoofData.RoofOffset = lnRoofOffset;
                
                // Reacts to switching the hall checkbox. Switching it on loads the stored hall
                // pitch and flags a type change unless the roof is already GableEnd. Switching it
                // off restores the attika pitch or the normal pitch.
                bool lbTypeChanged = false;
                if (!loNewRoofData.IsHallConstruction && chkHallConstruction.Checked)
                {
                    if (loNewRoofData.RoofType != RoofWizardType.GableEnd)
                         lbTypeChanged = true;

                    numPitch.Value = loNewRoofData.HallPitch;
                }
                else if (!chkHallConstruction.Checked && loNewRoofData.IsHallConstruction)
                {
                    numPitch.Value = loNewRoofData.AttikaRoof ? loNewRoofData.AttikaRoofPitch : loNewRoofData.Pitch;
                }

                loNewRoofData.IsHallConstruction = chkHallConstruction.Checked;
                    
                // In user-defined mode the section combo's index is cast to RoofWizardType.
                if (!loNewRoofData.GlobalType)
                    lnNewRoofType = (RoofWizardType)cboRoofSectionType.SelectedIndex;

                // A hall roof is always GableEnd, so the radio buttons follow. SelectRadioButton
                // keeps the guard set.
                if (loNewRoofData.IsHallConstruction)
                {
                    loNewRoofData.RoofType = RoofWizardType.GableEnd;
                    SelectRadioButton(loNewRoofData.RoofType);
                }

                // In global mode a change is flagged when the stored type differs from the one
                // last chosen, or when the attika checkbox no longer matches. Otherwise, and also
                // when the hall switch already set the flag, it is recomputed: true when no
                // section is picked or the picked section's type differs from the combo.
                if (loNewRoofData.GlobalType && !lbTypeChanged)
                    lbTypeChanged =
                        (loNewRoofData.RoofType != lnNewRoofType)
                        || (loNewRoofData.GlobalType == chkUserDefined.Checked && !chkUserDefined.Checked)
                        || (loNewRoofData.AttikaRoof != chkAttikaRoof.Checked);
                else
                    lbTypeChanged =  loCurrentSection == null || (int) loCurrentSection.Type != cboRoofSectionType.SelectedIndex;

                // The checkbox unchecked means one roof type for the whole roof.
                loNewRoofData.GlobalType = !chkUserDefined.Checked;
                if (loNewRoofData.GlobalType)
                {
                    // The pitch field goes to one of three slots: attika pitch, hall pitch or
                    // normal pitch. In the round where the attika checkbox toggles, the pitch is
                    // not stored.
                    loNewRoofData.RoofType = GetSelectedRadio();
                    if (loNewRoofData.AttikaRoof != chkAttikaRoof.Checked)
                    {
                        loNewRoofData.AttikaRoof = chkAttikaRoof.Checked;
                    }
                    else if (loNewRoofData.AttikaRoof)
                    {
                        loNewRoofData.AttikaRoofPitch = numPitch.Value;
                    }
                    else if (loNewRoofData.IsHallConstruction)
                    {
                        loNewRoofData.HallPitch = numPitch.Value;
                    }
                    else
                    {
                        loNewRoofData.Pitch = numPitch.Value;
                    }
                    
                    numOverhang.Enabled = !loNewRoofData.AttikaRoof;
                    lnNewRoofType = loNewRoofData.RoofType;
                    // Leaving user-defined mode drops the picked section and makes its highlighted
                    // nodes opaque again.
                    if (loCurrentSection != null)
                    {
                        foreach (ISceneNode loNode in loSelectedNodes)
                            loNode.Transparent = false;
                        loCurrentSection = null;
                        loSelectedNodes.Clear();
                    }
                }
                else if (loCurrentSection != null)
                {
                    // User-defined edit of the picked section. The shift lnDiff moves crease 0 to
                    // the target height. On a type change the target is the stored roof height.
                    // Otherwise it is the absolute field minus the story sum. Example: field 8.5,
                    // stories 6.0, crease 2.0 give 0.5, raising purlin and eaves by 0.5.
                    loNewRoofData.RoofType = RoofWizardType.UserDefined;
                    loCurrentSection.Type = (RoofSectionType) cboRoofSectionType.SelectedIndex;
                    double lnDiff;
                    if (lbTypeChanged)
                    {
                        lnDiff = loNewRoofData.Height - loCurrentSection.RoofCreases[0].Height;
                    }
                    else
                    {
                        lnDiff = numSectionHeight.Value - lnTotalSectionHeight - loCurrentSection.RoofCreases[0].Height;
                    }
                    loCurrentSection.InferiorPurlin.SuppHeight += lnDiff;
                    loCurrentSection.RoofCreases[0].EavesHeight += lnDiff;

                    // After the heights move, creases are re-initialised, relinked to their
                    // section and recalculated, in that order.
                    loCurrentSection.InitCreasesOfSection();
                    loCurrentSection.SetParents();
                    loCurrentSection.CalcCreases();
                    
                    // After a type change the recalculated crease values are shown in the
                    // controls. Without one, the controls are written into the selected crease.
                    if (lbTypeChanged)
                    {
                        lbHeightDirty = false;
                        
                        numPitch.Value = loCurrentSection.RoofCreases[0].Pitch;
                        numOverhang.Value = loCurrentSection.RoofCreases[0].Overhang;
                        numSectionHeight.Value = loCurrentSection.RoofCreases[lnCreaseIndex].Height + lnTotalSectionHeight;
                        numRelativeSectionHeight.Value = loCurrentSection.RoofCreases[lnCreaseIndex].Height;
                    }
                    else
                    {
                        loCurrentSection.RoofCreases[lnCreaseIndex].Pitch = numPitch.Value;
                        loCurrentSection.RoofCreases[lnCreaseIndex].Overhang = numOverhang.Value;
                        loCurrentSection.RoofCreases[lnCreaseIndex].Height = loNewRoofData.Height;
                    } 
                }
                else if (!lbTypeChanged)
                {
                    // Global mode without a type change shows the roof height as an absolute
                    // height above the stories.
                    numSectionHeight.Value = loNewRoofData.Height + lnTotalSectionHeight;
                }

                loNewRoofData.StoryIndex = cboStories.SelectedIndex;
                
                // numSectionHeight is made relative by taking off the old story sum, then the sum
                // is recomputed for the chosen story and added back. Example: field 8.0, old sum
                // 5.6, giving 2.4. With only a 2.8 ground story below, the field becomes 5.2.
                numSectionHeight.Value -= lnTotalSectionHeight;
                lnTotalSectionHeight = 0;
                
                // Attic, flat and attika roofs sit on all stories. Other roofs count only the
                // stories below the selected combo entry. The Count check skips indices past the
                // story list, as when the trailing entry is selected.
                int lnCount = lnNewRoofType == RoofWizardType.Attic || lnNewRoofType == RoofWizardType.Flat
                                  || loNewRoofData.AttikaRoof ? loNewStoryData.StoryData.Count : cboStories.SelectedIndex;
                for (int x = 0; x < lnCount; x++)
                {
                    if (loNewStoryData.StoryData.Count > x)
                    {
                        StoryInfo loStoryInfo = loNewStoryData.StoryData[x];
                        lnTotalSectionHeight += loStoryInfo.Height;
                    }
                }
                
                numSectionHeight.Value += lnTotalSectionHeight;

                
                // The rebuild may write roofData.Height and numHeight from the measured preview,
                // so it runs after the story sum is final.
                CreatePreviewObject(loNewRoofData, lbTypeChanged);
                
                // The list is rebuilt from the preview's sections so the stored creases match what
                // is shown. Flat and attic roofs leave it empty, and attika roofs store crease
                // heights of 0.
                loNewRoofData.SectionPropertiesList.Clear();

                if (loNewRoofData.RoofType != RoofWizardType.Flat && loNewRoofData.RoofType != RoofWizardType.Attic)
                {
                    foreach (RoofSection loRoofSection in loStyleProps.RoofSections)
                    {
                        RoofSectionCreases loNewSection = new RoofSectionCreases(loRoofSection.Type, false);
                        foreach (RoofCrease loRoofCrease in loRoofSection.RoofCreases)
                        {
                            CreaseInfo loNewCrease = new CreaseInfo(
                                loRoofCrease.Pitch, 
                                loRoofCrease.Overhang, 
                                loNewRoofData.AttikaRoof ? 0 : loRoofCrease.Height);
                            loNewSection.CreaseInfoList.Add(loNewCrease);
                        }
                        loNewRoofData.SectionPropertiesList.Add(loNewSection);
                    }
                }

                lnResult = UpdateDialogDataResult.UpdateDataChanged;

		#endregion update
            }
            else
            {
                #region readback
                
                // The readback copies the data into the controls, the reverse of the branch above.
                optSubStructureMaterial.CheckedIndex = loNewRoofData.IsWoodenConstruction ? 0 : 1;
                // For flat and attic roofs the section list is empty, so the controls fall back to
                // the stored hall pitch or normal pitch.
                if (loNewRoofData.SectionPropertiesList.Count > lnSectionIndex)
                {
                    numOverhang.Value = loNewRoofData.SectionPropertiesList[lnSectionIndex].CreaseInfoList[lnCreaseIndex].Overhang;
                    if (loNewRoofData.IsHallConstruction)
                        numPitch.Value = loNewRoofData.HallPitch;
                    else
                        numPitch.Value = loNewRoofData.SectionPropertiesList[lnSectionIndex].CreaseInfoList[lnCreaseIndex].Pitch;
                }
                else
                {
                    numPitch.Value = loNewRoofData.IsHallConstruction ? loNewRoofData.HallPitch : loNewRoofData.Pitch;
                }
                
                // Global mode reflects the type in the radio buttons. User-defined mode shows the
                // picked section's type in the combo.
                if (loNewRoofData.GlobalType)
                    SelectRadioButton(loNewRoofData.RoofType);
                else if (loCurrentSection != null)
                    cboRoofSectionType.SelectedIndex = (int) loCurrentSection.Type;

                chkUserDefined.Checked = !loNewRoofData.GlobalType;
                cboStories.SelectedIndex = loNewRoofData.StoryIndex;
                numRafterDistance.Value = loNewRoofData.RafterDistance;
                
                // Stored degrees become a combo index in 5-degree steps: 90 gives 18. Integer
                // division turns 92 into 18 as well.
                cboAlignment.SelectedIndex = loNewRoofData.Alignment / 5;
                
                chkHallConstruction.Checked = loNewRoofData.IsHallConstruction;

                lnResult = UpdateDialogDataResult.UpdateRetry;

                #endregion readback
            }
            
            
            // Besides enabling controls, this clears updatingDialogData for both branches.
            ChangeControlEnableState(loNewRoofData);
            
            return lnResult;
        }

        /// <summary>
        /// Wizard page is deactivated
        /// </summary>
        /// <param name="sender">Wizard object, which activated the page deactivation process</param>
        /// <param name="cea">Cancel arguments</param>
        public override void OnPageDeactivated(CyWizard sender,
            CyWizardPageSelectionCancelEventArgs cea)
        {
        }

        /// <summary>
        /// Wizard page is activated, modify wizard page if needed
        /// </summary>
        /// <param name="sender">Wizard object, which activated the page activation process</param>
        /// <param name="cea">Cancel arguments</param>
        public override void OnPageActivated(CyWizard sender,
            CyWizardPageSelectionCancelEventArgs cea)
        {
            //update dialog
            updatingDialogData = true;

            // The preview control is added back whenever the panel holds no child.
            if (pnlPreview.Controls.Count == 0)
                pnlPreview.Controls.Add(Preview);
            
            // The numeric editors are told to refresh their unit display before values are shown.
            numHeight.OnUnitSettingsChanged();
            numOverhang.OnUnitSettingsChanged();
            numRafterDistance.OnUnitSettingsChanged();
            numRelativeSectionHeight.OnUnitSettingsChanged();
            numSectionHeight.OnUnitSettingsChanged();

            // Haben wir schon die Etagenliste?
            loNewStoryData = null;
            // Only exact types match, so subclasses of NewPlanData or NewStoryData are not picked
            // up. When several match, the last one wins.
            foreach (CyDialogData loData in Data.DialogDataObjects)
            {
                //getting next step and get new data
                if ((loData.GetType()) == typeof(NewPlanData))
                {
                    loNewPlanData = (NewPlanData) loData;
                }
                else if ((loData.GetType()) == typeof(NewStoryData))
                {
                    loNewStoryData = (NewStoryData) loData;
                }
            }
            // Removes every item but the last, which comes from resources and stays as the
            // trailing entry. Story names are inserted ahead of it, so index StoryData.Count
            // selects that trailing entry.
            while (cboStories.Items.Count > 1)
                cboStories.Items.RemoveAt(0);

            if (loNewStoryData != null)
            {
                // When the combo has more items than stories and the trailing entry is selected,
                // an attic story with the last story's height is added. Otherwise the story names
                // are listed.
                if (cboStories.Items.Count > loNewStoryData.StoryData.Count
                    && cboStories.SelectedIndex == loNewStoryData.StoryData.Count)
                {
                    loNewStoryData.StoryData.Add(new StoryInfo(ResourceHelper.GetString("strAttic"), 
                        loNewStoryData.StoryData[loNewStoryData.StoryData.Count - 1].Height));
                }
                else
                {
                    foreach (StoryInfo loNewStory in loNewStoryData.StoryData)
                        cboStories.Items.Insert(cboStories.Items.Count - 1, loNewStory.Name);
                }
            }

            // A direct cast, unlike the type test in UpdateDialogData, so other data types throw
            // here.
            loNewRoofData = (NewRoofData)Data;
            //wenn kein Dachtyp gewählt ist, ist das der Default.
            if (loNewPlanData != null)
            {
                // Default type on each activation: GableEnd for U-shaped plans or hall roofs,
                // Hipped otherwise. The hall option is offered only for rectangular plans.
                loNewRoofData.RoofType = loNewPlanData.RoomType == RoomType.UShaped 
                    || loNewRoofData.IsHallConstruction ? RoofWizardType.GableEnd : RoofWizardType.Hipped;
                chkHallConstruction.Visible = loNewPlanData.RoomType == RoomType.Rectangle;
            }
            // Every activation starts in global mode with no cached sections, no ridge-height
            // edits and turn step 0.
            loNewRoofData.GlobalType = true;
            loStyleProps = null;
            if (loNewStoryData != null)
                loNewRoofData.StoryIndex = loNewStoryData.StoryData.Count;
            lnRoofOffset = 0;
            lnTotalSectionHeight = 0;
            lbHeightDirty = false;
            lnRoomType = 0;
            if (loNewStoryData != null)
            {
                foreach (StoryInfo loNewStory in loNewStoryData.StoryData)
                    lnTotalSectionHeight += loNewStory.Height;
            }
            // lbFirst is set only for this first build. finally clears it even when the build
            // throws.
            lbFirst = true;
            try
            {
                loNewRoofData.SectionPropertiesList.Clear();
                CreatePreviewObject(loNewRoofData, true);
                Preview.ShowAll();
                
                // Copies each crease with its height unchanged, unlike UpdateDialogData, which
                // stores 0 heights for attika roofs.
                foreach (RoofSection loOrigSection in loStyleProps.RoofSections)
                {
                    RoofSectionCreases loNewSection =  new RoofSectionCreases(loOrigSection.Type, false);
                    foreach (RoofCrease loOrigCrease in loOrigSection.RoofCreases)
                    {
                        CreaseInfo loNewCrease = new CreaseInfo(
                            loOrigCrease.Pitch, 
                            loOrigCrease.Overhang, 
                            loOrigCrease.Height);
                        loNewSection.CreaseInfoList.Add(loNewCrease);
                    }
                    loNewRoofData.SectionPropertiesList.Add(loNewSection);
                }
            }
            finally
            {
                lbFirst = false;
            }

            //update dialog
            updatingDialogData = false;
            // The guard is cleared first so the readback is not skipped.
            UpdateDialogData(false);
        }
        
        /// <summary>
        /// Wizard page is finished
        /// </summary>
        /// <param name="sender">Wizard object, which activated FinishingWizardPage</param>
        /// <param name="e">Finish arguments</param>
        /// <remarks>
        /// Registered to the FinishingWizardPage event. Adds the attic story 
        /// to the story data if needed.
        /// </remarks> 
        private void OnFinishNCP(object sender, CyFinishDialogEventArgs e)
        {
            // Without story data there is nothing to add an attic story to, so the ridge height is
            // not stored either. A finish refused by an earlier page (the plan's lengths) keeps the
            // wizard open: the page stays as it is, with its preview.
            if (loNewStoryData == null || e.Cancel)
                return;
            // Data is cast directly. This method reads newData and loNewRoofData side by side.
            NewRoofData newData =
                (NewRoofData) Data;

            // Attic and attika roofs add an attic story whose height is the relative section
            // height plus the current story's floor height preset, minus 0.01. Attika roofs also
            // set crease 0 of each section to that preset. These cases return without storing
            // RidgeHeight or disposing the preview.
            if (newData.RoofType == RoofWizardType.Attic || loNewRoofData.AttikaRoof)
            {
                Torvolio.CaltaRa.Model.BEnvironment loBEnvi =
                    Torvolio.CaltaRa.AECManager.GetEnvironment(Torvolio.CyCore.Application.ActiveDocument);
                BStory loCurStory = loBEnvi.CurrentBuilding.CurrentStory;
                loNewStoryData.StoryData.Add(new StoryInfo(ResourceHelper.GetString("strAttic"), 
                    numRelativeSectionHeight.Value + loCurStory.Props.FloorHeightPreset - 0.01)); // MelvaTix Dachreferenz ueber der Decke
                if (loNewRoofData.AttikaRoof)
                {
                    foreach (RoofSectionCreases loInfo in loNewRoofData.SectionPropertiesList)
                        loInfo.CreaseInfoList[0].Height = loCurStory.Props.FloorHeightPreset;
                }
                return;
            }
            // Flat roofs add no story and keep RidgeHeight as it is.
            if (newData.RoofType == RoofWizardType.Flat)
                return;
            // With the trailing entry selected, the roof sits above every story, and the attic
            // story is the ridge height minus their sum. Example: ridge 9.0, stories 2.8 and 2.8,
            // attic 3.4.
            if (cboStories.SelectedIndex == loNewStoryData.StoryData.Count)
            {
                double lnHeight = 0;
                
                for (int x = 0; x < loNewStoryData.StoryData.Count; x++)
                {
                    StoryInfo loStoryInfo = loNewStoryData.StoryData[x];
                    lnHeight += loStoryInfo.Height;
                }
                
                loNewStoryData.StoryData.Add(new StoryInfo(ResourceHelper.GetString("strAttic"), numHeight.Value - lnHeight));
            }

            // After the ridge height is stored, the scene is cleared and the preview control
            // disposed.
            newData.RidgeHeight = numHeight.Value;
            Preview.ClearScene();
            Preview.Dispose();
        }

        /// <summary>
        /// Control enable state
        /// </summary>
        /// <param name="data"></param>
        private void ChangeControlEnableState(NewRoofData data)
        {
            // Enable-state writes raise control events, so the guard is set here and also covers
            // UpdateDialogData's path.
            updatingDialogData = true;
            //roof
            
            numOverhang.Enabled = (data.RoofType != RoofWizardType.Attic  && data.RoofType != RoofWizardType.Flat && !loNewRoofData.AttikaRoof);
            // Overhang and the settings tied to it are off for attic, flat and attika roofs. Pitch
            // is off only for attic and flat roofs.
            numPitch.Enabled = data.RoofType != RoofWizardType.Attic && !(data.RoofType == RoofWizardType.Flat);
            numRafterDistance.Enabled = numOverhang.Enabled;
            cboCurrentCrease.Enabled = numOverhang.Enabled;
            cboStories.Enabled = numOverhang.Enabled;
            numHeight.Enabled = numOverhang.Enabled;
            // The section-type combo is usable only in user-defined mode with a section picked.
            cboRoofSectionType.Enabled = (!data.GlobalType) && (loCurrentSection != null);
            grpRoofType.Enabled = data.GlobalType && !data.IsHallConstruction;
            grpUserDefindef.Enabled = !data.IsHallConstruction;
            lblRafterDistance.Visible = !data.IsHallConstruction;
            numRafterDistance.Visible = !data.IsHallConstruction;
            // The turn button is shown for Pitch roofs and hall roofs, the cases where
            // CreateRoofSections uses lnRoomType to turn the roof.
            btnTurnRight.Visible = data.RoofType == RoofWizardType.Pitch || data.IsHallConstruction;
            // The absolute section height is locked for flat and gable-type roofs and once the
            // ridge height has been typed.
            numSectionHeight.Enabled = data.RoofType != RoofWizardType.Flat && !lbHeightDirty
                && data.RoofType != RoofWizardType.GableEnd && data.RoofType != RoofWizardType.HippedGableEnd 
                && data.RoofType != RoofWizardType.HippedGableEndWithHole;

            updatingDialogData = false; 
            // The title names the whole roof in global mode, or the side number lnSectionIndex + 1
            // otherwise.
            grpRoofSettings.Text = data.GlobalType ? ResourceHelper.GetString("strSettingsWholeRoof") : ResourceHelper.GetString("strSettingsRoofSide") + (lnSectionIndex+1);

            // The relative height field appears for Attic, HippedGableEnd and attika roofs. Its
            // label reads attic height for Attic or attika, and hipped-gable-end height for
            // HippedGableEnd.
            lblRelativeSectionHeight.Visible = lnNewRoofType == RoofWizardType.Attic || lnNewRoofType == RoofWizardType.HippedGableEnd ||
                                          loNewRoofData.AttikaRoof;
            numRelativeSectionHeight.Visible = lblRelativeSectionHeight.Visible;
            lblRelativeSectionHeight.Text =
                (lnNewRoofType == RoofWizardType.Attic || loNewRoofData.AttikaRoof
                    ? ResourceHelper.GetString("strAtticHeight")
                    : lnNewRoofType == RoofWizardType.HippedGableEnd
                        ? ResourceHelper.GetString("strHippedGableEndHeight")
                        : ResourceHelper.GetString("strHippedGableEndWithHoleHeight"));
           
            
            // For attic, flat and attika roofs the wizard is told to skip one page. For all other
            // roofs it skips none.
            ParentWizard.PagesToSkipCount = loNewRoofData.RoofType != RoofWizardType.Attic && loNewRoofData.RoofType != RoofWizardType.Flat && !loNewRoofData.AttikaRoof
                                                ? 0
                                                : 1;
            // Attika is offered only on GableEnd and Pitch roofs and is unchecked otherwise. The
            // guard is already clear when this unchecks it.
            chkAttikaRoof.Enabled = loNewRoofData.RoofType == RoofWizardType.GableEnd || loNewRoofData.RoofType == RoofWizardType.Pitch;
            if (!chkAttikaRoof.Enabled)
                chkAttikaRoof.Checked = false;
            updatingDialogData = false;
        }
        
        /// <summary>
        /// Checks the radio button of the given roof type.
        /// </summary>
        /// <param name="newType"></param>
        private void SelectRadioButton(RoofWizardType newType)
        {
            // The caller's guard state is saved and restored, so a call from inside
            // UpdateDialogData keeps it set.
            bool lbOldChange = updatingDialogData;
            updatingDialogData = true;
            
            foreach (Control loControl in grpRoofType.Controls)
            {
                if (loControl.GetType() == typeof(RadioButton))
                {
                    RadioButton loRadioButton = (RadioButton) loControl;
                    // Each radio button is checked only if its Tag equals the type. For a type
                    // with no button, such as UserDefined, all end up unchecked. Their
                    // CheckedChanged handler ignores the guard and still updates lnNewRoofType.
                    bool entry = (RoofWizardType) loRadioButton.Tag == newType;
                    loRadioButton.Checked = entry;
                }
            }
            updatingDialogData = lbOldChange;
        }

        /// <summary>
        /// Gets the selected radio.
        /// </summary>
        /// <returns></returns>
        private RoofWizardType GetSelectedRadio()
        {
            // The attika checkbox in the same group fails the exact-type test and is skipped.
            foreach (Control loControl in grpRoofType.Controls)
            {
                if (loControl.GetType() != typeof(RadioButton))
                    continue;
                
                RadioButton loRadioButton = (RadioButton) loControl;
                if (loRadioButton.Checked)
                    return (RoofWizardType) loRadioButton.Tag;
            }
            // Hipped is returned when no radio button is checked.
            return RoofWizardType.Hipped;
        }

        /// <summary>
        /// Roof type radio button changed handler
        /// </summary>
        /// <param name="sender">Radio button</param>
        /// <param name="e">Event argument</param>
        private void OnRoofTypeChanged(object sender, EventArgs e)
        {
            RadioButton loRadioButton = sender as RadioButton;
            // Both buttons raise CheckedChanged when the selection moves. Only the newly checked
            // one acts, and it does so even while the guard is set.
            if (loRadioButton != null && loRadioButton.Checked)
            {
                lnNewRoofType = (RoofWizardType) loRadioButton.Tag;
                OnWizardPageChanged(sender, e);
            }
        }

        /// <summary>
        /// ComboBox value changed handler
        /// </summary>
        /// <param name="sender">Wizard page</param>
        /// <param name="e">Event argument</param>        
		private void comboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The crease index is stored only. Controls and preview pick it up at the next
            // UpdateDialogData.
            lnCreaseIndex = cboCurrentCrease.SelectedIndex;
        }

        /// <summary>
        /// Height value changed handler
        /// </summary>
        /// <param name="sender">Wizard page</param>
        /// <param name="e">Event argument</param>        
		private void heightChanged(object sender, EventArgs e)
        {
            // Code writes numHeight while the guard is set, and those writes must not count as
            // user edits.
            if (updatingDialogData)
                return;

            lbSizeDirty = !lbHeightDirty;
            lbHeightDirty = true;

            // The user's change in ridge height is added to lnRoofOffset and carried into the
            // absolute section height. Example: old ridge 8.0, new 8.5, offset 0 becomes 0.5, and
            // a section field of 7.0 becomes 7.5.
            numSectionHeight.Value -= lnRoofOffset;
            lnRoofOffset += numHeight.Value - lnOldTotalHeight;
            numSectionHeight.Value += lnRoofOffset;
            lnOldTotalHeight = numHeight.Value;
            
            OnWizardPageChanged(sender, e);
        }

        /// <summary>
        /// Alignment value changed handler
        /// </summary>
        /// <param name="sender">Wizard page</param>
        /// <param name="e">Event argument</param>
        private void OnValueChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;

            // Alignment is ignored until a preview with a north arrow and group exists.
            NewRoofData newData = Data as NewRoofData;
            if (newData == null)
                return;
            
            if (loGroup == null || loNorthArrowObject == null)
                return;
            
            // The index times 5 gives degrees.
            newData.Alignment = cboAlignment.SelectedIndex * 5;
            loNorthArrowObject.HardCenterObject();

            // Rotates about the arrow's own position around Z by the difference from the last
            // alignment. Going from 90 to 45 degrees rotates by minus 45 degrees in radians.
            loNorthArrowObject.TransformControl.Rotate(loNorthArrowObject.GetWorldPosition(), Vector3.unitZ, Util.DegreesToRadians(newData.Alignment) - Util.DegreesToRadians(lnCurrentIndex));
			lnCurrentIndex = newData.Alignment;
            Preview.Redraw();
        }

        /// <summary>
        /// Turn button click handler
        /// </summary>
        /// <param name="sender">Wizard page</param>
        /// <param name="e">Event argument</param>		
		private void button1_Click(object sender, EventArgs e)
        {
            // Steps the turn 3, 2, 1, 0, 3 and rebuilds with lbTurning set, so CreateRoofSections
            // keeps the step and skips purlin shifts.
            lbTurning = true;
            lnRoomType--;
            if (lnRoomType < 0)
                lnRoomType = 3;
            UpdateDialogData(true);
            lbTurning = false;
        }
        
        /// <summary>
        /// User defined check box changed handler
        /// </summary>
        /// <param name="sender">Wizard page</param>
        /// <param name="e">Event argument</param>
		void chkUserDefined_CheckedChanged(object sender, EventArgs e)
        {
        }

		
        /// <summary>
        /// Resource cleaning
        /// </summary>
        /// <param name="disposing">indicates, if managed Resource should be removed</param>
		protected override void Dispose(bool disposing)
        {
            // Designer components are released only on explicit disposal.
            if (disposing && (components != null))
                components.Dispose();
            
            base.Dispose(disposing);
        }
        
        /// <summary>
        /// Create group with the preview object
        /// </summary>
        /// <param name="roofData"></param>
        /// <param name="typeChanged"></param>
        public void CreatePreviewObject(NewRoofData roofData, bool typeChanged)
        {
            // Without plan data there is no outline, so the scene is left as it is.
            if (loNewPlanData == null)
                return;
            // The camera is cloned before ClearScene and copied back at the end, so the user's
            // view is kept across rebuilds.
            loCameraNode = (ICameraNode)((ICloneable)Preview.Camera).Clone();
            Preview.ClearScene();
            loGroup = Preview.CreateGroup();
            // Walls rise to the sum of the stories below StoryIndex. Example: StoryIndex 2 with
            // heights 2.8 and 3.0 gives 5.8.
            double lnOffsetZ = 0;

            if (loNewStoryData != null)
            {
                for (int i = 0; i < roofData.StoryIndex; i++)
                {
                    StoryInfo loNewStory = loNewStoryData.StoryData[i];
                    lnOffsetZ += loNewStory.Height;
                }
            }

            ISceneNode loSceneNode = null;
            if (roofData.RoofType != RoofWizardType.Attic && roofData.RoofType != RoofWizardType.Flat)
            {
                // The application's base roof-shape properties seed the roof. A default instance
                // is used when none are registered.
                RoofShapeProperties loRoofShape =
                (RoofShapeProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0);

                if (loRoofShape == null)
                    loRoofShape = new RoofShapeProperties();

                lrRoofProps = new RoofShapeProperties(loRoofShape);
                
                foreach (CyDialogData loDlgData in Data.DialogDataObjects)
                {
                    if ((loDlgData.GetType()) == typeof(NewStoryData))
                    {
                        loNewStoryData = (NewStoryData) loDlgData;
                        break;
                    }
                }
                
                // An attika roof sits inside the walls, so its outline is shrunk by the wall
                // depth.
                Poly2 lcConvexPoly = loNewPlanData.BuildOutline(false);
                
                if (chkAttikaRoof.Checked)
                    lcConvexPoly.Inflate(-loNewPlanData.WallDepth);
                
                try
                {
                    BEnvironment loBEnvi = AECManager.GetEnvironment(Torvolio.CyCore.Application.ActiveDocument);
                    BStory loCurStory = loBEnvi.CurrentBuilding.CurrentStory;
                    // A type change in global mode drops the cached sections so they are rebuilt
                    // for the new type.
                    if (typeChanged)// reset
                    {
                        if (roofData.GlobalType)
                            loStyleProps = null;
                    }
                    if (roofData.RoofType != RoofWizardType.Flat && roofData.RoofType != RoofWizardType.Attic)
                    {
                        Poly3 lcMyPoly = new Poly3();
                        // The outline's points go into the 3D polygon in reverse order at z 0, and
                        // the polygon is rotated about its centre by the plan's rotation.
                        for (int i = lcConvexPoly.PointCount - 1; i >= 0; i--)
                        {
                            lcMyPoly.Points.Add(new Vector3(lcConvexPoly.Points[i].x, lcConvexPoly.Points[i].y, 0));
                        }
                        
                        lcMyPoly.Rotate(lcMyPoly.GetCenter(), Vector3.unitZ, roofData.PolyRotation);

                        if (loStyleProps == null)
                        {
                            // A temporary roof shape on the current story is rebuilt and announced
                            // through the insert event. The section data of its BaseRoofSection
                            // children then forms loStyleProps.RoofSections.
                            BaseRoofShape loBaseShape = new BaseRoofShape(null, loCurStory, lcMyPoly, loRoofShape);
                            loStyleProps = null;
                            loBaseShape.UpdateVisuMaterials();
                            loBaseShape.RebuildSurfaces();
                            FenviVan.MelvaTix.AECEventArgs loInsert = new FenviVan.MelvaTix.AECEventArgs(null, FenviVan.MelvaTix.eAECEventArgsDescription.ObjectCreated);
                            FenviVan.MelvaTix.AECEvents.FireOnInsertBaseObject(loBaseShape, loInsert);
                            loStyleProps = new RoofStyleProperties(((BaseRoofShape) loBaseShape).RoofProps as RoofStyleProperties);
                            loStyleProps.RoofSections.Clear();
                            BaseObjectCollList loRoofSections = loBaseShape.FindChildren(
                                typeof(BaseRoofSection),
                                false);
                            foreach (IBaseObject loRoofSection in loRoofSections)
                            {
                                BaseRoofSection loSection = (BaseRoofSection) loRoofSection;
                                loStyleProps.RoofSections.Add((RoofSection) loSection.SectionProperties.Data);
                            }
                        }
                        
                        // In global mode the sections are shaped for the room type and turn step.
                        // User-defined edits are left to UpdateDialogData.
                        if (roofData.GlobalType)
                            CreateRoofSections(loNewPlanData.RoomType, typeChanged);

                        // Every crease gets the rafter distance from the data as its maximum
                        // rafter spacing.
                        foreach (RoofSection loPropSection in loStyleProps.RoofSections)
                        {
                            foreach (RoofCrease loCrease in loPropSection.RoofCreases)
                            {
                                loCrease.Rafter.MaxDistance = roofData.RafterDistance;
                            }
                        }

                        if (roofData.AttikaRoof)
                        {
                            // Material slot 1 gets the default ceiling material for attika roofs
                            // and the default roof cladding otherwise.
                            loStyleProps.Materials[1] = (IAECMaterial) AECManager.MaterialDatabase.CreateMaterial(
                                AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon"), false, true);
                        }
                        else
                        {
                            loStyleProps.Materials[1] = (IAECMaterial) AECManager.MaterialDatabase.CreateMaterial(
                                AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRoofCladding"), false, true);
                        }
                        
                        BaseRoof loBaseRoof = new BaseRoof(loStyleProps, true);
                        //gewählte Mod-Paramrter in den PReview schreiben
                        loBaseRoof.Rebuild();
                        loSceneNode = loBaseRoof.GetVisualizationObject();
                        // Top of the built roof in world Z.
                        double lnSectionHeight = loSceneNode.WorldBounds.BoxMax.z;
                        // With a typed ridge height, the roof is shifted so its top meets
                        // numHeight. Example: numHeight 9.0 and top 3.2 give a shift of 5.8.
                        if (lbHeightDirty)
                        {
                            if (lbSizeDirty)
                                lbSizeDirty = false;
                            
                            loStyleProps.DefaultSection.InferiorPurlin.SuppHeight = roofData.Height;

                            loStyleProps.DefaultCrease.Height = roofData.Height;
                            foreach (RoofSection loPropSection in loStyleProps.RoofSections)
                            {
                                foreach (RoofCrease loCrease in loPropSection.RoofCreases)
                                {
                                    loCrease.Rafter.MaxDistance = roofData.RafterDistance;
                                }
                            }
                            lnOffsetZ = numHeight.Value - lnSectionHeight;
                        }
                        // Transparent children get a new opaque preview material. Opaque solids
                        // whose tag is not a roof section are marked for removal.
                        List<int> loRemoves = new List<int>();
                        for (int loLoop = 0; loLoop < loSceneNode.ChildCount; loLoop++)
                        {
                            ISceneNode loNode = loSceneNode.GetChild(loLoop);
                            // Transparent parts get a fresh opaque preview material. Opaque solids
                            // that do not belong to a roof section are collected for removal; a solid
                            // of several materials (a sawn timber) is a group without a material.
                            if (loNode.Material != null && loNode.Material.HasTransparency)
                            {
                                loNode.Material = Preview.CreateMaterial();
                            }
                            else
                            {
                                SolidObj loObj = loNode.Tag as SolidObj;
                                if (loObj != null && !(loObj.Tag is FenviVan.MelvaTix.IxreTia.Section))
                                    loRemoves.Add(loLoop);
                            }
                            if (loNode.Material != null)
                                loNode.Material.DiffuseIntensity = 0.9;
                        }

                        // For attika roofs the shift is adjusted by half the node's Z position
                        // minus half its height.
                        double tmp = lnOffsetZ;
                        if (roofData.AttikaRoof)
                        {
                            double tempExtents = loSceneNode.GetWorldPosition().z / 2;
                            double totalExtents = loSceneNode.GetWorldExtends().z;
                            tmp += tempExtents - totalExtents / 2;
                        }
                        loSceneNode.TransformControl.MoveBy(0, 0, tmp);
                        // After the move, lnOffsetZ becomes the roof's bottom (centre minus half
                        // its height) and gives the wall height below.
                        lnOffsetZ = loSceneNode.GetWorldPosition().z - loSceneNode.GetWorldExtends().z / 2;
                        // Each removal moves later children down by one, so the remaining indices
                        // are lowered. Removing [1, 3] takes child 1, then child 2.
                        for (int i = 0; i < loRemoves.Count; i++)
                        {
                            ISceneNode loNode = loSceneNode.GetChild(loRemoves[i]);
                            loSceneNode.RemoveChild(loNode);
                            if (i < loRemoves.Count - 1)
                            {
                                for (int j = i + 1; j < loRemoves.Count;j++)
                                {
                                    loRemoves[j]--;
                                }
                            }
                        }
                        // Without a typed ridge height, the measured top is shown as the ridge
                        // height and the roof's relative height is stored. heightChanged returns
                        // early because both callers have the guard set.
                        if (!lbHeightDirty)
                        {
                            numHeight.Value = loSceneNode.GetWorldPosition().z + loSceneNode.GetWorldExtends().z / 2;
                            roofData.Height = numSectionHeight.Value - lnTotalSectionHeight - lnRoofOffset;
                            lnOldTotalHeight = numHeight.Value;
                        }
                    }
                }
                catch (Exception e)
                {
                    Logging.Log(this, e);
                }
            }
            // Attic, flat and attika roofs take their height from the relative field. Their walls
            // reach exactly the story sum and replace the value measured from the roof.
            if ((roofData.AttikaRoof || roofData.RoofType == RoofWizardType.Attic || roofData.RoofType == RoofWizardType.Flat))
            {
                roofData.Height = numRelativeSectionHeight.Value;
                lnOffsetZ = lnTotalSectionHeight;
            }
            
            try
            {
                // Walls, floor and north arrow are drawn only above a positive wall height.
                if (lnOffsetZ > 0)
                {
                    Poly2 lcConvexPoly = loNewPlanData.BuildOutline(false);
                    Poly2 loConvexPoly2 = new Poly2(lcConvexPoly);
                    Poly3 lcMyPoly = new Poly3(lcConvexPoly);
                    // The outline is reversed and added at z 0 as the floor face.
                    lcMyPoly.Revert();
                    AddPolyListToGroup(loGroup, lcMyPoly);
                    //decke
                    double lnOrigValue = lnOffsetZ;
                    // Outer walls reach the wall height plus 0.002. For attic and attika roofs the
                    // roof height is added as well, giving the walls around the attic.
                    lnOffsetZ += roofData.RoofType != RoofWizardType.Attic && ! roofData.AttikaRoof ? .002 : roofData.Height + .002;
                    // One quad per outline edge goes from the outline's z up to the wall top. The
                    // last point wraps to point 0 to close the ring.
                    for (int i = 0; i < lcMyPoly.PointCount; i++)
                    {
                        Vector3 jDiff = lcMyPoly.Points[i];
                        Poly3 loNewPoly = new Poly3();
                        loNewPoly.Points.Add(new Vector3(jDiff));
                        loNewPoly.Points.Add(new Vector3(lcMyPoly.Points[i < lcMyPoly.PointCount - 1 ? i + 1 : 0]));
                        loNewPoly.Points.Add(new Vector3(lcMyPoly.Points[i < lcMyPoly.PointCount - 1 ? i + 1 : 0]));
                        loNewPoly.Points[loNewPoly.Points.Count - 1].z = lnOffsetZ;
                        loNewPoly.Points.Add(new Vector3(jDiff));
                        loNewPoly.Points[loNewPoly.Points.Count - 1].z = lnOffsetZ;
                        
                        AddPolyListToGroup(loGroup, loNewPoly);
                        
                    }
                    // Flat and attic roofs get the outline back in its first order, lifted to the
                    // story sum as a cap.
                    if (roofData.RoofType == RoofWizardType.Flat || roofData.RoofType == RoofWizardType.Attic)
                    {
                        lcMyPoly.Revert();
                        lcMyPoly.Translate(0, 0, lnOrigValue);
                        AddPolyListToGroup(loGroup, lcMyPoly);
                    }
                    //wand
                    lcMyPoly = new Poly3(lcConvexPoly);
                    for (int i = 0; i < lcMyPoly.PointCount; i++)
                    {
                        Vector3 jDiff = lcMyPoly.Points[i];
                        Poly3 loNewPoly = new Poly3();
                        loNewPoly.Points.Add(new Vector3(jDiff));
                        loNewPoly.Points.Add(new Vector3(lcMyPoly.Points[i < lcMyPoly.PointCount - 1 ? i + 1 : 0]));
                        loNewPoly.Points.Add(new Vector3(lcMyPoly.Points[i < lcMyPoly.PointCount - 1 ? i + 1 : 0]));
                        loNewPoly.Points[loNewPoly.Points.Count - 1].z = lnOffsetZ;
                        loNewPoly.Points.Add(new Vector3(jDiff));
                        loNewPoly.Points[loNewPoly.Points.Count - 1].z = lnOffsetZ;
                        // Outer wall faces use positive winding. Inner faces from the outline
                        // shrunk by 0.01 plus the wall depth use negative winding.
                        loNewPoly.Winding = Util.WindingRule.GLU_TESS_WINDING_POSITIVE;
                        AddPolyListToGroup(loGroup, loNewPoly);
                    }
                    loConvexPoly2.Inflate(-(0.01+loNewPlanData.WallDepth));
                    lcMyPoly = new Poly3(loConvexPoly2);

                    for (int i = 0; i < lcMyPoly.PointCount; i++)
                    {
                        Vector3 jDiff = lcMyPoly.Points[i];
                        Poly3 loNewPoly = new Poly3();
                        loNewPoly.Points.Add(new Vector3(jDiff));
                        loNewPoly.Points.Add(new Vector3(lcMyPoly.Points[i < lcMyPoly.PointCount - 1 ? i + 1 : 0]));
                        loNewPoly.Points.Add(new Vector3(lcMyPoly.Points[i < lcMyPoly.PointCount - 1 ? i + 1 : 0]));
                        loNewPoly.Points[loNewPoly.Points.Count - 1].z = lnOffsetZ;
                        loNewPoly.Points.Add(new Vector3(jDiff));
                        loNewPoly.Points[loNewPoly.Points.Count - 1].z = lnOffsetZ;
                        loNewPoly.Winding = Util.WindingRule.GLU_TESS_WINDING_NEGATIVE;
                        AddPolyListToGroup(loGroup, loNewPoly);
                    }
                    // For attic and attika roofs, quads between the outer and shrunk outlines at
                    // the wall top close the top of the wall. Both outlines must keep the same
                    // point count.
                    if (roofData.RoofType == RoofWizardType.Attic || roofData.AttikaRoof)
                    {
                        for (int i = 0; i < loConvexPoly2.PointCount; i++)
                        {
                            int index = i < loConvexPoly2.PointCount - 1 ? i + 1 : 0;
                            Poly3 loNewPoly = new Poly3();
                            loNewPoly.Points.Add(new Vector3(lcConvexPoly.Points[i]));
                            loNewPoly.Points.Add(new Vector3(lcConvexPoly.Points[index]));
                            loNewPoly.Points.Add(new Vector3(loConvexPoly2.Points[index]));
                            loNewPoly.Points.Add(new Vector3(loConvexPoly2.Points[i]));
                            loNewPoly.Translate(0, 0 , lnOffsetZ);
                            
                            AddPolyListToGroup(loGroup, loNewPoly);
                        }
                    }

                    // Extents are read before the arrow is added, so only the building sets its
                    // placement.
                    Vector3 loExtends = loGroup.GetWorldExtends();

                    string lsFilePath = System.IO.Path.Combine(GlobalConfig.AppDataPath, "NorthArrow.cyg");  
                    loNorthArrowObject = Preview.AddObject(lsFilePath);

                    // The arrow is turned to the stored alignment, which is recorded for later
                    // relative turns.
                    loNorthArrowObject.TransformControl.RotateZ(Util.DegreesToRadians(roofData.Alignment));
					lnCurrentIndex = roofData.Alignment;
                    
                    Vector3 lcV = loGroup.GetWorldPosition();
                    // The arrow is centred on the group in X and Y and raised by half its height.
                    // It is then moved by half the group's extents plus 1 in both axes, outside
                    // the building.
                    loNorthArrowObject.TransformControl.MoveTo(lcV.x, lcV.y, loNorthArrowObject.GetWorldExtends().z / 2);
                    loNorthArrowObject.TransformControl.MoveBy(-loExtends.x / 2 - 1, -loExtends.y / 2 - 1, 0);

                }
                // The roof is added after the walls, and only when a pitched roof was built.
                if (loSceneNode != null)
                {
                    loGroup.AddChild(loSceneNode);
                }

                Preview.Camera.CopyFrom(loCameraNode, false, false);
                Preview.Redraw();
                Preview.CurrentObject = loGroup;
            }
            catch (Exception e)
            {
                Logging.Log(null, e);
            }
        }
        
        /// <summary>
        /// Adds a face built from the poly to the group.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="poly">The poly.</param>
        private void AddPolyListToGroup(IGroupNode group, Poly3 poly)
        {
            // Works on a copy of the polygon. Each vertex also gets its X and Y distance to the
            // first point, and the whole polygon becomes one face with its own new material.
            Poly3 lcPoly = new Poly3(poly);
            IGeometryNode loFaceList = Preview.CreateConstructor();
            for (int i = 0; i < lcPoly.PointCount; i++)
            {
                loFaceList.AddVertex(
                    lcPoly.Points[i].x,
                    lcPoly.Points[i].y,
                    lcPoly.Points[i].z,
                    (lcPoly.Points[0].x - lcPoly.Points[i].x),
                    (lcPoly.Points[0].y - lcPoly.Points[i].y));
            }
            try
            {
                IMaterial loMat = Preview.CreateMaterial();
                loFaceList.Material = loMat;
                loFaceList.Material.DiffuseIntensity = 0.9;
                loFaceList.AddFace();	
                loFaceList.Parent = group;
                // Normals and texture coordinates are recalculated after the face is parented to
                // the group, and the preview's caches are invalidated.
                loFaceList.RecalcNormals();
                loFaceList.RecalcTexcoords(TextureMode.Asymetric);
                Preview.InvalidateCaches();
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
            }
        }

        /// <summary>
        /// Picks the object.
        /// </summary>
        /// <param name="mc">The mc.</param>
        /// <param name="poa">The poa.</param>
        private void PickObject(object mc, IObjectPickedEventArgs poa)
        {
            // Restores the saved material on the last highlight before anything else, so a click
            // always removes it.
            if (loSelectedNodes != null)
            {
                foreach (ISceneNode loNode in loSelectedNodes)
                {
                    loNode.Material = loMaterial;
                }
                loSelectedNodes.Clear();
            }
            // Picks change the selection only in user-defined mode.
            if (!chkUserDefined.Checked)
                return;

            // A click on nothing or on an untagged node drops the picked section. A tag that is
            // not a solid, or a solid that is not a section, returns without refreshing.
            if ((poa.SubNode == null) || (poa.SubNode.Tag == null) || lnNewRoofType == RoofWizardType.UserDefined)
            {
                loCurrentSection = null;
            }
            else
            {
                SolidObj obj = poa.SubNode.Tag as SolidObj;

                if (obj == null) return;

                loCurrentSection = obj.Tag as RoofSection;

                if (loCurrentSection == null) return;
                // The section's index drives which crease data the readback shows.
                lnSectionIndex = loStyleProps.RoofSections.IndexOf(loCurrentSection);

                SelectRadioButton(this.lnNewRoofType);
                loSelectedNodes.Add(poa.SubNode);
                if (loHighlightMaterial == null)
                {
                    loHighlightMaterial = Preview.CreateMaterial();
                    loHighlightMaterial.BaseColor = new Color4(Color.Green);
                    loHighlightMaterial.Transparency = 0.1;
                }
            }
            if ((poa.SubNode == null) || (poa.SubNode.Tag == null))
                return;

			if (poa.SubNode != null)
            {
                // The node's material is saved before the highlight, so the next pick can restore
                // it.
                loMaterial = poa.SubNode.Material;
                poa.SubNode.Material = loHighlightMaterial;
            }
            // The picked section's values go into the controls before the view refreshes.
            UpdateDialogData(false);
           
            Preview.Refresh();
        }

        /// <summary>
        /// creates roof sections for the preview
        /// </summary>
        /// <param name="loRoomType"></param>
        /// <param name="typeChanged"></param>
        private void CreateRoofSections(RoomType loRoomType, bool typeChanged)
        {
            // Turning a hall roof counts as a type change so its sections are reset. A real type
            // change without a turn resets the turn step.
            if (lbTurning && loNewRoofData.IsHallConstruction)
                typeChanged = true;
            if (typeChanged && !lbTurning)
                lnRoomType = 0;
            List<int> loFaces = new List<int>();
            lnSectionIndex = 0;
            double currentHeight = 0;
            if (loNewRoofData == null)
                return;

            // Hipped and mansard types treat all sections alike. On a type change the wizard type
            // is cast to RoofSectionType. Without one, overhang and height come from the controls:
            // 8.0 absolute minus 5.6 stories minus 0.4 offset gives 2.0.
            if (loNewRoofData.RoofType == RoofWizardType.Hipped ||
                loNewRoofData.RoofType == RoofWizardType.Mansard ||
                loNewRoofData.RoofType == RoofWizardType.MansardEx)
            {
                // The old crease height is kept, so the purlin shift further down moves by the
                // change only.
                currentHeight = loStyleProps.RoofSections[0].RoofCreases[0].Height;
                foreach (RoofSection loPropSection in loStyleProps.RoofSections)
                {
                    if (typeChanged)
                        loPropSection.Type = (RoofSectionType)loNewRoofData.RoofType;
                    lnCurrentStoryHeight = loStyleProps.RoofSections[0].RoofCreases[0].Height;
                    loPropSection.RoofCreases[0].Pitch = loNewRoofData.Pitch;
                    if (!typeChanged)
                    {
                        loPropSection.RoofCreases[0].Overhang = numOverhang.Value;
                        loPropSection.RoofCreases[0].Height = numSectionHeight.Value - lnTotalSectionHeight - lnRoofOffset;
                    }
                }
                
            }
            else if (loNewRoofData.RoofType == RoofWizardType.GableEnd ||
                loNewRoofData.RoofType == RoofWizardType.HippedGableEnd ||
                loNewRoofData.RoofType == RoofWizardType.HippedGableEndWithHole)
            {
                if (!lbTurning)
                {
                    // For gable types the old height comes from a reference section chosen by room
                    // type. In a rectangle the longer side decides between sections 1 and 0.
                    // During a turn it stays 0.
                    switch (loRoomType)
                    {
                        case RoomType.LShapedRight:
                            currentHeight = loStyleProps.RoofSections[2].RoofCreases[0].Height;
                            break;
                        case RoomType.Rectangle:
                            currentHeight = loNewPlanData.CurrentDimensions[0] > loNewPlanData.CurrentDimensions[1]
                                                ? loStyleProps.RoofSections[1].RoofCreases[0].Height
                                                : loStyleProps.RoofSections[0].RoofCreases[0].Height;
                            break;
                        case RoomType.LShapedLeft:
                            currentHeight = loStyleProps.RoofSections[0].RoofCreases[0].Height;
                            break;
                        case RoomType.Porched:
                            currentHeight = loStyleProps.RoofSections[2].RoofCreases[0].Height;
                            break;
                        case RoomType.UShaped:
                            currentHeight = loStyleProps.RoofSections[0].RoofCreases[0].Height;
                            break;
                    }
                }
                
                // A type change resets every section to asymmetrical double pitch, height 0,
                // overhang 0.5 and pitch π/4, or the hall pitch for hall roofs.
                if (typeChanged)
                {
                    foreach (RoofSection loPropSection in loStyleProps.RoofSections)
                    {
                        loPropSection.Type = RoofSectionType.AsymmetricalDoublePitch;
                        loPropSection.RoofCreases[0].Height = 0;
                        loPropSection.RoofCreases[0].Pitch = loNewRoofData.IsHallConstruction ? loNewRoofData.HallPitch : Math.PI/4;
                        loPropSection.RoofCreases[0].Overhang = .5;
                    }
                }
                
                // Lists the sections that get the gable by room type. A rectangle wider than deep
                // uses 0 and 2 at turn steps 1 and 3, otherwise 1 and 3. A deeper one always uses
                // 0 and 2.
                switch (loRoomType)
                {
                    case RoomType.LShapedRight:
                        loFaces.Add(2);
                        loFaces.Add(5);
                        lnCurrentStoryHeight = loStyleProps.RoofSections[2].RoofCreases[0].Height;
                        break;
                    case RoomType.Rectangle:
                        if (loNewPlanData.CurrentDimensions[0] > loNewPlanData.CurrentDimensions[1])
                        {
                            if (lnRoomType == 1 || lnRoomType == 3)
                            {
                                lnSectionIndex = 1;
                                loFaces.Add(0);
                                loFaces.Add(2);
                            }
                            else
                            {
                                loFaces.Add(1);
                                loFaces.Add(3);
                            }
                        }
                        else
                        {
                            lnSectionIndex = 1;
                            loFaces.Add(0);
                            loFaces.Add(2);
                        }
                        
                        break;
                    case RoomType.LShapedLeft:
                        lnSectionIndex = 1;
                        loFaces.Add(0);
                        loFaces.Add(3);
                        break;
                    case RoomType.Porched:
                        lnSectionIndex = 1;
                        loFaces.Add(2);
                        loFaces.Add(5);
                        loFaces.Add(7);
                        break;
                    case RoomType.UShaped:
                        lnSectionIndex = 1;
                        loFaces.Add(0);
                        loFaces.Add(4);
                        break;
                }
                
                // On a type change the gable sections take the wizard type, and the first gives
                // the reference height. Otherwise they take the relative field, or 1.4687 for hall
                // roofs, unless the roof is attika.
                for (int i = 0; i < loFaces.Count; i++)
                {
                    if (typeChanged)
                    {
                        loStyleProps.RoofSections[loFaces[i]].Type = (RoofSectionType)loNewRoofData.RoofType;
                        if (i == 0)
                            lnCurrentStoryHeight = loStyleProps.RoofSections[loFaces[i]].RoofCreases[0].Height;
                    }
                    else if (!loNewRoofData.AttikaRoof)
                    {
                        loStyleProps.RoofSections[loFaces[i]].RoofCreases[0].Height = loNewRoofData.IsHallConstruction ? 1.4687 : numRelativeSectionHeight.Value;
                    }
                }

                // Sections without a gable take the attika, hall or normal pitch, in that order of
                // precedence.
                for (int x = 0; x < loStyleProps.RoofSections.Count; x++)
                {
                    if (!loFaces.Contains(x))
                    {
                        loStyleProps.RoofSections[x].RoofCreases[0].Pitch = loNewRoofData.AttikaRoof
                                                                                ? loNewRoofData.AttikaRoofPitch
                                                                                : loNewRoofData.IsHallConstruction
                                                                                      ? loNewRoofData.HallPitch
                                                                                      : loNewRoofData.Pitch;
                    }
                }

                // Attika roofs have no overhang and crease height 0 on every section.
                if (loNewRoofData.AttikaRoof)
                {
                    foreach (RoofSection loPropSection in loStyleProps.RoofSections)
                    {
                        loPropSection.RoofCreases[0].Overhang = 0;
                        loPropSection.RoofCreases[0].Height = 0;
                    }
                }
            }
            else if (loNewRoofData.RoofType == RoofWizardType.Pitch)
            {
                // The height is read from the previous main section before the room type and turn
                // step pick a new one.
                currentHeight = loStyleProps.RoofSections[lnMainSectionIndex].RoofCreases[0].Height;
                switch (loRoomType)
                {
                    case RoomType.LShapedRight:
                        if (lnRoomType == 0)
                            lnMainSectionIndex = 4;
                        else if (lnRoomType == 1)
                            lnMainSectionIndex = 5;
                        else if (lnRoomType == 2)
                            lnMainSectionIndex = 2;
                        else
                            lnMainSectionIndex = 3;
                        break;
                    case RoomType.Rectangle:
                        if (loNewPlanData.CurrentDimensions[0] > loNewPlanData.CurrentDimensions[1])
                        {
                            lnMainSectionIndex = lnRoomType;
                        }
                        else
                        {
                            lnMainSectionIndex = (lnRoomType == 3 ? 0 : lnRoomType + 1);
                        }
                        break;
                    case RoomType.LShapedLeft:
                        if (lnRoomType == 0)
                            lnMainSectionIndex = 4;
                        else if (lnRoomType == 1)
                            lnMainSectionIndex = 5;
                        else if (lnRoomType == 2)
                            lnMainSectionIndex = 0;
                        else
                            lnMainSectionIndex = 3;
                        break;
                    case RoomType.Porched:
                        if (lnRoomType == 0)
                            lnMainSectionIndex = 2;
                        else if (lnRoomType == 1)
                            lnMainSectionIndex = 5;
                        else if (lnRoomType == 2)
                            lnMainSectionIndex = 6;
                        else
                            lnMainSectionIndex = 7;
                        break;
                    case RoomType.UShaped:
                        if (lnRoomType == 0)
                            lnMainSectionIndex = 4;
                        else if (lnRoomType == 1)
                            lnMainSectionIndex = 7;
                        else if (lnRoomType == 2)
                            lnMainSectionIndex = 6;
                        else
                            lnMainSectionIndex = 5;
                        break;
                }
                // The shown section is the main index plus the turn step, wrapped once by the
                // section count. Example: 4 sections, main 3, step 3 gives 6 - 4 = 2.
                lnSectionIndex = lnMainSectionIndex + lnRoomType;
                if (lnSectionIndex > loStyleProps.RoofSections.Count - 1)
                    lnSectionIndex = lnMainSectionIndex + lnRoomType - (loStyleProps.RoofSections.Count);
                // A type change or turn makes every section symmetrical before the main one is set
                // again. Only a type change reloads the pitch field.
                if (typeChanged || lbTurning)
                {
                    foreach (RoofSection loPropSection in loStyleProps.RoofSections)
                    {
                        loPropSection.Type = RoofSectionType.Symmetrical;
                    }
                    if (typeChanged)
                        numPitch.Value = loNewRoofData.AttikaRoof ? loNewRoofData.AttikaRoofPitch : loNewRoofData.Pitch;
                }
                loStyleProps.RoofSections[lnMainSectionIndex].Type =
                    RoofSectionType.AsymmetricalDoublePitch;
                
                if (typeChanged)
                    numOverhang.Value = loStyleProps.RoofSections[lnMainSectionIndex].RoofCreases[0].Overhang;
                
                // The main section takes the pitch field and a height of the absolute field minus
                // the story sum, or 0 for attika roofs. Every section gets the overhang, which is
                // 0 for attika.
                loStyleProps.RoofSections[lnMainSectionIndex].RoofCreases[0].Pitch = numPitch.Value;
                loStyleProps.RoofSections[lnMainSectionIndex].RoofCreases[0].Height = 
                    loNewRoofData.AttikaRoof ? 0 : numSectionHeight.Value - lnTotalSectionHeight;
                loFaces.Add(lnMainSectionIndex);

                foreach (RoofSection loPropSection in loStyleProps.RoofSections)
                {
                    loPropSection.RoofCreases[0].Overhang = loNewRoofData.AttikaRoof ? 0 : numOverhang.Value;
                }
            }

            // Skipped on the first build and while turning, but always done for attika roofs.
            // Affected sections move purlin and eaves by the change from the old height. Old 2.0
            // and new 2.5 raise both by 0.5, and attika sets the purlin to 0.
            if ((!lbFirst && !lbTurning) || loNewRoofData.AttikaRoof)
            {
                for (int i = 0; i < loStyleProps.RoofSections.Count; i++)
                {
                    
                    // Pitch roofs adjust only their main section. Other types adjust gable
                    // sections, or every section for hipped and mansard types and attika roofs.
                    if (loNewRoofData.RoofType != RoofWizardType.Pitch || i == lnMainSectionIndex)
                    {
                        RoofSection loRoofSection = loStyleProps.RoofSections[i];
                        if (loFaces.Contains(i) || (loNewRoofData.RoofType == RoofWizardType.Hipped ||
                                                    loNewRoofData.RoofType == RoofWizardType.Mansard ||
                                                    loNewRoofData.RoofType == RoofWizardType.MansardEx || loNewRoofData.AttikaRoof))
                        {
                            double lnChange = loRoofSection.RoofCreases[0].Height - currentHeight;
                            loRoofSection.InferiorPurlin.SuppHeight += 
                                loNewRoofData.AttikaRoof ? -loRoofSection.InferiorPurlin.SuppHeight : lnChange;
                            loRoofSection.RoofCreases[0].EavesHeight += lnChange;
                            
                            loRoofSection.InitCreasesOfSection();
                            loRoofSection.SetParents();
                            loRoofSection.CalcCreases();
                        }    
                    }
                    
                }
            }

            if (typeChanged)
            {
                // After a type change the controls are loaded from the first listed section or
                // section 0. The absolute height is the story sum plus reference height plus
                // offset. Attika sets the relative field to 0.8.
                lnFaceIndex = 0;
                if (loFaces.Count > 0)
                    lnFaceIndex = loFaces[0];
                numOverhang.Value = loStyleProps.RoofSections[lnFaceIndex].RoofCreases[0].Overhang;
                numSectionHeight.Value = lnTotalSectionHeight + lnCurrentStoryHeight + lnRoofOffset;
                numRelativeSectionHeight.Value = loNewRoofData.AttikaRoof ? .8 : lnCurrentStoryHeight;
                loNewRoofData.Height = lnCurrentStoryHeight;
                numPitch.Value = loStyleProps.RoofSections[lnSectionIndex].RoofCreases[0].Pitch;
                numOverhang.Value = loStyleProps.RoofSections[lnFaceIndex].RoofCreases[0].Overhang;
            }
        }

        /// <summary>
        /// Creates and arranges the controls of the page.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(NewRoofPage));
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
            panelRoof = new Panel();
            grpUserDefindef = new GroupBox();
            cboRoofSectionType = new RoofSectionTypeComboBox();
            chkUserDefined = new CheckBox();
            grpRoofSettings = new GroupBox();
            lblRelativeSectionHeight = new Label();
            numRelativeSectionHeight = new NumericEditor();
            lblHeight = new Label();
            label3 = new Label();
            numSectionHeight = new NumericEditor();
            numPitch = new NumericEditor();
            numOverhang = new NumericEditor();
            label2 = new Label();
            grpCommon = new GroupBox();
            lblSubStructure = new Label();
            btnTurnRight = new Button();
            optSubStructureMaterial = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            chkHallConstruction = new CheckBox();
            lblAlignment = new Label();
            cboAlignment = new ComboBox();
            numRafterDistance = new NumericEditor();
            lblRafterDistance = new Label();
            numHeight = new NumericEditor();
            lblRoofHeight = new Label();
            lblStoryName = new Label();
            cboStories = new ComboBox();
            grpRoofType = new GroupBox();
            chkAttikaRoof = new CheckBox();
            optAttic = new RadioButton();
            optFlatRoof = new RadioButton();
            optPitchRoof = new RadioButton();
            optHippedHole = new RadioButton();
            optMansard = new RadioButton();
            optPartialHip = new RadioButton();
            optGableEnd = new RadioButton();
            optHippedRoof = new RadioButton();
            optMansardEx = new RadioButton();
            lblCurrentCrease = new Label();
            cboCurrentCrease = new ComboBox();
            label1 = new Label();
            numericEditor3 = new NumericEditor();
            num = new NumericEditor();
            pnlPreview = new Panel();
            Preview = new TorvolioPreview();
            panelRoof.SuspendLayout();
            grpUserDefindef.SuspendLayout();
            grpRoofSettings.SuspendLayout();
            ((ISupportInitialize)numRelativeSectionHeight).BeginInit();
            ((ISupportInitialize)numSectionHeight).BeginInit();
            ((ISupportInitialize)numPitch).BeginInit();
            ((ISupportInitialize)numOverhang).BeginInit();
            grpCommon.SuspendLayout();
            ((ISupportInitialize)optSubStructureMaterial).BeginInit();
            ((ISupportInitialize)numRafterDistance).BeginInit();
            ((ISupportInitialize)numHeight).BeginInit();
            grpRoofType.SuspendLayout();
            ((ISupportInitialize)numericEditor3).BeginInit();
            ((ISupportInitialize)num).BeginInit();
            pnlPreview.SuspendLayout();
            SuspendLayout();
            // 
            // panelRoof
            // 
            panelRoof.BackColor = Color.Transparent;
            panelRoof.Controls.Add(grpUserDefindef);
            panelRoof.Controls.Add(grpRoofSettings);
            panelRoof.Controls.Add(grpCommon);
            panelRoof.Controls.Add(grpRoofType);
            resources.ApplyResources(panelRoof, "panelRoof");
            panelRoof.Name = "panelRoof";
            // 
            // grpUserDefindef
            // 
            resources.ApplyResources(grpUserDefindef, "grpUserDefindef");
            grpUserDefindef.Controls.Add(cboRoofSectionType);
            grpUserDefindef.Controls.Add(chkUserDefined);
            grpUserDefindef.Name = "grpUserDefindef";
            grpUserDefindef.TabStop = false;
            // 
            // cboRoofSectionType
            // 
            cboRoofSectionType.DrawMode = DrawMode.OwnerDrawVariable;
            cboRoofSectionType.DropDownStyle = ComboBoxStyle.DropDownList;
            cboRoofSectionType.FormattingEnabled = true;
            resources.ApplyResources(cboRoofSectionType, "cboRoofSectionType");
            cboRoofSectionType.Name = "cboRoofSectionType";
            // 
            // chkUserDefined
            // 
            resources.ApplyResources(chkUserDefined, "chkUserDefined");
            chkUserDefined.Name = "chkUserDefined";
            chkUserDefined.UseVisualStyleBackColor = true;
            chkUserDefined.CheckedChanged += new EventHandler(chkUserDefined_CheckedChanged);
            // 
            // grpRoofSettings
            // 
            resources.ApplyResources(grpRoofSettings, "grpRoofSettings");
            grpRoofSettings.Controls.Add(lblRelativeSectionHeight);
            grpRoofSettings.Controls.Add(numRelativeSectionHeight);
            grpRoofSettings.Controls.Add(lblHeight);
            grpRoofSettings.Controls.Add(label3);
            grpRoofSettings.Controls.Add(numSectionHeight);
            grpRoofSettings.Controls.Add(numPitch);
            grpRoofSettings.Controls.Add(numOverhang);
            grpRoofSettings.Controls.Add(label2);
            grpRoofSettings.Name = "grpRoofSettings";
            grpRoofSettings.TabStop = false;
            // 
            // lblRelativeSectionHeight
            // 
            resources.ApplyResources(lblRelativeSectionHeight, "lblRelativeSectionHeight");
            lblRelativeSectionHeight.BackColor = Color.Transparent;
            lblRelativeSectionHeight.Name = "lblRelativeSectionHeight";
            // 
            // numRelativeSectionHeight
            // 
            numRelativeSectionHeight.BackColor = Color.Transparent;
            resources.ApplyResources(numRelativeSectionHeight, "numRelativeSectionHeight");
            numRelativeSectionHeight.MaxValue = 1000d;
            numRelativeSectionHeight.Name = "numRelativeSectionHeight";
            numRelativeSectionHeight.ValueType = NumericValueType.Length;
            // 
            // lblHeight
            // 
            lblHeight.BackColor = Color.Transparent;
            resources.ApplyResources(lblHeight, "lblHeight");
            lblHeight.Name = "lblHeight";
            // 
            // label3
            // 
            resources.ApplyResources(label3, "label3");
            label3.BackColor = Color.Transparent;
            label3.Name = "label3";
            // 
            // numSectionHeight
            // 
            numSectionHeight.BackColor = Color.Transparent;
            resources.ApplyResources(numSectionHeight, "numSectionHeight");
            numSectionHeight.MaxValue = 1000d;
            numSectionHeight.Name = "numSectionHeight";
            numSectionHeight.ValueType = NumericValueType.Length;
            // 
            // numPitch
            // 
            numPitch.BackColor = Color.Transparent;
            resources.ApplyResources(numPitch, "numPitch");
            numPitch.MaxValue = 1000d;
            numPitch.MinValue = 0.001;
            numPitch.Name = "numPitch";
            numPitch.ValueType = NumericValueType.Angle;
            // 
            // numOverhang
            // 
            numOverhang.BackColor = Color.Transparent;
            resources.ApplyResources(numOverhang, "numOverhang");
            numOverhang.MaxValue = 1000d;
            numOverhang.Name = "numOverhang";
            numOverhang.ValueType = NumericValueType.Length;
            // 
            // label2
            // 
            label2.BackColor = Color.Transparent;
            resources.ApplyResources(label2, "label2");
            label2.Name = "label2";
            // 
            // grpCommon
            // 
            resources.ApplyResources(grpCommon, "grpCommon");
            grpCommon.Controls.Add(lblSubStructure);
            grpCommon.Controls.Add(btnTurnRight);
            grpCommon.Controls.Add(optSubStructureMaterial);
            grpCommon.Controls.Add(chkHallConstruction);
            grpCommon.Controls.Add(lblAlignment);
            grpCommon.Controls.Add(cboAlignment);
            grpCommon.Controls.Add(numRafterDistance);
            grpCommon.Controls.Add(lblRafterDistance);
            grpCommon.Controls.Add(numHeight);
            grpCommon.Controls.Add(lblRoofHeight);
            grpCommon.Controls.Add(lblStoryName);
            grpCommon.Controls.Add(cboStories);
            grpCommon.Name = "grpCommon";
            grpCommon.TabStop = false;
            // 
            // lblSubStructure
            // 
            resources.ApplyResources(lblSubStructure, "lblSubStructure");
            lblSubStructure.Name = "lblSubStructure";
            // 
            // btnTurnRight
            // 
            resources.ApplyResources(btnTurnRight, "btnTurnRight");
            btnTurnRight.Name = "btnTurnRight";
            btnTurnRight.UseVisualStyleBackColor = true;
            btnTurnRight.Click += new EventHandler(button1_Click);
            // 
            // optSubStructureMaterial
            // 
            optSubStructureMaterial.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem3.DataValue = "Default Item";
            resources.ApplyResources(valueListItem3, "valueListItem3");
            valueListItem3.ForceApplyResources = "";
            valueListItem4.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem4, "valueListItem4");
            valueListItem4.ForceApplyResources = "";
            optSubStructureMaterial.Items.AddRange(new Infragistics.Win.ValueListItem[] { valueListItem3, valueListItem4 });
            resources.ApplyResources(optSubStructureMaterial, "optSubStructureMaterial");
            optSubStructureMaterial.Name = "optSubStructureMaterial";
            // 
            // chkHallConstruction
            // 
            resources.ApplyResources(chkHallConstruction, "chkHallConstruction");
            chkHallConstruction.Name = "chkHallConstruction";
            chkHallConstruction.UseVisualStyleBackColor = true;
            // 
            // lblAlignment
            // 
            resources.ApplyResources(lblAlignment, "lblAlignment");
            lblAlignment.Name = "lblAlignment";
            // 
            // cboAlignment
            // 
            cboAlignment.DropDownStyle = ComboBoxStyle.DropDownList;
            cboAlignment.FormattingEnabled = true;
            cboAlignment.Items.AddRange(new object[] { resources.GetString("cboAlignment.Items") });
            resources.ApplyResources(cboAlignment, "cboAlignment");
            cboAlignment.Name = "cboAlignment";
            cboAlignment.SelectedIndexChanged += new EventHandler(OnValueChanged);
            // 
            // numRafterDistance
            // 
            numRafterDistance.BackColor = Color.Transparent;
            resources.ApplyResources(numRafterDistance, "numRafterDistance");
            numRafterDistance.MaxValue = 1000d;
            numRafterDistance.Name = "numRafterDistance";
            numRafterDistance.ValueType = NumericValueType.Length;
            // 
            // lblRafterDistance
            // 
            resources.ApplyResources(lblRafterDistance, "lblRafterDistance");
            lblRafterDistance.BackColor = Color.Transparent;
            lblRafterDistance.Name = "lblRafterDistance";
            // 
            // numHeight
            // 
            numHeight.BackColor = Color.Transparent;
            resources.ApplyResources(numHeight, "numHeight");
            numHeight.MaxValue = 1000d;
            numHeight.Name = "numHeight";
            numHeight.ValueType = NumericValueType.Length;
            numHeight.ValueChanged += new EventHandler(heightChanged);
            // 
            // lblRoofHeight
            // 
            resources.ApplyResources(lblRoofHeight, "lblRoofHeight");
            lblRoofHeight.BackColor = Color.Transparent;
            lblRoofHeight.Name = "lblRoofHeight";
            // 
            // lblStoryName
            // 
            resources.ApplyResources(lblStoryName, "lblStoryName");
            lblStoryName.Name = "lblStoryName";
            // 
            // cboStories
            // 
            cboStories.DropDownStyle = ComboBoxStyle.DropDownList;
            cboStories.FormattingEnabled = true;
            cboStories.Items.AddRange(new object[] { resources.GetString("cboStories.Items") });
            resources.ApplyResources(cboStories, "cboStories");
            cboStories.Name = "cboStories";
            // 
            // grpRoofType
            // 
            resources.ApplyResources(grpRoofType, "grpRoofType");
            grpRoofType.Controls.Add(chkAttikaRoof);
            grpRoofType.Controls.Add(optAttic);
            grpRoofType.Controls.Add(optFlatRoof);
            grpRoofType.Controls.Add(optPitchRoof);
            grpRoofType.Controls.Add(optHippedHole);
            grpRoofType.Controls.Add(optMansard);
            grpRoofType.Controls.Add(optPartialHip);
            grpRoofType.Controls.Add(optGableEnd);
            grpRoofType.Controls.Add(optHippedRoof);
            grpRoofType.Controls.Add(optMansardEx);
            grpRoofType.Name = "grpRoofType";
            grpRoofType.TabStop = false;
            // 
            // chkAttikaRoof
            // 
            resources.ApplyResources(chkAttikaRoof, "chkAttikaRoof");
            chkAttikaRoof.Name = "chkAttikaRoof";
            chkAttikaRoof.UseVisualStyleBackColor = true;
            // 
            // optAttic
            // 
            resources.ApplyResources(optAttic, "optAttic");
            optAttic.Name = "optAttic";
            optAttic.TabStop = true;
            optAttic.UseVisualStyleBackColor = true;
            optAttic.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optFlatRoof
            // 
            resources.ApplyResources(optFlatRoof, "optFlatRoof");
            optFlatRoof.Name = "optFlatRoof";
            optFlatRoof.TabStop = true;
            optFlatRoof.UseVisualStyleBackColor = true;
            optFlatRoof.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optPitchRoof
            // 
            resources.ApplyResources(optPitchRoof, "optPitchRoof");
            optPitchRoof.Name = "optPitchRoof";
            optPitchRoof.TabStop = true;
            optPitchRoof.UseVisualStyleBackColor = true;
            optPitchRoof.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optHippedHole
            // 
            resources.ApplyResources(optHippedHole, "optHippedHole");
            optHippedHole.Name = "optHippedHole";
            optHippedHole.TabStop = true;
            optHippedHole.UseVisualStyleBackColor = true;
            optHippedHole.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optMansard
            // 
            resources.ApplyResources(optMansard, "optMansard");
            optMansard.Name = "optMansard";
            optMansard.TabStop = true;
            optMansard.UseVisualStyleBackColor = true;
            optMansard.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optPartialHip
            // 
            resources.ApplyResources(optPartialHip, "optPartialHip");
            optPartialHip.Name = "optPartialHip";
            optPartialHip.TabStop = true;
            optPartialHip.UseVisualStyleBackColor = true;
            optPartialHip.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optGableEnd
            // 
            resources.ApplyResources(optGableEnd, "optGableEnd");
            optGableEnd.Name = "optGableEnd";
            optGableEnd.TabStop = true;
            optGableEnd.UseVisualStyleBackColor = true;
            optGableEnd.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optHippedRoof
            // 
            resources.ApplyResources(optHippedRoof, "optHippedRoof");
            optHippedRoof.Name = "optHippedRoof";
            optHippedRoof.TabStop = true;
            optHippedRoof.Tag = "0";
            optHippedRoof.UseVisualStyleBackColor = true;
            optHippedRoof.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // optMansardEx
            // 
            resources.ApplyResources(optMansardEx, "optMansardEx");
            optMansardEx.Name = "optMansardEx";
            optMansardEx.TabStop = true;
            optMansardEx.UseVisualStyleBackColor = true;
            optMansardEx.CheckedChanged += new EventHandler(OnRoofTypeChanged);
            // 
            // lblCurrentCrease
            // 
            resources.ApplyResources(lblCurrentCrease, "lblCurrentCrease");
            lblCurrentCrease.Name = "lblCurrentCrease";
            // 
            // cboCurrentCrease
            // 
            cboCurrentCrease.DropDownStyle = ComboBoxStyle.DropDownList;
            resources.ApplyResources(cboCurrentCrease, "cboCurrentCrease");
            cboCurrentCrease.Name = "cboCurrentCrease";
            cboCurrentCrease.SelectedIndexChanged += new EventHandler(comboBox1_SelectedIndexChanged);
            // 
            // label1
            // 
            resources.ApplyResources(label1, "label1");
            label1.Name = "label1";
            // 
            // numericEditor3
            // 
            numericEditor3.BackColor = Color.Transparent;
            resources.ApplyResources(numericEditor3, "numericEditor3");
            numericEditor3.MaxValue = 1000d;
            numericEditor3.MinValue = 0.001;
            numericEditor3.Name = "numericEditor3";
            numericEditor3.ValueType = NumericValueType.Length;
            // 
            // num
            // 
            num.BackColor = Color.Transparent;
            resources.ApplyResources(num, "num");
            num.MaxValue = 1000d;
            num.MinValue = 0.001;
            num.Name = "num";
            num.ValueType = NumericValueType.Angle;
            // 
            // pnlPreview
            // 
            resources.ApplyResources(pnlPreview, "pnlPreview");
            pnlPreview.Controls.Add(Preview);
            pnlPreview.Name = "pnlPreview";
            // 
            // Preview
            // 
            Preview.AllowTorvolioTransfer = false;
            Preview.AllowDrop = true;
            Preview.BackColor = Color.Transparent;
            Preview.BackgroundBottomColor = Color.FromArgb(190, 210, 247);
            Preview.BackgroundColor = Color.FromArgb(190, 210, 247);
            Preview.BackgroundHighColor = Color.FromArgb(0, 127, 127, 255);
            Preview.BackgroundLowColor = Color.FromArgb(0, 0, 102, 0);
            Preview.BackgroundMode = BackgroundMode.SingleColor;
            Preview.BackgroundTopColor = Color.FromArgb(0, 0, 0, 102);
            Preview.BackpicURL = "";
            Preview.CurrentObject = null;
            Preview.DisplayMode = DisplayMode.Textured;
            resources.ApplyResources(Preview, "TorvolioPreview");
            Preview.DrawSnapGhost = true;
            Preview.FixedLineColor = Color.Black;
            Preview.FixedLines = false;
            Preview.InternalLightsOn = true;
            Preview.MaterialBasePath = "";
            Preview.MeasurementFactor = 1d;
            Preview.MeasurementLabel = "m";
            Preview.MeasurementsVisible = true;
            Preview.MenuEnabled = true;
            Preview.Name = "TorvolioPreview";
            Preview.ObjectBasePath = "";
            Preview.ObjectsLightsOn = false;
            Preview.ObjectURL = "";
            Preview.Ortho = false;
            Preview.PhiPsiLocked = false;
            Preview.PickRadius = 7.5;
            Preview.RayAntialias = AntialiasMode.Low;
            Preview.ShowFaceNormals = false;
            Preview.ShowVertexNormals = false;
            Preview.SnapEditing = false;
            Preview.SnapEnabled = true;
            Preview.SnapPointColor = Color.FromArgb(127, 0, 0);
            Preview.SnapPointHighlightColor = Color.FromArgb(255, 255, 0);
            Preview.SnapPointRadius = 16;
            Preview.SnapPointsVisible = false;
            Preview.SnapPointTransparency = 0.25;
            Preview.SnapRadius = 0.3;
            Preview.SnapsOn = SnapFlags.All;
            Preview.TextureBasePath = "";
            Preview.UIEnabled = true;
            Preview.ViewLocked = false;
            Preview.Zoom = 100d;
            Preview.ObjectClicked += new PickedEventFunc(PickObject);
            // 
            // NewRoofPage
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.FromArgb(190, 210, 246);
            Controls.Add(pnlPreview);
            Controls.Add(lblCurrentCrease);
            Controls.Add(panelRoof);
            Controls.Add(cboCurrentCrease);
            Name = "NewRoofPage";
            PageFinishing += new CyFinishDialogEventHandler(OnFinishNCP);
            panelRoof.ResumeLayout(false);
            grpUserDefindef.ResumeLayout(false);
            grpRoofSettings.ResumeLayout(false);
            grpRoofSettings.PerformLayout();
            ((ISupportInitialize)numRelativeSectionHeight).EndInit();
            ((ISupportInitialize)numSectionHeight).EndInit();
            ((ISupportInitialize)numPitch).EndInit();
            ((ISupportInitialize)numOverhang).EndInit();
            grpCommon.ResumeLayout(false);
            grpCommon.PerformLayout();
            ((ISupportInitialize)optSubStructureMaterial).EndInit();
            ((ISupportInitialize)numRafterDistance).EndInit();
            ((ISupportInitialize)numHeight).EndInit();
            grpRoofType.ResumeLayout(false);
            ((ISupportInitialize)numericEditor3).EndInit();
            ((ISupportInitialize)num).EndInit();
            pnlPreview.ResumeLayout(false);
            ResumeLayout(false);
        }
        
        #endregion methods
    }
}
