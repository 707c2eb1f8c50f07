/*
 * Edits the properties of a fence, or of one fence segment, and shows a live 3D preview of the
 * result. OnInitDialogPage takes the dialog's Data as BaseFenceProperties and picks the segment to
 * edit. UpdateDialogData then either fills the controls from that model (false) or writes the
 * controls back into it (true). After either direction it recomputes which controls are enabled
 * and rebuilds the preview. The change handlers edit the same segment directly and then pass
 * control to the base page's change handling. The updatingDialogData flag is shared by these
 * methods so that changes they make to the controls themselves do not start a second update.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Fence;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using System;
using System.ComponentModel;
using System.IO;
using System.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Terrain.PathConstruction
{
  public partial class BaseFencePropertiesPage : CyUserDialogPage
  {
    /// <summary>
    /// Model being edited, taken from the dialog's Data in OnInitDialogPage; it stays null when
    /// Data is some other type, and UpdateDialogData then returns NoData.
    /// </summary>
    private BaseFenceProperties renderPostProperties;
    /// <summary>
    /// Segment every control reads and writes: the properties' CurrentSegment in segment-only mode
    /// when one exists, otherwise its DefaultSegment.
    /// </summary>
    private FenceSegment activeSegment;
    /// <summary>
    /// False until the first preview has been drawn; afterwards UpdateDialogData restores the saved
    /// camera after each rebuild instead of resetting the view.
    /// </summary>
    private bool log;
    private bool isFirst;
    /// <summary>
    /// Passed to BaseRailing.ConstructPreviewSegment for one rebuild and then cleared;
    /// LoadSegmentFile sets it again after a segment file has been loaded.
    /// </summary>
    private bool public_is_first_preview;
    private IContainer components;
    private GroupBox grpDisplaySettings;
    private TorvolioPreview pvwRender;
    private TabControl segmentTabs;
    private TabPage pageAllSegments;
    private TabPage pageCurrentSegment;
    private TabPage pageFrameProfiles;
    private TabPage pageFast;
    private Label lblSegmentMaterial;
    private AECMaterialSelector cmbSegmentMaterial;
    private TextureTransformSelector tfsTextureTransformSegment;
    private Label lblHandrailOffsetZ;
    private NumericEditor nedHandRailHeight;
    private Label lblSegmentLength;
    private NumericEditor nedSegmentLength;
    private GroupBox grpProfile;
    private ProfileControl ctlHandrailProfile;
    private TabControl tabFenceType;
    private TabPage pageV;
    private TabPage pageH;
    private GroupBox grpBars;
    private NumericEditor nedVBarDistance;
    private NumericEditor nedVBarOffsetY;
    private GroupBox grpHBars;
    private GroupBox grpVBars;
    private Label label12;
    private Label label13;
    private NumericEditor nedSFrameFillingWidth;
    private NumericEditor nedSFrameFillingHeight;
    private NumericEditor nedSegmentHeight;
    private GroupBox grpHProfiles;
    private NumericEditor nedHBarAverageDistance;
    private NumericEditor nedHBarCount;
    private CheckBox chkHBarAverage;
    private Label label11;
    private CheckBox chkHandrail;
    private CheckBox chkPoleProtruding;
    private GroupBox grpConnectorProfile;
    private ProfileControl ctlPoleProfile;
    private TextureTransformSelector tfsVBars;
    private Label lblVBars;
    private AECMaterialSelector cmbVBars;
    private GroupBox grpLengths;
    private CatalogFileSelector cfsSegmentCatalog;
    private CatalogFileSelector cfsObjFile;
    private Label lblObjPath;
    private CheckBox chkAverage;
    private GroupBox grpHandrail;
    private NumericEditor nedVBarCount;
    private CheckBox chkVBarAverage;
    private NumericEditor nedHBarOffsetY;
    private CheckBox chkVOffsetX;
    private NumericEditor nedVBarOffsetX;
    private CheckBox chkHOffsetX;
    private NumericEditor nedHBarOffsetX;
    private CheckBox chkVOffsetY;
    private Label label15;
    private NumericEditor nedHBarOffsetZ;
    private NumericEditor nedVBarOffsetZ;
    private CheckBox chkVBarOffsetTop;
    private Label label14;
    private TextureTransformSelector tfsSPostTexture;
    private Label lblSPosts;
    private AECMaterialSelector cmbSPosts;
    private TextureTransformSelector tfsHBars;
    private Label label19;
    private AECMaterialSelector cmbHBars;
    private GroupBox grpBarLayout;
    private NumericEditor nedHBarDistance;
    private ProfileControl ctlHFrameProfile;
    private ProfileControl ctlVBarProfile;
    private ProfileControl ctlVFrameProfile;
    private GroupBox grpFrameProfile;
    private ProfileControl ctlHBarProfile;
    private NumericEditor nedVBarAverageDistance;
    private Label lblSave;
    private Button btnStore;
    private PictureBox pbxType1;
    private PictureBox pbxType2;
    private PictureBox pbxType3;
    private PictureBox pbxType4;
    private RadioButton optTypeSolid;
    private RadioButton optTypeGrid;
    private RadioButton optTypeHorizontal;
    private RadioButton optTypeVertical;
    private RadioButton optWithConnector;
    private RadioButton optWithoutConnector;
    private PictureBox pbxWithConnector;
    private PictureBox pbxWithoutConnector;
    private ProfileControl ctlConnectorProfile;
    private RadioButton optWithoutSegments;
    private RadioButton optWithSegments;
    private GroupBox grpPole;
    private PictureBox pbxPoleBase;
    private CheckBox chkBase;
    private Panel plBase;
    private RadioButton optBaseRectangular;
    private RadioButton optBaseElliptic;
    private NumericEditor nedPoleBaseY;
    private Label lblPoleBaseY;
    private NumericEditor nedPoleBaseZ;
    private Label lblPoleBaseZ;
    private Label label16;
    private NumericEditor nedHBarOverhangStart;
    private NumericEditor nedHBarOverhangEnd;
    private Label label17;
    private RadioButton optVBarDistance;
    private RadioButton optVBarCount;
    private CheckBox chkWithPreview;
    private CheckBox chkHexagons;
    private CheckBox chkPoleOnly;
    private Panel plSegments;
    private CheckBox chkUserChanged;
    private GroupBox grpTypes;
    private PictureBox pbxVFrame1;
    private PictureBox pbxVFrame2;
    private PictureBox pbxVFrame3;
    private RadioButton optVFrameUpright;
    private RadioButton optVFrameMirrored;
    private RadioButton optVFrameStandard;
    private TabPage pageSolid;
    private GroupBox grpSolidFrame;
    private PictureBox pbxHFrame1;
    private PictureBox pbxHFrame2;
    private PictureBox pbxHFrame3;
    private RadioButton optHFrameUpright;
    private RadioButton optHFrameMirrored;
    private RadioButton optHFrameStandard;
    private ProfileControl ctlSolidFrameProfile;
    private GroupBox grpSolidLayout;
    private PictureBox pbxSolidFrame1;
    private PictureBox pbxSolidFrame2;
    private PictureBox pbxSolidFrame3;
    private RadioButton optSolidFrameUpright;
    private RadioButton optSolidFrameMirrored;
    private RadioButton optSolidFrameStandard;
    private Label lblSolidTopDistance;
    private NumericEditor nedSolidFrameOffsetY;
    private Label lblSolidFrameOffsetZ;
    private NumericEditor nedSolidFrameOffsetZ;
    private CheckBox chkHFastener;
    private CheckBox chkVFastener;
    private CheckBox chkUncomplete;
    private RadioButton optHBarDistance;
    private RadioButton optHBarCount;
    private Label lblVFastenerHeight;
    private NumericEditor nedVFastenerHeight;
    private Label lblHFastenerHeight;
    private NumericEditor nedHFastenerHeight;
    private CheckBox chkUseObject3D;
    private CatalogFileSelector cfsFinalFile;
    private Label lblFinalFile;
    private RadioButton optUseSmallest;
    private RadioButton optUseNextLargest;
    private GroupBox grpSegmentSize;
    private NumericEditor nedDistanceToLevel;
    private Label lblDistanceToLevel;
    private NumericEditor nedDistance;
    private Label lblDistance;
    private NumericEditor nedPoleBaseX;
    private Label lblPoleBaseX;
    private GroupBox grpSolidTexture;
    private TextureTransformSelector tfsSolidMaterial;
    private CheckBox chkSolidFastener;
    private NumericEditor nedSolidOffsetZ;
    private Label lblSolidOffsetZ;
    private NumericEditor nedSolidThickness;
    private Label lblSolidThickness;
    private NumericEditor nedSolidOffsetY;
    private TextureTransformSelector tfsSolidFrame;
    private Label lblSolidOffsetY;
    private Label lblSolidBottomDistance;
    private AECMaterialSelector cmbSolidMaterial;
    private Label lblSolidOffsetX;
    private NumericEditor nedSolidOffsetX;
    private GroupBox grpSolidOffset;
    private CheckBox chkTypeVertical;
    private CheckBox chkTypeHorizontal;
    private CheckBox chkTypeSolid;
    private TabPage pageHandrail;
    private GroupBox grpSolidFilling;
    private CatalogFileSelector cfsSolidTexture;
    private CheckBox chkSolidFromTexture;
    private CheckBox chkInclined;
    private CheckBox chkNonPlanar;
    private CheckBox chkHFollowTerrain;
    private CheckBox chkVFollowTerrain;
    private CheckBox chkSolidFollowTerrain;
    private BackgroundWorker backgroundWorker1;
    private GroupBox grpHandrailDetails;
    private Label lblHandrailMaterial;
    private TextureTransformSelector tfsHandrailMaterial;
    private AECMaterialSelector cmbHandrailMaterial;
    private Button btnSave;
    private Button btnBrowse;
    private Button btnBrowse2;

    public BaseFencePropertiesPage()
        : this(false)
    {
    }

    /// <summary>
    /// Preview copies of the model's materials, refreshed by UpdateVisuMaterials before each
    /// preview build and disposed in OnFinishedDialogPage.
    /// </summary>
    public MaterialList visualizationMaterials = new MaterialList();

    /// <summary>
    /// With preInitialize the page only reads its size and caption from resources and builds no
    /// controls; PostInitialize calls InitializeComponent later, so no control may be touched
    /// before then.
    /// </summary>
    public BaseFencePropertiesPage(bool preInitialize)
    {
      if (preInitialize)
      {
        this.preInitialized = true;
        ResourceManager rm = new ResourceManager(typeof(BaseFencePropertiesPage));
        this.preInitSize = (System.Drawing.Size)rm.GetObject("$this.Size");
        this.preInitText = rm.GetString("$this.Text");
      }
      else
      {
        this.InitializeComponent();
      }
    }

    /// <summary>
    /// Releases the designer's component container, when one was created, before the base class
    /// disposes the page.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (this.components != null))
      {
        this.components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Prepares the page while updatingDialogData is set, so control changes made here start no
    /// updates, and only then calls the base initialization.
    /// </summary>
    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      this.renderPostProperties = this.Data as BaseFenceProperties;
      this.btnSave.Text = this.lblSave.Text;
      this.btnBrowse2.Text = this.lblObjPath.Text;
      if (null != this.renderPostProperties)
      {
        // The caption names either one segment or the whole fence, based on OnlyCurrentSegment.
        this.Text = this.renderPostProperties.OnlyCurrentSegment ? Resources.Strings.strSegment : Resources.Strings.strFence;
        this.isFirst = this.renderPostProperties.OnlyCurrentSegment;
        this.updatingDialogData = true;
        try
        {
          // Falls back to DefaultSegment when segment-only mode has no CurrentSegment, so later
          // code can assume activeSegment is set whenever the properties are.
          this.activeSegment = (FenceSegment)(this.renderPostProperties.OnlyCurrentSegment && null != this.renderPostProperties.CurrentSegment ? this.renderPostProperties.CurrentSegment : this.renderPostProperties.DefaultSegment);
          // The preview materials must exist before SetMaterialsAndTransforms hands the material
          // list to the selectors.
          this.renderPostProperties.Materials.CloneOrInstantiateVisuMaterials();
          this.renderPostProperties.Materials.UpdateVisuMaterials(this.visualizationMaterials);
          this.SetMaterialsAndTransforms();

          // file selectors
          this.cfsSegmentCatalog.Category = CatalogCategoryType.Primitives;
          // The segment catalog selector lists primitive catalog entries using the file types
          // registered for the fence category.
          this.cfsSegmentCatalog.FileTypeCategory = IOManager.IOCategories[AECCategoryType.Fence];
          this.cfsObjFile.Category = CatalogCategoryType.None;
          // The object-file and final-file selectors both start from the stored ObjFile, joined to
          // the catalog root.
          this.cfsObjFile.File = Path.Combine(GlobalConfig.CatalogPath, this.renderPostProperties.ObjFile);
          this.cfsFinalFile.Category = CatalogCategoryType.None;
          this.cfsFinalFile.File = Path.Combine(GlobalConfig.CatalogPath, this.renderPostProperties.ObjFile);
          this.cfsSolidTexture.Category = CatalogCategoryType.Textures;
          IORegister textureFileType = IOManager.IORegistry[CyFileType.Bitmap];
          // Starts the solid-filling texture selector on a default bitmap whose path is resolved
          // through the bitmap file type's default search paths.
          this.cfsSolidTexture.File = textureFileType.DefaultPaths.GetAbsolutePath(@"*\5_mtextur\mtextur_Metalle\mtextur_10128.png");
        }
        finally
        {
          this.updatingDialogData = false;
        }

        // In segment-only mode the tabs for all segments, frame profiles and quick settings are
        // removed, and the segment is marked as changed by the user.
        if (this.renderPostProperties.OnlyCurrentSegment)
        {
          this.segmentTabs.TabPages.Remove(this.pageAllSegments);
          this.segmentTabs.TabPages.Remove(this.pageFrameProfiles);
          this.segmentTabs.TabPages.Remove(this.pageFast);
          this.activeSegment.UserChanged = true;
        }
        else
        {
          // For the whole fence the current-segment tab opens first, and the checkbox that marks
          // an incomplete segment is hidden.
          this.segmentTabs.SelectTab(this.pageCurrentSegment);
          this.chkUncomplete.Visible = false;
        }

        // Opens the fill-type tab that matches the segment; a Matrix filling has no case here, so
        // the designer's default tab stays selected.
        switch (this.activeSegment.Filling.FillingType)
        {
          case FillingType.VerticalBars:
            this.tabFenceType.SelectTab(this.pageV);
            break;
          case FillingType.HorizontalBars:
            this.tabFenceType.SelectTab(this.pageH);
            break;
          case FillingType.Solid:
            this.tabFenceType.SelectTab(this.pageSolid);
            break;
        }

        // On terrain-following paths the upright horizontal frame layout is not offered.
        if (this.renderPostProperties.PlaneType == PathPlaneType.Terrain)
          this.optHFrameUpright.Enabled = false;

        // The user-changed checkbox is only usable when the properties are already marked as
        // changed by the user.
        this.chkUserChanged.Enabled = this.renderPostProperties.UserChanged;
      }

      base.OnInitDialogPage(sender, e);
    }

    /// <summary>
    /// Binds material slots 0 to 5 to the segment, post, horizontal bar, handrail, vertical bar and
    /// solid selectors, in that order. Each slot is bound only when the list is long enough. For
    /// example, with three materials only the segment, post and horizontal bar selectors are
    /// filled. TextureTransformList is read at the same index, so it is expected to hold an entry
    /// for every slot that is used.
    /// </summary>
    private void SetMaterialsAndTransforms()
    {
      if (this.renderPostProperties.Materials.Count > 0)
      {
        this.cmbSegmentMaterial.InitializeSelection(this.renderPostProperties.Materials, 0);
        this.tfsTextureTransformSegment.TextureTransform = this.renderPostProperties.TextureTransformList[0];
        // In segment-only mode the materials belong to the whole fence, so all six selectors and
        // their transforms are read-only.
        this.tfsTextureTransformSegment.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
        this.cmbSegmentMaterial.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
      }
      if (this.renderPostProperties.Materials.Count > 1)
      {
        this.cmbSPosts.InitializeSelection(this.renderPostProperties.Materials, 1);
        this.tfsSPostTexture.TextureTransform = this.renderPostProperties.TextureTransformList[1];
        this.cmbSPosts.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
        this.tfsSPostTexture.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
      }
      if (this.renderPostProperties.Materials.Count > 2)
      {
        this.cmbHBars.InitializeSelection(this.renderPostProperties.Materials, 2);
        this.tfsHBars.TextureTransform = this.renderPostProperties.TextureTransformList[2];
        this.cmbHBars.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
        this.tfsHBars.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
      }
      if (this.renderPostProperties.Materials.Count > 3)
      {
        this.cmbHandrailMaterial.InitializeSelection(this.renderPostProperties.Materials, 3);
        this.tfsHandrailMaterial.TextureTransform = this.renderPostProperties.TextureTransformList[3];
        this.cmbHandrailMaterial.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
        this.tfsHandrailMaterial.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
      }
      if (this.renderPostProperties.Materials.Count > 4)
      {
        this.cmbVBars.InitializeSelection(this.renderPostProperties.Materials, 4);
        this.tfsVBars.TextureTransform = this.renderPostProperties.TextureTransformList[4];
        this.cmbVBars.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
        this.tfsVBars.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
      }
      if (this.renderPostProperties.Materials.Count > 5)
      {
        this.cmbSolidMaterial.InitializeSelection(this.renderPostProperties.Materials, 5);
        this.tfsSolidMaterial.TextureTransform = this.renderPostProperties.TextureTransformList[5];
        this.cmbSolidMaterial.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
        this.tfsSolidMaterial.Enabled = !this.renderPostProperties.OnlyCurrentSegment;
      }

      // Each profile control is bound to the part of the active segment it edits; frame profiles
      // use the filling itself as the provider.
      this.ctlVBarProfile.Initialize((IProfileObjectProvider)this.activeSegment.Filling.VerticalGrid, Resources.Strings.strBarProfile, false);
      this.ctlHBarProfile.Initialize((IProfileObjectProvider)this.activeSegment.Filling.HorizontalGrid, Resources.Strings.strBarProfile, false);
      this.ctlHFrameProfile.Initialize((IProfileObjectProvider)this.activeSegment.Filling, Resources.Strings.strFrameProfile, false);
      this.ctlVFrameProfile.Initialize((IProfileObjectProvider)this.activeSegment.Filling, Resources.Strings.strFrameProfile, false);
      this.ctlConnectorProfile.Initialize(this.activeSegment.Handrail.ConnectorProfile, this.activeSegment.Handrail.ConnectorProfileType, this.activeSegment.Handrail.ConnectorProfileFile, Resources.Strings.strConnectorProfile, false);
      this.ctlHandrailProfile.Initialize(this.activeSegment.Handrail.Profile, this.activeSegment.Handrail.ProfileType, "", Resources.Strings.strHandrailProfile, false);
      // Terrain paths hide the frame profiles page.
      if (this.renderPostProperties.PlaneType == PathPlaneType.Terrain)
        this.pageFrameProfiles.Visible = false;
      this.ctlPoleProfile.Initialize((IProfileObjectProvider)this.activeSegment.Pole, "", false);
      this.ctlSolidFrameProfile.Initialize((IProfileObjectProvider)this.activeSegment.Filling, Resources.Strings.strFrameProfile, false);
    }

    /// <summary>
    /// Moves data in both directions: false loads the model into the controls, and true saves the
    /// controls into the model. Both then continue through the shared enable logic and the preview
    /// rebuild. The updatingDialogData flag stops the control changes made here from calling back
    /// into this method, and it is cleared at the end and on the NoData return.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      if (this.updatingDialogData)
        return UpdateDialogDataResult.None;
      this.updatingDialogData = true;
      if (null == this.renderPostProperties)
      {
        this.updatingDialogData = false;
        return UpdateDialogDataResult.NoData;
      }

      UpdateDialogDataResult result;
      // The two bar grids are fetched once and used by the load branch, the save branch and the
      // enable logic below.
      RailingBarGrid verticalBars = this.activeSegment.Filling.VerticalGrid;
      RailingBarGrid horizontalBars = this.activeSegment.Filling.HorizontalGrid;
      if (!updateDialogData)
      {
        // Load branch: copies the model into the controls. Radio pairs are always set as
        // complements, so exactly one of each pair ends up checked.
        this.optWithSegments.Checked = this.renderPostProperties.WithSegments;
        this.optWithoutSegments.Checked = !this.renderPostProperties.WithSegments;

        this.chkAverage.Checked = this.renderPostProperties.AverageSegmentLength;

        this.optUseNextLargest.Checked = this.renderPostProperties.UseNextLargestSegSize;
        this.optUseSmallest.Checked = !this.renderPostProperties.UseNextLargestSegSize;

        // The incomplete flag is shown only for a segment other than DefaultSegment that the user
        // has changed.
        this.chkUncomplete.Checked = (this.activeSegment != this.renderPostProperties.DefaultSegment)
                                     && this.activeSegment.UserChanged;
        this.chkUserChanged.Checked = this.renderPostProperties.UserChanged;

        // Maps the plane type onto two checkboxes: Plane clears both, Inclined sets both, and
        // Terrain sets only the non-planar box. The save branch reverses this mapping.
        this.chkNonPlanar.Checked = this.renderPostProperties.PlaneType != PathPlaneType.Plane;
        this.chkInclined.Checked = this.renderPostProperties.PlaneType == PathPlaneType.Inclined;

        this.chkBase.Checked = this.activeSegment.Pole.WithBase;
        this.nedPoleBaseZ.Value = this.activeSegment.Pole.BaseSize.z;
        this.nedPoleBaseY.Value = this.activeSegment.Pole.BaseSize.y;
        this.nedPoleBaseX.Value = this.activeSegment.Pole.BaseSize.x;
        this.optBaseElliptic.Checked = this.activeSegment.Pole.BaseType == ProfileType.Elliptic;
        this.optBaseRectangular.Checked = this.activeSegment.Pole.BaseType == ProfileType.Rectangular;

        this.optTypeVertical.Checked = this.activeSegment.Filling.FillingType == FillingType.VerticalBars;
        this.optTypeHorizontal.Checked = this.activeSegment.Filling.FillingType == FillingType.HorizontalBars;
        this.optTypeGrid.Checked = this.activeSegment.Filling.FillingType == FillingType.Matrix;
        this.optTypeSolid.Checked = this.activeSegment.Filling.FillingType == FillingType.Solid;

        this.chkSolidFastener.Checked
          = this.activeSegment.Filling.SolidFilling.FastenerLayout != FastenerType.None;
        this.chkSolidFromTexture.Checked
          = this.activeSegment.Filling.SolidFilling.FillingFromTexture;

        this.nedSegmentHeight.Value = this.renderPostProperties.Height;
        this.nedSegmentLength.Value = this.renderPostProperties.SegmentLength;
        this.nedDistance.Value = this.renderPostProperties.Distance;
        this.nedDistanceToLevel.Value = this.renderPostProperties.DistanceToLevel;
        this.chkHandrail.Checked = this.renderPostProperties.WithHandrail;
        // Each pole option flag gets its own checkbox.
        this.chkPoleProtruding.Checked = this.renderPostProperties.PoleOptions.HasFlag(PoleSettings.Protruding);
        this.chkHexagons.Checked = this.renderPostProperties.PoleOptions.HasFlag(PoleSettings.Hexagonal);
        this.chkPoleOnly.Checked = this.renderPostProperties.PoleOptions.HasFlag(PoleSettings.PoleOnly);

        this.nedSolidOffsetX.Value = this.activeSegment.Filling.SolidFilling.Offset.x;
        this.nedSolidOffsetY.Value = this.activeSegment.Filling.SolidFilling.Offset.y;
        this.nedSolidOffsetZ.Value = this.activeSegment.Filling.SolidFilling.Offset.z;
        this.nedSolidFrameOffsetY.Value = this.activeSegment.Filling.SolidFilling.FrameOffset.y;
        this.nedSolidFrameOffsetZ.Value = this.activeSegment.Filling.SolidFilling.FrameOffset.z;
        this.nedSolidThickness.Value = this.activeSegment.Filling.SolidFilling.Size.y;
        // Filling width is the full filling width minus the solid offset; for example 1.84 - 0.05
        // gives 1.79.
        this.nedSFrameFillingWidth.Value = this.activeSegment.Filling.Size.x
                                           - this.activeSegment.Filling.SolidFilling.Offset.x;
        this.nedSFrameFillingHeight.Value = this.activeSegment.Filling.Size.z
                                            - this.activeSegment.Filling.SolidFilling.Offset.y;

        this.optSolidFrameMirrored.Checked
          = this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Mirrored;
        this.optSolidFrameStandard.Checked
          = this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Standard;
        this.optSolidFrameUpright.Checked
          = this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Upright;

        this.chkSolidFollowTerrain.Checked = this.activeSegment.Filling.SolidFilling.BottomCrossbarFollowTerrain;

        this.nedVBarDistance.Value = verticalBars.AverageDistance;
        this.nedVBarOffsetZ.Value = verticalBars.Offset.z;
        this.chkVBarOffsetTop.Checked = verticalBars.WithOffsetTop;
        this.chkVFastener.Checked = verticalBars.WithFastener;
        this.nedVBarOffsetX.Value = verticalBars.Offset.x;
        this.nedVBarOffsetY.Value = verticalBars.Offset.y;
        // The same editor was set from AverageDistance a few lines above; this later value is the
        // one that stays.
        this.nedVBarDistance.Value = verticalBars.Distance;
        this.optVFrameMirrored.Checked = verticalBars.FrameLayout == FrameType.Mirrored;
        this.optVFrameStandard.Checked = verticalBars.FrameLayout == FrameType.Standard;
        this.optVFrameUpright.Checked = verticalBars.FrameLayout == FrameType.Upright;
        this.chkVOffsetX.Checked = verticalBars.WithOffsetX;
        this.chkVOffsetY.Checked = verticalBars.WithOffsetY;
        this.chkVBarAverage.Checked = verticalBars.Average;
        // A positive BarsCount means count mode; BarsNumChanged stores -1 when distance mode is
        // chosen.
        this.optVBarCount.Checked = verticalBars.BarsCount > 0;
        this.optVBarDistance.Checked = !this.optVBarCount.Checked;
        this.nedVFastenerHeight.Value = verticalBars.FastenerHeight;
        // Vertical follow-terrain is shown checked only when the horizontal grid is also mirrored.
        this.chkVFollowTerrain.Checked = verticalBars.BottomCrossbarFollowTerrain
                                         && horizontalBars.FrameLayout == FrameType.Mirrored;

        this.chkHFastener.Checked = horizontalBars.WithFastener;
        this.chkHBarAverage.Checked = horizontalBars.Average;
        this.optHBarCount.Checked = !verticalBars.Average;
        this.optHBarDistance.Checked = !this.optHBarCount.Checked;
        this.nedHBarAverageDistance.Value = horizontalBars.AverageDistance;
        this.nedHBarOffsetZ.Value = horizontalBars.Offset.z;
        this.nedHBarOffsetY.Value = horizontalBars.Offset.y;
        this.nedHBarOffsetX.Value = horizontalBars.Offset.x;
        this.nedHFastenerHeight.Value = horizontalBars.FastenerHeight;
        this.nedHBarOverhangEnd.Value = horizontalBars.BarOverhang[1];
        this.nedHBarOverhangStart.Value = horizontalBars.BarOverhang[0];
        this.optHFrameMirrored.Checked = horizontalBars.FrameLayout == FrameType.Mirrored;
        this.optHFrameStandard.Checked = horizontalBars.FrameLayout == FrameType.Standard;
        this.optHFrameUpright.Checked = horizontalBars.FrameLayout == FrameType.Upright;
        this.chkHOffsetX.Checked = horizontalBars.WithOffsetX;
        this.chkHFollowTerrain.Checked = horizontalBars.BottomCrossbarFollowTerrain;

        this.nedHandRailHeight.Value = this.activeSegment.Handrail.OffsetZ;
        this.optWithConnector.Checked = this.activeSegment.Handrail.WithConnector;
        this.optWithoutConnector.Checked = !this.activeSegment.Handrail.WithConnector;
        this.chkUseObject3D.Checked = this.renderPostProperties.UseSegmentObject3D;

        // A Matrix filling disables the vertical offset and fastener controls; the enable section
        // further down assigns some of these controls again, and its assignment is the one that
        // takes effect.
        bool notMatrix = !(this.activeSegment.Filling.FillingType == FillingType.Matrix);
        this.chkVOffsetY.Enabled = notMatrix;
        this.chkVBarOffsetTop.Enabled = notMatrix;
        this.chkVOffsetX.Enabled = notMatrix;
        this.nedVBarOffsetZ.Enabled = notMatrix;
        this.nedVBarOffsetX.Enabled = notMatrix;
        this.nedVBarOffsetY.Enabled = notMatrix;
        this.chkVFastener.Enabled = notMatrix;
        result = UpdateDialogDataResult.Loaded;
      }
      else
      {
        // Save branch: writes the controls back into the properties and the active segment.
        this.renderPostProperties.WithSegments = this.optWithSegments.Checked;
        this.renderPostProperties.WithHandrail = this.chkHandrail.Checked;

        this.renderPostProperties.UserChanged = this.chkUserChanged.Checked;
        this.renderPostProperties.UseSegmentObject3D = this.chkUseObject3D.Checked;
        this.renderPostProperties.SegmentLength = this.nedSegmentLength.Value;
        this.renderPostProperties.Distance = this.nedDistance.Value;
        this.renderPostProperties.DistanceToLevel = this.nedDistanceToLevel.Value;
        this.renderPostProperties.Height = this.nedSegmentHeight.Value;
        // Unchecked non-planar gives Plane; otherwise the inclined box chooses Inclined or
        // Terrain.
        this.renderPostProperties.PlaneType = this.chkNonPlanar.Checked
                                    ? (this.chkInclined.Checked ? PathPlaneType.Inclined : PathPlaneType.Terrain)
                                    : PathPlaneType.Plane;
        // Only a segment other than the default carries its own incomplete flag.
        if ((this.activeSegment != this.renderPostProperties.DefaultSegment))
        {
          this.activeSegment.UserChanged = this.chkUncomplete.Checked;
        }
        // The pole options are rebuilt from scratch each time: Protruding or None first, then the
        // hexagon and pole-only flags are ORed in.
        this.renderPostProperties.PoleOptions = this.chkPoleProtruding.Checked ? PoleSettings.Protruding : PoleSettings.None;
        if (this.chkHexagons.Checked)
          this.renderPostProperties.PoleOptions |= PoleSettings.Hexagonal;
        if (this.chkPoleOnly.Checked)
          this.renderPostProperties.PoleOptions |= PoleSettings.PoleOnly;

        this.renderPostProperties.AverageSegmentLength = this.chkAverage.Checked;
        this.renderPostProperties.UseNextLargestSegSize = this.optUseNextLargest.Checked;

        // The segment width follows the segment length. The default segment's line is extended by
        // the difference between that width and its current length; for example a width of 2.5 and
        // a length of 2.0 pass 0.5.
        this.activeSegment.Width = this.renderPostProperties.SegmentLength;
        this.renderPostProperties.DefaultSegment.SegmentLine.Extend(0,
                                                                    this.activeSegment.Width
                                                                    - this.renderPostProperties.DefaultSegment.SegmentLine.Length);

        // If none of vertical, horizontal or grid is checked, the filling falls back to Solid.
        if (this.optTypeVertical.Checked)
        {
          this.activeSegment.Filling.FillingType = FillingType.VerticalBars;
        }
        else if (this.optTypeHorizontal.Checked)
        {
          this.activeSegment.Filling.FillingType = FillingType.HorizontalBars;
        }
        else if (this.optTypeGrid.Checked)
        {
          this.activeSegment.Filling.FillingType = FillingType.Matrix;
        }
        else
        {
          this.activeSegment.Filling.FillingType = FillingType.Solid;
        }

        // With the fastener box checked, a Standard fastener is used only for an Upright frame;
        // unchecked, only for a Mirrored one. Every other combination gives None. The layout read
        // here is the one stored before this save, because the new layout is written a few steps
        // later.
        this.activeSegment.Filling.SolidFilling.FastenerLayout = this.chkSolidFastener.Checked
                                                                     ? (this.activeSegment.Filling.
                                                                          SolidFilling.FrameLayout
                                                                        == FrameType.Upright
                                                                          ? FastenerType.Standard
                                                                          : FastenerType.None)
                                                                     : (this.activeSegment.Filling
                                                                          .SolidFilling.FrameLayout ==
                                                                        FrameType.Mirrored
                                                                          ? FastenerType.Standard
                                                                          : FastenerType.None);

        this.activeSegment.Filling.SolidFilling.Offset.x = this.nedSolidOffsetX.Value;
        this.activeSegment.Filling.SolidFilling.Offset.y = this.nedSolidOffsetY.Value;
        this.activeSegment.Filling.SolidFilling.Offset.z = this.nedSolidOffsetZ.Value;
        this.activeSegment.Filling.SolidFilling.FrameOffset.y = this.nedSolidFrameOffsetY.Value;
        this.activeSegment.Filling.SolidFilling.FrameOffset.z = this.nedSolidFrameOffsetZ.Value;
        // Solid frame layout priority: Mirrored, then Standard, otherwise Upright.
        this.activeSegment.Filling.SolidFilling.FrameLayout = this.optSolidFrameMirrored.Checked ? FrameType.Mirrored : (this.optSolidFrameStandard.Checked ? FrameType.Standard : FrameType.Upright);
        this.activeSegment.Filling.SolidFilling.Size.y = this.nedSolidThickness.Value;
        this.activeSegment.Filling.SolidFilling.FillingFromTexture = this.chkSolidFromTexture.Checked;
        this.activeSegment.Filling.SolidFilling.Texture = this.cfsSolidTexture.File;
        this.activeSegment.Filling.SolidFilling.BottomCrossbarFollowTerrain = this.chkSolidFollowTerrain.Checked;

        horizontalBars.WithFastener = this.chkHFastener.Checked;
        // Horizontal frame priority: Standard, then Mirrored, otherwise Upright.
        horizontalBars.FrameLayout = this.optHFrameStandard.Checked ? FrameType.Standard : (this.optHFrameMirrored.Checked ? FrameType.Mirrored : FrameType.Upright);
        horizontalBars.Average = this.chkHBarAverage.Checked;
        horizontalBars.WithOffsetX = this.chkHOffsetX.Checked;
        horizontalBars.Offset.x = this.nedHBarOffsetX.Value;
        horizontalBars.Offset.y = this.nedHBarOffsetY.Value;
        horizontalBars.Offset.z = this.nedHBarOffsetZ.Value;
        horizontalBars.Distance = this.nedHBarDistance.Value;
        horizontalBars.FastenerHeight = this.nedHFastenerHeight.Value;
        horizontalBars.BarOverhang[1] = this.nedHBarOverhangEnd.Value;
        horizontalBars.BarOverhang[0] = this.nedHBarOverhangStart.Value;
        horizontalBars.BottomCrossbarFollowTerrain = this.chkHFollowTerrain.Checked;

        // v bars
        verticalBars.WithFastener = this.chkVFastener.Checked;
        // Vertical frame priority differs: Mirrored, then Upright, otherwise Standard.
        verticalBars.FrameLayout = this.optVFrameMirrored.Checked ? FrameType.Mirrored : (this.optVFrameUpright.Checked ? FrameType.Upright : FrameType.Standard);
        verticalBars.Average = this.chkVBarAverage.Checked;
        verticalBars.WithOffsetX = this.chkVOffsetX.Checked;
        verticalBars.WithOffsetY = this.chkVOffsetY.Checked;
        verticalBars.Offset.x = this.nedVBarOffsetX.Value;
        verticalBars.Offset.y = this.nedVBarOffsetY.Value;
        verticalBars.Offset.z = this.nedVBarOffsetZ.Value;
        verticalBars.WithOffsetTop = this.chkVBarOffsetTop.Checked;
        verticalBars.Distance = this.nedVBarDistance.Value;
        verticalBars.FastenerHeight = this.nedVFastenerHeight.Value;
        verticalBars.BottomCrossbarFollowTerrain = this.chkVFollowTerrain.Checked;

        // The handrail settings are written only when the fence has a handrail.
        if (this.renderPostProperties.WithHandrail)
        {
          // The handrail height is remembered so that any change can be passed on to the pole and
          // the filling below.
          double prevHandrailHeight = this.activeSegment.Handrail.Height;

          this.activeSegment.Handrail.WithConnector = this.optWithConnector.Checked;
          this.activeSegment.Handrail.OffsetZ = this.nedHandRailHeight.Value;
          // Keeps the handrail offset just below the segment height. For example, a height of 1.0
          // with 1.2 entered gives 0.99999, and the editor is updated to show that value.
          if (this.activeSegment.Handrail.OffsetZ > this.activeSegment.Height - 1e-5)
          {
            this.activeSegment.Handrail.OffsetZ = this.activeSegment.Height - 1e-5;
            this.nedHandRailHeight.Value = this.activeSegment.Handrail.OffsetZ;
          }

          // When the handrail height changed by more than 1e-5, the pole and filling heights move
          // by the opposite amount, and the handrail is placed at the new pole top. For example,
          // 0.10 going to 0.15 lowers both by 0.05.
          if (Math.Abs(prevHandrailHeight - this.activeSegment.Handrail.Height) > 1e-5)
          {
            this.activeSegment.Pole.Size.z += prevHandrailHeight
                                              - this.activeSegment.Handrail.Height;
            this.activeSegment.Filling.Size.z += prevHandrailHeight
                                               - this.activeSegment.Handrail.Height;
            this.activeSegment.Handrail.Position.z = this.activeSegment.Pole.Size.z;
          }
        }

        this.activeSegment.Pole.WithBase = this.chkBase.Checked;
        this.activeSegment.Pole.BaseSize.z = this.nedPoleBaseZ.Value;
        this.activeSegment.Pole.BaseSize.y = this.nedPoleBaseY.Value;
        this.activeSegment.Pole.BaseSize.x = this.nedPoleBaseX.Value;
        // Base shape priority: Elliptic, then Rectangular, otherwise Hexagonal.
        this.activeSegment.Pole.BaseType = this.optBaseElliptic.Checked ? ProfileType.Elliptic
                                                                        : (this.optBaseRectangular.Checked ? ProfileType.Rectangular : ProfileType.Hexagonal);

        this.tfsTextureTransformSegment.Enabled = true;

        result = UpdateDialogDataResult.Saved;
      }

      // Enable / Disable stuff
      this.chkHexagons.Enabled = this.chkPoleProtruding.Checked;
      this.chkPoleOnly.Enabled = this.chkPoleProtruding.Checked;
      this.plSegments.Enabled = this.optWithSegments.Enabled;
      this.chkAverage.Enabled = this.optWithSegments.Checked;
      // The object-file selectors need the 3D-object checkbox to be both checked and enabled; the
      // browse buttons only need it checked.
      this.cfsObjFile.Enabled = this.chkUseObject3D.Checked && this.chkUseObject3D.Enabled;
      this.cfsFinalFile.Enabled = this.chkUseObject3D.Checked && this.chkUseObject3D.Enabled;
      this.btnBrowse.Enabled = this.chkUseObject3D.Checked;
      this.btnBrowse2.Enabled = this.chkUseObject3D.Checked;

      // The handrail offset editor is usable only when the handrail has a connector.
      if (this.renderPostProperties.WithHandrail)
      {
        this.nedHandRailHeight.Enabled = this.activeSegment.Handrail.WithConnector;
      }

      // Using a segment object disables the quick and current-segment tabs.
      this.pageFast.Enabled = !this.chkUseObject3D.Checked;
      this.pageCurrentSegment.Enabled = !this.chkUseObject3D.Checked;
      this.nedVBarOffsetX.Enabled = this.chkVOffsetX.Checked && verticalBars.FrameLayout == FrameType.Upright;
      this.chkVOffsetX.Enabled = verticalBars.FrameLayout == FrameType.Upright;
      this.nedVBarOffsetY.Enabled = this.chkVOffsetY.Checked;
      // Follow-terrain options appear only on terrain paths with a Mirrored frame.
      this.chkVFollowTerrain.Enabled = this.renderPostProperties.PlaneType == PathPlaneType.Terrain && verticalBars.FrameLayout == FrameType.Mirrored;
      // Once the user has changed the fence, the plane type is locked, and averaging and segment
      // length are disabled.
      this.chkNonPlanar.Enabled = !this.renderPostProperties.UserChanged;
      this.chkInclined.Enabled = !this.renderPostProperties.UserChanged && this.chkNonPlanar.Checked;
      this.chkAverage.Enabled = !this.chkUserChanged.Checked;
      this.optUseNextLargest.Enabled = this.chkAverage.Checked && this.chkAverage.Enabled;
      this.optUseSmallest.Enabled = this.chkAverage.Checked && this.chkAverage.Enabled;
      this.nedSegmentLength.Enabled = this.optWithSegments.Checked && !this.chkUserChanged.Checked;
      this.lblSegmentLength.Enabled = !this.chkUserChanged.Checked;

      // The horizontal count and distance editors are refreshed from the grid. Their enabled state
      // comes from the count/distance radio buttons, which override the bar-position test just
      // above.
      this.nedHBarCount.Value = horizontalBars.BarsCount;
      this.nedHBarCount.Enabled = horizontalBars.BarPositions.Count > 0;
      this.nedHBarOffsetZ.Enabled = horizontalBars.FrameLayout != FrameType.Standard || this.activeSegment.Filling.FillingType == FillingType.Matrix;
      this.nedHBarAverageDistance.Value = horizontalBars.AverageDistance;
      this.nedHBarDistance.Value = horizontalBars.Distance;
      this.nedHFastenerHeight.Enabled = this.chkHFastener.Checked;
      this.chkHFollowTerrain.Enabled = this.renderPostProperties.PlaneType == PathPlaneType.Terrain && horizontalBars.FrameLayout == FrameType.Mirrored;
      this.chkHexagons.Enabled = !this.chkUseObject3D.Checked;
      this.chkPoleOnly.Enabled = !this.chkUseObject3D.Checked;
      this.nedHBarOverhangEnd.Enabled = horizontalBars.FrameLayout != FrameType.Standard;
      this.nedHBarCount.Enabled = this.optHBarCount.Checked;
      this.nedHBarDistance.Enabled = this.optHBarDistance.Checked;

      // The vertical offset editor depends only on the offset-top box, overriding the earlier
      // Matrix test.
      this.nedVBarOffsetZ.Enabled = this.chkVBarOffsetTop.Checked;
      // The vertical count editor shows the actual number of bar positions, and the count/distance
      // choice is derived again from BarsCount.
      this.nedVBarCount.Value = verticalBars.BarPositions.Count;
      this.nedVBarDistance.Value = verticalBars.Distance;
      this.nedVBarAverageDistance.Value = verticalBars.AverageDistance;
      this.optVBarCount.Checked = verticalBars.BarsCount > 0;
      this.optVBarDistance.Checked = !this.optVBarCount.Checked;
      this.nedVBarDistance.Enabled = !this.optVBarCount.Checked;
      this.nedVBarCount.Enabled = !this.optVBarDistance.Checked;
      this.nedVFastenerHeight.Enabled = this.chkVFastener.Checked;

      // Solid options depend on the solid frame layout: the fastener and frame group only for
      // Upright, the X offset when not Standard, and the Y and Z offsets when not Upright.
      this.chkSolidFastener.Enabled = this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Upright;
      this.nedSolidOffsetX.Enabled = this.activeSegment.Filling.SolidFilling.FrameLayout != FrameType.Standard;
      this.nedSolidOffsetZ.Enabled = !(this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Upright);
      this.nedSolidOffsetY.Enabled = !(this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Upright);
      this.cfsSolidTexture.Enabled = this.chkSolidFromTexture.Checked;
      this.chkSolidFollowTerrain.Enabled = this.renderPostProperties.PlaneType == PathPlaneType.Terrain && horizontalBars.FrameLayout == FrameType.Mirrored;
      this.grpSolidFrame.Enabled = this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Upright;
      this.chkVFastener.Enabled = verticalBars.FrameLayout == FrameType.Upright;
      this.chkHFastener.Enabled = horizontalBars.FrameLayout == FrameType.Upright;

      // An extruded pole profile disables the pole group.
      this.grpPole.Enabled = !(this.activeSegment.Pole.ProfileType == ProfileType.Extruded);
      this.plBase.Enabled = this.chkBase.Checked;
      // A wall-fixed pole rotates the meaning of the three base-size labels: Z becomes length, Y
      // height and X width.
      this.lblPoleBaseZ.Text = this.activeSegment.Pole.FixedAtWall ? Resources.Strings.strLength : Resources.Strings.strHeight;
      this.lblPoleBaseY.Text = this.activeSegment.Pole.FixedAtWall ? Resources.Strings.strHeight : Resources.Strings.strWidth;
      this.lblPoleBaseX.Text = this.activeSegment.Pole.FixedAtWall ? Resources.Strings.strWidth : Resources.Strings.strLength;
      this.lblSolidBottomDistance.Text =
        this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Upright
          ? Resources.Strings.strDistanceFrameBottom
          : Resources.Strings.strDistanceBottom;
      this.lblSolidTopDistance.Text = this.activeSegment.Filling.SolidFilling.FrameLayout == FrameType.Upright
                           ? Resources.Strings.strDistanceFrameHandrail
                           : Resources.Strings.strDistanceHandrail;
      this.grpHandrail.Enabled = this.renderPostProperties.WithHandrail;
      this.ctlHandrailProfile.Enabled = this.renderPostProperties.WithHandrail;
      this.ctlConnectorProfile.Enabled = this.renderPostProperties.WithHandrail;
      // The handrail checkbox is disabled on terrain paths.
      this.chkHandrail.Enabled = !(this.renderPostProperties.PlaneType == PathPlaneType.Terrain);

      // Enables the tabs and profile controls that belong to the current fill type. The standard
      // and upright horizontal frames are offered only on planar paths.
      switch (this.activeSegment.Filling.FillingType)
      {
        case FillingType.Matrix:
          this.pageH.Enabled = true;
          this.pageV.Enabled = true;
          this.pageSolid.Enabled = false;
          this.optVFrameStandard.Enabled = true;
          this.optVFrameMirrored.Enabled = true;
          this.optVFrameUpright.Enabled = true;
          this.optVFrameStandard.Enabled = true;
          this.ctlVFrameProfile.Enabled = true;
          this.ctlVBarProfile.Enabled = true;
          this.grpBars.Enabled = true;
          this.grpHProfiles.Enabled = true;
          this.ctlHBarProfile.Enabled = true;
          this.ctlHFrameProfile.Enabled = true;
          this.optHFrameStandard.Enabled = this.renderPostProperties.PlaneType == PathPlaneType.Plane;
          this.optHFrameMirrored.Enabled = true;
          this.optHFrameUpright.Enabled = this.renderPostProperties.PlaneType == PathPlaneType.Plane;
          this.grpHProfiles.Enabled = true;
          this.grpSolidFrame.Enabled = false;
          break;
        case FillingType.HorizontalBars:
          this.ctlVFrameProfile.Enabled = false;
          this.ctlVBarProfile.Enabled = false;
          this.grpBars.Enabled = false;
          this.optVFrameMirrored.Enabled = false;
          this.optVFrameUpright.Enabled = false;
          this.optVFrameStandard.Enabled = true;
          this.grpSolidFilling.Enabled = false;
          this.grpSolidTexture.Enabled = false;
          this.ctlSolidFrameProfile.Enabled = false;
          this.grpSolidFrame.Enabled = false;
          this.optSolidFrameStandard.Enabled = false;
          this.optSolidFrameMirrored.Enabled = false;
          this.optSolidFrameUpright.Enabled = false;
          this.grpHProfiles.Enabled = true;
          this.ctlHBarProfile.Enabled = true;
          this.ctlHFrameProfile.Enabled = true;
          this.optHFrameStandard.Enabled = this.renderPostProperties.PlaneType == PathPlaneType.Plane;
          this.optHFrameMirrored.Enabled = true;
          this.optHFrameUpright.Enabled = this.renderPostProperties.PlaneType == PathPlaneType.Plane;
          break;
        case FillingType.VerticalBars:
          this.grpHProfiles.Enabled = false;
          this.ctlHBarProfile.Enabled = false;
          this.ctlHFrameProfile.Enabled = false;
          this.optHFrameStandard.Enabled = false;
          this.optHFrameMirrored.Enabled = false;
          this.optHFrameUpright.Enabled = false;
          this.grpSolidFilling.Enabled = false;
          this.grpSolidTexture.Enabled = false;
          this.ctlSolidFrameProfile.Enabled = false;
          this.grpSolidFrame.Enabled = false;
          this.optSolidFrameStandard.Enabled = false;
          this.optSolidFrameMirrored.Enabled = false;
          this.optSolidFrameUpright.Enabled = false;
          this.optVFrameMirrored.Enabled = true;
          this.optVFrameUpright.Enabled = true;
          this.optVFrameStandard.Enabled = true;
          this.ctlVFrameProfile.Enabled = true;
          this.ctlVBarProfile.Enabled = true;
          this.grpBars.Enabled = true;
          break;
        case FillingType.Solid:
          this.grpSolidFilling.Enabled = true;
          this.grpSolidTexture.Enabled = true;
          this.ctlSolidFrameProfile.Enabled = true;
          this.grpSolidFrame.Enabled = true;
          this.optSolidFrameStandard.Enabled = true;
          this.optSolidFrameMirrored.Enabled = true;
          this.optSolidFrameUpright.Enabled = true;
          this.grpHProfiles.Enabled = false;
          this.ctlHBarProfile.Enabled = false;
          this.ctlHFrameProfile.Enabled = false;
          this.optHFrameStandard.Enabled = false;
          this.optHFrameMirrored.Enabled = false;
          this.optHFrameUpright.Enabled = false;
          this.optVFrameMirrored.Enabled = false;
          this.optVFrameUpright.Enabled = false;
          this.optVFrameStandard.Enabled = false;
          this.ctlVFrameProfile.Enabled = false;
          this.ctlVBarProfile.Enabled = false;
          this.grpBars.Enabled = false;
          break;
      }

      // These checkboxes mirror the fill type. The checked one is disabled so it cannot be
      // cleared, and checking another one switches the type through OnDialogPageChanged.
      this.chkTypeHorizontal.Checked = this.activeSegment.Filling.FillingType == FillingType.HorizontalBars;
      this.chkTypeVertical.Checked = this.activeSegment.Filling.FillingType == FillingType.VerticalBars;
      this.chkTypeSolid.Checked = this.activeSegment.Filling.FillingType == FillingType.Solid;
      this.chkTypeHorizontal.Enabled = !this.chkTypeHorizontal.Checked;
      this.chkTypeVertical.Enabled = !this.chkTypeVertical.Checked;
      this.chkTypeSolid.Enabled = !this.chkTypeSolid.Checked;

      // The camera is saved before the scene is cleared so that the same view can be restored
      // after the rebuild.
      double angleX = this.pvwRender.Camera.Phi;
      double angleY = this.pvwRender.Camera.Psi;
      Vector3 cameraPosition = new Vector3(this.pvwRender.Camera.Position);
      Vector3 cameraTarget = new Vector3(this.pvwRender.Camera.Target);
      Vector3 cameraDirection = new Vector3(this.pvwRender.Camera.Direction);
      double cameraFieldOfView = this.pvwRender.Camera.FieldOfView;

      this.pvwRender.ClearScene();

      // The grid is rebuilt from the updated filling before the preview segment is built from it.
      this.activeSegment.Filling.CreateOrUpdateGrid();

      this.renderPostProperties.Materials.UpdateVisuMaterials(this.visualizationMaterials);

      ISceneNode renderPost = BaseRailing.ConstructPreviewSegment(this.renderPostProperties,
                                                                  this.visualizationMaterials,
                                                                  this.renderPostProperties.TextureTransformList,
                                                                  this.public_is_first_preview);
      // The first-preview flag applies to one build only.
      this.public_is_first_preview = false;
      this.pvwRender.Scene.AddObject(renderPost);
      this.pvwRender.CurrentObject = renderPost;
      this.pvwRender.ShowAll();

      // After the first draw the saved camera is restored. On the first draw the zoom is halved
      // and both angles are reset to zero.
      if (this.log)
      {
        this.pvwRender.Camera.Phi = angleX;
        this.pvwRender.Camera.Psi = angleY;
        this.pvwRender.Camera.Position.CopyValuesFrom(cameraPosition);
        this.pvwRender.Camera.Target.CopyValuesFrom(cameraTarget);
        this.pvwRender.Camera.Direction.CopyValuesFrom(cameraDirection);
        this.pvwRender.Camera.FieldOfView = cameraFieldOfView;
      }
      else
      {
        this.pvwRender.Zoom /= 2;
        this.pvwRender.Camera.Phi = 0;
        this.pvwRender.Camera.Psi = 0;
      }
      this.pvwRender.Redraw();
      // From now on every rebuild keeps the user's view.
      this.log = true;

      this.updatingDialogData = false;

      return result;
    }

    /// <summary>
    /// Handles generic control changes. It ignores calls made during an update, and a fill-type
    /// radio button that has just been cleared, so only the newly checked button of that group
    /// continues. The previous flag value is restored afterwards instead of being cleared.
    /// </summary>
    protected override void OnDialogPageChanged(object sender, EventArgs e)
    {
      if (this.updatingDialogData)
        return;

      if ((sender == this.optTypeHorizontal && !this.optTypeHorizontal.Checked)
          || (sender == this.optTypeVertical && !this.optTypeVertical.Checked)
          || (sender == this.optTypeSolid && !this.optTypeSolid.Checked)
          || (sender == this.optTypeGrid && !this.optTypeGrid.Checked))
        return;

      bool tmp = this.updatingDialogData;
      this.updatingDialogData = true;

      // A new handrail profile resizes the handrail from the profile's bounding box. The pole then
      // fills the remaining height, and the handrail sits on the pole top plus its offset.
      if (sender == this.ctlHandrailProfile)
      {
        this.activeSegment.Handrail.Size.z =
          this.activeSegment.Handrail.Profile.GetBBox().Height;
        this.activeSegment.Handrail.Size.y =
          this.activeSegment.Handrail.Profile.GetBBox().Width;

        this.activeSegment.Pole.Size.z = this.renderPostProperties.Height
                                         - this.activeSegment.Handrail.Height;
        this.activeSegment.Handrail.Position.z = this.activeSegment.Pole.Size.z
                                                 + this.activeSegment.Handrail.OffsetZ;
      }
      // Switching the handrail on shortens the pole and the filling by the handrail height;
      // switching it off gives them the full segment height.
      if (sender == this.chkHandrail)
      {
        this.activeSegment.Pole.Size.z = this.chkHandrail.Checked
                                           ? this.activeSegment.Height
                                             - this.activeSegment.Handrail.Height
                                           : this.activeSegment.Height;
        this.activeSegment.Filling.Size.z = this.activeSegment.Pole.Size.z;
        this.activeSegment.Handrail.Position.z = this.activeSegment.Pole.Size.z;
      }
      // The fill type can come from either the type checkboxes or the radio buttons; only a
      // control that is now checked changes it.
      if (sender == this.chkTypeHorizontal
          && this.chkTypeHorizontal.Checked)
      {
        this.activeSegment.Filling.FillingType = FillingType.HorizontalBars;
      }
      else if (sender == this.chkTypeVertical
               && this.chkTypeVertical.Checked)
      {
        this.activeSegment.Filling.FillingType = FillingType.VerticalBars;
      }
      else if (sender == this.chkTypeSolid
               && this.chkTypeSolid.Checked)
      {
        this.activeSegment.Filling.FillingType = FillingType.Solid;
      }
      else if (sender == this.optTypeHorizontal
               && this.optTypeHorizontal.Checked)
      {
        this.activeSegment.Filling.FillingType = FillingType.HorizontalBars;
      }
      else if (sender == this.optTypeVertical
               && this.optTypeVertical.Checked)
      {
        this.activeSegment.Filling.FillingType = FillingType.VerticalBars;
      }
      else if (sender == this.optTypeSolid
               && this.optTypeSolid.Checked)
      {
        this.activeSegment.Filling.FillingType = FillingType.Solid;
      }
      else if (sender == this.optTypeGrid
               && this.optTypeGrid.Checked)
      {
        this.activeSegment.Filling.FillingType = FillingType.Matrix;
      }
      // The four radio buttons are resynchronized from the stored type, so exactly one matches it.
      this.optTypeHorizontal.Checked = this.activeSegment.Filling.FillingType == FillingType.HorizontalBars;
      this.optTypeSolid.Checked = this.activeSegment.Filling.FillingType == FillingType.Solid;
      this.optTypeVertical.Checked = this.activeSegment.Filling.FillingType == FillingType.VerticalBars;
      this.optTypeGrid.Checked = this.activeSegment.Filling.FillingType == FillingType.Matrix;

      // Turning texture-based filling on or off reloads or clears the solid texture.
      if (sender == this.chkSolidFromTexture)
      {
        this.SolidFrameTextureChanged(this.cfsSolidTexture.File);
      }

      this.updatingDialogData = tmp;
      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// Handles profile changes. The bounding box always comes from the filling profile, whichever
    /// frame control raised the event.
    /// </summary>
    private void OnHandrailProfileChanged(object sender, EventArgs e)
    {
      if (this.updatingDialogData)
        return;

      BBox2 bbox = this.activeSegment.Filling.Profile.GetBBox();

      if (sender == this.ctlHFrameProfile)
      {
        this.activeSegment.Filling.HorizontalGrid.FrameSize.x = bbox.Width;
        this.activeSegment.Filling.HorizontalGrid.FrameSize.y = bbox.Height;
      }
      else if (sender == this.ctlVFrameProfile)
      {
        this.activeSegment.Filling.VerticalGrid.FrameSize.x = bbox.Width;
        this.activeSegment.Filling.VerticalGrid.FrameSize.y = bbox.Height;
      }

      // A connector profile change copies only the chosen profile type into the handrail.
      if (sender == this.ctlConnectorProfile)
      {
        this.activeSegment.Handrail.ConnectorProfileType = this.ctlConnectorProfile.ProfileType;
      }

      // A new pole profile makes the filling span the segment width minus two pole widths; for
      // example 2.0 - 2 × 0.08 gives 1.84. The solid filling gets the same width.
      if (sender == this.ctlPoleProfile)
      {
        Vector3 wallSize = new Vector3(this.activeSegment.Width, this.activeSegment.Depth,
                                       this.activeSegment.Height);
        wallSize.x -= this.activeSegment.Pole.Size.x * 2;
        this.activeSegment.Filling.Size.x = wallSize.x;
        this.activeSegment.Filling.SolidFilling.Size.x = wallSize.x;
      }

      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// The X editor holds the total side margin, so each side receives half of it; the Y editor
    /// sets the solid filling's Z offset. For example, 0.1 with a filling width of 1.84 gives an
    /// offset of 0.05 and a width of 1.74.
    /// </summary>
    private void SolidMaterialChanged(object sender, EventArgs e)
    {
      this.activeSegment.Filling.SolidFilling.Offset.x = this.nedSolidOffsetX.Value / 2;

      this.activeSegment.Filling.SolidFilling.Offset.z = this.nedSolidOffsetY.Value;

      this.nedSFrameFillingWidth.Value = this.activeSegment.Filling.Size.x
                                         - this.activeSegment.Filling.SolidFilling.Offset.x * 2;
      this
        .nedSFrameFillingHeight.Value = this.activeSegment.Filling.Size.z
                                        - this.activeSegment.Filling.SolidFilling.Offset.z;

      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// Loads and scales the chosen bar object along a line from the origin. A horizontal bar is
    /// raised to the handrail offset only with a Standard frame, a handrail and a connector;
    /// otherwise it stays at 0.
    /// </summary>
    private void BarsLayoutChanged(object sender, EventArgs e)
    {
      if (sender == this.ctlHBarProfile)
      {
        double z = this.activeSegment.Filling.HorizontalGrid.FrameLayout == FrameType.Standard
                   && this.renderPostProperties.WithHandrail
                   && this.activeSegment.Handrail.WithConnector
                     ? this.activeSegment.Handrail.OffsetZ
                     : 0;
        this.activeSegment.Filling.HorizontalGrid.LoadAndScaleObject3D(
          this.ctlHBarProfile.ChangeFile,
          new Line3(Vector3.zeroVector,
                    new Vector3(this.activeSegment.Filling.HorizontalGrid.Size.x, 0, 0)),
          z,
          this.activeSegment.Filling.HorizontalGrid.ObjectNode);
      }
      else
      {
        // Vertical bars are lengthened by the pole width only when the pole options are exactly
        // Protruding; for example, Protruding combined with Hexagonal adds nothing.
        this.activeSegment.Filling.VerticalGrid.LoadAndScaleObject3D(
          this.ctlVBarProfile.ChangeFile,
          new Line3(Vector3.zeroVector,
                    new Vector3(this.activeSegment.Filling.VerticalGrid.Size.x
                                + (this.renderPostProperties.PoleOptions == PoleSettings.Protruding
                                     ? this.activeSegment.Pole.Width
                                     : 0), 0, 0)),
          0,
          this.activeSegment.Filling.VerticalGrid.ObjectNode);
      }

      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// Only extruded poles have a pole node to rebuild along the segment line.
    /// </summary>
    private void OnSSpointPlateTypeChanged(object sender, EventArgs e)
    {
      if (this.activeSegment.Pole.ProfileType == ProfileType.Extruded)
      {
        this.activeSegment.Pole.LoadPoleNode(this.activeSegment.SegmentLine, false);
      }

      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// Copies the bar count and distance settings into both grids. Count mode stores the editor's
    /// count with any fraction dropped, for example 4.7 becomes 4, and distance mode stores -1. A
    /// grid is rebuilt only when the fill type uses it.
    /// </summary>
    private void BarsNumChanged(object sender, EventArgs e)
    {
      if (this.updatingDialogData)
        return;
      this.updatingDialogData = true;

      RailingBarGrid horizontalBars = this.activeSegment.Filling.HorizontalGrid;
      horizontalBars.BarsCount = (int)(this.optHBarCount.Checked ? this.nedHBarCount.Value : -1);
      horizontalBars.Average = this.chkHBarAverage.Checked;
      if (this.optHBarDistance.Checked)
        horizontalBars.Distance = this.nedHBarDistance.Value;
      if (this.activeSegment.Filling.FillingType == FillingType.Matrix
          || this.activeSegment.Filling.FillingType == FillingType.HorizontalBars)
        horizontalBars.RebuildBars();

      RailingBarGrid verticalBars = this.activeSegment.Filling.VerticalGrid;
      verticalBars.Average = this.chkVBarAverage.Checked;
      verticalBars.BarsCount = (int)(this.optVBarCount.Checked ? this.nedVBarCount.Value : -1);
      if (this.optVBarDistance.Checked)
        verticalBars.Distance = this.nedVBarDistance.Value;
      if (this.activeSegment.Filling.FillingType == FillingType.Matrix
          || this.activeSegment.Filling.FillingType == FillingType.VerticalBars)
        verticalBars.RebuildBars();

      this.updatingDialogData = false;
      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// Completes the delayed construction: the controls are built only after the base
    /// post-initialization has run.
    /// </summary>
    public override void PostInitialize()
    {
      base.PostInitialize();
      this.InitializeComponent();
    }

    private void SegmentFileChanged(object sender, FileChangedEventArgs e)
    {
      LoadSegmentFile(e.FileName);
    }

    /// <summary>
    /// Loads a segment file through the custom fence loader chosen by file extension. If no loader
    /// matches or loading fails, fence stays null and nothing changes.
    /// </summary>
    private void LoadSegmentFile(string file)
    {
      FenceLoader loader = IOManager.IORegistry[AECManager.CustomFenceFileTypeID]?.FindLoaderByExtension(file) as FenceLoader;
      AECMaterialList addedMaterials = null;
      Transform3DList transformsList = null;
      FenceSegment fence = loader?.Load(file, out addedMaterials, out transformsList);

      if (null != fence)
      {
        // Everything is copied from the file except the height, which keeps the fence's own value.
        // The filling is sized to the height minus the handrail height measured before the copy.
        double prevHandrailHeight = this.activeSegment.Handrail.Height;
        this.activeSegment.CopyValuesFrom(fence);
        this.activeSegment.Height = this.renderPostProperties.Height;
        this.activeSegment.Filling.Size.z = this.renderPostProperties.WithHandrail
                                              ? this.renderPostProperties.Height
                                                - prevHandrailHeight
                                              : this.activeSegment.Height;
        this.activeSegment.Filling.CreateOrUpdateGrid();
        if (null != addedMaterials)
        {
          // Loaded materials overwrite the existing slots by index, and any extra ones are
          // appended; clones are stored so that the loader's objects are not shared.
          for (int i = 0; i < addedMaterials.Count; ++i)
          {
            if (this.renderPostProperties.Materials.Count > i)
            {
              this.renderPostProperties.Materials[i] =
                (IAECMaterial)addedMaterials[i].Clone();
            }
            else
            {
              this.renderPostProperties.Materials.Add((IAECMaterial)addedMaterials[i].Clone());
            }
          }

          // Texture transforms are merged the same way, in place where an entry exists and
          // appended otherwise; this happens only when materials were returned.
          for (int i = 0; i < transformsList.Count; ++i)
          {
            if (this.renderPostProperties.TextureTransformList.Count > i)
            {
              this.renderPostProperties.TextureTransformList[i].CopyValuesFrom(transformsList[i]);
            }
            else
            {
              this.renderPostProperties.TextureTransformList.Add(new Transform3D(transformsList[i]));
            }
          }

          // The preview materials are rebuilt from scratch and the selectors are rebound to the
          // merged lists.
          this.visualizationMaterials.Clear();
          this.renderPostProperties.Materials.CloneOrInstantiateVisuMaterials();
          this.renderPostProperties.Materials.UpdateVisuMaterials(this.visualizationMaterials);
          this.SetMaterialsAndTransforms();
        }

        // The next preview build is flagged as the first one, and the controls are then reloaded
        // from the new segment.
        this.public_is_first_preview = true;
        base.UpdateDialogData(false);
      }
    }

    /// <summary>
    /// Saves the active segment with a 64 × 64 preview image taken from the current preview object,
    /// then refreshes the catalog list so the stored segment appears.
    /// </summary>
    private void OnStoreFenceSegment(object sender, EventArgs e)
    {
      System.Drawing.Bitmap bitmap = SceneManager.CreatePreviewForObject(this.pvwRender.CurrentObject, 64, 64);
      BaseFence.SaveFence("", this.activeSegment, (System.Drawing.Image)bitmap, true,
                          this.chkWithPreview.Checked, this.renderPostProperties, this.visualizationMaterials);
      this.cfsSegmentCatalog.InitiateListViewUpdate();
    }

    private void OnSolidFillingChanged(object sender, FileChangedEventArgs e)
    {
      SolidFrameTextureChanged(e.FileName);
      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// Material slot 5 is the solid material. Its preview texture is loaded from the file when
    /// texture-based filling is on and cleared otherwise; a file that does not exist leaves it
    /// unchanged.
    /// </summary>
    private void SolidFrameTextureChanged(string file)
    {
      if (File.Exists(file))
      {
        this.renderPostProperties.Materials[5].VisuMaterial.BaseTexture = this.chkSolidFromTexture.Checked
                                                                            ? SceneManager.LoadTexture(file)
                                                                            : null;
      }
    }

    /// <summary>
    /// When a segment-only dialog ends with OK, the incomplete flag is written to the segment.
    /// </summary>
    private void OnSegmentDialogFinished(object sender, CyFinishDialogEventArgs e)
    {
      if (this.renderPostProperties.OnlyCurrentSegment && e.Result == DialogResult.OK)
      {
        this.activeSegment.UserChanged = this.chkUncomplete.Checked;
      }
    }

    private void ObjFileChanged(object sender, FileChangedEventArgs e)
    {
      this.renderPostProperties.ObjFile = this.cfsObjFile.File;
      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// OK in segment-only mode marks both the fence and the segment as changed by the user. The
    /// preview materials and the preview node are then released, and segment-only mode is reset so
    /// the next opening shows the whole fence.
    /// </summary>
    protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
    {
      base.OnFinishedDialogPage(sender, e);
      if (e.Result == DialogResult.OK && this.renderPostProperties.OnlyCurrentSegment)
      {
        this.renderPostProperties.UserChanged = true;
        this.activeSegment.UserChanged = true;
      }

      this.visualizationMaterials.ClearAndDispose();
      this.pvwRender.CurrentObject.LockDispose = false;
      SceneManager.DisposeSceneNode(this.pvwRender.CurrentObject);
      this.renderPostProperties.OnlyCurrentSegment = false;
    }

    /// <summary>
    /// With texture-based filling on, the solid selector is put back to material slot 5.
    /// </summary>
    private void OnSolidTextureMaterialChanged(object sender, EventArgs e)
    {
      if (this.chkSolidFromTexture.Checked)
        this.cmbSolidMaterial.InitializeSelection(this.renderPostProperties.Materials, this.renderPostProperties.Materials[5]);

      base.OnDialogPageChanged(sender, e);
    }

    /// <summary>
    /// Does nothing unless writers are registered for the custom fence type. Otherwise it shows an
    /// open dialog listing that type's loaders, starting in its first default path or the fallback
    /// default, and loads the chosen file.
    /// </summary>
    private void OnSaveFileClicked(object sender, EventArgs e)
    {
      IORegister register = IOManager.IORegistry[AECManager.CustomFenceFileTypeID];
      if ((null == register)
        || (null == register.Writers)
        || (0 == register.Writers.Count))
      {
        return;
      }
      CyOpenFileDialog dlg = new CyOpenFileDialog(AECManager.CustomFenceFileTypeID, register.Loaders)
      {
        InitialFolder = register.DefaultPaths.Count > 0
          ? new FileSystemFolder(register.DefaultPaths[0].Path)
          : new FileSystemFolder(register.DefaultPaths.GetDefaultPath())
      };
      if (DialogResult.OK == dlg.ShowDialog(Torvolio.CyCore.Application.MDIWindow))
      {
        this.LoadSegmentFile(dlg.ChosenFile);
      }
    }

    private void BrowseCatalogFile(object sender, EventArgs e)
    {
      // btnBrowse picks FinalFile; any other sender picks ObjFile. The dialog starts in the folder
      // of the current file under the catalog root.
      bool bBrowseCatalogObjection = sender == this.btnBrowse;

      CyOpenFileDialog dlg = new CyOpenFileDialog(CyFileType.ObjectsD3D)
      {
        InitialFolder = new FileSystemFolder(
          Path.GetDirectoryName(Path.Combine(GlobalConfig.CatalogPath, bBrowseCatalogObjection
            ? this.renderPostProperties.FinalFile : this.renderPostProperties.ObjFile)))
      };
      if (DialogResult.OK == dlg.ShowDialog(Torvolio.CyCore.Application.MDIWindow))
      {
        if (bBrowseCatalogObjection)
        {
          this.renderPostProperties.FinalFile = dlg.ChosenFile;
        }
        else
        {
          this.renderPostProperties.ObjFile = dlg.ChosenFile;
        }
        // A null sender passes the change to the base page handling, and the preview is then
        // zoomed to show everything.
        base.OnDialogPageChanged(null, null);
        this.pvwRender.ShowAll();
      }

      // The final-file selector is set again even when the dialog was cancelled.
      this.cfsFinalFile.File = this.renderPostProperties.FinalFile;
    }
  }
}
