/*
 * Registers a solar-plant plug-in with the host: the constructor fills a shared image list and
 * tool ids, and Initialize adds menu, ribbon, category and toolbar entries, property objects and
 * document event handlers. Clicking a tool pushes one or two tools onto the active document's
 * ToolStack, usually a work tool with a chooser on top that picks the roof plant or flat-roof
 * solar area to act on. Document, unit and active-document events all lead to UpdateSolarWidget.
 * It rebuilds the document's BaseSolarData (the first one found, created if absent) and shows its
 * yearly energy in a floating widget, whose on/off state is saved when the last document closes.
 * Static helpers used elsewhere in the plug-in load module models and a frame profile on demand,
 * clip field outlines, build the mounting systems from configuration once per session, and fill
 * combo boxes.
 */
using System.Linq;
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using static Torvolio.CyCore.ViewMan2D;
using Torvolio.CyCore.Views;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Licensing;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.PlugIns.SolarPlants.Flat.Tools;
using Torvolio.PlugIns.SolarPlants.Local;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.PlugIns.SolarPlants.Tools;
using Infragistics.Win.UltraWinDock;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolarPlants
{
    /// <summary>
    /// One instance serves the host as plug-in, license component and startup plug-in. Most state
    /// is static, so the tool handlers, event handlers and helpers called from elsewhere share the
    /// image list, tool ids, loaded models and the widget.
    /// </summary>
    public class SolarPlants : IPlugIn, ILicenseComponent, IStartupPlugIn
    {
        /// <summary>
        /// Application id passed to LicenseHelper.AddLicense when a license file is read, and
        /// reported through ApplicationID.
        /// </summary>
        private const string applicationId = "SolarPlants";

        private const int SP_RoofTabPriority = 5;

        /// <summary>
        /// Key under the plug-in's config category that stores whether the widget's menu entry is
        /// checked; DocManager_DocumentClosed writes it and Initialize reads it back.
        /// </summary>
        private const string SWActivationPrefix = "ShowWidget";

        internal const double UnitCorrection = 0.0;

        /// <summary>
        /// Indexes into ImageList, each taken from the return value of Images.Add in the
        /// constructor; the tools built in Initialize pass them as image indexes.
        /// </summary>
        private static int icSolarPlantImage;
        private static int icSolarRoofImage;
        private static int icSolarSettings;
        private static int icSolarPlantHole;
        private static int icSolarPlantMatrix;
        private static int icHoleShapeImage;
        private static int icRemoveImage;
        private static int icModulesOnOff;
        private static int icPOIImage;
        private static int icSolarAreaImage;
        private static int icSolarAreaHole;
        private static int icChooseOutline;
        private static int icChoosePoly;
        private static int icSetGrid;
        private static int icModuleSingle;
        private static int icModuleDouble;
        /// <summary>
        /// Tool ids parsed from Guids in the constructor. The click handlers compare the id the
        /// host hands them against ToolArea, ToolSolarAreaHole or ToolPlantHole and do nothing on a
        /// mismatch.
        /// </summary>
        private static Guid ToolArea;
        private static Guid ToolSolarAreaHole;
        private static int icSetOrigin;
        private static int icRotateOrigin;
        private static int icFlatImage;
        private static Guid ToolSolarOnRoof;
        private static Guid ToolPlantHole;
        private static Guid ToolHowHoleRectangle;
        private static Guid RotateOrigin;
        private static Guid SetOrigin;
        /// <summary>
        /// Floating yield widget, null while hidden. ShowSolarWidget creates it, HideSolarWidget
        /// closes and clears it, and UpdateSolarWidget returns at once while it is null, so
        /// document events do no work while the widget is off.
        /// </summary>
        private static SolarWidget solarWidget;
        /// <summary>
        /// Backing field of CurrentFlatSystemPath; SetGrid overwrites it with SetCustomViewArgument
        /// or SetCustomViewArgumentOpposed before the grid tool is created.
        /// </summary>
        private static string mCurrentFlatSystemPath = "GenericFlatRoof";

        /// <summary>
        /// One list shared by every category, ribbon group and toolbar registered in Initialize;
        /// its images treat magenta as transparent unless Add is given another colour.
        /// </summary>
        private static readonly ImageList ImageList = new ImageList();

        /// <summary>
        /// Cleared when the parts-list control gains focus; while false, each time that control
        /// becomes visible its grandparent container is widened to fit it.
        /// </summary>
        private bool ShowWidgetInternal;

        /// <summary>
        /// Set in Initialize from the host's RegisterConfigCategory; when it is null the widget
        /// state is neither restored nor saved.
        /// </summary>
        private static CyConfigCategory PlugInConfigCategory;

        /// <summary>
        /// Key of the checkable View menu entry for the widget; the document and menu handlers read
        /// its checked state through the main window to decide whether to show the widget.
        /// </summary>
        public static string SolarWidgetEntryKey;

        internal static int PlantIndex = 1;

        /// <summary>
        /// Module, module variant and tray scene nodes plus the 2D symbol lists of module and tray,
        /// loaded and centred by EnsurePPOObjects; each stays null until loaded, or after a failed
        /// load.
        /// </summary>
        internal static ISceneNode solarModule;
        internal static ISceneNode solarModuleBL;
        internal static ISceneNode solarTray;
        internal static V2DObjectList solarModuleV2;
        internal static V2DObjectList solarTrayV2;
        /// <summary>
        /// Frame profile and parts-list material, made on demand by EnsureFlatSystemProfile.
        /// </summary>
        internal static Profile2 profileU;
        internal static IMaterial materialPPOPartsList;
        /// <summary>
        /// Plug-in folder joined with the data sub-folder name; set in the constructor and used as
        /// the root for model files.
        /// </summary>
        internal static string PlugInDataPath;
        /// <summary>
        /// Created in Initialize; UpdatePartsList and OnStartup dereference it, so both need
        /// Initialize to have run first.
        /// </summary>
        internal static SolarPartsListHandlingControl partsListHandlingControl;

        private readonly string PluginName = Strings.strPlugInName;

        private readonly string PluginDescription = Strings.strPlugInDescription;

        private readonly string PluginAuthor = Strings.strPlugInAuthor;

        /// <summary>
        /// Read from the executing assembly's version when the instance is built.
        /// </summary>
        private readonly string PluginVersion =
            Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Key for the trial queries made through LicenseHelper.
        /// </summary>
        private static readonly Guid licensingId = new Guid("{0AD3CDDE-E671-4BC7-99D7-77B4B71D7F0C}");

        /// <summary>
        /// Shared detection arguments that include only BaseSolarArea, built once by
        /// FlatArea3DDetectionArgs when the type is initialised.
        /// </summary>
        internal static readonly ObjectDetectionArgs Flat3DDetectionArgs = FlatArea3DDetectionArgs();

        /// <summary>
        /// Values that SetGrid stores in CurrentFlatSystemPath for the standard and the opposed
        /// module grid.
        /// </summary>
        internal static string SetCustomViewArgument = @"SolarPlants\GenericFlatStandard";

        internal static string SetCustomViewArgumentOpposed = @"SolarPlants\GenericFlatOpposed";

        /// <summary>
        /// Cache behind AssemblySystems; null until the configuration has been read through once
        /// without an exception.
        /// </summary>
        private static List<BaseRoofMountingSystem> _mCurrentFlatRoofFrames;

        public SolarPlants()
        {
            // The list format is set before any image is added, so every image is stored at 16 by
            // 16 with 32-bit colour.
            ImageList.ColorDepth = ColorDepth.Depth32Bit;
            ImageList.ImageSize = new Size(16, 16);
            ImageList.TransparentColor = Color.Magenta;

            // Each Add appends and returns the new image's index, kept in a static field; because
            // the fields are static, Initialize reads the indexes from the latest construction.
            icSolarPlantImage = ImageList.Images.Add(Resources.Images.imgSolarPlant16, ImageList.TransparentColor);
            icSolarRoofImage = ImageList.Images.Add(Resources.Images.imgPlaceRoof, ImageList.TransparentColor);
            icSolarSettings = ImageList.Images.Add(Resources.Images.imgSolarSettings, ImageList.TransparentColor);
            ImageList.Images.Add(Resources.Images.imgSolarPlantHole, ImageList.TransparentColor);
            icSolarPlantHole = ImageList.Images.Add(Resources.Images.imgSolarPlantHole, ImageList.TransparentColor);
            icHoleShapeImage = ImageList.Images.Add(Resources.Images.imgHowPolygon, ImageList.TransparentColor);
            icRemoveImage = ImageList.Images.Add(Resources.Images.imgRemove, Color.Transparent);
            icPOIImage = ImageList.Images.Add(Resources.Images.imgFlat16, ImageList.TransparentColor);
            icSolarAreaImage = ImageList.Images.Add(Resources.Images.imgSolarArea, ImageList.TransparentColor);
            icSolarAreaHole = ImageList.Images.Add(Resources.Images.imgSolarAreaHole, ImageList.TransparentColor);

            icSolarPlantMatrix = ImageList.Images.Add(Resources.Images.imgHowRectangle, ImageList.TransparentColor);
            icHoleShapeImage = ImageList.Images.Add(Resources.Images.imgHowPolygon, ImageList.TransparentColor);

            icChooseOutline = ImageList.Images.Add(Resources.Images.imgChooseOutline, ImageList.TransparentColor);
            icChoosePoly = ImageList.Images.Add(Resources.Images.imgChoosePoly, Color.Transparent);

            icRemoveImage = ImageList.Images.Add(Resources.Images.imgRemove, Color.Transparent);
            icSetGrid = ImageList.Images.Add(Resources.Images.imgSetGrid, Color.Transparent);

            icModuleSingle = ImageList.Images.Add(Resources.Images.imgSingle16, Color.Transparent);
            icModuleDouble = ImageList.Images.Add(Resources.Images.imgDouble16, Color.Transparent);

            icSetOrigin = ImageList.Images.Add(Resources.Images.imgPlantSetOrigin, ImageList.TransparentColor);
            icRotateOrigin = ImageList.Images.Add(Resources.Images.imgPlantRotateOrigin, ImageList.TransparentColor);
            icFlatImage = ImageList.Images.Add(Resources.Images.imgFlat16, ImageList.TransparentColor);

            icModulesOnOff = ImageList.Images.Add(Resources.Images.imgModulesOnOff, Color.Transparent);

            // Tool ids are parsed once from the Guids strings so handlers can compare Guid values
            // directly; new Guid throws on a string that is not a valid guid.
            ToolSolarOnRoof = new Guid(Guids.SolarPlantTool);

            ToolPlantHole = new Guid(Guids.ToolPlantHole);

            ToolHowHoleRectangle = new Guid(Guids.ToolHowHoleRectangle);

            RotateOrigin = new Guid(Guids.RotateOrigin);

            SetOrigin = new Guid(Guids.SetOrigin);

            ToolArea = new Guid(Guids.ToolArea);

            ToolSolarAreaHole = new Guid(Guids.ToolAreaHole);

            PlugInDataPath = Path.Combine(GlobalConfig.AppPlugInPath, Strings.dirData);
        }
        #region IPlugIn Members

        /// <summary>
        /// Wires the plug-in into the host. The order matters where later steps read earlier ones:
        /// the menu key is stored before the saved state is applied to it, and ImageList must
        /// already hold the constructor's images because every tool refers to them by index.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            // Installs the builder and flags on shared base types before any tool or document can
            // create a plant.
            BaseSolarPlant.SolarPlantbuilder = new SolarPlantBuilder();
            BaseRoofSolarPlantProperties.SystemSupportsOptLaying = true;
            // Registers the reimbursement type for three country codes; checking only the first
            // key keeps a repeated Initialize from adding the same keys again.
            if (!SolarReimbursementData.LocalDataTypes.ContainsKey("DE"))
            {
                SolarReimbursementData.LocalDataTypes.Add("DE", typeof(SolarReimbursement));
                SolarReimbursementData.LocalDataTypes.Add("AT", typeof(SolarReimbursement));
                SolarReimbursementData.LocalDataTypes.Add("GB", typeof(SolarReimbursement));
            }

            // A checkable entry; its checked state, read through SolarWidgetEntryKey, is what the
            // menu click and the document handlers use to show or hide the widget.
            PlugInMenuEntry configMenu = new PlugInMenuEntry(this, Strings.mnuViewSolarWidget, MenuCategories.View,
                SubMenuCategories.Views, SolarView_Click)
            {
                IsCheckable = true,
                Activate = MenuEntryActivation.ButtonClick
            };
            plugInHost.MenuAddEntry(configMenu);
            SolarWidgetEntryKey = configMenu.Key;

            // Moving or resizing the main window repositions the widget; the document events below
            // decide when it appears, disappears or refreshes.
            Application.MDIForm.ResizeEnd += OnMainFormSizeChanged;
            Application.MDIForm.Move += OnMainFormMoved;
            Application.DocManager.DocumentCreated += DocManager_DocumentCreated;
            Application.DocManager.DocumentLoaded += DocManager_DocumentLoaded;
            Application.DocManager.DocumentClosed += DocManager_DocumentClosed;
            Application.DocManager.ActiveDocumentChanged += DocManager_ActiveDocumentChanged;
            // Static document events: inserting, removing or changing panels, plants, roofs or
            // solar areas (and north arrows, on change) refreshes the widget's value.
            Document.ChangedObjects += Document_ChangedObjects;
            Document.InsertedObjects += Document_InsertedObjects;
            Document.RemovedObjects += Document_RemovedObjects;

            Application.Settings.Unit.AppliedToObject += Unit_AppliedToObject;

            plugInHost.RegisterBasePropertiesObject(new SolarResultProperties());

            // The cast expects the host to return a CyConfigCategory; a null result skips
            // restoring the widget state.
            PlugInConfigCategory =
                (CyConfigCategory) plugInHost.RegisterConfigCategory(this);
            if (PlugInConfigCategory != null)
            {
                // Restores the menu check from the last session, unchecked by default; this does
                // not show the widget, which happens through the document handlers or the menu
                // click.
                Application.MDIParent.SetToolCheckedState(SolarWidgetEntryKey,
                    PlugInConfigCategory.GetValue(SWActivationPrefix, false));
            }

            // Host category that receives the plant, roof-hole and evaluation groups below.
            Guid toolsCategoryId = new Guid("{BE556621-0999-4459-87D1-B2B834912D68}");

            // Re-registers the matrix tool as a drop-down through CategoryUpdateTool.
            ToolsData toolMain = new ToolsData(new Guid(Guids.SolarPanelHowMatrix));
            toolMain.ToolType = ToolsData.TypeOfTool.DropDown;

            plugInHost.CategoryUpdateTool(toolMain);

            // The solar category is tied to documents (DocumentRelated) and uses the flat-roof
            // image; its tools are added below through FlatRoofTool.
            CategoryToolsData ctRoof = new CategoryToolsData(new Guid(Guids.SolarCategory));
            ctRoof.CategoryPlugIn = this;
            ctRoof.CategoryAndToolsImageList = ImageList;
            ctRoof.CategoryImageIndex = icPOIImage;
            ctRoof.CategoryName = Strings.strCategoryName;
            ctRoof.CategoryToolTipText = ctRoof.CategoryName;
            ctRoof.DocumentRelated = true;
            ctRoof.CategoryTools = new ToolsDataList();

            RibbonGroupData rgSolarPlants = new RibbonGroupData("SolarPlantsMain");
            rgSolarPlants.GroupText = Strings.strSolarPlantsPlural;

            // The category group and the ribbon tool both carry the same on-roof entry, and all
            // three route clicks to SolarPlantRoof_ToolClick, which acts only on the on-roof
            // group's id.
            ToolsData tlSolarPlantsGroup = new ToolsData(ToolSolarOnRoof);
            tlSolarPlantsGroup.ToolName = Strings.strOnRoof;
            tlSolarPlantsGroup.ToolType = ToolsData.TypeOfTool.DropDown;
            tlSolarPlantsGroup.ToolImageIndex = icSolarPlantImage;
            tlSolarPlantsGroup.ToolTipText = tlSolarPlantsGroup.ToolName;
            tlSolarPlantsGroup.AttachToBaseObjectType(typeof(BaseSolarPlant), 0);
            tlSolarPlantsGroup.SubOrHowTools = new ToolsDataList();

            ToolsData tlRoofMain = new ToolsData(new Guid(Guids.RoofMainTool));
            tlRoofMain.ToolName = Strings.strOnRoof;
            tlRoofMain.ToolType = ToolsData.TypeOfTool.Tool;
            tlRoofMain.ToolClickHandler = SolarPlantRoof_ToolClick;
            tlRoofMain.ToolImageIndex = icSolarPlantImage;
            tlRoofMain.ToolTipText = tlRoofMain.ToolName;
            tlRoofMain.AttachToBaseObjectType(typeof(BaseSolarPlant), 0);
            tlRoofMain.SubOrHowTools = new ToolsDataList();

            // Evaluation tool: opens the solar data dialog for the active document, then refreshes
            // the widget.
            ToolsData tlRefurbishmentGroup = new ToolsData(new Guid("{500023BA-D15B-4F2D-A097-B9CB6F473520}"));
            tlRefurbishmentGroup.ToolName = Strings.strEvaluation;
            tlRefurbishmentGroup.ToolType = ToolsData.TypeOfTool.Tool;
            tlRefurbishmentGroup.ToolClickHandler += Ribbon_Evaluation_CLick;
            tlRefurbishmentGroup.ToolImageIndex = icSolarSettings;
            tlRefurbishmentGroup.ToolTipText = tlRefurbishmentGroup.ToolName;
            tlRefurbishmentGroup.SubOrHowTools = new ToolsDataList();

            ToolsData tlRoofShapeOnRoof = new ToolsData(new Guid(Guids.SolarPlantHowRoof));
            tlRoofShapeOnRoof.ToolType = ToolsData.TypeOfTool.DropDown;
            tlRoofShapeOnRoof.ToolName = Strings.strSolarPlantHowRoof;
            tlRoofShapeOnRoof.ToolTipText = tlRoofShapeOnRoof.ToolName;
            tlRoofShapeOnRoof.ToolImageIndex = icSolarRoofImage;
            tlRoofShapeOnRoof.RibbonToolType = ToolsData.TypeOfTool.Tool;
            tlRoofShapeOnRoof.ToolClickHandler = SolarPlantRoof_ToolClick;

            tlSolarPlantsGroup.SubOrHowTools.Add(tlRoofShapeOnRoof);
            tlRoofMain.SubOrHowTools.Add(tlRoofShapeOnRoof);

            // The empty group goes onto the Home tab first, so the ribbon tools below can be
            // placed into it by GroupId.
            plugInHost.RibbonTabAddGroup(ApplicationRibbonTabs.Home.ToString(), rgSolarPlants, ImageList);

            BaseObject.CursorRequest += BaseObject_CursorRequest;

            // Ribbon popup for roof-plant holes; it and the category group hold the same three
            // entries, so rectangle, polygon and remove appear in both places.
            ToolsData tlRoofMainHole = new ToolsData(new Guid(Guids.RoofPlantHoleRibbonMenu));
            tlRoofMainHole.ToolName = Strings.strSolarPlantHoleToolName;
            tlRoofMainHole.ToolType = ToolsData.TypeOfTool.Exclusive;
            tlRoofMainHole.ToolImageIndex = icSolarPlantHole;
            tlRoofMainHole.ToolTipText = tlRoofMainHole.ToolName;
            tlRoofMainHole.SubOrHowTools = new ToolsDataList(3);

            ToolsData tlRoofMainHoleGroup = new ToolsData(ToolPlantHole);
            tlRoofMainHoleGroup.ToolName = Strings.strSolarPlantHoleToolName;
            tlRoofMainHoleGroup.ToolType = ToolsData.TypeOfTool.DropDown;
            tlRoofMainHoleGroup.RibbonToolType = ToolsData.TypeOfTool.Exclusive;
            tlRoofMainHoleGroup.ToolImageIndex = icSolarPlantHole;
            tlRoofMainHoleGroup.ToolTipText = tlRoofMainHoleGroup.ToolName;
            tlRoofMainHoleGroup.SubOrHowTools = new ToolsDataList(3);

            // Hole entries act only when the host hands them the hole group's id, ToolPlantHole;
            // their handlers return on any other id.
            ToolsData tlRoofShapeRect = new ToolsData(new Guid(Guids.ToolHowHoleRectangle));
            tlRoofShapeRect.ToolName = Strings.strToolHowRectangle;
            tlRoofShapeRect.ToolType = ToolsData.TypeOfTool.DropDown;
            tlRoofShapeRect.ToolImageIndex = icSolarPlantMatrix;
            tlRoofShapeRect.ToolTipText = tlRoofShapeRect.ToolName;
            tlRoofShapeRect.ToolClickHandler += new ToolClickEventHandler(ToolHoleDefineRectangle_ToolClick);

            tlRoofMainHoleGroup.SubOrHowTools.Add(tlRoofShapeRect);
            tlRoofMainHole.SubOrHowTools.Add(tlRoofShapeRect);

            ToolsData tlRoofShapePoly = new ToolsData(new Guid(Guids.ToolHowHolePolygon));
            tlRoofShapePoly.ToolName = Strings.strToolHowPolygon;
            tlRoofShapePoly.ToolType = ToolsData.TypeOfTool.DropDown;
            tlRoofShapePoly.ToolImageIndex = icHoleShapeImage;
            tlRoofShapePoly.ToolTipText = tlRoofShapePoly.ToolName;
            tlRoofShapePoly.ToolClickHandler += ToolHoleDefinePolygon_ToolClick;

            tlRoofMainHoleGroup.SubOrHowTools.Add(tlRoofShapePoly);
            tlRoofMainHole.SubOrHowTools.Add(tlRoofShapePoly);


            ToolsData tlRoofShapeRemove = new ToolsData(new Guid(Guids.ToolHowHoleRemove));
            tlRoofShapeRemove.ToolName = Strings.strToolHowRemove;
            tlRoofShapeRemove.ToolType = ToolsData.TypeOfTool.DropDown;
            tlRoofShapeRemove.ToolImageIndex = icRemoveImage;
            tlRoofShapeRemove.ToolTipText = tlRoofShapeRemove.ToolName;
            tlRoofShapeRemove.ToolClickHandler += new ToolClickEventHandler(ToolHoleRemove_ToolClick);

            tlRoofMainHoleGroup.SubOrHowTools.Add(tlRoofShapeRemove);
            tlRoofMainHole.SubOrHowTools.Add(tlRoofShapeRemove);

            // Three groups go into the host category. The on-roof tool is then placed in the
            // ribbon group, the hole menu hangs off it as a popup, and the evaluation tool is
            // reused in the same group.
            plugInHost.CategoryAddTool(toolsCategoryId, System.Guid.Empty, ImageList, tlSolarPlantsGroup);
            plugInHost.CategoryAddTool(toolsCategoryId, System.Guid.Empty, ImageList, tlRoofMainHoleGroup);
            plugInHost.CategoryAddTool(toolsCategoryId, System.Guid.Empty, ImageList, tlRefurbishmentGroup);
            plugInHost.RibbonTabAddTool("", icSolarPlantImage, ImageList, tlRoofMain, ApplicationRibbonTabs.Home,
                rgSolarPlants.GroupId, false);

            plugInHost.RibbonToolAddPopupMenu(ImageList, tlRoofMainHole, tlRoofMain.ToolID.ToString(), false);

            plugInHost.RibbonTabAddExistingTool(tlRefurbishmentGroup.ToolID.ToString(),
                ApplicationRibbonTabs.Home.ToString(), rgSolarPlants.GroupId);

            // The solar category (the flat roof's image): the areas on a flat roof, their holes, the module grids laid
            // on them and the grid origin. As with the roof's holes, each entry acts for its group's id, which the
            // window hands it.
            ctRoof.CategoryTools.Add(FlatRoofTool(Guids.ToolArea, Strings.strFlatRoofArea, icSolarAreaImage, null,
                FlatRoofTool(Guids.ToolHowAreaRectangle, Strings.strToolHowRectangle, icSolarPlantMatrix, AreaRectangle_ToolClick),
                FlatRoofTool(Guids.ToolHowAreaPolygon, Strings.strToolHowPolygon, icHoleShapeImage, AreaPolygon_ToolClick),
                FlatRoofTool(Guids.ToolHowChooseOutline, Strings.strToolHowChooseOutline, icChooseOutline, AreaContour_ToolClick),
                FlatRoofTool(Guids.ToolHowChoosePoly, Strings.strToolHowChoosePoly, icChoosePoly, AreaPoly_ToolClick)));
            ctRoof.CategoryTools.Add(FlatRoofTool(Guids.ToolAreaHole, Strings.strSolarPlantHoleToolName, icSolarAreaHole, null,
                FlatRoofTool(Guids.ToolHowHoleRectangleFlat, Strings.strToolHowRectangle, icSolarPlantMatrix, AreaHoleRectangle_ToolClick),
                FlatRoofTool(Guids.ToolHowHolePolygonFlat, Strings.strToolHowPolygon, icHoleShapeImage, AreaHolePolygon_ToolClick),
                FlatRoofTool(Guids.ToolHowHoleRemoveFlat, Strings.strToolHowRemove, icRemoveImage, AreaHoleRemove_ToolClick)));
            // Module grid entries: standard and opposed differ only in the view path SetGrid
            // stores, and the third removes single modules.
            ctRoof.CategoryTools.Add(FlatRoofTool(Guids.ToolSetGrid, Strings.strToolSetGrid, icSetGrid, null,
                FlatRoofTool(Guids.ToolModule0, Strings.strModule0, icModuleSingle, SetGridStandard_ToolClick),
                FlatRoofTool(Guids.ToolModule1, Strings.strModule1, icModuleDouble, SetGridOpposed_ToolClick),
                FlatRoofTool(Guids.ToolHowModuleRemove, Strings.strToolHowRemoveModule, icRemoveImage, SetGridRemove_ToolClick)));
            // Origin entries have no sub-entries, so FlatRoofTool leaves their SubOrHowTools
            // unset; their handlers also accept an empty id and then raise the solar category's
            // click first.
            ctRoof.CategoryTools.Add(FlatRoofTool(Guids.SetOrigin, Strings.strToolPlantSetOrigin, icSetOrigin, POI_SelectRoof_ToolClick));
            ctRoof.CategoryTools.Add(FlatRoofTool(Guids.RotateOrigin, Strings.strToolPlantRotate, icRotateOrigin, POI_SelectPOI_ToolClick));
            plugInHost.CategoryAddTools(ctRoof);

            // Toolbar and quick-access button that toggles solar module visibility in the clicked
            // view; see ToolbarButton_Click.
            ToolsData tlModulesOnOff = new ToolsData(new Guid(Guids.ModulesOnOff));
            tlModulesOnOff.ToolName = Strings.strModulesOnOff;
            tlModulesOnOff.ToolType = ToolsData.TypeOfTool.Tool;
            tlModulesOnOff.ToolImageIndex = icModulesOnOff;
            tlModulesOnOff.ToolTipText = string.Empty;
            tlModulesOnOff.DisplayStyle = ToolsData.ToolStyle.None;
            tlModulesOnOff.ToolClickHandler = ToolbarButton_Click;

            ToolbarToolsData tlbPoiToIt = new ToolbarToolsData(ApplicationToolbars.Type4);
            tlbPoiToIt.ParentPlugIn = this;
            tlbPoiToIt.ToolbarToolsImageList = ImageList;
            tlbPoiToIt.ToolbarTools = new ToolsDataList(1);
            tlbPoiToIt.ToolbarTools.Add(tlModulesOnOff);
            plugInHost.ToolbarAddTools(tlbPoiToIt);
            plugInHost.QuickAccessToolBarAddExistingTools(tlModulesOnOff.ToolID);

            // Default property objects registered with the host, found later by object type and
            // sub-type 0, as CreateSolar and UpdateProperties do.
            plugInHost.RegisterBasePropertiesObject(new RoofMountingProfileSystemProperties());
            plugInHost.RegisterBasePropertiesObject(new BaseSolarPanelProperties(typeof(BaseSolarPlant), 0));
            plugInHost.RegisterBasePropertiesObject(new SolarPlantPartsListProperties(typeof(BaseSolarPlant), 0));
            
            BaseSolarPlantProperties baseSolarPlantProps = new BaseSolarPlantProperties();
            plugInHost.RegisterBasePropertiesObject(baseSolarPlantProps);
            baseSolarPlantProps.AllowBuildingAtBorderArea = true;



            plugInHost.RegisterBasePropertiesObject(new BaseNcBeamProperties(typeof(BeamCouplingPurlin),
                eNcBeamTypes.generic, true));
            plugInHost.RegisterBasePropertiesObject(new TrapezoidaleProperties(typeof(TrapezoidaleElement), true));

            // The parts-list control lives in a hidden toolbox item. Its export click opens the
            // settings dialog, and its Enter and VisibleChanged events drive the container width.
            partsListHandlingControl = new SolarPartsListHandlingControl();
            partsListHandlingControl.PartsListExportClick += PartsListHandlingControl_PartsListExportClick;
            ToolboxItemData tlbtlTabItem = new ToolboxItemData(partsListHandlingControl,
                Strings.strTabName, Resources.Images.imgSolar16);
            tlbtlTabItem.Visible = false;
            Application.MDIParent.AddToolboxItem(tlbtlTabItem);
            tlbtlTabItem.Control.Enter += Control_Enter;
            tlbtlTabItem.Control.VisibleChanged += Control_VisibleChanged;
            // Adds the plant and panel pages to property dialogs; see
            // BaseProperties_AddingDialogPages.
            BaseProperties.AddingDialogPages += BaseProperties_AddingDialogPages;
        }

        /// <summary>A drop-down tool of the solar category with its entries.</summary>
        private static ToolsData FlatRoofTool(string id, string name, int image, ToolClickEventHandler handler, params ToolsData[] entries)
        {
            // The name doubles as tooltip. With no entries SubOrHowTools stays as the constructor
            // left it; otherwise the entries are wrapped in a new list in the order given.
            ToolsData tool = new ToolsData(new Guid(id)) { ToolType = ToolsData.TypeOfTool.DropDown, ToolName = name, ToolTipText = name, ToolImageIndex = image, ToolClickHandler = handler };
            if (entries.Length > 0)
                tool.SubOrHowTools = new ToolsDataList(entries);
            return tool;
        }

        private void Ribbon_Evaluation_CLick(IView view, Guid guidtool)
        {
            // The dialog runs first and the widget is refreshed afterwards, so the widget shows
            // the values the dialog left; a hidden widget is not touched.
            PlaceSolarPlant(Application.ActiveDocument);
            UpdateSolarWidget(Application.ActiveDocument);
        }

        private void PartsListHandlingControl_PartsListExportClick(object handlerObject, EventArgs e)
        {
            // Ignores clicks whose sender is not a PartsListHandler.
            PartsListHandler handler = handlerObject as PartsListHandler;

            if (handler == null)
            {
                return;
            }

            SolarPartsListSettingsDialog reportSettingsDialog = new SolarPartsListSettingsDialog();
            // The export needs solar data, so missing BaseSolarData is created and inserted with
            // an undo entry, even if the dialog is then cancelled.
            BaseSolarData baseSolarData = RetrieveSolarPlant(Application.ActiveDocument) ?? CreateSolar(Application.ActiveDocument);

            // The task is built before the dialog opens but writes only when the dialog returns
            // OK.
            SolarPartsListExportTask task = new SolarPartsListExportTask(handler, reportSettingsDialog, baseSolarData);
            if (reportSettingsDialog.ShowDialog((IWin32Window)Application.MDIParent) == DialogResult.OK)
            {
                task.Write(ExportMode.WriteAll);
            }
        }

        public void Dispose()
        {
        }

        private static void SetGridOpposed_ToolClick(IView view, Guid guidtool)
        {
            SetGrid(view, SetCustomViewArgumentOpposed, false);
        }

        private void ToolbarButton_Click(IView view, Guid guidtool)
        {
            bool restartViews = false;
            // The presence of an exclusion entry for plants decides which way the toggle goes.
            VisibilitySubType su = view.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Find(t => t.BaseObjectType == typeof(BaseSolarPlant));
            if (su == null)
            {
                // First click: adds an exclusion entry for plants with flags [true, false] and
                // excludes BaseSolarPanel outright; restartViews asks for a full view update at
                // the end.
                su = new VisibilitySubType(typeof(BaseSolarPlant), 2);
                su.Flags[0] = true;
                su.Flags[1] = false;
                view.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Add(su);
                if (!view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BaseSolarPanel)))
                    view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BaseSolarPanel));
                restartViews = true;
            }
            else
            {
                // Later click: flips flag 0. If both flags are then false the entry is dropped, so
                // the next click starts over in the first branch; the panel exclusion is lifted
                // either way. Example: [true, false] becomes [false, false] and is removed.
                su.Flags[0] = !su.Flags[0];
                if (!su.Flags.Any(b => b))
                    view.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Remove(su);
                if (view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BaseSolarPanel)))
                    view.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Remove(typeof(BaseSolarPanel));
            }
            // Visibility is reapplied on every click; the full UpdateView runs only after the
            // first branch.
            view.ViewMap.ViewMan.AdjustVisibility();
            if (restartViews)
                view.ViewMap.UpdateView(ViewUpdateReason.BaseObject, view.ViewMap);
        }

        private void Control_VisibleChanged(object sender, EventArgs e)
        {
            Control ctl = sender as Control;
            // Only a visible control with a grandparent is fitted. Example: a control 300 wide
            // makes its grandparent 305 wide.
            if (!ShowWidgetInternal)
                if (ctl?.Parent?.Parent != null && ctl.Visible)
                    ctl.Parent.Parent.Width = ctl.Width + 5;
        }

        private void Control_Enter(object sender, EventArgs e)
        {
            ShowWidgetInternal = false;
        }

        #endregion

        #region ILicenseComponent Members

        public string Description
        {
            get
            {
                return PluginDescription;
            }
        }

        public string Author
        {
            get
            {
                return PluginAuthor;
            }
        }

        public string Name
        {
            get
            {
                return PluginName;
            }
        }

        public string Version
        {
            get
            {
                return PluginVersion;
            }
        }

        public string ApplicationID
        {
            get
            {
                return applicationId;
            }
        }

        /// <summary>
        /// Always reports licensed; trial days and expiry come separately from LicenseHelper
        /// through licensingId.
        /// </summary>
        public bool IsLicensed
        {
            get
            {
                return true;
            }
        }

        public int TrialDaysLeft
        {
            get
            {
                return LicenseHelper.TrialDaysLeft(licensingId);
            }
        }

        public bool TrialExpired
        {
            get
            {
                return LicenseHelper.HasExpired(licensingId);
            }
        }

        #endregion ILicenseComponent Members

        /// <summary>
        /// Returns 1 when LicenseHelper accepts the file for this application id, 0 otherwise.
        /// </summary>
        public int ReadLicenseFile(string path)
        {
            if (!LicenseHelper.AddLicense(path, applicationId))
            {
                return 0;
            }
            return 1;
        }

        /// <summary>
        /// Called once, from the static field initializer of Flat3DDetectionArgs.
        /// </summary>
        private static ObjectDetectionArgs FlatArea3DDetectionArgs()
        {
            ObjectDetectionArgs flatArea3DDetectionArgs = new ObjectDetectionArgs();
            flatArea3DDetectionArgs.IncludeTypes.Add(typeof(BaseSolarArea));
            return flatArea3DDetectionArgs;
        }

        /// <summary>
        /// Both window events only reposition the widget; RelocateWidget does nothing while the
        /// widget is hidden.
        /// </summary>
        private static void OnMainFormMoved(object sender, EventArgs e)
        {
            RelocateWidget();
        }

        private static void OnMainFormSizeChanged(object sender, EventArgs e)
        {
            RelocateWidget();
        }

        /// <summary>
        /// A new document shows the widget when the menu entry is checked, then gives plants
        /// without roof properties the default ones.
        /// </summary>
        private static void DocManager_DocumentCreated(DocumentEventArgs e)
        {
            if (Application.MDIParent.GetToolCheckedState(SolarWidgetEntryKey))
            {
                ShowSolarWidget(e.Document);
            }
            UpdateProperties(e.Document);
        }

        /// <summary>
        /// Loaded documents only show the widget; UpdateProperties is not run for them.
        /// </summary>
        private static void DocManager_DocumentLoaded(DocumentEventArgs e)
        {
            if (Application.MDIParent.GetToolCheckedState(SolarWidgetEntryKey))
            {
                ShowSolarWidget(e.Document);
            }
        }

        /// <summary>
        /// Only the last document's closing saves the checked state under SWActivationPrefix,
        /// persists it and hides the widget; Initialize reads the value back at the next start.
        /// </summary>
        private static void DocManager_DocumentClosed(DocumentEventArgs e)
        {
            if (Application.DocList.Count == 0)
            {
                if (PlugInConfigCategory != null)
                {
                    PlugInConfigCategory.SetValue(SWActivationPrefix,
                        Application.MDIParent.GetToolCheckedState(SolarWidgetEntryKey));
                    PlugInConfigCategory.Configuration.PersistChanges();
                }
                HideSolarWidget();
            }
        }

        /// <summary>
        /// Switching documents recomputes the widget value for the newly active one.
        /// </summary>
        private static void DocManager_ActiveDocumentChanged(DocumentEventArgs e)
        {
            UpdateSolarWidget(e.Document);
        }

        /// <summary>
        /// Stops at the first relevant object, so any number of removed panels, plants, roofs or
        /// solar areas causes one refresh.
        /// </summary>
        private static void Document_RemovedObjects(Document sender, RemoveObjectsEventArgs e)
        {
            bool needsUpdate = false;
            foreach (IBaseObject obj in e.Objects)
            {
                if (obj is BaseSolarPanel || obj is BaseSolarPlant || obj is BaseRoof || obj is BaseSolarArea)
                {
                    needsUpdate = true;
                    break;
                }
            }

            if (needsUpdate)
            {
                UpdateSolarWidget(sender);
            }
        }

        /// <summary>
        /// Same filter as for removals, again with one refresh per event however many objects
        /// match.
        /// </summary>
        private static void Document_InsertedObjects(Document sender, InsertObjectsEventArgs e)
        {
            bool needsUpdate = false;
            foreach (IBaseObject obj in e.Objects)
            {
                if (obj is BaseSolarPanel || obj is BaseSolarPlant || obj is BaseRoof || obj is BaseSolarArea)
                {
                    needsUpdate = true;
                    break;
                }
            }

            if (needsUpdate)
            {
                UpdateSolarWidget(sender);
            }
        }

        /// <summary>
        /// Also reacts to north-arrow changes, unlike insertions and removals. A sender that is not
        /// a Document becomes null, and UpdateSolarWidget then returns without change because both
        /// of its lookups return null.
        /// </summary>
        private static void Document_ChangedObjects(object sender, ChangeObjectsEventArgs e)
        {
            bool needsUpdate = false;
            foreach (IBaseObject obj in e.Objects)
            {
                if (obj is BaseSolarPanel || obj is BaseSolarPlant || obj is BaseRoof || obj is BNorthArrow || obj is BaseSolarArea)
                {
                    needsUpdate = true;
                    break;
                }
            }

            if (needsUpdate)
            {
                UpdateSolarWidget(sender as Document);
            }
        }

        /// <summary>
        /// Unit changes refresh the widget for the active document so its value is shown again.
        /// </summary>
        private static void Unit_AppliedToObject(object sender, CyUpdateDialogEventArgs e)
        {
            UpdateSolarWidget(Application.ActiveDocument);
        }

        /// <summary>
        /// The entry's checked state at click time decides between showing and hiding; a null view
        /// leaves the widget as it is.
        /// </summary>
        private void SolarView_Click(IView view, string command)
        {
            if (view == null)
            {
                return;
            }
            if (Application.MDIParent.GetToolCheckedState(SolarWidgetEntryKey))
            {
                ShowSolarWidget(view.Document);
            }
            else
            {
                HideSolarWidget();
            }
        }

        private void SolarPlantMenu_Click(IView view, string command)
        {
        }

        /// <summary>
        /// Pushes a new SolarPlantTool only for a graphic view with a document and only when the id
        /// is the on-roof group's id; the tool's Initialize is called with null before the push.
        /// </summary>
        private static void SolarPlantRoof_ToolClick(IView view, Guid guidTool)
        {
            if (view?.Document != null && view.IsGraphicView &&
                guidTool.Equals(new Guid(Guids.SolarPlantTool)))
            {
                SolarPlantTool grTool = new SolarPlantTool(view.Document, view.ActiveFoil);
                grTool.Initialize(null);
                view.Document.ToolStack.Push(grTool, true);
            }
        }

        private static void SolarRoofShape_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document != null && view.IsGraphicView &&
                guidtool.ToString() == Guids.SolarPlantTool)
            {
                SolarPlantTool toolSolarPlant = new SolarPlantTool(view.Document, view.ActiveFoil);
                toolSolarPlant.Initialize(null);
                view.Document.ToolStack.Push(toolSolarPlant, true);
            }
        }

        /// <summary>
        /// The rectangle hole tool is pushed first and a chooser limited to BaseSolarPlant second,
        /// so the chooser sits on top of the stack over the tool that cuts the hole.
        /// </summary>
        private static void ToolHoleDefineRectangle_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolPlantHole)
            {
                return;
            }

            ToolPlantHoleRectangle toolPlantHoleRect = new ToolPlantHoleRectangle(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolPlantHoleRect, true);

            ToolChooseObject toolChoose = new ToolChooseObject(view.Document, view.ActiveFoil, string.Empty, true);
            toolChoose.DetectionArgs.IncludeTypes.Add(typeof(BaseSolarPlant));
            view.Document.ToolStack.Push(toolChoose, true);
        }

        /// <summary>
        /// Same order as the rectangle case, with the polygon hole tool under the plant chooser.
        /// </summary>
        private static void ToolHoleDefinePolygon_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolPlantHole)
            {
                return;
            }

            ToolPlantHolePolygon toolPlantHolePoly = new ToolPlantHolePolygon(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolPlantHolePoly, true);

            ToolChooseObject toolChoose = new ToolChooseObject(view.Document, view.ActiveFoil, string.Empty, true);
            toolChoose.DetectionArgs.IncludeTypes.Add(typeof(BaseSolarPlant));
            view.Document.ToolStack.Push(toolChoose, true);
        }

        /// <summary>
        /// Removal needs no chooser, so only the remove tool is pushed.
        /// </summary>
        private static void ToolHoleRemove_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolPlantHole)
            {
                return;
            }

            ToolRemovePlantHole toolPlantHoleRect = new ToolRemovePlantHole(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolPlantHoleRect, true);
        }

        /// <summary>
        /// Pages go under the parent node when there is one, otherwise to the container's top
        /// level; an exception is logged as a warning instead of propagating.
        /// </summary>
        private static void BaseProperties_AddingDialogPages(object baseProp, AddDialogPagesEventArgs e)
        {
            if (e?.PageDialog == null)
            {
                return;
            }

            try
            {
                // Plant properties get a general page and a 2D display page, both bound to the
                // same data.
                if (baseProp is BaseSolarPlantProperties)
                {
                    SolarPlantPropertiesPage baseProperties = new SolarPlantPropertiesPage();
                    baseProperties.SetDataReference(baseProp as CyDialogData);
                    baseProperties.ListImage = Resources.Images.imgSolarPlant32;
                    baseProperties.TreeImage = Resources.Images.imgSolarPlant16;

                    if (e.ParentPageNode != null)
                    {
                        e.ParentPageNode.PageNodes.Add(baseProperties);
                    }
                    else
                    {
                        e.PageContainer.PageNodes.Add(baseProperties);
                    }

                    SolarPlantDisplayPropertiesPage solar2dDisplayPropertiesPage = new SolarPlantDisplayPropertiesPage();
                    solar2dDisplayPropertiesPage.SetDataReference(baseProp as CyDialogData);
                    solar2dDisplayPropertiesPage.ListImage = Resources.Images.imgSolarPlant2D32;
                    solar2dDisplayPropertiesPage.TreeImage = Resources.Images.imgSolarPlant2D16;
                    solar2dDisplayPropertiesPage.Text = Strings.strSolar2dDisplay;

                    if (e.ParentPageNode != null)
                    {
                        e.ParentPageNode.PageNodes.Add(solar2dDisplayPropertiesPage);
                    }
                    else
                    {
                        e.PageContainer.PageNodes.Add(solar2dDisplayPropertiesPage);
                    }

                    return;
                }

                // Panel properties get a page only when registered for BaseSolarPlant, the object
                // type Initialize registered them with.
                if (baseProp is BaseSolarPanelProperties)
                {
                    if ((baseProp as BaseSolarPanelProperties).BaseObjectType != typeof(BaseSolarPlant))
                    {
                        return;
                    }
                    SolarPanelPropertiesPage baseSolarPanelProperties = new SolarPanelPropertiesPage();
                    baseSolarPanelProperties.SetDataReference(baseProp as CyDialogData);
                    baseSolarPanelProperties.ListImage = Resources.Images.imgBaseSolarPanel32;
                    baseSolarPanelProperties.TreeImage = Resources.Images.imgBaseSolarPanel16;
                    baseSolarPanelProperties.Text = Torvolio.CaltaRa.ResourceHelper.GetString("strSolarPanelSingular");

                    if (e.ParentPageNode != null)
                    {
                        e.ParentPageNode.PageNodes.Add(baseSolarPanelProperties);
                    }
                    else
                    {
                        e.PageContainer.PageNodes.Add(baseSolarPanelProperties);
                    }

                    // After its own panel page is added, the first top-level page whose type name
                    // matches the roof-construction plug-in's panel page is removed, leaving one
                    // panel page; pages under ParentPageNode are not searched.
                    for (int i = 0; i < e.PageContainer.PageNodes.Count; i++)
                    {
                        CyPageNode page = e.PageContainer.PageNodes[i];
                        if (page.DialogPage.GetType().FullName == "Torvolio.PlugIns.RoofConstruction.RoofPanels.SolarPanelPropertiesPage")
                        {
                            e.PageContainer.PageNodes.Remove(page);
                            break;
                        }
                    }
                    return;
                }
            }
            catch (Exception exc)
            {
                Logging.Log(null, "AddingDialogPages", exc, LoggingType.Warning);
            }
        }

        private static void BaseObject_CursorRequest(object source, CursorRequestEventArgs e)
        {
        }

        /// <summary>
        /// Pushes the rectangle area tool, then a plane chooser on top of it that picks a plane
        /// together with its parent.
        /// </summary>
        private static void AreaRectangle_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolArea)
            {
                return;
            }

            Tool toolAreaRectangle = new ToolAreaRectangle(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolAreaRectangle, false);

            Tool chooseFlatAreaWithParent = new ToolChoosePlane3DWithParent(view.Document, view.ActiveFoil, string.Empty, false);
            view.Document.ToolStack.Push(chooseFlatAreaWithParent, true);
        }

        /// <summary>
        /// Same pairing as the rectangle case, with the polygon area tool.
        /// </summary>
        private static void AreaPolygon_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolArea)
            {
                return;
            }

            Tool toolAreaPolygon = new ToolAreaPolygon(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolAreaPolygon, false);

            Tool chooseFlatAreaWithParent = new ToolChoosePlane3DWithParent(view.Document, view.ActiveFoil, string.Empty, false);
            view.Document.ToolStack.Push(chooseFlatAreaWithParent, true);
        }

        private static void POI_ToolClick(IView view, Guid guidtool)
        {
        }

        /// <summary>
        /// The area outline comes from a picked contour: ToolChooseContour goes on top of the
        /// polygon area tool.
        /// </summary>
        private static void AreaContour_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolArea)
            {
                return;
            }

            Tool toolAreaPolygon = new ToolAreaPolygon(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolAreaPolygon, false);

            Tool chooseContour = new ToolChooseContour(view.Document, view.ActiveFoil, string.Empty);
            view.Document.ToolStack.Push(chooseContour, true);
        }

        /// <summary>
        /// Picks an existing polyline with ToolChoosePoly above the polygon area tool; here the
        /// area tool is pushed with true, unlike in the other area handlers.
        /// </summary>
        private static void AreaPoly_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolArea)
            {
                return;
            }

            Tool toolAreaPolygon = new ToolAreaPolygon(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolAreaPolygon, true);

            Tool chooseFlatAreaFromPoly = new ToolChoosePoly(view.Document, view.ActiveFoil, false, string.Empty);
            view.Document.ToolStack.Push(chooseFlatAreaFromPoly, true);
        }

        /// <summary>
        /// Reads the stored margin distance from the document category of the solar area properties
        /// (0 when there is none), lets the user edit it, stores it, and hands it to the top tool
        /// when that tool takes a distance.
        /// </summary>
        private static void AreaMargin_ToolClick(IView view, Guid guidtool)
        {
            SolarAreaProperties baseSolarAreaProps =
                Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarArea), 0)
                    .GetTypedObject(typeof(SolarAreaProperties)) as SolarAreaProperties;

            double res = 0.0;

            string subKeyName = GlobalConfig.GetCategoryName(CyConfigCategoryType.Document, baseSolarAreaProps);
            CyConfigCategory category = GlobalConfig.Categories[subKeyName];
            if (category != null)
            {
                res = category.GetValue("Distance", 0.0);
            }

            EditValueDialog dlg = new EditValueDialog(res);
            dlg.Description = Strings.strDistanceDescription;
            dlg.Title = Strings.strDistanceTitle;
            dlg.ValueType = NumericValueType.Distance;
            if (dlg.ShowDialog(Application.MDIWindow) == DialogResult.OK)
            {
                res = dlg.CurrentValue;
                if (category == null)
                {
                    // The category is created only after OK, so cancelling never adds it.
                    category = GlobalConfig.Categories[subKeyName, true];
                }
                category?.SetValue("Distance", res);

                // Only a top tool that implements IPolyAreaToolExtended receives the value;
                // otherwise it is only stored in the category.
                IPolyAreaToolExtended polyTool = view?.Document?.ToolStack.Peek() as IPolyAreaToolExtended;
                if (polyTool != null)
                {
                    polyTool.Distance = res;
                }
            }
        }

        /// <summary>
        /// Grid origin of a solar area. With an empty id it first raises the solar category's
        /// click, then pushes the origin tool and puts a chooser limited to solar areas on top.
        /// </summary>
        private static void POI_SelectRoof_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool == Guid.Empty)
            {
                Application.MDIParent.InvokeToolClickEvent(Guids.SolarCategory);
            }
            Tool toolPropertyBasePoint = new GridTools.GridOriginTool(view.Document,
                view.ActiveFoil, eCursorGridOriginType.setOrigin);
            view.Document.ToolStack.Push(toolPropertyBasePoint, false);

            ToolChooseObject toolChoose = new ToolChooseObject(view.Document, view.ActiveFoil, string.Empty, true);
            toolChoose.DetectionArgs.IncludeTypes.Add(typeof(BaseSolarArea));
            view.Document.ToolStack.Push(toolChoose, true);
        }

        /// <summary>
        /// Same as POI_SelectRoof_ToolClick, but the origin tool is created in rotate mode.
        /// </summary>
        private static void POI_SelectPOI_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool == Guid.Empty)
            {
                Application.MDIParent.InvokeToolClickEvent(Guids.SolarCategory);
            }
            Tool toolPropertyBasePoint = new GridTools.GridOriginTool(view.Document,
                view.ActiveFoil, eCursorGridOriginType.rotateOrigin);
            view.Document.ToolStack.Push(toolPropertyBasePoint, false);

            ToolChooseObject toolChoose = new ToolChooseObject(view.Document, view.ActiveFoil, string.Empty, true);
            toolChoose.DetectionArgs.IncludeTypes.Add(typeof(BaseSolarArea));
            view.Document.ToolStack.Push(toolChoose, true);
        }

        /// <summary>
        /// Hole in a solar area: acts only for the area-hole group id, and the chooser on top picks
        /// the BaseSolarArea the rectangle is cut from.
        /// </summary>
        private static void AreaHoleRectangle_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolSolarAreaHole)
            {
                return;
            }

            Tool toolAreaHoleRect = new ToolAreaHoleRectangle(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolAreaHoleRect, true);

            ToolChooseObject toolChoose = new ToolChooseObject(view.Document, view.ActiveFoil, string.Empty, true);
            toolChoose.DetectionArgs.IncludeTypes.Add(typeof(BaseSolarArea));
            view.Document.ToolStack.Push(toolChoose, true);
        }

        private static void AreaHolePolygon_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolSolarAreaHole)
            {
                return;
            }

            Tool toolAreaHolePoly = new ToolAreaHolePolygon(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolAreaHolePoly, true);

            ToolChooseObject toolChoose = new ToolChooseObject(view.Document, view.ActiveFoil, string.Empty, true);
            toolChoose.DetectionArgs.IncludeTypes.Add(typeof(BaseSolarArea));
            view.Document.ToolStack.Push(toolChoose, true);
        }

        /// <summary>
        /// Removal again pushes only the remove tool, with no chooser.
        /// </summary>
        private static void AreaHoleRemove_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            if (guidtool != ToolSolarAreaHole)
            {
                return;
            }

            Tool toolAreaHoleRect = new ToolRemoveAreaHole(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(toolAreaHoleRect, true);
        }

        private static void SetGridStandard_ToolClick(IView view, Guid guidtool)
        {
            SetGrid(view, SetCustomViewArgument, false);
        }

        /// <summary>
        /// The view path is stored first, so it is in place when the flex grid tool is created; a
        /// chooser limited to solar areas then goes on top of that tool.
        /// </summary>
        private static void SetGrid(IView view, string panelCase, bool opposed)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }

            CurrentFlatSystemPath = panelCase;
            Tool setGrid = new ToolSetGridFlex(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(setGrid, false);
            ToolChooseObject tlpSetGridConstruction = new ToolChooseObject(view.Document, view.ActiveFoil, string.Empty, true);
            tlpSetGridConstruction.DetectionArgs.IncludeTypes.Add(typeof(BaseSolarArea));
            view.Document.ToolStack.Push(tlpSetGridConstruction, true);
        }

        /// <summary>
        /// Removes modules; unlike the other flat-roof handlers it does not check the id it is
        /// handed.
        /// </summary>
        private static void SetGridRemove_ToolClick(IView view, Guid guidtool)
        {
            if (view?.Document == null || !view.IsGraphicView)
            {
                return;
            }
            Tool setGridRemove = new ToolRemoveModule(view.Document, view.ActiveFoil);
            view.Document.ToolStack.Push(setGridRemove, true);
        }

        /// <summary>
        /// <para>Creates a view in a SolarPlant-MDI-Document.</para>
        /// </summary>
        /// <param name="document">The <see cref="Document"/> the View will be created in.</param>
        /// <param name="solarPlant">The <see cref="BaseSolarPlant"/> that will be created within this view.</param>
        /// <returns>Returns the created <see cref="IView"/> in case of success or null in case of failure.</returns>
        public IView CreatePlantView(Document document, BaseSolarPlant solarPlant)
        {
            // The argument checks throw into the catch below, so the caller gets a logged error
            // and null rather than an exception.
            try
            {
                if (document == null)
                {
                    throw new BaseArgumentNullException("document");
                }
                if (solarPlant == null)
                {
                    throw new BaseArgumentNullException("solarPlant");
                }
                if (Application.MDIParent == null)
                {
                    throw new BaseNullReferenceException("Application.MDIParent");
                }

                // The view shows only the plant's foil, and within it only BaseSolarPlant objects:
                // all types are hidden, then that one is enabled again.
                ViewManGraphics vmgr = new ViewManGraphics(document, Matrix4.identityMatrix);
                vmgr.ViewVisibilities.SetFoilVisible((solarPlant as BaseObject).Foil);
                vmgr.ViewVisibilities.SetNoTypesVisible();
                vmgr.ViewVisibilities.SetBaseObjectTypeVisible(typeof(BaseSolarPlant));

                View2DProperties view2dProps = new View2DProperties(false);
                // A 2D view at scale 50 on a working plane named after the view properties.
                view2dProps.Scale = 50.0;
                BView2D bview =
                    new BView2D(null, document, (view2dProps as BaseProperties).ObjectName,
                        new WorkingPlane((view2dProps as BaseProperties).ObjectName));
                (bview as BaseObject).Properties.Add(view2dProps);

                Application.DocManager.NewCustomView(document, vmgr, bview, null);
                // The last view of the document is taken as the new one, relying on NewCustomView
                // appending it.
                return document.Views[document.Views.Count - 1];
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception);
            }
            return null;
        }

        /// <summary>
        /// <para>Deletes a <see cref="BaseSolarPanel"/> from the SolarPlant-Document.</para>
        /// </summary>
        /// <param name="document">The <see cref="BaseSolarPanel"/> to delete.</param>
        /// <param name="solarPlant">The <see cref="BaseSolarPlant"/> the SolarPanel which will be deleted was attached to.</param>
        public void DeleteSolarPanel(Document document, BaseSolarPlant solarPlant)
        {
            // Null arguments or a missing active view are logged and the method returns; otherwise
            // a panel removal tool is pushed on the active view's document.
            try
            {
                if (document == null)
                {
                    throw new BaseArgumentNullException("document");
                }
                if (solarPlant == null)
                {
                    throw new BaseArgumentNullException("solarPlant");
                }

                IView checkedView = Application.ActiveView;
                if (checkedView == null)
                {
                    throw new BaseNullReferenceException("Application.ActiveView");
                }

                ToolRemovePanel toolRemove = new ToolRemovePanel(document, checkedView.ActiveFoil);
                checkedView.Document.ToolStack.Push(toolRemove, true);
            }
            catch (Exception exception)
            {
                Logging.Log(this, exception);
            }
        }

        /// <summary>
        /// <para>Retrieves the unit specific positioning of an element.</para>
        /// </summary>
        /// <param name="graphics">The <see cref="Graphics"/>.</param>
        /// <param name="font">The <see cref="Font"/>.</param>
        /// <param name="textData">The <see cref="TextData"/>.</param>
        /// <param name="text">The textual representation.</param>
        /// <param name="textBoxWidth">The width of the container.</param>
        /// <param name="textBoxHeight">The height of the container.</param>
        /// <returns>Returns true on success, false otherwise.</returns>
        internal static bool RetrieveTextBox(Graphics graphics, Font font, TextData textData, string text, ref double textBoxWidth, ref double textBoxHeight)
        {
            // Returns false without touching the sizes when graphics or font is missing or the DIN
            // measurement fails.
            if (graphics == null || font == null)
            {
                return false;
            }

            double capScale = 1.0;

            if (V2DText.GetTextBoxDIN(graphics, font, text, ref textBoxWidth, ref textBoxHeight, ref capScale, false))
            {
                // Scaled text is resized to its world height while keeping the measured aspect:
                // width = capScale × WorldHeight, height = width ÷ (measured width ÷ measured
                // height) × 1.2. Example: measured 40 × 10, capScale 0.5 and WorldHeight 3 give
                // width 1.5 and height 1.5 ÷ 4 × 1.2 = 0.45.
                if (textData.Scaled)
                {
                    // A height of 1e-05 or less counts as zero and the ratio falls back to 1,
                    // which avoids dividing by zero.
                    double originalRelation = Math.Abs(textBoxHeight) > 1e-05 ? textBoxWidth / textBoxHeight : 1.0;
                    textBoxWidth = capScale * textData.WorldHeight;
                    textBoxHeight = textBoxWidth / originalRelation;
                    textBoxHeight *= 1.2;
                }
                return true;
            }
            return false;
        }

        internal static void PlaceSolarPlant(Document document)
        {
            // Uses the document's existing solar data or inserts new data; null only when the
            // document has no internal foil.
            BaseSolarData baseSolarData = RetrieveSolarPlant(document) ?? CreateSolar(document);
            if (baseSolarData == null)
            {
                return;
            }
            // Rebuild and Compute run before the dialog so it opens with current results.
            baseSolarData.Rebuild();
            baseSolarData.Compute(false);
            baseSolarData.ShowDialog(Application.MDIWindow);

            // Data left empty after the dialog is removed again with an undo entry, so the
            // document does not keep an empty solar data object.
            if (baseSolarData.IsEmpty)
            {
                DeleteSolarPlant(document);
            }
        }

        /// <summary>
        /// TryCut cuts the hole out of the field outline poly, as MakePolyFit trims it.
        /// </summary>
        internal static bool TryCut(Poly3Ex poly, Poly3 hole)
        {
            return MakePolyFit(poly, hole, Poly2Clipper.OperationType.Difference);
        }

        /// <summary>
        /// Clips poly within its own plane and writes the result back into poly. Poly changes only
        /// once the result has exactly one outer contour, so every false return leaves it as it
        /// was.
        /// </summary>
        internal static bool MakePolyFit(Poly3Ex poly, Poly3 topClip, Poly2Clipper.OperationType operation = Poly2Clipper.OperationType.Intersection)
        {
            // Rejects a missing or invalid clip, and a poly without contours, before any
            // transformation.
            if (topClip == null || !topClip.IsValid || poly.ContourCount == 0)
            {
                return false;
            }

            // Both shapes are moved by the inverse of the poly's plane matrix so they lie in that
            // plane's XY and can be clipped as 2D polygons; copies are used, so the inputs stay
            // unchanged until the end.
            Plane plane = poly.GetPolygonPlane();
            Matrix4 to2Dmatrix = plane.CreateInverseMatrix();
            Poly3Ex poly2 = new Poly3Ex(poly);
            poly2.Transform(to2Dmatrix);
            Poly2Ex poly2D = new Poly2Ex(poly2);

            Poly3 clip2 = new Poly3(topClip);
            clip2.Transform(to2Dmatrix);
            // Z is dropped when the clip becomes 2D, so clip points off the poly's plane are
            // projected onto it.
            Poly2 clip2D = new Poly2(clip2, Util.AxisType.Z);

            // Shapes whose first contour neither has a point inside the clip nor crosses it are
            // rejected without clipping.
            if (!poly2D.Contours[0].IsAnyPointInside(clip2D) &&
                !poly2D.Contours[0].IsIntersecting(clip2D))
            {
                return false;
            }

            Poly2List clip2DList = new Poly2List(1);

            clip2DList.Add(clip2D);

            // Intersection by default, Difference when called from TryCut; a null result counts as
            // failure.
            Poly2List polygonIntersections = Poly2Clipper.Clip(operation, poly2D, clip2DList);
            if (polygonIntersections == null)
            {
                return false;
            }
            // Empty and invalid pieces are dropped before counting, so they cannot count as extra
            // outer contours.
            polygonIntersections.RemoveEmptyPolygons(true);
            polygonIntersections.RemoveInvalidPolygons();

            Poly2 baseContour = null;

            int bcCnt = 0;
            // Counter-clockwise (ToTheLeft) pieces count as outer contours, and the result must
            // have exactly one. Example: a 2 × 2 hole cut from the middle of a 10 × 6 field leaves
            // one outer contour and one hole and succeeds; a strip cut across the whole field
            // leaves two outer pieces and fails.
            foreach (Poly2 p2d in polygonIntersections)
            {
                if (p2d.Winding == Util.WindingRule.ToTheLeft)
                {
                    baseContour = p2d;
                    bcCnt++;
                }
            }
            if (bcCnt != 1 || (object)baseContour == null)
            {
                return false;
            }

            // Rebuilds poly with the outer contour first and every other piece after it, each
            // moved back into 3D by the inverse of the plane transform.
            poly.Contours.Clear();

            Poly3 contour = new Poly3(baseContour);
            Matrix4 from2Dmatrix = to2Dmatrix.Inverse();
            contour.Transform(from2Dmatrix);

            poly.Contours.Add(contour);

            foreach (Poly2 p2d in polygonIntersections)
            {
                if ((object)baseContour != (object)p2d)
                {
                    Poly3 interSection = new Poly3(p2d);
                    interSection.Transform(from2Dmatrix);
                    poly.Contours.Add(interSection);
                }
            }
            return true;
        }

        internal static void EnsurePPOObjects()
        {
            // Model files are read from the MSE_100 folder below the data path.
            string panelCasePath = Path.Combine(PlugInDataPath, "MSE_100");
            try
            {
                // Each node is loaded only while its field is null and is centred right after
                // loading; 2D lists are derived for the module and the tray but not for the
                // variant.
                if (solarModule == null)
                {
                    solarModule = SceneManager.LoadSceneNode(Path.Combine(panelCasePath, Strings.filModule));
                    solarModule.HardCenterObject();
                    solarModuleV2 = RetrieveV2dObjects(solarModule);
                }

                if (solarModuleBL == null)
                {
                    solarModuleBL = SceneManager.LoadSceneNode(Path.Combine(panelCasePath, Strings.filModuleBL));
                    solarModuleBL.HardCenterObject();
                }

                if (solarTray == null)
                {
                    solarTray = SceneManager.LoadSceneNode(Path.Combine(panelCasePath, Strings.filTray));
                    solarTray.HardCenterObject();
                    solarTrayV2 = RetrieveV2dObjects(solarTray);
                }
            }
            catch (Exception ex)
            {
                // A failed load or centring is logged as an error. Nodes after the failing one are
                // not tried in that call, and fields still null are tried again on the next call.
                Logging.Log(null, "Invalid setup - object data not found!", ex, LoggingType.Error);
            }
        }

        internal static void EnsureFlatSystemProfile()
        {
            try
            {
                // The profile is made only when the profile IO category has a ProfileLoader for
                // the .profile extension; without one the method returns before making the
                // material too.
                if (profileU == null)
                {
                    IFileTypeCategory category = IOManager.IOCategories[(AECCategoryType.Profile)];
                    if (category?.IORegister == null || !(category.IORegister.FindLoaderByExtension("test.profile") is ProfileLoader))
                    {
                        return;
                    }

                    // A rectangle of 80/1000 by 40/1000, that is 0.08 by 0.04.
                    profileU = new Profile2(Poly2.CreateShapeRectangular(80 / 1000.0, 40 / 1000.0));
                }
                // Gray material with diffuse intensity 0.8, created once.
                if (materialPPOPartsList == null)
                {
                    materialPPOPartsList = SceneManager.CreateBaseMaterial();
                    materialPPOPartsList.BaseColor = new Color4(Color.Gray);
                    materialPPOPartsList.DiffuseIntensity = 0.8;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, "Invalid setup - vital Rennofen profile data not found!", ex, LoggingType.Error);
            }
        }

        internal static V2DObjectList RetrieveV2dObjects(ISceneNode sceneNode)
        {
            try
            {
                // A node without non-visual chunks that is a group with exactly one child is
                // replaced by that child for the symbol lookup; the world position and extents
                // below still come from the original node.
                ISceneNode sceneNode2 = sceneNode;

                if (sceneNode2.NonVisualChunks == null || sceneNode2.NonVisualChunks.Count < 1)
                {
                    IGroupNode groupNode = sceneNode2 as IGroupNode;
                    if (groupNode != null && groupNode.ChildCount == 1)
                    {
                        sceneNode2 = groupNode.GetChild(0);
                    }
                }

                PersistentSymbol symbol = SymbolLoader.ReadSymbolChunkFromSceneNode(sceneNode2);
                // Without a stored symbol, the node's mesh is projected into 2D at its world
                // position, moved back to the origin and wrapped in a one-item symbol, so the
                // result is centred on the origin.
                if (symbol == null)
                {
                    Vector3 pos = sceneNode.GetWorldPosition();
                    V2DMeshObject mesh = new V2DMeshObject(sceneNode, pos, Matrix4.identityMatrix,
                        LineProperties.Default, V2DObjectBehaviorFlags.NoCopy | V2DObjectBehaviorFlags.DistanceExtents,
                        Representation2D.SchemaAndDrawing);
                    mesh.Transform(Matrix4.Translation(-pos));

                    V2DMultiLines mlines = new V2DMultiLines(mesh.MeshLines, mesh.LineProps,
                        V2DObjectBehaviorFlags.NoCopy | V2DObjectBehaviorFlags.DistanceExtents | V2DObjectBehaviorFlags.ConstLineProps);

                    V2DObjectList objectList = new V2DObjectList(1);
                    objectList.Add(mlines);

                    symbol = new PersistentSymbol(objectList, null);
                }

                V2DObjectList objects = symbol.V2DObjects;
                if (objects != null && objects.Count > 0)
                {
                    // The symbol's own transformation is applied only when it differs from the
                    // identity.
                    if (symbol.Transformation != null && symbol.Transformation != Matrix4.identityMatrix)
                    {
                        objects.Transform(symbol.Transformation);
                    }
                    // Scales the objects so their bounding box matches the node's world extents in
                    // x and y. Example: extents 1.7 × 1.0 and a 0.85 × 0.5 box give factors 2 and
                    // 2.
                    if (symbol.ScaleToObject)
                    {
                        V2DBoundingBox bboxobj = objects.GetBoundingBox();
                        Vector3 ext = sceneNode.GetWorldExtends();
                        if (ext != null)
                        {
                            double factor = ext.x / bboxobj.Width;
                            double factory = ext.y / bboxobj.Height;
                            objects.Transform(Matrix4.Scaling(factor, factory, 1));
                        }
                    }
                    // Null comes back for a symbol without objects or after a logged exception.
                    return objects;
                }
            }
            catch (Exception exc)
            {
                Logging.Log(null, exc);
            }
            return null;
        }

        /// <summary>
        /// Needs the document's internal foil. The new data takes the registered default properties
        /// for BaseSolarData sub-type 0 and is inserted with an undo entry.
        /// </summary>
        internal static BaseSolarData CreateSolar(Document document)
        {
            if (document?.FoilInternal == null)
            {
                return null;
            }

            BasePropertiesCollList propList = Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarData), 0);

            BaseSolarData baseSolarAreaData = new BaseSolarData(document, propList);

            document.InsertInternally(baseSolarAreaData, Document.UndoMode.AddUndo);

            return baseSolarAreaData;
        }

        /// <summary>
        /// Returns the first BaseSolarData on the internal foil; the callers here never see any
        /// further ones.
        /// </summary>
        internal static BaseSolarData RetrieveSolarPlant(Document document)
        {
            BFoil foil = document?.FoilInternal;
            if (foil == null)
            {
                return null;
            }
            foreach (IBaseObject obj in foil.BaseObjectList)
            {
                if (obj is BaseSolarData)
                {
                    return obj as BaseSolarData;
                }
            }
            return null;
        }

        /// <summary>
        /// Removes only the data RetrieveSolarPlant finds, with an undo entry; nothing happens when
        /// there is none.
        /// </summary>
        internal static void DeleteSolarPlant(Document document)
        {
            if (document == null)
            {
                return;
            }
            BaseSolarData baseSolarAreaData = RetrieveSolarPlant(document);
            if (baseSolarAreaData != null)
            {
                document.Remove(baseSolarAreaData, Document.UndoMode.AddUndo);
            }
        }

        /// <summary>
        /// Walks every foil of the document group and gives each plant whose extended properties
        /// are not BaseRoofSolarPlantProperties the registered default, or a new instance when none
        /// is registered.
        /// </summary>
        private static void UpdateProperties(Document document)
        {
            foreach (IBaseObject bfoil in document.DocumentGroup.BaseObjectList)
            {
                BFoil foil = bfoil as BFoil;
                if (foil == null)
                {
                    continue;
                }

                foreach (IBaseObject o in foil.BaseObjectList)
                {
                    BaseSolarPlant solarPlant = o as BaseSolarPlant;
                    if (solarPlant == null || solarPlant.ExtendedProps is BaseRoofSolarPlantProperties)
                    {
                        continue;
                    }

                    BaseRoofSolarPlantProperties plantProps = Application.BaseProps.FindBaseProperties(typeof(
                        BaseRoofSolarPlantProperties),
                        0, typeof(BaseRoofSolarPlantProperties)) as
                                                              BaseRoofSolarPlantProperties ?? new BaseRoofSolarPlantProperties();

                    solarPlant.Properties.Add(plantProps);
                }
            }
        }

        /// <summary>
        /// AssemblySystems builds the mounting systems from the "Mounting" configuration category
        /// on first access and keeps them for the rest of the session. Nothing in this file resets
        /// the cache, so configuration changes made later are not picked up. A missing required
        /// option or category, or a value of the wrong type, throws from this getter, and the cache
        /// then stays unset, so the next access reads the configuration again.
        /// </summary>
        internal static List<BaseRoofMountingSystem> AssemblySystems
        {
            get
            {
                if (_mCurrentFlatRoofFrames == null)
                {
                    // Items of every kind collect in the one clampItems list. The system step
                    // below finds them by Identifier and takes the first match, so an id shared
                    // across kinds resolves to the kind read first: profiles, then anchors, mid
                    // clamps, end clamps.
                    List<BaseRoofMountingSystem> frames = new List<BaseRoofMountingSystem>();

                    CyConfigCategory cat = GlobalConfig.SolarConfig.Categories["Mounting"];
                    CyConfigCategory catSys = cat.Categories["Systems"];
                    List<MountingSystemItem> clampItems = new List<MountingSystemItem>();

                    // ************** Profiles **************
                    foreach (CyConfigCategory systemCategory in cat.Categories["Profiles"].Categories)
                    {
                        // Each item is built from its ProductId; the systems later match items by
                        // Identifier against the names of their options.
                        MountingProfileItem profileItem = new MountingProfileItem((string)systemCategory.Options["ProductId"].Value);
                        profileItem.Name = (systemCategory.Options["Name"].Value).ToString();
                        profileItem.ItemFile = (string)systemCategory.Options["ItemFile"].Value;
                        profileItem.Offset = (Vector3)systemCategory.Options["Offset"].Value;
                        profileItem.MaxWindload = (double)systemCategory.Options["MaxWindLoad"].Value;
                        profileItem.MaxSnowLoad = (double)systemCategory.Options["MaxSnowLoad"].Value;
                        profileItem.MaxSnowLoadNGP = (double)systemCategory.Options["MaxSnowLoadNGP"].Value;
                        profileItem.MaxSnowLoadNGPHW = (double)systemCategory.Options["MaxSnowLoadNGPHW"].Value;
                        profileItem.MaxWindLoadNGP = (double)systemCategory.Options["MaxWindLoadNGP"].Value;
                        profileItem.HasAnchors = (bool)systemCategory.Options["HasAnchor"].Value;
                        profileItem.MountingDirection = (MountingDirection)systemCategory.Options["MountingDirection"].Value;
                        // ConnectorsChangeStatics is optional; the other profile options are read
                        // unconditionally.
                        CyConfigOption cfgIsParent = systemCategory.Options["ConnectorsChangeStatics"];
                        if (cfgIsParent != null)
                            profileItem.ConnectorsChangeStatics = (bool)cfgIsParent.Value;

                        clampItems.Add(profileItem);
                    }

                    // ************** Anchors **************
                    foreach (CyConfigCategory systemCategory in cat.Categories["RoofHooks"].Categories)
                    {
                        MountingAnchorItem roofHookItem = new MountingAnchorItem((string)systemCategory.Options["ProductId"].Value);
                        roofHookItem.Name = (systemCategory.Options["Name"].Value).ToString();
                        roofHookItem.ItemFile = (string)systemCategory.Options["ItemFile"].Value;
                        roofHookItem.Offset = (Vector3)systemCategory.Options["Offset"].Value;
                        roofHookItem.SupportHeight = (double)systemCategory.Options["SupportHeight"].Value;
                        // The cladding values are summed into one flag value; for example [1, 4]
                        // gives 5. MaxDistance is optional and defaults to 0.
                        int[] aRoofCladdingType = (int[])systemCategory.Options["Cladding"].Value;
                        roofHookItem.MaxDistance = (double)(systemCategory.Options["MaxDistance"] != null ? systemCategory.Options["MaxDistance"].Value : 0.0);
                        roofHookItem.RoofCladdingTypes = 0;
                        foreach (int i in aRoofCladdingType)
                        {
                            roofHookItem.RoofCladdingTypes = (RoofCladdingType)((int)roofHookItem.RoofCladdingTypes + i);
                        }
                        clampItems.Add(roofHookItem);
                    }

                    // ************** MidClamps **************
                    foreach (CyConfigCategory systemCategory in cat.Categories["MidClamps"].Categories)
                    {
                        MountingClampItem clampItem = new MountingClampItem((string)systemCategory.Options["ProductId"].Value);
                        clampItem.Name = (systemCategory.Options["Name"].Value).ToString();
                        clampItem.Offset = (Vector3)systemCategory.Options["Offset"].Value;
                        clampItem.ItemFile = (string)systemCategory.Options["ItemFile"].Value;
                        clampItems.Add(clampItem);
                    }

                    // ************** EndClamps **************
                    foreach (CyConfigCategory systemCategory in cat.Categories["EndClamps"].Categories)
                    {
                        MountingClampItem clampItem = new MountingClampItem((string)systemCategory.Options["ProductId"].Value);
                        clampItem.Name = (systemCategory.Options["Name"].Value).ToString();
                        clampItem.Offset = (Vector3)systemCategory.Options["Offset"].Value;
                        clampItem.ItemFile = (string)systemCategory.Options["ItemFile"].Value;
                        // ModuleType is optional for end clamps and defaults to an empty string.
                        clampItem.ModuleType = systemCategory.Options["ModuleType"] != null ? (string)systemCategory.Options["ModuleType"].Value : string.Empty;
                        clampItems.Add(clampItem);
                    }

                    // ************** Systems **************

                    for (int i = 0; i < (catSys.Categories).Count; i++)
                    {
                        // Each system needs a Settings category with LocationData; its id is the
                        // category's item name, and its Name falls back to that item name.
                        CyConfigCategory categorySystem = catSys.Categories[i];
                        CyConfigCategory systemCategory = categorySystem.Categories["Settings"];
                        CyConfigCategory locaitonCategory = systemCategory.Categories["LocationData"];
                        string name = categorySystem.GetValue("Name", categorySystem.ItemName);
                        BaseRoofMountingSystem roofMountingSystem = new RoofMountingProfileSystem(categorySystem.ItemName);
                        roofMountingSystem.Name = categorySystem.GetValue("Name", categorySystem.ItemName);

                        // Only the first value of the optional attachment type array is used; an
                        // empty array leaves the default.
                        CyConfigOption attachtype = systemCategory.Options["RoofAttachementType"];
                        if (attachtype != null)
                        {
                            int[] aAttchementtType = (int[])attachtype.Value;
                            if (aAttchementtType.Length > 0)
                            {
                                roofMountingSystem.AttachementType = (AttachementType)aAttchementtType[0];
                            }
                        }
                        // RoofType and Cladding arrays are summed into flag values, as for the
                        // roof hooks above; RetrieveRoofFrameByFilter later tests them bitwise.
                        attachtype = systemCategory.Options["RoofType"];
                        int[] aRoofType = (int[])attachtype.Value;
                        roofMountingSystem.RoofTypes = (RoofType)aRoofType.Sum();

                        attachtype = systemCategory.Options["Cladding"];
                        aRoofType = (int[])attachtype.Value;
                        roofMountingSystem.CladdingTypes = (RoofCladdingType)aRoofType.Sum();

                        // The pitch limits are int options and become the inclusive range that
                        // RetrieveRoofFrameByFilter checks.
                        attachtype = systemCategory.Options["RoofPitchMin"];
                        roofMountingSystem.MinPitch = (int)attachtype.Value;

                        attachtype = systemCategory.Options["RoofPitchMax"];
                        roofMountingSystem.MaxPitch = (int)attachtype.Value;

                        // Optional per-system lists: each option's item name is looked up among
                        // the items read above, and names with no match, or of the wrong kind for
                        // an as-cast, are skipped.
                        CyConfigCategory profileFiles = categorySystem.Categories["SingleProfiles"];
                        if (profileFiles != null)
                        {
                            for (int e = 0; e < (profileFiles.Options).Count; e++)
                            {
                                MountingProfileItem profileItem =
                                    clampItems.Find(
                                                    item => item.Identifier == profileFiles.Options[e].ItemName) as
                                    MountingProfileItem;
                                if (profileItem != null)
                                {
                                    roofMountingSystem.SingleProfiles.Add(profileItem);
                                }
                            }
                        }
                        CyConfigCategory connectors = categorySystem.Categories["Connectors"];
                        if (connectors != null)
                        {
                            for (int e = 0; e < (connectors.Options).Count; e++)
                            {
                                MountingSystemItem connector = clampItems.Find(item =>
                                    item.Identifier == connectors.Options[e].ItemName);
                                if (connector != null)
                                {
                                    roofMountingSystem.Connectors.Add(connector);
                                }
                            }
                        }

                        RoofMountingProfileSystem flatSystem = roofMountingSystem as RoofMountingProfileSystem;
                        // Every system here is constructed as RoofMountingProfileSystem, so this
                        // block runs for each one and fills its horizontal and vertical profiles
                        // and its mid, cross and end clamps.
                        if (roofMountingSystem is RoofMountingProfileSystem)
                        {
                            CyConfigCategory profileFilesL = categorySystem.Categories["ProfileFilesH"];
                            if (profileFilesL != null && flatSystem != null)
                            {
                                for (int e = 0; e < (profileFilesL.Options).Count; e++)
                                {
                                    MountingProfileItem profileItem =
                                        clampItems.Find(
                                            item => item.Identifier == profileFilesL.Options[e].ItemName) as
                                        MountingProfileItem;
                                    if (profileItem != null)
                                    {
                                        flatSystem.HorizontalProfiles.Add(profileItem);
                                    }
                                }
                            }
                            CyConfigCategory profileFilesU = categorySystem.Categories["ProfileFilesV"];
                            if (flatSystem != null && profileFilesU != null)
                            {
                                for (int e = 0; e < (profileFilesU.Options).Count; e++)
                                {
                                    MountingProfileItem profileItem =
                                        clampItems.Find(
                                            item => item.Identifier == profileFilesU.Options[e].ItemName) as
                                        MountingProfileItem;
                                    if (profileItem != null)
                                    {
                                        flatSystem.VerticalProfiles.Add(profileItem);
                                    }
                                }
                            }

                            CyConfigCategory midClamps = categorySystem.Categories["MidClamps"];
                            if (midClamps != null)
                            {
                                for (int e = 0; e < (midClamps.Options).Count; e++)
                                {
                                    // Mid and end clamps use a direct cast, so a name that matches
                                    // a profile or anchor item throws here instead of being
                                    // skipped.
                                    MountingClampItem clampItem =
                                        (MountingClampItem)clampItems.Find(item =>
                                            item.Identifier == midClamps.Options[e].ItemName);
                                    if (clampItem != null)
                                    {
                                        flatSystem.MidClamps.Add(clampItem);
                                    }
                                }
                            }
                            CyConfigCategory crossClamps = categorySystem.Categories["CrossClamps"];
                            if (crossClamps != null)
                            {
                                for (int e = 0; e < (crossClamps.Options).Count; e++)
                                {
                                    MountingSystemItem clampItem = clampItems.Find(item =>
                                        item.Identifier == crossClamps.Options[e].ItemName);
                                    if (clampItem != null)
                                    {
                                        flatSystem.RailClamps.Add(clampItem);
                                    }
                                }

                            }
                            CyConfigCategory endClamps = categorySystem.Categories["EndClamps"];
                            if (endClamps != null)
                            {

                                for (int e = 0; e < (endClamps.Options).Count; e++)
                                {
                                    MountingClampItem clampItem =
                                        (MountingClampItem)clampItems.Find(item =>
                                            item.Identifier == endClamps.Options[e].ItemName);
                                    if (clampItem != null)
                                    {
                                        flatSystem.Clamps.Add(clampItem);
                                    }
                                }
                            }
                        }

                        // Anchors accept any item kind found under the name.
                        CyConfigCategory roofHooks = categorySystem.Categories["RoofHooks"];
                        if (roofHooks != null)
                        {
                            for (int e = 0; e < (roofHooks.Options).Count; e++)
                            {
                                MountingSystemItem roofHook = clampItems.Find(item =>
                                    item.Identifier == roofHooks.Options[e].ItemName);
                                if (roofHook != null)
                                {
                                    roofMountingSystem.Anchors.Add(roofHook);
                                }
                            }
                        }

                        frames.Add(roofMountingSystem);
                    }
                    _mCurrentFlatRoofFrames = frames;
                }
                return _mCurrentFlatRoofFrames;
            }
        }

        /// <summary>
        /// Keeps systems whose pitch range includes pitch (both ends inclusive), whose attachment
        /// type equals the setting, and whose roof and cladding flags contain every flag of the
        /// settings. Example: RoofTypes 5 passes a setting of 4 (5 &amp; 4 = 4) but not 2 (5 &amp;
        /// 2 = 0).
        /// </summary>
        internal static BaseList<BaseRoofMountingSystem> RetrieveRoofFrameByFilter(double pitch, SystemPreSettings settings)
        {
            BaseList<BaseRoofMountingSystem> results = new BaseList<BaseRoofMountingSystem>();
            foreach (BaseRoofMountingSystem system in AssemblySystems)
            {
                if (system.MinPitch <= pitch && system.MaxPitch >= pitch &&
                    system.AttachementType == settings.RoofAttachementType &&
                        (system.RoofTypes & settings.RoofType) == settings.RoofType &&
                            (system.CladdingTypes & settings.RoofCladdingType) == settings.RoofCladdingType)
                {
                    results.Add(system);
                }
            }
            return results;
        }

        /// <summary>
        /// Rounds the angle to a whole number, then to a multiple of 45, rounding remainders below
        /// 22.5 down and others up. Example: 100 gives mode 2 and remainder 10, so sector 90 and
        /// the East suffix; 340 gives 7 and 25, so sector 360 and the South suffix, the same as 0.
        /// </summary>
        internal static string CalcAzimuth360(double value)
        {
            int mode = Convert.ToInt32(value) / 45;
            int test = Convert.ToInt32(value) % 45;
            // A rounded angle of 383 or more (sector 405, e.g. 400) or of -45 or less (e.g. -50
            // gives sector -45) matches no case and yields an empty string.
            switch (test < 22.5 ? mode * 45 : (mode + 1) * 45)
            {
                case 0:
                case 360:
                    // The result begins with the unrounded value, e.g. 100 followed by the East
                    // suffix.
                    return value + Resources.Strings.strDegreesSouth;
                case 45:
                    return value + Resources.Strings.strDegreesSouthEast;
                case 90:
                    return value + Resources.Strings.strDegreesEast;
                case 135:
                    return value + Resources.Strings.strDegreesNorthEast;
                case 180:
                    return value + Resources.Strings.strDegreesNorth;
                case 225:
                    return value + Resources.Strings.strDegreesNorthWest;
                case 270:
                    return value + Resources.Strings.strDegreesWest;
                case 315:
                    return value + Resources.Strings.strDegreesSouthWest;
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Needs Initialize to have created the parts-list control; rebuilds the list for the given
        /// plant.
        /// </summary>
        internal static void UpdatePartsList(BaseSolarPlant solarPlant)
        {
            partsListHandlingControl.PartsListHandler.UpdatePartsList(solarPlant, true);
        }

        /// <summary>
        /// Collects the plants among the roof shape's direct children, then refreshes each one's
        /// roof properties and the plant itself.
        /// </summary>
        internal static void UpdateRoofSolarPlants(Document document, BaseRoofShapeEx roofShape)
        {
            List<BaseSolarPlant> solarPlants = new List<BaseSolarPlant>();
            foreach (IAECElement element in ((AECElement)roofShape).Children)
            {
                BaseSolarPlant solarPlant = element as BaseSolarPlant;
                if (solarPlant != null)
                {
                    solarPlants.Add(solarPlant);
                }
            }

            bool profileChanged = false;
            string profileId = string.Empty;
            string plantNames = string.Empty;
            double minAnchorDistance = 100.0;

            foreach (BaseSolarPlant solarPlant in solarPlants)
            {
                // InitializeUpdate's result is handed back to FinalizeUpdate in the finally block,
                // so each plant's update is closed even when refreshing it throws.
                bool updating = solarPlant.InitializeUpdate();
                try
                {
                    BaseRoofSolarPlantProperties plantProps = solarPlant.ExtendedProps as BaseRoofSolarPlantProperties;
                    RoofMountingProfileSystemProperties profileProps = solarPlant.ExtendedProps as RoofMountingProfileSystemProperties;
                    if (plantProps != null)
                    {
                        plantProps.UpdateProperties(solarPlant.PanelProps, solarPlant.PlantProps, true);
                        if (profileProps != null)
                        {
                            profileId = profileProps.ProfileId;
                        }
                        solarPlant.UpdateSolarPlant(false, false, true, false);
                        // For horizontal profiles, plants whose allowed horizontal anchor distance
                        // is below the real lower anchor distance are gathered by name,
                        // comma-separated, while minAnchorDistance keeps the smallest such limit,
                        // starting at 100. Example: limits 1.2 and 0.8 leave 0.8.
                        if (plantProps.ProfileDirection == MountingDirection.Horizontal)
                        {
                            if (solarPlant.PlantProps.MountingData.MaxAnchorDistanceHori < plantProps.RealAnchorDistanceLower)
                            {
                                if (minAnchorDistance > solarPlant.PlantProps.MountingData.MaxAnchorDistanceHori)
                                {
                                    minAnchorDistance = solarPlant.PlantProps.MountingData.MaxAnchorDistanceHori;
                                }
                                if (plantNames == string.Empty)
                                {
                                    plantNames = solarPlant.PlantProps.ObjectName;
                                }
                                else
                                {
                                    plantNames = plantNames + ", " + solarPlant.PlantProps.ObjectName;
                                }
                            }
                            if (!profileChanged)
                            {
                                profileChanged = profileProps != null && profileProps.ProfileId != profileId;
                            }
                        }
                    }
                }
                finally
                {
                    solarPlant.FinalizeUpdate(updating);
                }
            }
        }

        public void OnStartup()
        {
            // When the host has docked the parts-list window in a docking area, its pane is closed
            // at start-up, so the list starts hidden.
            DockableWindow window = partsListHandlingControl.Parent as DockableWindow;
            if (window?.Parent is WindowDockingArea)
            {
                window.Pane.Close();
            }
        }

        public bool ShowOnStartup
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Returns the selected identifier, or an empty string when nothing is selected; the value
        /// is cast through object, so T must match its runtime type, string for the callers here.
        /// </summary>
        internal static T RetrieveComboBoxValue<T>(UniqueStringObjectComboBox cB)
        {
            if (cB.SelectedObject != null)
            {
                return (T)(object)cB.SelectedIdentifier;
            }
            return (T)(object)string.Empty;
        }

        /// <summary>
        /// Refills the box and keeps the previous selection when its identifier is still listed,
        /// otherwise selects the first item. Example: with A selected, new items [B, A] keep A,
        /// while [B, C] select B. A null or empty list only clears the box, so the selection is
        /// lost; the fallback cast needs items that implement IUniqueObject&lt;string&gt;.
        /// </summary>
        internal static void PopulateComboBox<T>(UniqueStringObjectComboBox cB, IList<T> items)
        {
            string selected = RetrieveComboBoxValue<string>(cB);
            cB.Items.Clear();
            if (items == null || items.Count == 0)
            {
                return;
            }
            foreach (T item in items)
            {
                cB.Items.Add(item);
            }
            if (selected != string.Empty)
            {
                cB.SelectedIdentifier = selected;

                if (cB.SelectedObject == null)
                {
                    cB.SelectedObject = (IUniqueObject<string>)items[0];
                }
            }
            else
            {
                cB.SelectedObject = (IUniqueObject<string>)items[0];
            }
        }

        /// <summary>
        /// Selects nameToSelect when it is given and listed, otherwise the first item; the previous
        /// selection is not kept.
        /// </summary>
        internal static void PopulateComboBox<T>(UniqueStringObjectComboBox cB, IList<T> items, string nameToSelect)
        {
            cB.Items.Clear();
            if (items == null || items.Count == 0)
            {
                return;
            }
            foreach (T item in items)
            {
                cB.Items.Add(item);
            }
            if (!string.IsNullOrEmpty(nameToSelect))
            {
                cB.SelectedIdentifier = nameToSelect;

                if (cB.SelectedObject == null)
                {
                    cB.SelectedObject = (IUniqueObject<string>)items[0];
                }
            }
            else
            {
                cB.SelectedObject = (IUniqueObject<string>)items[0];
            }
        }

        /// <summary>
        /// With mateToName set and a name given, that name wins (the first item if it is absent);
        /// otherwise the previous selection is restored. A box still without a selected item then
        /// falls back to its first item. Example: mateToName false and a previous X no longer
        /// listed select the first clamp.
        /// </summary>
        internal static void PopulateComboBox(UniqueStringObjectComboBox cB, List<MountingClampItem> items,
            string nameToSelect, bool mateToName, bool defaultToFirst)
        {
            string selected = RetrieveComboBoxValue<string>(cB);
            cB.Items.Clear();
            if (items == null || items.Count == 0)
            {
                return;
            }
            foreach (MountingClampItem item in items)
            {
                cB.Items.Add(item);
            }
            if (!string.IsNullOrEmpty(nameToSelect) & mateToName)
            {
                cB.SelectedIdentifier = nameToSelect;

                if (cB.SelectedObject == null)
                {
                    cB.SelectedObject = items[0];
                }
            }
            else
            {
                cB.SelectedIdentifier = selected;
            }
            if (cB.SelectedItem == null && cB.Items.Count > 0)
            {
                cB.SelectedObject = (MountingClampItem)cB.Items[0];
            }
        }

        internal static ModuleArticle RetrievePartsListPanelByObjectFile(string fileName)
        {
            // Compares only the file-name part, ignoring case: an ObjectFile of parts\Mod.OBJ
            // matches mod.obj. The first match wins.
            return PartsListHandler.Panels.Find(item =>
                Path.GetFileName(item.ObjectFile.ToLower()) == fileName.ToLower());
        }

        internal static ModuleArticle RetrievePartsListPanelByArticleName(string name)
        {
            // Case-insensitive match on the article name; the first match wins.
            return PartsListHandler.Panels.Find(item => item.ArticleName.ToLower() == name.ToLower());
        }

        #region Assembling

        public static void UpdateSolarWidget(Document document)
        {
            // Refreshes only while the widget exists. The document's solar data is rebuilt and
            // computed, created first if missing, and its yearly energy is shown; a null document
            // leaves the widget unchanged because both lookups return null.
            if (solarWidget == null)
            {
                return;
            }
            BaseSolarData baseSolarData = RetrieveSolarPlant(document) ?? CreateSolar(document);
            if (baseSolarData == null)
            {
                return;
            }
            baseSolarData.Rebuild();
            baseSolarData.Compute(false);
            solarWidget.Value = baseSolarData.Props.EnergyPerYear;
        }

        public static void ShowSolarWidget(Document document)
        {
            // Creates the widget once, owned by the main form; it is shown and refreshed only when
            // not already visible, so a visible widget keeps its current value.
            if (solarWidget == null)
            {
                solarWidget = new SolarWidget();
                solarWidget.Owner = Application.MDIForm;
            }

            if (solarWidget.Visible == false)
            {
                solarWidget.Show(Application.MDIWindow);
                UpdateSolarWidget(document);
            }
        }

        public static void HideSolarWidget()
        {
            // Closes and drops the widget, so the next ShowSolarWidget builds a new one.
            if (solarWidget != null)
            {
                solarWidget.Close();
                solarWidget = null;
            }
        }

        private static void RelocateWidget()
        {
            solarWidget?.Relocate();
        }

        /// <summary>
        /// Sub-type of the base properties list under BaseSolarArea that holds the stored row
        /// defaults (SolarModulRowProperties); the area defaults use list 0 and are picked from it
        /// by type.
        /// </summary>
        internal const int RowPropertiesIndex = 0;

        /// <summary>
        /// Folder below the plug-in data folder that holds the stand models of the flat systems.
        /// </summary>
        internal const string StandsFolder = "Stands";

        /// <summary>
        /// The plug-in's configuration category; the module filters of the flat systems follow it.
        /// </summary>
        internal static CyConfigCategory InstantiationMode
        {
            get { return PlugInConfigCategory; }
        }

        /// <summary>
        /// Returns the world matrix of the (centred) module node, or the identity when it has none.
        /// </summary>
        internal static Matrix4 GetObjectMatrix(ISceneNode sceneNode)
        {
            Transform3D transform = sceneNode?.WorldTransform;
            return transform != null ? new Matrix4(transform.Matrix) : new Matrix4(Matrix4.identityMatrix);
        }

        /// <summary>
        /// Counts the drawable nodes of a module scene (the node itself and all its descendants).
        /// </summary>
        internal static int GetRenderableObjects2(ISceneNode sceneNode)
        {
            // Example: a non-drawable group with two drawable children, one of which has a
            // drawable child, counts 3.
            if (sceneNode == null)
            {
                return 0;
            }

            int count = sceneNode.Drawable ? 1 : 0;
            for (int i = 0; i < sceneNode.ChildCount; i++)
            {
                count += GetRenderableObjects2(sceneNode.GetChild(i));
            }
            return count;
        }

        /// <summary>
        /// Debug builds note each plant update in the log; release builds drop the call.
        /// </summary>
        [System.Diagnostics.Conditional("DEBUG")]
        internal static void DebugSave(BaseSolarPlant solarPlant)
        {
            // The guid is read with ?., so a null plant logs the text with an empty id.
            Logging.Log(solarPlant, "Solar plant updated: " + solarPlant?.ObjectGuid, LoggingType.Information);
        }

        internal static string CurrentFlatSystemPath
        {
            get { return mCurrentFlatSystemPath; }
            set { mCurrentFlatSystemPath = value; }
        }

        #endregion Assembling

        internal enum FlatRoofType
        {
            Generic = 0,
        }
    }
}
