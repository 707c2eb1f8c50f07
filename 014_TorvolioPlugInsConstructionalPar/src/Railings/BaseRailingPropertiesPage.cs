/*
 * Edits the base properties of a railing and shows a live 3D preview of one segment.
 * OnInitDialogPage takes the BaseRailingProperties from the dialog data and picks a working
 * segment: the current segment when only that segment is edited, otherwise the default segment. It
 * then binds the material, profile and file controls to that segment. UpdateDialogData moves
 * values between the controls and the properties/segment in either direction, recomputes which
 * controls are enabled, and rebuilds the preview. Control events go through controlChanged or
 * their own handlers into OnDialogPageChanged. The updatingDialogData flag is shared by all these
 * paths, so control changes made by the code itself do not start a nested update. Loading a
 * railing file copies its segment, materials and texture transforms into the working data and then
 * refreshes the page from them.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;

namespace Torvolio.PlugIns.ConstructionalParts.Railings
{

    public partial class BaseRailingPropertiesPage : CyUserDialogPage
    {

        ///<summary>
        /// The base railing properties of the current railing
        ///</summary>
        private BaseRailingProperties props;
        
        ///<summary>
        /// The current railing segment
        ///</summary>
        private RailingSegment curSeg;
        
        ///<summary>
        /// True if the camera was already set to it's final position
        ///</summary>
        private bool c_bCameraSet = false;

        ///<summary>
        /// The value of the only-current-segment option when the page was initialized.
        ///</summary>
        private bool originalOnlyCurrentSegment;

        ///<summary>
        /// Set to true when a railing was loaded from file; passed on to the preview construction.
        ///</summary>
        private bool newSegment = false;

        /// <summary>
        /// Holds components that are disposed together in Dispose; InitializeComponent creates it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// The controls below are created and placed by InitializeComponent. UpdateDialogData and
        /// the event handlers read and write their values.
        /// </summary>
        private GroupBox m_AllSegmentsGroupBox;
        private TorvolioPreview m_preview;
        private TabControl m_BaseSettingsTabCtrl;
        private TabPage m_RailingTab;
        private TabPage m_SegmentsTab;
        private TabPage m_PoleTab;
        private TabPage m_FillingTab;
        private Label handrailMaterialLabel;
        private AECMaterialSelector handrailMaterialSelector;
        private TextureTransformSelector handrailTextureTransformSelector;
        private Label handrailOffsetZLabel;
        private NumericEditor handrailOffsetZ;
        private Label segmentLengthLabel;
        private NumericEditor segmentLength;
        private GroupBox m_PoleDistanceGroupBox;
        private Label poleDistanceBottomLabel;
        private NumericEditor poleDistanceBottom;
        private ProfileControl handrailProfileSelector;
        private TabControl m_FillingTabCtrl;
        private TabPage m_TubeTab;
        private TabPage m_BarTab;
        private TabPage m_FrameTab;
        private GroupBox m_VerticalBarGroup;
        private NumericEditor verticalBarDistance;
        private NumericEditor verticalBarOffsetY;
        private GroupBox m_BarMatParameterGroup;
        private GroupBox m_BarContGroup;
        private Label solidFillingWidthLabel;
        private Label solidFillingHeightLabel;
        private NumericEditor solidFillingWidth;
        private NumericEditor solidFillingHeight;
        private NumericEditor railingHeight;
        private GroupBox m_HorizontalBarGroup;
        private NumericEditor horizontalBarAverageDistance;
        private NumericEditor horizontalBarCount;
        private CheckBox horizontalBarAverage;
        private Label railingHeightLabel;
        private CheckBox useHandrail;
        private CheckBox boundingPoles;
        private GroupBox m_PoleProfileGroup;
        private ProfileControl poleProfileSelector;
        private TextureTransformSelector poleTextureTransformSelector;
        private Label poleMaterialLabel;
        private AECMaterialSelector poleMaterialSelector;
        private GroupBox m_CatalogGroup;
        private CatalogFileSelector railingCatalogSelector;
        private CatalogFileSelector objectFileSelector;
        private Label segmentObjectTextLabel;
        private CheckBox useAverageSegment;
        private GroupBox m_HandrailGroup;
        private NumericEditor verticalBarCount;
        private CheckBox verticalBarAverage;
        private NumericEditor horizontalBarOffsetY;
        private CheckBox verticalBarWithOffsetX;
        private NumericEditor verticalBarOffsetX;
        private CheckBox horizontalBarWithOffsetX;
        private NumericEditor horizontalBarOffsetX;
        private CheckBox verticalBarWithOffsetY;
        private Label horizontalBarOffsetZLabel;
        private NumericEditor horizontalBarOffsetZ;
        private NumericEditor verticalBarOffsetZ;
        private CheckBox verticalBarWithOffsetTop;
        private Label verticalBarTextureLabel;
        private TextureTransformSelector verticalBarTextureTransformSelector;
        private Label verticalBarMaterialLabel;
        private AECMaterialSelector verticalBarMaterialSelector;
        private TextureTransformSelector horizontalBarTextureTransformSelector;
        private Label horizontalBarMaterialLabel;
        private AECMaterialSelector horizontalBarMaterialSelector;
        private GroupBox m_HorizontalBarDistanceGroup;
        private NumericEditor horizontalBarDistance;
        private ProfileControl frameHProfile;
        private ProfileControl barVProfile;
        private ProfileControl frameVProfile;
        private GroupBox m_FrameProfileGroup;
        private ProfileControl barHProfile;
        private NumericEditor verticalBarAverageDistance;
        private Label loadRailingTextLabel;
        private Button saveRailingButton;
        private PictureBox panelFillPicture;
        private PictureBox frameFillPicture;
        private PictureBox barFillPicture;
        private PictureBox tubeFillPicture;
        private RadioButton fillingTypePanelFill;
        private RadioButton fillingTypeFrameFill;
        private RadioButton fillingTypeBarFill;
        private RadioButton fillingTypeTubeFill;
        private RadioButton useConnector;
        private RadioButton noConnector;
        private PictureBox useConnectorPicture;
        private PictureBox noConnectorPicture;
        private ProfileControl connectorProfileSelector;
        private RadioButton polePosWallRadio;
        private RadioButton polePosTopRadio;
        private PictureBox polePosWallPicture;
        private PictureBox polePosTopPicture;
        private RadioButton noSegmentsRadio;
        private RadioButton withSegmentsRadio;
        private GroupBox m_PoleBaseGroup;
        private PictureBox poleBasePic;
        private CheckBox poleUseBase;
        private Panel poleBaseParam;
        private RadioButton poleBasicRect;
        private RadioButton poleBasicCircle;
        private NumericEditor poleBaseSizeY;
        private Label poleBaseSizeYLabel;
        private NumericEditor poleBaseSizeZ;
        private Label poleBaseSizeZLabel;
        private Label barOverhangStartLabel;
        private NumericEditor barOverhangStart;
        private NumericEditor barOverhangEnd;
        private Label barOverhangEndLabel;
        private RadioButton verticalBarUseDistance;
        private RadioButton verticalBarUseCount;
        private CheckBox saveFile3D;
        private CheckBox poleRightSide;
        private CheckBox poleLeftSide;
        private Panel segmentSizePanel;
        private CheckBox userChanged;
        private GroupBox m_VerticalFrameGroup;
        private PictureBox verticalFrameOutsidePicture;
        private PictureBox verticalFrameInsidePicture;
        private PictureBox verticalFrameNonePicture;
        private RadioButton verticalFrameOutside;
        private RadioButton verticalFrameInside;
        private RadioButton verticalFrameNone;
        private TabPage m_PanelTab;
        private GroupBox m_PanelFrameGroup;
        private PictureBox horizontalFrameOutsidePicture;
        private PictureBox horizontalFrameInsidePicture;
        private PictureBox horizontalFrameNonePicture;
        private RadioButton horizontalFrameOutside;
        private RadioButton horizontalFrameInside;
        private RadioButton horizontalFrameNone;
        private ProfileControl panelFrameProfile;
        private GroupBox m_SolidFramePosGroup;
        private PictureBox solidFrameOutsidePicture;
        private PictureBox solidFrameInsidePicture;
        private PictureBox solidFrameNonePicture;
        private RadioButton solidFrameOutside;
        private RadioButton solidFrameInside;
        private RadioButton solidFrameNone;
        private Label solidFillingHandrailLabel;
        private NumericEditor frameSolidOffsetY;
        private Label frameSolidOffsetZLabel;
        private NumericEditor frameSolidOffsetZ;
        private CheckBox horizontalBarWithFastener;
        private CheckBox verticalBarWithFastener;
        private CheckBox useCurrentSegmentData;
        private RadioButton horizontalBarUseDistance;
        private RadioButton horizontalBarUseCount;
        private Label verticalBarFastenerHeightLabel;
        private NumericEditor verticalBarFastenerHeight;
        private Label horizontalBarFastenerHeightLabel;
        private NumericEditor horizontalBarFastenerHeight;
        private CheckBox useSegmentObject3D;
        private CatalogFileSelector customFillingSelector;
        private RadioButton solidPanelRadio;
        private CatalogFileSelector finalFileSelector;
        private Label finalObjectTextLabel;
        private RadioButton useSegmentLengthRadio;
        private RadioButton useNextLargestSegSize;
        private GroupBox m_DistanceGroup;
        private NumericEditor distanceToLevel;
        private Label distanceToLevelLabel;
        private NumericEditor railingDistance;
        private Label railingDistanceLabel;
        private NumericEditor poleBaseSizeX;
        private Label poleBaseSizeXLabel;
        private GroupBox m_PanelGroup;
        private TextureTransformSelector panelTextureTransformSelector;
        private CheckBox solidFillingHasFastener;
        private NumericEditor solidFillingOffsetZ;
        private Label solidFillingOffsetZLabel;
        private NumericEditor solidFillingSizeY;
        private Label solidFillingSizeYLabel;
        private NumericEditor solidFillingOffsetY;
        private TextureTransformSelector panelFrameTextureTransformSelector;
        private Label panelMaterialLabel;
        private Label solidFillingBottomLabel;
        private AECMaterialSelector panelMaterialSelector;
        private Label solidFillingOffsetXLabel;
        private NumericEditor solidFillingOffsetX;
        private GroupBox m_FillingTypeGroup;
        private CheckBox swapPoleBaseDir;
        private CheckBox tubeFillCheck;
        private CheckBox barFillCheck;
        private CheckBox panelFillCheck;
        private GroupBox m_RopeGroup;
        private Label ropeMaterialLabel;
        private TextureTransformSelector ropeTextureTransformSelector;
        private AECMaterialSelector ropeMaterialSelector;
        private Button loadRailingButton;
        private Button finalObjectButton;
        private Button segmentObjectButton;

        ///<summary>
        /// Creates and initialize the plugin page
        ///</summary>
        public BaseRailingPropertiesPage()
            : this(false)
        {
        }

        ///<summary>
        ///The material list for visualization
        ///</summary>
        public MaterialList visualizationMaterials = new MaterialList();


        ///<summary>
        /// Creates and initialize the plugin page
        ///</summary>
        /// <param name="preInitialize">Specifies whether to replace the usual dialog page UI by a dummy
        /// page UI. Only the UI elements listed below are preserved.
        /// <para>Specific rules apply when a dialog page in preinitialized. Anyway, in the plugin code,
        /// you must always test whether the dialog page has been initialized or not and act accordingly.</para></param>
        /// <remarks>
        /// Only the following UI elements are preserved when a dialog page is pre-initialized.
        ///   Object name      | Property type | Property name
        ///   -----------------|---------------|-------------------
        ///   $this            | Size          | Size
        ///   $this            | String        | Text
        ///  </remarks>
        public BaseRailingPropertiesPage(bool preInitialize)
        {
            // A pre-initialized page skips InitializeComponent and reads only its size and caption
            // from the resources. Every control field then stays null, so any code that touches
            // controls must first check preInitialized.
            if (preInitialize)
            {
                this.preInitialized = true;
                // "$this.Size" and "$this.Text" are the resource keys under which the page's own
                // size and caption are stored for this type.
                var resources = new System.Resources.ResourceManager(typeof(BaseRailingPropertiesPage));
                this.preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
                this.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                // Required for Windows Form Designer support
                InitializeComponent();
            }
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Managed components are disposed only on an explicit Dispose call, not from a
            // finalizer; the base class always gets its turn afterwards.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Called when the dialog page needs to be initialized.
        /// Add here custom code to initialize the dialog page.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // If Data is not a BaseRailingProperties, props stays null and the whole setup below
            // is skipped; only the base initialization runs. UpdateDialogData then reports
            // PageNotInitialized.
            props = Data as BaseRailingProperties;
            // The three buttons take their captions from labels that are created only to carry
            // these localized strings.
            loadRailingButton.Text = loadRailingTextLabel.Text;
            finalObjectButton.Text = finalObjectTextLabel.Text;
            segmentObjectButton.Text = segmentObjectTextLabel.Text;

            if (props != null)
            {
                // The caption tells whether a single segment or the whole railing is being edited.
                this.Text = (props.OnlyCurrentSegment ? Resources.Strings.strSegment : Resources.Strings.strRailing);
                // Remembered for OnFinishingDialogPage, which clears the single-segment request
                // after a confirmed close only if the page started in that mode.
                this.originalOnlyCurrentSegment = this.props.OnlyCurrentSegment;
                // While this flag is set, the change events raised by filling the selectors return
                // early in controlChanged and the other guarded handlers. The finally block clears
                // it even if a step throws.
                this.updatingDialogData = true;
                try
                {
                    // The current segment is used only when single-segment mode is on and a
                    // current segment exists. In every other case the default segment is edited,
                    // which the rest of the page compares against to decide whether per-segment
                    // options apply.
                    this.curSeg = (RailingSegment)(this.props.OnlyCurrentSegment &&
                                                   this.props.CurrentSegment != null
                        ? this.props.CurrentSegment
                        : this.props.DefaultSegment);

                    // setting up the material and the subjoining techmat lists
                    this.props.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                    // Materials are stored in fixed slots: 0 handrail, 1 vertical bar, 2
                    // horizontal bar, 3 rope, 4 pole, 5 panel. Each slot is bound only if the list
                    // is long enough, so a list of three entries leaves the rope, pole and panel
                    // selectors unbound. TextureTransformList is read with the same index, so it
                    // needs at least as many entries as the slots that are bound.
                    if (this.props.Materials.Count > 0)
                    {
                        this.handrailMaterialSelector.InitializeSelection(this.props.Materials, 0);
                        this.handrailTextureTransformSelector.TextureTransform = this.props.TextureTransformList[0];
                        // In single-segment mode the material and texture selectors are shown but
                        // disabled, so materials can be changed only while editing the whole
                        // railing. The same rule is applied to every slot below.
                        this.handrailTextureTransformSelector.Enabled = !this.props.OnlyCurrentSegment;
                        this.handrailMaterialSelector.Enabled = !this.props.OnlyCurrentSegment;
                    }
                    if (this.props.Materials.Count > 1)
                    {
                        this.verticalBarMaterialSelector.InitializeSelection(this.props.Materials, 1);
                        this.verticalBarTextureTransformSelector.TextureTransform = this.props.TextureTransformList[1];
                        this.verticalBarMaterialSelector.Enabled = !this.props.OnlyCurrentSegment;
                        this.verticalBarTextureTransformSelector.Enabled = !this.props.OnlyCurrentSegment;
                    }
                    if (this.props.Materials.Count > 2)
                    {
                        this.horizontalBarMaterialSelector.InitializeSelection(this.props.Materials, 2);
                        this.horizontalBarTextureTransformSelector.TextureTransform = this.props.TextureTransformList[2];
                        this.horizontalBarMaterialSelector.Enabled = !this.props.OnlyCurrentSegment;
                        this.horizontalBarTextureTransformSelector.Enabled = !this.props.OnlyCurrentSegment;
                    }
                    if (this.props.Materials.Count > 3)
                    {
                        this.ropeMaterialSelector.InitializeSelection(this.props.Materials, 3);
                        this.ropeTextureTransformSelector.TextureTransform = this.props.TextureTransformList[3];
                        this.ropeMaterialSelector.Enabled = !this.props.OnlyCurrentSegment;
                        this.ropeTextureTransformSelector.Enabled = !this.props.OnlyCurrentSegment;
                    }
                    if (this.props.Materials.Count > 4)
                    {
                        this.poleMaterialSelector.InitializeSelection(this.props.Materials, 4);
                        this.poleTextureTransformSelector.TextureTransform = this.props.TextureTransformList[4];
                        this.poleMaterialSelector.Enabled = !this.props.OnlyCurrentSegment;
                        this.poleTextureTransformSelector.Enabled = !this.props.OnlyCurrentSegment;
                    }
                    if (this.props.Materials.Count > 5)
                    {
                        this.panelMaterialSelector.InitializeSelection(this.props.Materials, 5);
                        this.panelTextureTransformSelector.TextureTransform = this.props.TextureTransformList[5];
                        this.panelMaterialSelector.Enabled = !this.props.OnlyCurrentSegment;
                        this.panelTextureTransformSelector.Enabled = !this.props.OnlyCurrentSegment;
                    }

                    // setting up the profile controls
                    this.barVProfile.Initialize(this.curSeg.Filling.VerticalGrid, Resources.Strings.strBarProfile,
                                                false);
                    // The bar profile controls are bound directly to the segment's horizontal and
                    // vertical bar grids, while the frame profile controls get the Filling object
                    // itself. Edits made through them therefore change the working segment without
                    // going through UpdateDialogData.
                    this.barHProfile.Initialize(this.curSeg.Filling.HorizontalGrid, Resources.Strings.strBarProfile,
                                                false);
                    this.frameHProfile.Initialize(this.curSeg.Filling, Resources.Strings.strFrameProfile, false);
                    this.frameVProfile.Initialize(this.curSeg.Filling, Resources.Strings.strFrameProfile, false);
                    // The connector and handrail selectors receive the handrail's profile, profile
                    // type and file. The handrail has no profile file, so an empty string is
                    // passed.
                    connectorProfileSelector.Initialize(this.curSeg.Handrail.ConnectorProfile, this.curSeg.Handrail.ConnectorProfileType, this.curSeg.Handrail.ConnectorProfileFile, Resources.Strings.strConnectorProfile, false);
                    this.handrailProfileSelector.Initialize(this.curSeg.Handrail.Profile, this.curSeg.Handrail.ProfileType, "", Resources.Strings.strHandrailProfile, false);
                    this.poleProfileSelector.Initialize(this.curSeg.Pole, "", false);
                    this.panelFrameProfile.Initialize(this.curSeg.Filling, Resources.Strings.strFrameProfile, false);

                    // The visualization materials are instantiated and copied again after the
                    // profile controls are bound, so the preview list matches the properties'
                    // material list before the first preview build.
                    this.props.Materials.InstantiateVisuMaterials(false);
                    this.props.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                    this.railingCatalogSelector.Category = CatalogCategoryType.Object;
                    this.railingCatalogSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Railing];
                    this.objectFileSelector.Category = CatalogCategoryType.Undefined;
                    // The stored object file is relative to the triangular-grid default paths and
                    // is made absolute for display. The final file is instead combined with the
                    // catalog path, so the two selectors use different bases. The handlers that
                    // store them convert both back with GetRelativePath.
                    this.objectFileSelector.File = IOManager.IORegistry[CyFileType.TriangularGrid].DefaultPaths.GetAbsolutePath(this.props.ObjFile);
                    this.finalFileSelector.Category = CatalogCategoryType.Undefined;
                    this.finalFileSelector.File = Path.Combine(GlobalConfig.CatalogPath, this.props.FinalFile);
                    this.customFillingSelector.Category = CatalogCategoryType.Undefined;
                    // The custom filling selector starts on a fixed relative file, resolved
                    // against the same triangular-grid default paths as the object file.
                    IORegister triangularGridIO = IOManager.IORegistry[CyFileType.TriangularGrid];
                    this.customFillingSelector.File = triangularGridIO.DefaultPaths.GetAbsolutePath(@"*Aussen\Haus\Balkon\Fuellung\fuellung1.cyg");
                }
                finally
                {
                    // Cleared before the tab pages are rearranged below, so any change events
                    // raised from here on are handled normally.
                    this.updatingDialogData = false;
                }

                // Check whether the isolated-segment property is set
                if (this.props.OnlyCurrentSegment)
                {
                    // In single-segment mode only the segments tab stays, and the segment is
                    // marked as user-changed straight away. Later UpdateDialogData calls then show
                    // it as carrying its own data.
                    this.m_BaseSettingsTabCtrl.TabPages.Remove(this.m_RailingTab);
                    this.m_BaseSettingsTabCtrl.TabPages.Remove(this.m_PoleTab);
                    this.m_BaseSettingsTabCtrl.TabPages.Remove(this.m_FillingTab);
                    this.curSeg.UserChanged = true;
                }
                else
                {
                    // When editing the whole railing, curSeg is the default segment, so the option
                    // to keep the current segment's own data does not apply and its checkbox is
                    // hidden.
                    this.m_BaseSettingsTabCtrl.SelectTab(this.m_SegmentsTab);
                    this.useCurrentSegmentData.Visible = false;
                }

                // Switch to the right tabpage controlling the filling

                switch (this.curSeg.Filling.FillingType)
                {
                    // The filling tab opens on the page matching the stored filling type.
                    // FrameFill has no case here, so the filling tab control keeps whichever page
                    // it already shows.
                    case FillingType.Tube:
                        this.m_FillingTabCtrl.SelectTab(this.m_TubeTab);
                        break;
                    case FillingType.Bar:
                        this.m_FillingTabCtrl.SelectTab(this.m_BarTab);
                        break;
                    case FillingType.Panel:
                        this.m_FillingTabCtrl.SelectTab(this.m_PanelTab);
                        break;
                }
                // The user-changed checkbox can be toggled only when the properties are already
                // flagged as user-changed.
                this.userChanged.Enabled = this.props.UserChanged;
            }

            // The base initialization runs last, after props and curSeg are set up, and it also
            // runs when props is null.
            base.OnInitDialogPage(sender, e);
        }

        #region UpdateDialogData

        ///<summary>
        ///The method <c>UpdateDialogData</c> updates this page and the dialog data.
        ///</summary>
        /// <para>
        /// The type of update depends on the value of the parameter <paramref name="updateDialogData"/>.
        /// If the value is <c>true</c> the dialog data is updated with respect to the input of this page.<br/>
        /// If the value is <c>false</c> the page is updated with respect to the dialog data.
        /// </para>
        /// <para>
        /// If the value is <c>true</c> the method returns <see cref="Torvolio.CyGUI.Base.UpdateDialogDataResult.DialogDataUpdated"/>.<br/>
        /// If the value is <c>false</c> the method returns always <see cref="Torvolio.CyGUI.Base.UpdateDialogDataResult.PageUpdated"/>.
        /// </para>
        /// <para>
        /// If the page was not initialized the tag <see cref="Torvolio.CyGUI.Base.UpdateDialogDataResult.PageNotInitialized"/> is returned.
        /// </para>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // This is the re-entrancy guard. Setting control values below raises change events,
            // and any nested call made while this one runs returns NoDialogDataUpdated without
            // touching data or preview.
            if (this.updatingDialogData)
                return UpdateDialogDataResult.NoDialogDataUpdated;
            // The flag is set before the null check and cleared again on the PageNotInitialized
            // return, so both return paths leave it false.
            this.updatingDialogData = true;
            if (this.props == null)
            {
                this.updatingDialogData = false;
                return UpdateDialogDataResult.PageNotInitialized;
            }
            UpdateDialogDataResult dialogDataUpdated;

            // vProfile and hProfile refer to the segment's own grids. Every assignment to them in
            // the data direction changes the working segment directly.
            RailingBarGrid vProfile = this.curSeg.Filling.VerticalGrid;
            RailingBarGrid hProfile = this.curSeg.Filling.HorizontalGrid;

            // Page-from-data direction: every control is set from the properties and the working
            // segment. The code after the if/else, which is shared by both directions, then
            // recomputes enabled states and rebuilds the preview.
            if (!updateDialogData)
            {
                this.withSegmentsRadio.Checked = this.props.WithSegments;
                this.noSegmentsRadio.Checked = !this.props.WithSegments;
                this.useAverageSegment.Checked = this.props.AverageSegmentLength;
                this.useNextLargestSegSize.Checked = this.props.UseNextLargestSegSize;
                this.useSegmentLengthRadio.Checked = !this.props.UseNextLargestSegSize;
                // Checked only for a segment other than the default one that is already flagged as
                // user-changed. For the default segment it is always unchecked.
                this.useCurrentSegmentData.Checked = this.curSeg != this.props.DefaultSegment && this.curSeg.UserChanged;
                this.userChanged.Checked = this.props.UserChanged;
                this.poleDistanceBottom.Value = this.curSeg.Pole.PoleDistanceBottom;
                this.polePosWallRadio.Checked = this.curSeg.Pole.FixedAtWall;
                this.polePosTopRadio.Checked = !this.curSeg.Pole.FixedAtWall;
                this.poleUseBase.Checked = this.curSeg.Pole.WithBase;
                this.poleBaseSizeZ.Value = this.curSeg.Pole.BaseSize.z;
                this.poleBaseSizeY.Value = this.curSeg.Pole.BaseSize.y;
                this.poleBaseSizeX.Value = this.curSeg.Pole.BaseSize.x;
                // Only circular and rectangular pole bases have radio buttons. A polygon base
                // leaves both of them unchecked.
                this.poleBasicCircle.Checked = this.curSeg.Pole.BaseType == ProfileType.Circular;
                this.poleBasicRect.Checked = this.curSeg.Pole.BaseType == ProfileType.Rectangular;
                this.swapPoleBaseDir.Checked = this.curSeg.Pole.SwapBaseDir;
                this.fillingTypeTubeFill.Checked = this.curSeg.Filling.FillingType == FillingType.Tube;
                this.fillingTypeBarFill.Checked = this.curSeg.Filling.FillingType == FillingType.Bar;
                this.fillingTypeFrameFill.Checked = this.curSeg.Filling.FillingType == FillingType.FrameFill;
                this.fillingTypePanelFill.Checked = this.curSeg.Filling.FillingType == FillingType.Panel;
                // The fastener box is checked for any fastener layout other than None.
                this.solidFillingHasFastener.Checked = this.curSeg.Filling.SolidFilling.FastenerLayout != FastenerType.None;
                this.railingHeight.Value = this.props.Height;
                this.segmentLength.Value = this.props.SegmentLength;
                this.railingDistance.Value = this.props.Distance;
                this.distanceToLevel.Value = this.props.DistanceToLevel;
                this.useHandrail.Checked = this.props.WithHandrail;
                // PoleOptions is a flag set. Each checkbox shows whether its flag is present, and
                // the data direction below rebuilds the set from these same checkboxes.
                this.boundingPoles.Checked = this.props.PoleOptions.HasFlag(PoleSettings.Bounding);
                this.poleRightSide.Checked = this.props.PoleOptions.HasFlag(PoleSettings.Right);
                this.poleLeftSide.Checked = this.props.PoleOptions.HasFlag(PoleSettings.Left);
                this.solidFillingOffsetX.Value = (this.curSeg.Filling.SolidFilling.Offset.x);
                this.solidFillingOffsetY.Value = (this.curSeg.Filling.SolidFilling.Offset.y);
                this.solidFillingOffsetZ.Value = (this.curSeg.Filling.SolidFilling.Offset.z);
                this.frameSolidOffsetY.Value = (this.curSeg.Filling.SolidFilling.FrameOffset.y);
                this.frameSolidOffsetZ.Value = (this.curSeg.Filling.SolidFilling.FrameOffset.z);
                this.solidFillingSizeY.Value = (this.curSeg.Filling.SolidFilling.Size.y);
                // Width and height of the solid filling are derived, not stored. For example, a
                // filling 1.20 wide with offset x 0.05 shows 1.15, and a filling 0.90 high with
                // offset y 0.10 shows 0.80.
                this.solidFillingWidth.Value = (this.curSeg.Filling.Size.x - this.curSeg.Filling.SolidFilling.Offset.x);
                this.solidFillingHeight.Value = (this.curSeg.Filling.Size.z - this.curSeg.Filling.SolidFilling.Offset.y);
                this.solidFrameInside.Checked = this.curSeg.Filling.SolidFilling.FrameLayout == FrameType.Inside;
                this.solidFrameNone.Checked = this.curSeg.Filling.SolidFilling.FrameLayout == FrameType.NoFrame;
                this.solidFrameOutside.Checked = this.curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside;
                this.solidPanelRadio.Checked = this.curSeg.Filling.SolidFilling.FillingType == SolidFillingType.Panel;
                this.verticalBarDistance.Value = vProfile.AverageDistance;
                this.verticalBarOffsetZ.Value = vProfile.Offset.z;
                this.verticalBarWithOffsetTop.Checked = vProfile.WithOffsetTop;
                this.verticalBarWithFastener.Checked = vProfile.WithFastener;
                this.verticalBarOffsetX.Value = vProfile.Offset.x;
                this.verticalBarOffsetY.Value = vProfile.Offset.y;
                this.verticalBarDistance.Value = vProfile.Distance;
                this.verticalFrameInside.Checked = vProfile.FrameLayout == FrameType.Inside;
                this.verticalFrameNone.Checked = vProfile.FrameLayout == FrameType.NoFrame;
                this.verticalFrameOutside.Checked = vProfile.FrameLayout == FrameType.Outside;
                this.verticalBarWithOffsetX.Checked = vProfile.WithOffsetX;
                this.verticalBarWithOffsetY.Checked = vProfile.WithOffsetY;
                this.verticalBarAverage.Checked = vProfile.Average;
                // The count/distance mode is inferred from BarsCount: a positive count means count
                // mode, anything else means distance mode. formProfileSelector_ProfileUpdated
                // writes -1 for distance mode, which keeps the two in step.
                this.verticalBarUseCount.Checked = vProfile.BarsCount > 0;
                this.verticalBarUseDistance.Checked = !this.verticalBarUseCount.Checked;
                this.verticalBarFastenerHeight.Value = vProfile.FastenerHeight;
                this.horizontalBarWithFastener.Checked = hProfile.WithFastener;
                this.horizontalBarAverage.Checked = hProfile.Average;
                this.horizontalBarUseCount.Checked = !vProfile.Average;
                this.horizontalBarUseDistance.Checked = !this.horizontalBarUseCount.Checked;
                this.horizontalBarAverageDistance.Value = hProfile.AverageDistance;
                this.horizontalBarOffsetZ.Value = hProfile.Offset.z;
                this.horizontalBarOffsetY.Value = hProfile.Offset.y;
                this.horizontalBarOffsetX.Value = hProfile.Offset.x;
                this.horizontalBarFastenerHeight.Value = hProfile.FastenerHeight;
                // BarOverhang holds two values: index 0 is the start overhang and index 1 is the
                // end overhang.
                this.barOverhangEnd.Value = hProfile.BarOverhang[1];
                this.barOverhangStart.Value = hProfile.BarOverhang[0];
                this.horizontalFrameInside.Checked = hProfile.FrameLayout == FrameType.Inside;
                this.horizontalFrameNone.Checked = hProfile.FrameLayout == FrameType.NoFrame;
                this.horizontalFrameOutside.Checked = hProfile.FrameLayout == FrameType.Outside;
                this.horizontalBarWithOffsetX.Checked = hProfile.WithOffsetX;

                this.handrailOffsetZ.Value = curSeg.Handrail.OffsetZ;
                this.useConnector.Checked = curSeg.Handrail.WithConnector;
                this.noConnector.Checked = !curSeg.Handrail.WithConnector;
                useSegmentObject3D.Checked = props.UseSegmentObject3D;
                // With frame filling, the vertical bar offset and fastener controls are disabled
                // here. Of these, only verticalBarWithOffsetY and verticalBarWithOffsetTop keep
                // this value. The offsets X, Y and Z, WithOffsetX and WithFastener are assigned
                // again after the branch, and those later values decide.
                this.verticalBarWithOffsetY.Enabled = !(this.curSeg.Filling.FillingType == FillingType.FrameFill);
                this.verticalBarWithOffsetTop.Enabled = !(this.curSeg.Filling.FillingType == FillingType.FrameFill);
                this.verticalBarWithOffsetX.Enabled = !(this.curSeg.Filling.FillingType == FillingType.FrameFill);
                this.verticalBarOffsetZ.Enabled = !(this.curSeg.Filling.FillingType == FillingType.FrameFill);
                this.verticalBarOffsetX.Enabled = !(this.curSeg.Filling.FillingType == FillingType.FrameFill);
                this.verticalBarOffsetY.Enabled = !(this.curSeg.Filling.FillingType == FillingType.FrameFill);
                this.verticalBarWithFastener.Enabled = !(this.curSeg.Filling.FillingType == FillingType.FrameFill);
                dialogDataUpdated = UpdateDialogDataResult.PageUpdated;
            }
            else
            {
                // WithSegments
                this.props.WithSegments = withSegmentsRadio.Checked;

                props.WithHandrail = useHandrail.Checked;

                this.props.UserChanged = this.userChanged.Checked;

                this.props.UseSegmentObject3D = useSegmentObject3D.Checked;

                // Segment length
                props.SegmentLength = segmentLength.Value;

                // Distance
                props.Distance = railingDistance.Value;
                props.DistanceToLevel = distanceToLevel.Value;

                // Height
                props.Height = railingHeight.Value;
                // The filling height is the railing height less the handrail height when a
                // handrail is used. For example, a railing 1.00 high with a 0.06 handrail gets a
                // filling 0.94 high; without a handrail the filling takes the full 1.00.
                curSeg.Filling.Size.z = props.WithHandrail ? props.Height - curSeg.Handrail.Height : props.Height;
                // Only a non-default segment takes the "use current segment data" flag. The
                // default segment's UserChanged is left as it is.
                if (curSeg != this.props.DefaultSegment)
                    curSeg.UserChanged = this.useCurrentSegmentData.Checked;

                // The pole options start from Bounding or Normal, and Right and Left are then
                // added at most once each. The page-from-data direction reads them back with
                // HasFlag.
                this.props.PoleOptions = this.boundingPoles.Checked ? PoleSettings.Bounding : PoleSettings.Normal;
                if (this.poleRightSide.Checked)
                    this.props.PoleOptions += (int)PoleSettings.Right;
                if (this.poleLeftSide.Checked)
                    this.props.PoleOptions += (int)PoleSettings.Left;
                // Using only average segment length
                this.props.AverageSegmentLength = this.useAverageSegment.Checked;
                this.props.UseNextLargestSegSize = this.useNextLargestSegSize.Checked;

                // The segment width follows the segment length entered for the railing.
                this.curSeg.Width = this.props.SegmentLength;
                // adapt default parameters

                this.props.DefaultSegment.SegmentLine.Extend(0, curSeg.Width-this.props.DefaultSegment.SegmentLine.Length);
                // Type of panel
                if (this.fillingTypeTubeFill.Checked)
                {
                    this.curSeg.Filling.FillingType = FillingType.Tube;
                }
                else if (this.fillingTypeBarFill.Checked)
                {
                    this.curSeg.Filling.FillingType = FillingType.Bar;
                }
                else if (this.fillingTypeFrameFill.Checked)
                {
                    this.curSeg.Filling.FillingType = FillingType.FrameFill;
                }
                else
                {
                    this.curSeg.Filling.FillingType = FillingType.Panel;
                }

                // This uses the solid filling's frame layout as stored before this update, because
                // the new layout from the radios is assigned a few steps later. With the box
                // checked, Outside gives Standard; with it unchecked, Inside gives Standard; every
                // other combination gives None.
                this.curSeg.Filling.SolidFilling.FastenerLayout = this.solidFillingHasFastener.Checked
                    ? (this.curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside ? FastenerType.Standard : FastenerType.None)
                    : (this.curSeg.Filling.SolidFilling.FrameLayout == FrameType.Inside
                      ? FastenerType.Standard
                      : FastenerType.None);

                this.curSeg.Filling.SolidFilling.Offset.x = solidFillingOffsetX.Value;
                this.curSeg.Filling.SolidFilling.Offset.y = solidFillingOffsetY.Value;
                this.curSeg.Filling.SolidFilling.Offset.z = solidFillingOffsetZ.Value;
                this.curSeg.Filling.SolidFilling.FrameOffset.y = frameSolidOffsetY.Value;
                this.curSeg.Filling.SolidFilling.FrameOffset.z = frameSolidOffsetZ.Value;
                // Checks Inside first, then No frame; Outside is the fallback.
                this.curSeg.Filling.SolidFilling.FrameLayout = solidFrameInside.Checked
                    ? FrameType.Inside
                    : (solidFrameNone.Checked ? FrameType.NoFrame : FrameType.Outside);
                // The panel radio can only switch the solid filling to Panel. Otherwise the stored
                // type stays, and the radio is then set again from the resulting type.
                this.curSeg.Filling.SolidFilling.FillingType = this.solidPanelRadio.Checked ? SolidFillingType.Panel : this.curSeg.Filling.SolidFilling.FillingType;
                this.solidPanelRadio.Checked = this.curSeg.Filling.SolidFilling.FillingType == SolidFillingType.Panel;
                this.curSeg.Filling.SolidFilling.Size.y = this.solidFillingSizeY.Value;

                // Horizontal bar
                hProfile.WithFastener = this.horizontalBarWithFastener.Checked;
                // Horizontal frames check No frame first, then Inside, with Outside as the
                // fallback. The vertical frames below use a different order, with No frame as the
                // fallback.
                hProfile.FrameLayout = this.horizontalFrameNone.Checked
                    ? FrameType.NoFrame
                    : (this.horizontalFrameInside.Checked ? FrameType.Inside : FrameType.Outside);
                hProfile.Average = this.horizontalBarAverage.Checked;
                hProfile.WithOffsetX = this.horizontalBarWithOffsetX.Checked;
                hProfile.Offset.x = this.horizontalBarOffsetX.Value;
                hProfile.Offset.y = this.horizontalBarOffsetY.Value;
                hProfile.Offset.z = this.horizontalBarOffsetZ.Value;
                hProfile.Distance = this.horizontalBarDistance.Value;

                hProfile.FastenerHeight = this.horizontalBarFastenerHeight.Value;
                hProfile.BarOverhang[1] = this.barOverhangEnd.Value;
                hProfile.BarOverhang[0] = this.barOverhangStart.Value;

                // Vertical bar
                vProfile.WithFastener = this.verticalBarWithFastener.Checked;
                vProfile.FrameLayout = this.verticalFrameInside.Checked
                    ? FrameType.Inside
                    : (this.verticalFrameOutside.Checked ? FrameType.Outside : FrameType.NoFrame);
                vProfile.Average = this.verticalBarAverage.Checked;
                vProfile.WithOffsetX = this.verticalBarWithOffsetX.Checked;
                vProfile.WithOffsetY = this.verticalBarWithOffsetY.Checked;
                vProfile.Offset.x = this.verticalBarOffsetX.Value;
                vProfile.Offset.y = this.verticalBarOffsetY.Value;
                vProfile.Offset.z = this.verticalBarOffsetZ.Value;
                vProfile.WithOffsetTop = this.verticalBarWithOffsetTop.Checked;
                vProfile.Distance = this.verticalBarDistance.Value;
                vProfile.FastenerHeight = this.verticalBarFastenerHeight.Value;
                // Handrail fields are written only when a handrail is used. Otherwise the handrail
                // offset and connector keep their stored values.
                if (props.WithHandrail)
                {
                    // The handrail height is captured before the offset changes, so any change in
                    // height can be passed on to the pole and filling below.
                    double before = this.curSeg.Handrail.Height;
                    this.curSeg.Handrail.OffsetZ = this.handrailOffsetZ.Value;
                    this.curSeg.Handrail.WithConnector = useConnector.Checked;
                    // The handrail offset is kept just below the segment height. For example, a
                    // segment 1.00 high with an entered offset of 1.20 is stored as 0.99999, and
                    // the editor is updated to show the clamped value.
                    if (this.curSeg.Handrail.OffsetZ > this.curSeg.Height - 0.00001)
                    {
                        this.curSeg.Handrail.OffsetZ = this.curSeg.Height - 0.00001;
                        this.handrailOffsetZ.Value = this.curSeg.Handrail.OffsetZ;
                    }
                    // If the handrail height changed by more than the tolerance, the pole and
                    // filling absorb the difference. For example, going from 0.08 to 0.05 makes
                    // both 0.03 taller, and the handrail then sits on the new pole top.
                    if (Math.Abs(before - this.curSeg.Handrail.Height) > 0.00001)
                    {
                        this.curSeg.Pole.Size.z += before - this.curSeg.Handrail.Height;
                        this.curSeg.Filling.Size.z += before - this.curSeg.Handrail.Height;
                        this.curSeg.Handrail.Position.z = this.curSeg.Pole.Size.z;
                    }
                }
                this.curSeg.Pole.PoleDistanceBottom = this.poleDistanceBottom.Value;
                this.curSeg.Pole.FixedAtWall = this.polePosWallRadio.Checked;
                this.curSeg.Pole.WithBase = this.poleUseBase.Checked;
                this.curSeg.Pole.BaseSize.z = this.poleBaseSizeZ.Value;
                this.curSeg.Pole.BaseSize.y = this.poleBaseSizeY.Value;
                this.curSeg.Pole.BaseSize.x = this.poleBaseSizeX.Value;
                // Circular and rectangular come from the radios; when neither is checked, the base
                // is a polygon.
                this.curSeg.Pole.BaseType = this.poleBasicCircle.Checked
                    ? ProfileType.Circular
                    : (this.poleBasicRect.Checked ? ProfileType.Rectangular : ProfileType.Polygon);
                this.curSeg.Pole.SwapBaseDir = this.swapPoleBaseDir.Checked;
                dialogDataUpdated = UpdateDialogDataResult.DialogDataUpdated;
            }
            // From here on both directions run the same code: enabled states follow the current
            // control states and data, then the preview is rebuilt.
            this.poleRightSide.Enabled = this.boundingPoles.Checked;
            this.poleLeftSide.Enabled = this.boundingPoles.Checked;
            this.segmentSizePanel.Enabled = this.withSegmentsRadio.Enabled;
            // useAverageSegment.Enabled is assigned again further down from the user-changed box,
            // and that later value is the one that stands.
            this.useAverageSegment.Enabled = this.withSegmentsRadio.Checked;
            // The object file buttons work only while the 3D segment object option is both checked
            // and enabled.
            this.segmentObjectButton.Enabled = this.useSegmentObject3D.Checked && this.useSegmentObject3D.Enabled;
            this.finalObjectButton.Enabled = this.useSegmentObject3D.Checked && this.useSegmentObject3D.Enabled;
            if (this.props.WithHandrail)
            {
                this.handrailOffsetZ.Enabled = this.curSeg.Handrail.WithConnector;
            }
            // When a 3D segment object is used, the filling and segments tabs are disabled, since
            // those settings are then not edited here.
            this.m_FillingTab.Enabled = !this.useSegmentObject3D.Checked;
            this.m_SegmentsTab.Enabled = !this.useSegmentObject3D.Checked;
            // The vertical X offset can be edited only with an outside vertical frame, and its
            // value only while the X offset box is also checked.
            this.verticalBarOffsetX.Enabled = this.verticalBarWithOffsetX.Checked && vProfile.FrameLayout == FrameType.Outside;
            this.verticalBarWithOffsetX.Enabled = vProfile.FrameLayout == FrameType.Outside;
            this.verticalBarOffsetY.Enabled = this.verticalBarWithOffsetY.Checked;
            this.useAverageSegment.Enabled = !this.userChanged.Checked;
            this.useNextLargestSegSize.Enabled = this.useAverageSegment.Checked && this.useAverageSegment.Enabled;
            this.useSegmentLengthRadio.Enabled = this.useAverageSegment.Checked && this.useAverageSegment.Enabled;
            // The segment length is editable only when segments are used and the railing is not
            // flagged as user-changed.
            this.segmentLength.Enabled = this.withSegmentsRadio.Checked && !this.userChanged.Checked;
            this.segmentLengthLabel.Enabled = !this.userChanged.Checked;

            // The count shown is the grid's stored BarsCount. Its enabled state is set twice; the
            // later assignment from the count radio decides.
            this.horizontalBarCount.Value = hProfile.BarsCount;
            this.horizontalBarCount.Enabled = hProfile.BarPositions.Count > 0;
            this.horizontalBarOffsetZ.Enabled = hProfile.FrameLayout != FrameType.NoFrame;
            this.horizontalBarAverageDistance.Value = hProfile.AverageDistance;
            this.horizontalBarDistance.Value = hProfile.Distance;
            this.horizontalBarFastenerHeight.Enabled = this.horizontalBarWithFastener.Checked;
            this.poleRightSide.Enabled = !this.useSegmentObject3D.Checked;
            this.poleLeftSide.Enabled = !this.useSegmentObject3D.Checked;
            this.barOverhangEnd.Enabled = hProfile.FrameLayout != FrameType.NoFrame;
            this.horizontalBarCount.Enabled = this.horizontalBarUseCount.Checked;
            this.horizontalBarDistance.Enabled = this.horizontalBarUseDistance.Checked;
            this.verticalBarOffsetZ.Enabled = this.verticalBarWithOffsetTop.Checked;
            // The vertical count shows how many bar positions the grid currently has, not its
            // stored BarsCount, so in distance mode it shows the resulting number of bars.
            this.verticalBarCount.Value = vProfile.BarPositions.Count;
            this.verticalBarDistance.Value = vProfile.Distance;
            this.verticalBarAverageDistance.Value = vProfile.AverageDistance;
            // The count/distance radios are set again from BarsCount so they reflect the data even
            // after a data-direction update. The count and distance editors follow these radios.
            this.verticalBarUseCount.Checked = vProfile.BarsCount > 0;
            this.verticalBarUseDistance.Checked = !this.verticalBarUseCount.Checked;
            this.verticalBarDistance.Enabled = !this.verticalBarUseCount.Checked;
            this.verticalBarCount.Enabled = !this.verticalBarUseDistance.Checked;
            this.verticalBarFastenerHeight.Enabled = this.verticalBarWithFastener.Checked;

            // A solid filling fastener can be chosen only with an outside frame.
            this.solidFillingHasFastener.Enabled = curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside;

            this.solidFillingOffsetX.Enabled = (this.curSeg.Filling.SolidFilling.FrameLayout != FrameType.NoFrame);
            this.solidFillingOffsetZ.Enabled = !(curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside);
            this.solidFillingOffsetY.Enabled = !(curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside);

            // This enabled state is overwritten in the filling type switch below: the panel frame
            // group ends up enabled only for Panel and disabled for FrameFill, Bar and Tube.
            this.m_PanelFrameGroup.Enabled = curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside;

            this.verticalBarWithFastener.Enabled = vProfile.FrameLayout == FrameType.Outside;
            this.horizontalBarWithFastener.Enabled = hProfile.FrameLayout == FrameType.Outside;

            // Base settings do not apply to a custom pole profile.
            this.m_PoleBaseGroup.Enabled = !(this.curSeg.Pole.ProfileType == ProfileType.CustomProfile);
            this.poleBaseParam.Enabled = this.poleUseBase.Checked;

            // The base size labels change meaning with the mounting. On a wall-mounted pole, Z is
            // the length, Y the height and X the width; on a pole set on top, Z is the height, Y
            // the width and X the length.
            this.poleBaseSizeZLabel.Text = this.curSeg.Pole.FixedAtWall ? Resources.Strings.strLength : Resources.Strings.strHeight;
            this.poleBaseSizeYLabel.Text = this.curSeg.Pole.FixedAtWall ? Resources.Strings.strHeight : Resources.Strings.strWidth;
            this.poleBaseSizeXLabel.Text = this.curSeg.Pole.FixedAtWall ? Resources.Strings.strWidth : Resources.Strings.strLength;
            // Swapping the base direction and the bottom distance apply only to wall-mounted
            // poles.
            this.swapPoleBaseDir.Enabled = this.curSeg.Pole.FixedAtWall;
            this.poleDistanceBottom.Enabled = this.polePosWallRadio.Checked;

            // With an outside frame, the solid filling distances are measured to the frame, so the
            // labels name the frame instead of the bottom and the handrail.
            solidFillingBottomLabel.Text = curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside ? Resources.Strings.strDistanceFrameBottom : Resources.Strings.strDistanceBottom;
            this.solidFillingHandrailLabel.Text = curSeg.Filling.SolidFilling.FrameLayout == FrameType.Outside ? Resources.Strings.strDistanceFrameHandrail : Resources.Strings.strDistanceHandrail;
            m_HandrailGroup.Enabled = props.WithHandrail;
            handrailProfileSelector.Enabled = props.WithHandrail;
            connectorProfileSelector.Enabled = props.WithHandrail;

            // Each filling type enables the groups it uses and disables the others. For bar-based
            // types, the horizontal No frame and Outside options are available only when the
            // railing path is 3D; Inside is always available.
            switch (this.curSeg.Filling.FillingType)
            {
                case FillingType.FrameFill:
                    {
                        this.m_BarTab.Enabled = true;
                        this.m_TubeTab.Enabled = true;
                        this.m_PanelTab.Enabled = false;
                        this.verticalFrameNone.Enabled = true;
                        this.verticalFrameInside.Enabled = true;
                        this.verticalFrameOutside.Enabled = true;
                        this.verticalFrameNone.Enabled = true;
                        this.frameVProfile.Enabled = true;
                        this.barVProfile.Enabled = true;
                        this.m_VerticalBarGroup.Enabled = true;
                        this.m_HorizontalBarGroup.Enabled = true;
                        this.barHProfile.Enabled = true;
                        this.frameHProfile.Enabled = true;
                        this.horizontalFrameNone.Enabled = this.props.PlaneType == PathPlaneType.PathPlaneType3D;
                        this.horizontalFrameInside.Enabled = true;
                        this.horizontalFrameOutside.Enabled = this.props.PlaneType == PathPlaneType.PathPlaneType3D;
                        this.m_HorizontalBarGroup.Enabled = true;
                        this.m_PanelFrameGroup.Enabled = false;
                        break;
                    }
                case FillingType.Bar:
                    {
                        this.frameVProfile.Enabled = false;
                        this.barVProfile.Enabled = false;
                        this.m_VerticalBarGroup.Enabled = false;
                        this.verticalFrameInside.Enabled = false;
                        this.verticalFrameOutside.Enabled = false;
                        this.verticalFrameNone.Enabled = true;
                        this.m_PanelGroup.Enabled = false;
                        this.panelFrameProfile.Enabled = false;
                        this.m_PanelFrameGroup.Enabled = false;
                        this.solidFrameNone.Enabled = false;
                        this.solidFrameInside.Enabled = false;
                        this.solidFrameOutside.Enabled = false;
                        this.m_HorizontalBarGroup.Enabled = true;
                        this.barHProfile.Enabled = true;
                        this.frameHProfile.Enabled = true;
                        this.horizontalFrameNone.Enabled = this.props.PlaneType == PathPlaneType.PathPlaneType3D;
                        this.horizontalFrameInside.Enabled = true;
                        this.horizontalFrameOutside.Enabled = this.props.PlaneType == PathPlaneType.PathPlaneType3D;
                        break;
                    }
                case FillingType.Tube:
                    {
                        this.m_HorizontalBarGroup.Enabled = false;
                        this.barHProfile.Enabled = false;
                        this.frameHProfile.Enabled = false;
                        this.horizontalFrameNone.Enabled = false;
                        this.horizontalFrameInside.Enabled = false;
                        this.horizontalFrameOutside.Enabled = false;
                        this.m_PanelGroup.Enabled = false;
                        this.panelFrameProfile.Enabled = false;
                        this.m_PanelFrameGroup.Enabled = false;
                        this.solidFrameNone.Enabled = false;
                        this.solidFrameInside.Enabled = false;
                        this.solidFrameOutside.Enabled = false;
                        this.verticalFrameInside.Enabled = true;
                        this.verticalFrameOutside.Enabled = true;
                        this.verticalFrameNone.Enabled = true;
                        this.frameVProfile.Enabled = true;
                        this.barVProfile.Enabled = true;
                        this.m_VerticalBarGroup.Enabled = true;
                        break;
                    }
                case FillingType.Panel:
                    {
                        this.m_PanelGroup.Enabled = true;
                        this.panelFrameProfile.Enabled = true;
                        this.m_PanelFrameGroup.Enabled = true;
                        this.solidFrameNone.Enabled = true;
                        this.solidFrameInside.Enabled = true;
                        this.solidFrameOutside.Enabled = true;
                        this.m_HorizontalBarGroup.Enabled = false;
                        this.barHProfile.Enabled = false;
                        this.frameHProfile.Enabled = false;
                        this.horizontalFrameNone.Enabled = false;
                        this.horizontalFrameInside.Enabled = false;
                        this.horizontalFrameOutside.Enabled = false;
                        this.verticalFrameInside.Enabled = false;
                        this.verticalFrameOutside.Enabled = false;
                        this.verticalFrameNone.Enabled = false;
                        this.frameVProfile.Enabled = false;
                        this.barVProfile.Enabled = false;
                        this.m_VerticalBarGroup.Enabled = false;
                        break;
                    }
            }
            // The three fill checkboxes mirror the filling type. The checked one is disabled so it
            // cannot be unchecked, and checking another one switches the type in
            // OnDialogPageChanged.
            this.barFillCheck.Checked = this.curSeg.Filling.FillingType == FillingType.Bar;
            this.tubeFillCheck.Checked = this.curSeg.Filling.FillingType == FillingType.Tube;
            this.panelFillCheck.Checked = this.curSeg.Filling.FillingType == FillingType.Panel;
            this.barFillCheck.Enabled = !this.barFillCheck.Checked;
            this.tubeFillCheck.Enabled = !this.tubeFillCheck.Checked;
            this.panelFillCheck.Enabled = !this.panelFillCheck.Checked;

            // get current camera settings in case we don't update the camera position - this is the default case
            double oldAzimuth = this.m_preview.Camera.Phi;
            double oldElevation = this.m_preview.Camera.Psi;
            Vector3 oldPosition = new Vector3(this.m_preview.Camera.Position);
            Vector3 oldTarget = new Vector3(this.m_preview.Camera.Target);
            Vector3 oldDirection = new Vector3(this.m_preview.Camera.Direction);
            double oldFoV = this.m_preview.Camera.FieldOfView;

            // The old preview content is removed before the new segment is added, so the scene
            // holds a single railing object.
            this.m_preview.ClearScene();

            // Ensure correct framestyle building
            this.curSeg.Filling.CreateOrUpdateGrid();

            this.props.Materials.UpdateVisuMaterials(this.visualizationMaterials);

            // The preview is built from all the properties with the visualization materials.
            // newSegment is passed once and then reset, so only the first rebuild after a file
            // load sees it.
            ISceneNode railing = BaseRailing.ConstructPreviewSegment(this.props, this.visualizationMaterials,
                                                                     this.props.TextureTransformList,
                                                                     this.newSegment);
            this.newSegment = false;
            this.m_preview.Scene.AddObject(railing);
            this.m_preview.CurrentObject = railing;
            this.m_preview.ShowAll();

            // The first build zooms out by half and sets the azimuth and elevation to zero. Every
            // later build restores the saved camera, so edits do not reset the view.
            if (this.c_bCameraSet)
            {
                this.m_preview.Camera.Phi = oldAzimuth;
                this.m_preview.Camera.Psi = oldElevation;
                this.m_preview.Camera.Position.CopyValuesFrom(oldPosition);
                this.m_preview.Camera.Target.CopyValuesFrom(oldTarget);
                this.m_preview.Camera.Direction.CopyValuesFrom(oldDirection);
                this.m_preview.Camera.FieldOfView = oldFoV;
            }
            else
            {
                this.m_preview.Zoom /= 2;
                this.m_preview.Camera.Phi = 0;
                this.m_preview.Camera.Psi = 0;
            }
            this.m_preview.Redraw();
            this.c_bCameraSet = true;

            // The flag is cleared only at the very end, so events raised anywhere above, including
            // those from the preview, are ignored by the guarded handlers.
            this.updatingDialogData = false;
            return dialogDataUpdated;
        }

        #endregion

        protected override void OnDialogPageChanged(object sender, EventArgs e)
        {
            // Changes caused by the code itself while an update runs are not treated as user
            // edits.
            if (this.updatingDialogData)
            {
                return;
            }
            // Switching radio buttons raises CheckedChanged for both the button that was cleared
            // and the one that was checked. The cleared filling type radios and a cleared
            // useConnector are ignored here, so each switch is processed once, through the newly
            // checked button.
            if (this.fillingTypeBarFill == sender && !this.fillingTypeBarFill.Checked ||
                (this.fillingTypePanelFill == sender && !this.fillingTypePanelFill.Checked ||
                 this.fillingTypeTubeFill == sender && !this.fillingTypeTubeFill.Checked ||
                 this.fillingTypeFrameFill == sender && !this.fillingTypeFrameFill.Checked ||
                 this.useConnector == sender && !this.useConnector.Checked))
            {

                return;
            }
            // oldState is always false at this point because of the guard above. The flag is
            // raised so that setting the filling radios below does not call back into this method.
            bool oldState = this.updatingDialogData;
            this.updatingDialogData = true;

            // After a new handrail profile is chosen, the handrail takes its size from the
            // profile's bounding box, and the pole fills the rest of the railing height. For
            // example, a height of 1.00 with a 0.05 handrail gives a 0.95 pole and, with an offset
            // of 0.02, a handrail at 0.97.
            if (sender == this.handrailProfileSelector)
            {
                this.curSeg.Handrail.Size.z = this.curSeg.Handrail.Profile.GetBBox().Height;
                this.curSeg.Handrail.Size.y = this.curSeg.Handrail.Profile.GetBBox().Width;
                this.curSeg.Pole.Size.z = this.props.Height - this.curSeg.Handrail.Height;
                this.curSeg.Handrail.Position.z = this.curSeg.Pole.Size.z + this.curSeg.Handrail.OffsetZ;
            }

            // Turning the handrail on or off resizes the pole and filling to the segment height,
            // less the handrail height when the handrail is on. The handrail position moves to the
            // new pole top.
            if (sender == this.useHandrail)
            {
                this.curSeg.Pole.Size.z = this.useHandrail.Checked ? this.curSeg.Height - this.curSeg.Handrail.Height : this.curSeg.Height;
                this.curSeg.Filling.Size.z = this.curSeg.Pole.Size.z;
                this.curSeg.Handrail.Position.z = this.curSeg.Pole.Size.z;
            }

            // The filling type is taken from whichever checkbox or radio raised the event, and
            // only if that control is now checked. Any other sender leaves the type unchanged.
            if (sender == this.barFillCheck && this.barFillCheck.Checked)
            {
                this.curSeg.Filling.FillingType = FillingType.Bar;
            }
            else if (sender == this.tubeFillCheck && this.tubeFillCheck.Checked)
            {
                this.curSeg.Filling.FillingType = FillingType.Tube;
            }
            else if (sender == this.panelFillCheck && this.panelFillCheck.Checked)
            {
                this.curSeg.Filling.FillingType = FillingType.Panel;
            }
            else if (sender == this.fillingTypeBarFill && this.fillingTypeBarFill.Checked)
            {
                this.curSeg.Filling.FillingType = FillingType.Bar;
            }
            else if (sender == this.fillingTypeTubeFill && this.fillingTypeTubeFill.Checked)
            {
                this.curSeg.Filling.FillingType = FillingType.Tube;
            }
            else if (sender == this.fillingTypePanelFill && this.fillingTypePanelFill.Checked)
            {
                this.curSeg.Filling.FillingType = FillingType.Panel;
            }
            else if (sender == this.fillingTypeFrameFill && this.fillingTypeFrameFill.Checked)
            {
                this.curSeg.Filling.FillingType = FillingType.FrameFill;
            }
            // All four radios are set from the resulting type, so checkbox and radio selections
            // stay in agreement.
            this.fillingTypeBarFill.Checked = this.curSeg.Filling.FillingType == FillingType.Bar;
            this.fillingTypePanelFill.Checked = this.curSeg.Filling.FillingType == FillingType.Panel;
            this.fillingTypeTubeFill.Checked = this.curSeg.Filling.FillingType == FillingType.Tube;
            this.fillingTypeFrameFill.Checked = this.curSeg.Filling.FillingType == FillingType.FrameFill;
            this.updatingDialogData = oldState;

            // The base class receives every change that got past the two early returns.
            base.OnDialogPageChanged(sender, e);
        }

        private void panelProfileSelector_ProfileUpdated(object sender, EventArgs e)
        {
            if (this.updatingDialogData)
            {
                return;
            }
            // The frame size is taken from the filling profile's bounding box. Only frameHProfile
            // updates the horizontal grid; every other sender updates the vertical grid.
            BBox2 box = this.curSeg.Filling.Profile.GetBBox();
            if (sender == this.frameHProfile)
            {
                this.curSeg.Filling.HorizontalGrid.FrameSize.x = box.Width;
                this.curSeg.Filling.HorizontalGrid.FrameSize.y = box.Height;
            }
            else
            {
                this.curSeg.Filling.VerticalGrid.FrameSize.x = box.Width;
                this.curSeg.Filling.VerticalGrid.FrameSize.y = box.Height;
            }
            if (sender == this.connectorProfileSelector)
            {
                this.curSeg.Handrail.ConnectorProfileType = this.connectorProfileSelector.ProfileType;
            }
            // After a pole profile change, the filling fits between two poles. For example, a
            // width of 1.50 with 0.04 poles gives 1.50 − 2 × 0.04 = 1.42 for both the filling and
            // the solid filling.
            if (sender == this.poleProfileSelector)
            {
                Vector3 size = new Vector3(this.curSeg.Width, this.curSeg.Depth, this.curSeg.Height);
                size.x -= this.curSeg.Pole.Size.x * 2;
                this.curSeg.Filling.Size.x = size.x;
                this.curSeg.Filling.SolidFilling.Size.x = size.x;
            }
            // The sender is passed on, so OnDialogPageChanged can tell which profile changed.
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Wired to both the X and the Y offset editors. Offset x is half the X value: for example,
        /// X 0.10 on a filling 1.20 wide stores 0.05 and shows a width of 1.20 − 2 × 0.05 = 1.10.
        /// </summary>
        void solidFillingOffsetX_ValueChanged(object sender, EventArgs e)
        {
            this.curSeg.Filling.SolidFilling.Offset.x = solidFillingOffsetX.Value / 2;
            this.curSeg.Filling.SolidFilling.Offset.z = solidFillingOffsetY.Value;
            this.solidFillingWidth.Value = this.curSeg.Filling.Size.x - this.curSeg.Filling.SolidFilling.Offset.x * 2;
            this.solidFillingHeight.Value = this.curSeg.Filling.Size.z - this.curSeg.Filling.SolidFilling.Offset.z;
            this.OnDialogPageChanged(sender, e);
        }

        private void panelOffsetModified_Changed(object sender, EventArgs e)
        {
            if (sender == barHProfile)
            {
                // A top offset is passed only when the horizontal grid has no frame and a handrail
                // with a connector is used. In that case it is the handrail offset; otherwise it
                // is zero.
                double topOffz = this.curSeg.Filling.HorizontalGrid.FrameLayout == FrameType.NoFrame && this.props.WithHandrail && this.curSeg.Handrail.WithConnector ? this.curSeg.Handrail.OffsetZ : 0;
                this.curSeg.Filling.HorizontalGrid.LoadAndScaleObject3D(barHProfile.ChangeFile, new Line3(Vector3.zeroVector, new Vector3(this.curSeg.Filling.HorizontalGrid.Size.x, 0, 0)), topOffz, this.curSeg.Filling.HorizontalGrid.ObjectNode);
            }
            else
            {
                // The vertical grid's object spans the grid width, plus one pole width when the
                // pole options equal Bounding exactly. Bounding combined with Right or Left
                // therefore adds nothing.
                this.curSeg.Filling.VerticalGrid.LoadAndScaleObject3D(barVProfile.ChangeFile, 
                    new Line3(Vector3.zeroVector, new Vector3(this.curSeg.Filling.VerticalGrid.Size.x +(this.props.PoleOptions==PoleSettings.Bounding ?this.curSeg.Pole.Width : 0), 0,0)), 0.0,
                    this.curSeg.Filling.VerticalGrid.ObjectNode);
            }
            this.OnDialogPageChanged(sender, e);
        }

        private void poleModified_Changed(object sender, EventArgs e)
        {
            // Only a custom pole profile has a pole node that needs reloading along the segment
            // line; the other profile types skip this step.
            if (this.curSeg.Pole.ProfileType == ProfileType.CustomProfile)
            {
                this.curSeg.Pole.LoadPoleNode(this.curSeg.SegmentLine, false);
            }
            this.OnDialogPageChanged(sender, e);
        }

        private void formProfileSelector_ProfileUpdated(object sender, EventArgs e)
        {
            if (this.updatingDialogData)
            {
                return;
            }

            // The flag is raised while the grid fields are written and cleared before
            // OnDialogPageChanged, which would otherwise return without doing anything.
            this.updatingDialogData = true;
            // Count mode stores the entered count; distance mode stores -1, which UpdateDialogData
            // reads as distance mode. The distance is written only in distance mode.
            this.curSeg.Filling.HorizontalGrid.BarsCount = (int)(this.horizontalBarUseCount.Checked ? this.horizontalBarCount.Value : -1);
            this.curSeg.Filling.HorizontalGrid.Average = this.horizontalBarAverage.Checked;
            if (this.horizontalBarUseDistance.Checked)
                this.curSeg.Filling.HorizontalGrid.Distance = this.horizontalBarDistance.Value;
            // Horizontal bars are rebuilt only for FrameFill and Bar fillings, and vertical bars
            // below only for FrameFill and Tube. Other filling types do not use that grid.
            if (this.curSeg.Filling.FillingType == FillingType.FrameFill ||
                this.curSeg.Filling.FillingType == FillingType.Bar)
                this.curSeg.Filling.HorizontalGrid.RebuildBars();
            this.curSeg.Filling.VerticalGrid.Average = this.verticalBarAverage.Checked;
            this.curSeg.Filling.VerticalGrid.BarsCount = (int)(this.verticalBarUseCount.Checked ? this.verticalBarCount.Value : -1);
            if (this.verticalBarUseDistance.Checked)
                this.curSeg.Filling.VerticalGrid.Distance = this.verticalBarDistance.Value;
            if (this.curSeg.Filling.FillingType == FillingType.FrameFill ||
                this.curSeg.Filling.FillingType == FillingType.Tube)
                this.curSeg.Filling.VerticalGrid.RebuildBars();

            this.updatingDialogData = false;
            this.OnDialogPageChanged(sender, e);
        }

        void panelFilling_FilesChanged(object sender, FileChangedEventArgs e)
        {
            // The loader is looked up by file extension in the custom railing register. A missing
            // register or a loader that is not a RailingLoader leaves everything unchanged.
            RailingLoader rl = IOManager.IORegistry[AECManager.CustomRailingFileTypeID]
                                                               ?.FindLoaderByExtension(e.FileName)
                                           as RailingLoader;

            if (rl == null) return;

            AECMaterialList mats;
            Transform3DList ttm;
            RailingSegment seg = rl.Load(e.FileName, out mats, out ttm);

            if (seg != null)
            {
                // The loaded segment's values are copied into the working segment, which stays the
                // same object the controls are bound to. The height is then reset to the railing
                // height.
                this.curSeg.CopyValuesFrom(seg);
                this.curSeg.Height = props.Height;
                this.curSeg.Filling.CreateOrUpdateGrid();

                // Loaded materials replace the existing slots one by one as clones, and any extra
                // ones are appended. For example, four loaded materials over a list of six replace
                // slots 0 to 3 and keep slots 4 and 5. Texture transforms are handled the same
                // way, but copied into the existing objects, and only when materials were loaded.
                if (mats != null)
                {
                    for (int i = 0; i < mats.Count; i++)
                    {
                        if (this.props.Materials.Count > i)
                        {
                            this.props.Materials[i] = (IAECMaterial)mats[i].Clone();
                        }
                        else
                        {
                            this.props.Materials.Add((IAECMaterial)mats[i].Clone());
                        }
                    }

                    for (int i = 0; i < ttm.Count; i++)
                    {
                        if (this.props.TextureTransformList.Count > i)
                        {
                            this.props.TextureTransformList[i].CopyValuesFrom(ttm[i]);
                        }
                        else
                        {
                            this.props.TextureTransformList.Add(new Transform3D(ttm[i]));
                        }
                    }
                    // The visualization list is rebuilt from scratch so it matches the new
                    // materials.
                    this.visualizationMaterials.Clear();
                    this.props.Materials.UpdateVisuMaterials(
                        this.visualizationMaterials);
                }
                // Unlike loadRailingFile, this path does not set newSegment and does not keep room
                // for the old handrail height before refreshing the page.
                this.UpdateDialogData(false);
            }
        }

        private void saveRailing_FilesChanged(object sender, EventArgs e)
        {
            // A 64 × 64 bitmap of the current preview object is saved with the railing, whose
            // materials come from the visualization list.
            Bitmap pic = SceneManager.CreatePreviewForObject(this.m_preview.CurrentObject, 64, 64);
            BaseRailing.SaveRailing("", this.curSeg, pic, true, this.saveFile3D.Checked,
                this.props, visualizationMaterials);

            // The catalog list is refreshed so the saved railing appears in it.
            this.railingCatalogSelector.InitiateListViewUpdate();
        }

        private void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            // The base handler runs first, so its decision on e.Cancel is already known.
            base.OnFinishingDialogPage(sender, e);
            // A single-segment edit that was not cancelled marks the railing and the segment as
            // user-changed and clears the single-segment request in the properties.
            if (this.originalOnlyCurrentSegment && !e.Cancel)
            {
                this.props.UserChanged = true;
                this.curSeg.UserChanged = true;
                this.props.OnlyCurrentSegment = false;
            }

        }

        void pictureBox5_FilesChanged(object sender, FileChangedEventArgs e)
        {
            // The chosen object file is stored relative to the triangular-grid default paths, the
            // same base OnInitDialogPage uses to resolve it.
            this.props.ObjFile = IOManager.IORegistry[CyFileType.TriangularGrid].DefaultPaths.GetRelativePath(objectFileSelector.File);
            OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Left empty, so nothing runs after the page has finished and the base implementation is
        /// not called.
        /// </summary>
        protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
        {
        }

        /// <summary>
        /// The shared handler for most control events; it passes user changes on to
        /// OnDialogPageChanged and ignores changes made during an update.
        /// </summary>
        private void controlChanged(object sender, EventArgs e)
        {
            if (this.updatingDialogData)
            {
                return;
            }
            this.OnDialogPageChanged(sender, e);
        }

        void finalFileSelector_FilesChanged(object sender, FileChangedEventArgs e)
        {
            // Stored relative to the triangular-grid default paths, while OnInitDialogPage
            // resolves FinalFile against the catalog path.
            this.props.FinalFile = IOManager.IORegistry[CyFileType.TriangularGrid].DefaultPaths.GetRelativePath(finalFileSelector.File);
            OnDialogPageChanged(sender, e);
        }

        #region Dialog Initializing

        ///<summary>
        /// The method <c>PostInitialize</c> is called after the dialog page was initialized. At the time this
        /// method is called, the dialog pages are instantiated and initialized. In addition the dialog data is
        /// ready, this is that dialog data is correct since any modification of the dialog data are considered.
        /// <para>
        /// You can overwrite this method to perform additional tasks after the dialog pages are initialized.
        /// </para>
        ///</summary>
        ///<remarks>
        /// The default implementation is empty.
        ///</remarks>
        public override void PostInitialize()
        {
            // Base post-initialization runs before the controls are created here.
            base.PostInitialize();
            InitializeComponent();
        }

        #endregion
        #region User defined methods

        /// <summary>
        /// Lets the user choose a railing file and loads it into the current segment.
        /// </summary>
        /// <param name="sender">Specifies the sender of the call.</param>
        /// <param name="e">Event arguments.</param>
        private void loadRailing_Click(object sender, EventArgs e)
        {
            IORegister railingIO = IOManager.IORegistry[AECManager.CustomRailingFileTypeID];
            // Loading is offered only when the custom railing register exists and has at least one
            // writer.
            if (railingIO == null || railingIO.Writers == null || railingIO.Writers.Count == 0)
            {
                return;
            }
            // The file dialog lists that register's loaders and opens in its first default path,
            // or in its default path when the list is empty.
            CyOpenFileDialog openFile = new CyOpenFileDialog(AECManager.CustomRailingFileTypeID, railingIO.Loaders);
            if (railingIO.DefaultPaths.Count > 0)
            {
                openFile.InitialFolder = new FileSystemFolder(railingIO.DefaultPaths[0].Path);
            }
            else
            {
                openFile.InitialFolder = new FileSystemFolder(railingIO.DefaultPaths.GetDefaultPath());
            }
            if (DialogResult.OK == openFile.ShowDialog(CyCore.Application.MDIWindow))
            {
                // Only a confirmed choice is loaded; cancelling leaves the data untouched.
                loadRailingFile(openFile.ChosenFile);
            }
        }

        /// <summary>
        /// A method to refresh the dialog when new catalog settings where loaded.
        /// </summary>
        /// <param name="fileName">The railing file to load.</param>
        void loadRailingFile(string fileName)
        {
            // A missing register or loader gives null through the null-conditional calls, so
            // loadedSegment is null and nothing changes.
            RailingLoader rl = IOManager.IORegistry[AECManager.CustomRailingFileTypeID]
                                                               ?.FindLoaderByExtension(fileName)
                                           as RailingLoader;

            AECMaterialList mats = null;
            Transform3DList ttm = null;
            RailingSegment loadedSegment = rl?.Load(fileName, out mats, out ttm);

            if (loadedSegment != null)
            {
                // The old handrail height is read before the copy, so the filling keeps room for
                // the handrail that was in use. For example, a height of 1.00 with an old 0.05
                // handrail gives a 0.95 filling; the handrail position and pole height follow that
                // value.
                double oldHandrailHeight = curSeg.Handrail.Height;
                this.curSeg.CopyValuesFrom(loadedSegment);
                this.curSeg.Height = props.Height;
                this.curSeg.Filling.Size.z = props.WithHandrail ? this.props.Height-oldHandrailHeight : this.curSeg.Height;
                this.curSeg.Handrail.Position.z = this.curSeg.Filling.Size.z;
                // The grid is rebuilt after the filling height is set, so the bars use the new
                // size.
                this.curSeg.Filling.CreateOrUpdateGrid();
                this.curSeg.Pole.Size.z = this.curSeg.Filling.Size.z;

                // Materials and texture transforms are merged slot by slot as in
                // panelFilling_FilesChanged. The texture transforms are read only when materials
                // were loaded.
                if (mats != null)
                {
                    for (int i = 0; i < mats.Count; i++)
                    {
                        if (this.props.Materials.Count > i)
                        {
                            this.props.Materials[i] = (IAECMaterial)mats[i].Clone();
                        }
                        else
                        {
                            this.props.Materials.Add((IAECMaterial)mats[i].Clone());
                        }
                    }
                    for (int i = 0; i < ttm.Count; i++)
                    {
                        if (this.props.TextureTransformList.Count > i)
                        {
                            this.props.TextureTransformList[i].CopyValuesFrom(ttm[i]);
                        }
                        else
                        {
                            this.props.TextureTransformList.Add(new Transform3D(ttm[i]));
                        }
                    }
                    this.visualizationMaterials.Clear();
                    this.props.Materials.UpdateVisuMaterials(
                        this.visualizationMaterials);
                }
                // Marks the next preview build as following a load; the preview construction
                // clears it after one use.
                this.newSegment = true;
                this.UpdateDialogData(false);
            }
        }

        private void showObject_Click(object sender, EventArgs e)
        {
            // Both object buttons share this handler; the sender decides whether the final object
            // or the segment object is being picked.
            bool end = sender == this.finalObjectButton;
            CyOpenFileDialog objectfile = new CyOpenFileDialog(CyFileType.TriangularGrid);
            // The dialog opens in the folder of the currently stored file, resolved against the
            // catalog path.
            objectfile.InitialFolder = new FileSystemFolder(Path.GetDirectoryName(Path.Combine(GlobalConfig.CatalogPath, end ? this.props.FinalFile : this.props.ObjFile)));
            if (DialogResult.OK == objectfile.ShowDialog(CyCore.Application.MDIWindow))
            {
                if (end)
                    this.props.FinalFile = objectfile.ChosenFile;
                else
                    this.props.ObjFile = objectfile.ChosenFile;
                // The chosen path is stored as the dialog returned it. The page is then refreshed
                // and the preview fitted to show everything.
                OnDialogPageChanged(null, null);
                this.m_preview.ShowAll();
            }
            // This runs whether or not the dialog was confirmed. FinalFile ends up as
            // finalFileSelector's file, made relative to the triangular-grid default paths.
            props.FinalFile = IOManager.IORegistry[CyFileType.TriangularGrid].DefaultPaths.GetRelativePath(finalFileSelector.File);
        }

        #endregion

		/// <summary>
		/// Creates the page's controls in a plain layout: each label with its control on one row,
		/// top to bottom, and connects their events.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.m_preview = new TorvolioPreview();
			this.m_BaseSettingsTabCtrl = new TabControl();
			this.m_RailingTab = new TabPage();
			this.m_SegmentsTab = new TabPage();
			this.m_PoleTab = new TabPage();
			this.m_FillingTab = new TabPage();
			this.handrailMaterialSelector = new AECMaterialSelector();
			this.handrailTextureTransformSelector = new TextureTransformSelector();
			this.handrailOffsetZ = new NumericEditor();
			this.segmentLengthLabel = new Label();
			this.segmentLength = new NumericEditor();
			this.poleDistanceBottom = new NumericEditor();
			this.handrailProfileSelector = new ProfileControl();
			this.m_FillingTabCtrl = new TabControl();
			this.m_TubeTab = new TabPage();
			this.m_BarTab = new TabPage();
			this.m_VerticalBarGroup = new GroupBox();
			this.verticalBarDistance = new NumericEditor();
			this.verticalBarOffsetY = new NumericEditor();
			this.solidFillingWidth = new NumericEditor();
			this.solidFillingHeight = new NumericEditor();
			this.railingHeight = new NumericEditor();
			this.m_HorizontalBarGroup = new GroupBox();
			this.horizontalBarAverageDistance = new NumericEditor();
			this.horizontalBarCount = new NumericEditor();
			this.horizontalBarAverage = new CheckBox();
			this.useHandrail = new CheckBox();
			this.boundingPoles = new CheckBox();
			this.poleProfileSelector = new ProfileControl();
			this.poleTextureTransformSelector = new TextureTransformSelector();
			this.poleMaterialSelector = new AECMaterialSelector();
			this.railingCatalogSelector = new CatalogFileSelector();
			this.objectFileSelector = new CatalogFileSelector();
			this.segmentObjectTextLabel = new Label();
			this.useAverageSegment = new CheckBox();
			this.m_HandrailGroup = new GroupBox();
			this.verticalBarCount = new NumericEditor();
			this.verticalBarAverage = new CheckBox();
			this.horizontalBarOffsetY = new NumericEditor();
			this.verticalBarWithOffsetX = new CheckBox();
			this.verticalBarOffsetX = new NumericEditor();
			this.horizontalBarWithOffsetX = new CheckBox();
			this.horizontalBarOffsetX = new NumericEditor();
			this.verticalBarWithOffsetY = new CheckBox();
			this.horizontalBarOffsetZ = new NumericEditor();
			this.verticalBarOffsetZ = new NumericEditor();
			this.verticalBarWithOffsetTop = new CheckBox();
			this.verticalBarTextureTransformSelector = new TextureTransformSelector();
			this.verticalBarMaterialSelector = new AECMaterialSelector();
			this.horizontalBarTextureTransformSelector = new TextureTransformSelector();
			this.horizontalBarMaterialSelector = new AECMaterialSelector();
			this.horizontalBarDistance = new NumericEditor();
			this.frameHProfile = new ProfileControl();
			this.barVProfile = new ProfileControl();
			this.frameVProfile = new ProfileControl();
			this.barHProfile = new ProfileControl();
			this.verticalBarAverageDistance = new NumericEditor();
			this.loadRailingTextLabel = new Label();
			this.saveRailingButton = new Button();
			this.fillingTypePanelFill = new RadioButton();
			this.fillingTypeFrameFill = new RadioButton();
			this.fillingTypeBarFill = new RadioButton();
			this.fillingTypeTubeFill = new RadioButton();
			this.useConnector = new RadioButton();
			this.noConnector = new RadioButton();
			this.connectorProfileSelector = new ProfileControl();
			this.polePosWallRadio = new RadioButton();
			this.polePosTopRadio = new RadioButton();
			this.noSegmentsRadio = new RadioButton();
			this.withSegmentsRadio = new RadioButton();
			this.m_PoleBaseGroup = new GroupBox();
			this.poleUseBase = new CheckBox();
			this.poleBaseParam = new Panel();
			this.poleBasicRect = new RadioButton();
			this.poleBasicCircle = new RadioButton();
			this.poleBaseSizeY = new NumericEditor();
			this.poleBaseSizeYLabel = new Label();
			this.poleBaseSizeZ = new NumericEditor();
			this.poleBaseSizeZLabel = new Label();
			this.barOverhangStart = new NumericEditor();
			this.barOverhangEnd = new NumericEditor();
			this.verticalBarUseDistance = new RadioButton();
			this.verticalBarUseCount = new RadioButton();
			this.saveFile3D = new CheckBox();
			this.poleRightSide = new CheckBox();
			this.poleLeftSide = new CheckBox();
			this.segmentSizePanel = new Panel();
			this.userChanged = new CheckBox();
			this.verticalFrameOutside = new RadioButton();
			this.verticalFrameInside = new RadioButton();
			this.verticalFrameNone = new RadioButton();
			this.m_PanelTab = new TabPage();
			this.m_PanelFrameGroup = new GroupBox();
			this.horizontalFrameOutside = new RadioButton();
			this.horizontalFrameInside = new RadioButton();
			this.horizontalFrameNone = new RadioButton();
			this.panelFrameProfile = new ProfileControl();
			this.solidFrameOutside = new RadioButton();
			this.solidFrameInside = new RadioButton();
			this.solidFrameNone = new RadioButton();
			this.solidFillingHandrailLabel = new Label();
			this.frameSolidOffsetY = new NumericEditor();
			this.frameSolidOffsetZ = new NumericEditor();
			this.horizontalBarWithFastener = new CheckBox();
			this.verticalBarWithFastener = new CheckBox();
			this.useCurrentSegmentData = new CheckBox();
			this.horizontalBarUseDistance = new RadioButton();
			this.horizontalBarUseCount = new RadioButton();
			this.verticalBarFastenerHeight = new NumericEditor();
			this.horizontalBarFastenerHeight = new NumericEditor();
			this.useSegmentObject3D = new CheckBox();
			this.customFillingSelector = new CatalogFileSelector();
			this.solidPanelRadio = new RadioButton();
			this.finalFileSelector = new CatalogFileSelector();
			this.finalObjectTextLabel = new Label();
			this.useSegmentLengthRadio = new RadioButton();
			this.useNextLargestSegSize = new RadioButton();
			this.distanceToLevel = new NumericEditor();
			this.railingDistance = new NumericEditor();
			this.poleBaseSizeX = new NumericEditor();
			this.poleBaseSizeXLabel = new Label();
			this.m_PanelGroup = new GroupBox();
			this.panelTextureTransformSelector = new TextureTransformSelector();
			this.solidFillingHasFastener = new CheckBox();
			this.solidFillingOffsetZ = new NumericEditor();
			this.solidFillingSizeY = new NumericEditor();
			this.solidFillingOffsetY = new NumericEditor();
			this.solidFillingBottomLabel = new Label();
			this.panelMaterialSelector = new AECMaterialSelector();
			this.solidFillingOffsetX = new NumericEditor();
			this.swapPoleBaseDir = new CheckBox();
			this.tubeFillCheck = new CheckBox();
			this.barFillCheck = new CheckBox();
			this.panelFillCheck = new CheckBox();
			this.ropeTextureTransformSelector = new TextureTransformSelector();
			this.ropeMaterialSelector = new AECMaterialSelector();
			this.loadRailingButton = new Button();
			this.finalObjectButton = new Button();
			this.segmentObjectButton = new Button();
			this.SuspendLayout();
			int top = 8;
			this.m_preview.Name = "m_preview";
			this.m_preview.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.m_preview);
			top += 26;
			this.handrailMaterialSelector.Name = "handrailMaterialSelector";
			this.handrailMaterialSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.handrailMaterialSelector);
			top += 26;
			this.handrailTextureTransformSelector.Name = "handrailTextureTransformSelector";
			this.handrailTextureTransformSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.handrailTextureTransformSelector);
			top += 26;
			this.handrailOffsetZ.Name = "handrailOffsetZ";
			this.handrailOffsetZ.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.handrailOffsetZ);
			top += 26;
			this.segmentLength.Name = "segmentLength";
			this.segmentLength.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.segmentLength);
			top += 26;
			this.poleDistanceBottom.Name = "poleDistanceBottom";
			this.poleDistanceBottom.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleDistanceBottom);
			top += 26;
			this.handrailProfileSelector.Name = "handrailProfileSelector";
			this.handrailProfileSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.handrailProfileSelector);
			top += 26;
			this.verticalBarDistance.Name = "verticalBarDistance";
			this.verticalBarDistance.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarDistance);
			top += 26;
			this.verticalBarOffsetY.Name = "verticalBarOffsetY";
			this.verticalBarOffsetY.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarOffsetY);
			top += 26;
			this.solidFillingWidth.Name = "solidFillingWidth";
			this.solidFillingWidth.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFillingWidth);
			top += 26;
			this.solidFillingHeight.Name = "solidFillingHeight";
			this.solidFillingHeight.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFillingHeight);
			top += 26;
			this.railingHeight.Name = "railingHeight";
			this.railingHeight.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.railingHeight);
			top += 26;
			this.horizontalBarAverageDistance.Name = "horizontalBarAverageDistance";
			this.horizontalBarAverageDistance.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarAverageDistance);
			top += 26;
			this.horizontalBarCount.Name = "horizontalBarCount";
			this.horizontalBarCount.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarCount);
			top += 26;
			this.horizontalBarAverage.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalBarAverage");
			this.horizontalBarAverage.Name = "horizontalBarAverage";
			this.horizontalBarAverage.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarAverage);
			top += 26;
			this.useHandrail.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.useHandrail");
			this.useHandrail.Name = "useHandrail";
			this.useHandrail.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.useHandrail);
			top += 26;
			this.boundingPoles.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.boundingPoles");
			this.boundingPoles.Name = "boundingPoles";
			this.boundingPoles.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.boundingPoles);
			top += 26;
			this.poleProfileSelector.Name = "poleProfileSelector";
			this.poleProfileSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleProfileSelector);
			top += 26;
			this.poleTextureTransformSelector.Name = "poleTextureTransformSelector";
			this.poleTextureTransformSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleTextureTransformSelector);
			top += 26;
			this.poleMaterialSelector.Name = "poleMaterialSelector";
			this.poleMaterialSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleMaterialSelector);
			top += 26;
			this.railingCatalogSelector.Name = "railingCatalogSelector";
			this.railingCatalogSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.railingCatalogSelector);
			top += 26;
			this.objectFileSelector.Name = "objectFileSelector";
			this.objectFileSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.objectFileSelector);
			top += 26;
			this.useAverageSegment.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.useAverageSegment");
			this.useAverageSegment.Name = "useAverageSegment";
			this.useAverageSegment.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.useAverageSegment);
			top += 26;
			this.verticalBarCount.Name = "verticalBarCount";
			this.verticalBarCount.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarCount);
			top += 26;
			this.verticalBarAverage.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalBarAverage");
			this.verticalBarAverage.Name = "verticalBarAverage";
			this.verticalBarAverage.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarAverage);
			top += 26;
			this.horizontalBarOffsetY.Name = "horizontalBarOffsetY";
			this.horizontalBarOffsetY.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarOffsetY);
			top += 26;
			this.verticalBarWithOffsetX.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalBarWithOffsetX");
			this.verticalBarWithOffsetX.Name = "verticalBarWithOffsetX";
			this.verticalBarWithOffsetX.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarWithOffsetX);
			top += 26;
			this.verticalBarOffsetX.Name = "verticalBarOffsetX";
			this.verticalBarOffsetX.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarOffsetX);
			top += 26;
			this.horizontalBarWithOffsetX.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalBarWithOffsetX");
			this.horizontalBarWithOffsetX.Name = "horizontalBarWithOffsetX";
			this.horizontalBarWithOffsetX.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarWithOffsetX);
			top += 26;
			this.horizontalBarOffsetX.Name = "horizontalBarOffsetX";
			this.horizontalBarOffsetX.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarOffsetX);
			top += 26;
			this.verticalBarWithOffsetY.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalBarWithOffsetY");
			this.verticalBarWithOffsetY.Name = "verticalBarWithOffsetY";
			this.verticalBarWithOffsetY.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarWithOffsetY);
			top += 26;
			this.horizontalBarOffsetZ.Name = "horizontalBarOffsetZ";
			this.horizontalBarOffsetZ.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarOffsetZ);
			top += 26;
			this.verticalBarOffsetZ.Name = "verticalBarOffsetZ";
			this.verticalBarOffsetZ.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarOffsetZ);
			top += 26;
			this.verticalBarWithOffsetTop.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalBarWithOffsetTop");
			this.verticalBarWithOffsetTop.Name = "verticalBarWithOffsetTop";
			this.verticalBarWithOffsetTop.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarWithOffsetTop);
			top += 26;
			this.verticalBarTextureTransformSelector.Name = "verticalBarTextureTransformSelector";
			this.verticalBarTextureTransformSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarTextureTransformSelector);
			top += 26;
			this.verticalBarMaterialSelector.Name = "verticalBarMaterialSelector";
			this.verticalBarMaterialSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarMaterialSelector);
			top += 26;
			this.horizontalBarTextureTransformSelector.Name = "horizontalBarTextureTransformSelector";
			this.horizontalBarTextureTransformSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarTextureTransformSelector);
			top += 26;
			this.horizontalBarMaterialSelector.Name = "horizontalBarMaterialSelector";
			this.horizontalBarMaterialSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarMaterialSelector);
			top += 26;
			this.horizontalBarDistance.Name = "horizontalBarDistance";
			this.horizontalBarDistance.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarDistance);
			top += 26;
			this.frameHProfile.Name = "frameHProfile";
			this.frameHProfile.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.frameHProfile);
			top += 26;
			this.barVProfile.Name = "barVProfile";
			this.barVProfile.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.barVProfile);
			top += 26;
			this.frameVProfile.Name = "frameVProfile";
			this.frameVProfile.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.frameVProfile);
			top += 26;
			this.barHProfile.Name = "barHProfile";
			this.barHProfile.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.barHProfile);
			top += 26;
			this.verticalBarAverageDistance.Name = "verticalBarAverageDistance";
			this.verticalBarAverageDistance.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarAverageDistance);
			top += 26;
			this.saveRailingButton.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.saveRailingButton");
			this.saveRailingButton.Name = "saveRailingButton";
			this.saveRailingButton.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.saveRailingButton);
			top += 26;
			this.fillingTypePanelFill.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.fillingTypePanelFill");
			this.fillingTypePanelFill.Name = "fillingTypePanelFill";
			this.fillingTypePanelFill.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.fillingTypePanelFill);
			top += 26;
			this.fillingTypeFrameFill.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.fillingTypeFrameFill");
			this.fillingTypeFrameFill.Name = "fillingTypeFrameFill";
			this.fillingTypeFrameFill.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.fillingTypeFrameFill);
			top += 26;
			this.fillingTypeBarFill.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.fillingTypeBarFill");
			this.fillingTypeBarFill.Name = "fillingTypeBarFill";
			this.fillingTypeBarFill.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.fillingTypeBarFill);
			top += 26;
			this.fillingTypeTubeFill.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.fillingTypeTubeFill");
			this.fillingTypeTubeFill.Name = "fillingTypeTubeFill";
			this.fillingTypeTubeFill.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.fillingTypeTubeFill);
			top += 26;
			this.useConnector.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.useConnector");
			this.useConnector.Name = "useConnector";
			this.useConnector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.useConnector);
			top += 26;
			this.noConnector.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.noConnector");
			this.noConnector.Name = "noConnector";
			this.noConnector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.noConnector);
			top += 26;
			this.connectorProfileSelector.Name = "connectorProfileSelector";
			this.connectorProfileSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.connectorProfileSelector);
			top += 26;
			this.polePosWallRadio.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.polePosWallRadio");
			this.polePosWallRadio.Name = "polePosWallRadio";
			this.polePosWallRadio.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.polePosWallRadio);
			top += 26;
			this.polePosTopRadio.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.polePosTopRadio");
			this.polePosTopRadio.Name = "polePosTopRadio";
			this.polePosTopRadio.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.polePosTopRadio);
			top += 26;
			this.noSegmentsRadio.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.noSegmentsRadio");
			this.noSegmentsRadio.Name = "noSegmentsRadio";
			this.noSegmentsRadio.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.noSegmentsRadio);
			top += 26;
			this.withSegmentsRadio.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.withSegmentsRadio");
			this.withSegmentsRadio.Name = "withSegmentsRadio";
			this.withSegmentsRadio.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.withSegmentsRadio);
			top += 26;
			this.poleUseBase.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleUseBase");
			this.poleUseBase.Name = "poleUseBase";
			this.poleUseBase.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleUseBase);
			top += 26;
			this.poleBaseParam.Name = "poleBaseParam";
			this.poleBaseParam.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleBaseParam);
			top += 26;
			this.poleBasicRect.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleBasicRect");
			this.poleBasicRect.Name = "poleBasicRect";
			this.poleBasicRect.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleBasicRect);
			top += 26;
			this.poleBasicCircle.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleBasicCircle");
			this.poleBasicCircle.Name = "poleBasicCircle";
			this.poleBasicCircle.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleBasicCircle);
			top += 26;
			this.poleBaseSizeY.Name = "poleBaseSizeY";
			this.poleBaseSizeY.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleBaseSizeY);
			top += 26;
			this.poleBaseSizeZ.Name = "poleBaseSizeZ";
			this.poleBaseSizeZ.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleBaseSizeZ);
			top += 26;
			this.barOverhangStart.Name = "barOverhangStart";
			this.barOverhangStart.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.barOverhangStart);
			top += 26;
			this.barOverhangEnd.Name = "barOverhangEnd";
			this.barOverhangEnd.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.barOverhangEnd);
			top += 26;
			this.verticalBarUseDistance.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalBarUseDistance");
			this.verticalBarUseDistance.Name = "verticalBarUseDistance";
			this.verticalBarUseDistance.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarUseDistance);
			top += 26;
			this.verticalBarUseCount.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalBarUseCount");
			this.verticalBarUseCount.Name = "verticalBarUseCount";
			this.verticalBarUseCount.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarUseCount);
			top += 26;
			this.saveFile3D.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.saveFile3D");
			this.saveFile3D.Name = "saveFile3D";
			this.saveFile3D.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.saveFile3D);
			top += 26;
			this.poleRightSide.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleRightSide");
			this.poleRightSide.Name = "poleRightSide";
			this.poleRightSide.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleRightSide);
			top += 26;
			this.poleLeftSide.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleLeftSide");
			this.poleLeftSide.Name = "poleLeftSide";
			this.poleLeftSide.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleLeftSide);
			top += 26;
			this.segmentSizePanel.Name = "segmentSizePanel";
			this.segmentSizePanel.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.segmentSizePanel);
			top += 26;
			this.userChanged.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.userChanged");
			this.userChanged.Name = "userChanged";
			this.userChanged.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.userChanged);
			top += 26;
			this.verticalFrameOutside.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalFrameOutside");
			this.verticalFrameOutside.Name = "verticalFrameOutside";
			this.verticalFrameOutside.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalFrameOutside);
			top += 26;
			this.verticalFrameInside.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalFrameInside");
			this.verticalFrameInside.Name = "verticalFrameInside";
			this.verticalFrameInside.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalFrameInside);
			top += 26;
			this.verticalFrameNone.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalFrameNone");
			this.verticalFrameNone.Name = "verticalFrameNone";
			this.verticalFrameNone.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalFrameNone);
			top += 26;
			this.horizontalFrameOutside.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalFrameOutside");
			this.horizontalFrameOutside.Name = "horizontalFrameOutside";
			this.horizontalFrameOutside.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalFrameOutside);
			top += 26;
			this.horizontalFrameInside.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalFrameInside");
			this.horizontalFrameInside.Name = "horizontalFrameInside";
			this.horizontalFrameInside.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalFrameInside);
			top += 26;
			this.horizontalFrameNone.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalFrameNone");
			this.horizontalFrameNone.Name = "horizontalFrameNone";
			this.horizontalFrameNone.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalFrameNone);
			top += 26;
			this.panelFrameProfile.Name = "panelFrameProfile";
			this.panelFrameProfile.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.panelFrameProfile);
			top += 26;
			this.solidFrameOutside.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.solidFrameOutside");
			this.solidFrameOutside.Name = "solidFrameOutside";
			this.solidFrameOutside.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFrameOutside);
			top += 26;
			this.solidFrameInside.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.solidFrameInside");
			this.solidFrameInside.Name = "solidFrameInside";
			this.solidFrameInside.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFrameInside);
			top += 26;
			this.solidFrameNone.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.solidFrameNone");
			this.solidFrameNone.Name = "solidFrameNone";
			this.solidFrameNone.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFrameNone);
			top += 26;
			this.frameSolidOffsetY.Name = "frameSolidOffsetY";
			this.frameSolidOffsetY.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.frameSolidOffsetY);
			top += 26;
			this.frameSolidOffsetZ.Name = "frameSolidOffsetZ";
			this.frameSolidOffsetZ.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.frameSolidOffsetZ);
			top += 26;
			this.horizontalBarWithFastener.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalBarWithFastener");
			this.horizontalBarWithFastener.Name = "horizontalBarWithFastener";
			this.horizontalBarWithFastener.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarWithFastener);
			top += 26;
			this.verticalBarWithFastener.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.verticalBarWithFastener");
			this.verticalBarWithFastener.Name = "verticalBarWithFastener";
			this.verticalBarWithFastener.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarWithFastener);
			top += 26;
			this.useCurrentSegmentData.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.useCurrentSegmentData");
			this.useCurrentSegmentData.Name = "useCurrentSegmentData";
			this.useCurrentSegmentData.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.useCurrentSegmentData);
			top += 26;
			this.horizontalBarUseDistance.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalBarUseDistance");
			this.horizontalBarUseDistance.Name = "horizontalBarUseDistance";
			this.horizontalBarUseDistance.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarUseDistance);
			top += 26;
			this.horizontalBarUseCount.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.horizontalBarUseCount");
			this.horizontalBarUseCount.Name = "horizontalBarUseCount";
			this.horizontalBarUseCount.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarUseCount);
			top += 26;
			this.verticalBarFastenerHeight.Name = "verticalBarFastenerHeight";
			this.verticalBarFastenerHeight.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.verticalBarFastenerHeight);
			top += 26;
			this.horizontalBarFastenerHeight.Name = "horizontalBarFastenerHeight";
			this.horizontalBarFastenerHeight.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.horizontalBarFastenerHeight);
			top += 26;
			this.useSegmentObject3D.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.useSegmentObject3D");
			this.useSegmentObject3D.Name = "useSegmentObject3D";
			this.useSegmentObject3D.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.useSegmentObject3D);
			top += 26;
			this.customFillingSelector.Name = "customFillingSelector";
			this.customFillingSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.customFillingSelector);
			top += 26;
			this.solidPanelRadio.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.solidPanelRadio");
			this.solidPanelRadio.Name = "solidPanelRadio";
			this.solidPanelRadio.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidPanelRadio);
			top += 26;
			this.finalFileSelector.Name = "finalFileSelector";
			this.finalFileSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.finalFileSelector);
			top += 26;
			this.useSegmentLengthRadio.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.useSegmentLengthRadio");
			this.useSegmentLengthRadio.Name = "useSegmentLengthRadio";
			this.useSegmentLengthRadio.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.useSegmentLengthRadio);
			top += 26;
			this.useNextLargestSegSize.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.useNextLargestSegSize");
			this.useNextLargestSegSize.Name = "useNextLargestSegSize";
			this.useNextLargestSegSize.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.useNextLargestSegSize);
			top += 26;
			this.distanceToLevel.Name = "distanceToLevel";
			this.distanceToLevel.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.distanceToLevel);
			top += 26;
			this.railingDistance.Name = "railingDistance";
			this.railingDistance.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.railingDistance);
			top += 26;
			this.poleBaseSizeX.Name = "poleBaseSizeX";
			this.poleBaseSizeX.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.poleBaseSizeX);
			top += 26;
			this.panelTextureTransformSelector.Name = "panelTextureTransformSelector";
			this.panelTextureTransformSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.panelTextureTransformSelector);
			top += 26;
			this.solidFillingHasFastener.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.solidFillingHasFastener");
			this.solidFillingHasFastener.Name = "solidFillingHasFastener";
			this.solidFillingHasFastener.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFillingHasFastener);
			top += 26;
			this.solidFillingOffsetZ.Name = "solidFillingOffsetZ";
			this.solidFillingOffsetZ.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFillingOffsetZ);
			top += 26;
			this.solidFillingSizeY.Name = "solidFillingSizeY";
			this.solidFillingSizeY.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFillingSizeY);
			top += 26;
			this.solidFillingOffsetY.Name = "solidFillingOffsetY";
			this.solidFillingOffsetY.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFillingOffsetY);
			top += 26;
			this.panelMaterialSelector.Name = "panelMaterialSelector";
			this.panelMaterialSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.panelMaterialSelector);
			top += 26;
			this.solidFillingOffsetX.Name = "solidFillingOffsetX";
			this.solidFillingOffsetX.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.solidFillingOffsetX);
			top += 26;
			this.swapPoleBaseDir.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.swapPoleBaseDir");
			this.swapPoleBaseDir.Name = "swapPoleBaseDir";
			this.swapPoleBaseDir.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.swapPoleBaseDir);
			top += 26;
			this.tubeFillCheck.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.tubeFillCheck");
			this.tubeFillCheck.Name = "tubeFillCheck";
			this.tubeFillCheck.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.tubeFillCheck);
			top += 26;
			this.barFillCheck.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.barFillCheck");
			this.barFillCheck.Name = "barFillCheck";
			this.barFillCheck.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.barFillCheck);
			top += 26;
			this.panelFillCheck.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.panelFillCheck");
			this.panelFillCheck.Name = "panelFillCheck";
			this.panelFillCheck.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.panelFillCheck);
			top += 26;
			this.ropeTextureTransformSelector.Name = "ropeTextureTransformSelector";
			this.ropeTextureTransformSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.ropeTextureTransformSelector);
			top += 26;
			this.ropeMaterialSelector.Name = "ropeMaterialSelector";
			this.ropeMaterialSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.ropeMaterialSelector);
			top += 26;
			this.loadRailingButton.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.loadRailingButton");
			this.loadRailingButton.Name = "loadRailingButton";
			this.loadRailingButton.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.loadRailingButton);
			top += 26;
			this.finalObjectButton.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.finalObjectButton");
			this.finalObjectButton.Name = "finalObjectButton";
			this.finalObjectButton.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.finalObjectButton);
			top += 26;
			this.segmentObjectButton.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.segmentObjectButton");
			this.segmentObjectButton.Name = "segmentObjectButton";
			this.segmentObjectButton.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.segmentObjectButton);
			top += 26;
			this.segmentLengthLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.segmentLengthLabel");
			this.segmentLengthLabel.Name = "segmentLengthLabel";
			this.segmentLengthLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.segmentLengthLabel);
			top += 26;
			this.segmentObjectTextLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.segmentObjectTextLabel");
			this.segmentObjectTextLabel.Name = "segmentObjectTextLabel";
			this.segmentObjectTextLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.segmentObjectTextLabel);
			top += 26;
			this.loadRailingTextLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.loadRailingTextLabel");
			this.loadRailingTextLabel.Name = "loadRailingTextLabel";
			this.loadRailingTextLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.loadRailingTextLabel);
			top += 26;
			this.poleBaseSizeYLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleBaseSizeYLabel");
			this.poleBaseSizeYLabel.Name = "poleBaseSizeYLabel";
			this.poleBaseSizeYLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.poleBaseSizeYLabel);
			top += 26;
			this.poleBaseSizeZLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleBaseSizeZLabel");
			this.poleBaseSizeZLabel.Name = "poleBaseSizeZLabel";
			this.poleBaseSizeZLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.poleBaseSizeZLabel);
			top += 26;
			this.solidFillingHandrailLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.solidFillingHandrailLabel");
			this.solidFillingHandrailLabel.Name = "solidFillingHandrailLabel";
			this.solidFillingHandrailLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.solidFillingHandrailLabel);
			top += 26;
			this.finalObjectTextLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.finalObjectTextLabel");
			this.finalObjectTextLabel.Name = "finalObjectTextLabel";
			this.finalObjectTextLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.finalObjectTextLabel);
			top += 26;
			this.poleBaseSizeXLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.poleBaseSizeXLabel");
			this.poleBaseSizeXLabel.Name = "poleBaseSizeXLabel";
			this.poleBaseSizeXLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.poleBaseSizeXLabel);
			top += 26;
			this.solidFillingBottomLabel.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.solidFillingBottomLabel");
			this.solidFillingBottomLabel.Name = "solidFillingBottomLabel";
			this.solidFillingBottomLabel.SetBounds(8, top + 3, 332, 21);
			this.Controls.Add(this.solidFillingBottomLabel);
			top += 26;
			this.handrailOffsetZ.ValueChanged += new System.EventHandler(this.controlChanged);
			this.segmentLength.ValueChanged += new System.EventHandler(this.controlChanged);
			this.poleDistanceBottom.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarDistance.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarOffsetY.ValueChanged += new System.EventHandler(this.controlChanged);
			this.solidFillingWidth.ValueChanged += new System.EventHandler(this.controlChanged);
			this.solidFillingHeight.ValueChanged += new System.EventHandler(this.controlChanged);
			this.railingHeight.ValueChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarAverageDistance.ValueChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarCount.ValueChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarAverage.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.useHandrail.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.boundingPoles.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.useAverageSegment.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarCount.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarAverage.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarOffsetY.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarWithOffsetX.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarOffsetX.ValueChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarWithOffsetX.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarOffsetX.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarWithOffsetY.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarOffsetZ.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarOffsetZ.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarWithOffsetTop.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarDistance.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarAverageDistance.ValueChanged += new System.EventHandler(this.controlChanged);
			this.fillingTypePanelFill.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.fillingTypeFrameFill.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.fillingTypeBarFill.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.fillingTypeTubeFill.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.useConnector.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.noConnector.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.polePosWallRadio.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.polePosTopRadio.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.noSegmentsRadio.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.withSegmentsRadio.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.poleUseBase.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.poleBasicRect.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.poleBasicCircle.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.poleBaseSizeY.ValueChanged += new System.EventHandler(this.controlChanged);
			this.poleBaseSizeZ.ValueChanged += new System.EventHandler(this.controlChanged);
			this.barOverhangStart.ValueChanged += new System.EventHandler(this.controlChanged);
			this.barOverhangEnd.ValueChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarUseDistance.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarUseCount.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.saveFile3D.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.poleRightSide.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.poleLeftSide.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.userChanged.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalFrameOutside.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalFrameInside.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalFrameNone.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalFrameOutside.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalFrameInside.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalFrameNone.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.solidFrameOutside.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.solidFrameInside.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.solidFrameNone.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.frameSolidOffsetY.ValueChanged += new System.EventHandler(this.controlChanged);
			this.frameSolidOffsetZ.ValueChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarWithFastener.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarWithFastener.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.useCurrentSegmentData.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarUseDistance.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarUseCount.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.verticalBarFastenerHeight.ValueChanged += new System.EventHandler(this.controlChanged);
			this.horizontalBarFastenerHeight.ValueChanged += new System.EventHandler(this.controlChanged);
			this.useSegmentObject3D.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.solidPanelRadio.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.useSegmentLengthRadio.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.useNextLargestSegSize.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.distanceToLevel.ValueChanged += new System.EventHandler(this.controlChanged);
			this.railingDistance.ValueChanged += new System.EventHandler(this.controlChanged);
			this.poleBaseSizeX.ValueChanged += new System.EventHandler(this.controlChanged);
			this.solidFillingHasFastener.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.solidFillingOffsetZ.ValueChanged += new System.EventHandler(this.controlChanged);
			this.solidFillingSizeY.ValueChanged += new System.EventHandler(this.controlChanged);
			this.solidFillingOffsetY.ValueChanged += new System.EventHandler(this.solidFillingOffsetX_ValueChanged);
			this.solidFillingOffsetX.ValueChanged += new System.EventHandler(this.solidFillingOffsetX_ValueChanged);
			this.swapPoleBaseDir.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.tubeFillCheck.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.barFillCheck.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.panelFillCheck.CheckedChanged += new System.EventHandler(this.controlChanged);
			this.railingCatalogSelector.FileChanged += new FileChangedEventHandler(this.panelFilling_FilesChanged);
			this.objectFileSelector.FileChanged += new FileChangedEventHandler(this.pictureBox5_FilesChanged);
			this.finalFileSelector.FileChanged += new FileChangedEventHandler(this.finalFileSelector_FilesChanged);
			this.customFillingSelector.FileChanged += new FileChangedEventHandler(this.controlChanged);
			this.saveRailingButton.Click += new System.EventHandler(this.saveRailing_FilesChanged);
			this.loadRailingButton.Click += new System.EventHandler(this.loadRailing_Click);
			this.finalObjectButton.Click += new System.EventHandler(this.showObject_Click);
			this.segmentObjectButton.Click += new System.EventHandler(this.showObject_Click);
			this.FinishingDialogPage += new CyFinishDialogEventHandler(this.OnFinishingDialogPage);
			// The tab pages that the page shows, removes and selects as the railing's data asks.
			this.m_BaseSettingsTabCtrl.TabPages.AddRange(new TabPage[] { this.m_RailingTab, this.m_SegmentsTab, this.m_PoleTab, this.m_FillingTab });
			this.m_FillingTabCtrl.TabPages.AddRange(new TabPage[] { this.m_TubeTab, this.m_BarTab, this.m_PanelTab });
			this.Name = "BaseRailingPropertiesPage";
			this.Text = ResourceHelper.GetString("BaseRailingPropertiesPage.Text");
			this.Size = new System.Drawing.Size(352, top + 8);
			this.ResumeLayout(false);
		}

    }
}
