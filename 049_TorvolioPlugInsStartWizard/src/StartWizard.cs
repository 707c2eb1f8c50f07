using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;

using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Tools;

using Torvolio.CyCore;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CyPlugIn;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;

using Application = Torvolio.CyCore.Application;
using Util = Torvolio.CyMath.Util;
using Elements = Torvolio.CaltaRa.Elements;
using Materials = Torvolio.CaltaRa.Materials;
using MelvaTix = FenviVan.MelvaTix;

namespace Torvolio.PlugIns.StartWizard {
    /// <summary>
    /// Plug-In interface
    /// </summary>
    public partial class StartWizard : IPlugIn, IStartupPlugIn {
        private readonly string name = ResourceHelper.GetString("strPlugInName");
        private readonly string desc = ResourceHelper.GetString("strPlugInDescription");
        private readonly string author = ResourceHelper.GetString("strPlugInAuthor");
        private readonly string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Buildings image collection used by wizard dialog
        /// </summary>
        private static Dictionary<Image, string> m_buildingImages;

        /// <summary>
        /// Last document has been new document before wizard has been opened
        /// </summary>
        private static bool m_bLastDocumentWasNew;

        #region Constants

        /// <summary>
        /// Global configuration key used for saving show on startup option
        /// </summary>
        internal const string ShowWizardGCKey = @"Torvolio.PlugIns.StartWizard.ShowWizard";

        /// <summary>
        /// Fascia height reference to the bottom truss height
        /// </summary>
        internal const double FasciaHeightToBottomTrussHeight = 1.4687;
        #endregion

        #region Plug-In interface

        /// <summary>
        /// Initializes plug-in
        /// </summary>
        /// <param name="plugInHost">Host for accessing the plug-in API</param>
        public void Initialize(IPlugInHost plugInHost)
        {
            // register new menu in Plan menu
            PlugInMenuEntry entrySW = new PlugInMenuEntry(
              this,
              ResourceHelper.GetString("strProjectWizard"),
              MenuCategories.Window_New,
              SubMenuCategories.Other,
              new MenuEntryEventHandler(OnMenuEntrySW)
            );

            // This entry is placed second within its menu category.
            entrySW.EntryIndex = 1;
            // The entry stays enabled even when no view is open.
            entrySW.Activate = MenuEntryActivation.ViewNotRequired;
            plugInHost.MenuAddEntry(entrySW);

            // register application message on help box
            Application.RegisterAppMessage(
              ShowWizardGCKey,
              ResourceHelper.GetString("strStartWizard"),
              true
            );

            // The version resources stay open for all the reads below and are closed at the end of
            // Initialize. Each read falls back to the plug-in's own resource.
            VersionResources.ReadOpen();

            // register new PlugIn main menu
            plugInHost.PlugInMenubarAddMenu(
              ResourceHelper.GetGuid("PlugInMenu"),
              VersionResources.ReadValue("strWizardMenuBarMainMenu", ResourceHelper.GetString("strStartWizardMainMenu")),
              VersionResources.ReadValue("imgWizardMenuBarMainButton", ResourceHelper.LoadBitmap("imgButtonMenuBar")),
              "",
              ""
            );

            ImageList ilMenuEntries = new ImageList();
            ilMenuEntries.ColorDepth = ColorDepth.Depth32Bit;
            ilMenuEntries.ImageSize = new Size(16, 16);

            MenuEntryList entryList = new MenuEntryList();

            // add one Plug-In menu entry
            MenuEntry entryCreateNewProject = new MenuEntry(ResourceHelper.GetGuid("PlugInMenuSelectProjects"));
            // The entries stay usable when no document is open.
            entryCreateNewProject.DocumentRelated = false;
            entryCreateNewProject.FirstInGroup = true;
            entryCreateNewProject.Text = VersionResources.ReadValue<string>("strWizardMenuBarProjects", ResourceHelper.GetString("strStartWizardMenuBarProjects"));
            // Images.Add returns the index of the added image, and the menu entry uses that index.
            entryCreateNewProject.ImageIndex = ilMenuEntries.Images.Add(
              VersionResources.ReadValue<Bitmap>("imgWizardMenuBarMainButton", ResourceHelper.LoadBitmap("imgButtonMenuBar")),
              Color.Transparent
              );
            entryCreateNewProject.ClickHandler = new MenuEntryClickEventHandler(this.OnMenuEntryStartWizard);
            entryList.Add(entryCreateNewProject);

            MenuEntry entryMenuBarNewProject = new MenuEntry(ResourceHelper.GetGuid("PlugInMenuLoadProject"));
            entryMenuBarNewProject.DocumentRelated = false;
            entryMenuBarNewProject.FirstInGroup = false;
            entryMenuBarNewProject.Text = VersionResources.ReadValue<string>("strWizardMenuBarNewProject", ResourceHelper.GetString("strStartWizardMenuBarNewProject"));
            entryMenuBarNewProject.ImageIndex = ilMenuEntries.Images.Add(
              ResourceHelper.LoadBitmap("imgNewProject16"),
              Color.Transparent
              );
            entryMenuBarNewProject.ClickHandler = new MenuEntryClickEventHandler(this.OnStartWizardLoadTemplateProject);
            entryList.Add(entryMenuBarNewProject);

            MenuEntry entryMenuBarWebside = new MenuEntry(ResourceHelper.GetGuid("PlugInMenuWebside"));
            entryMenuBarWebside.DocumentRelated = false;
            entryMenuBarWebside.FirstInGroup = false;
            entryMenuBarWebside.Text = VersionResources.ReadValue<string>("strWizardMenuBarVideos", ResourceHelper.GetString("strStartWizardMenuBarVideos"));
            entryMenuBarWebside.ImageIndex = ilMenuEntries.Images.Add(
              VersionResources.ReadValue<Bitmap>("imgWizardMenuBarVideos", ResourceHelper.LoadBitmap("imgInternet")),
              Color.Transparent
              );
            entryMenuBarWebside.ClickHandler = new MenuEntryClickEventHandler(this.OnMenuEntryYoutubeVideos);
            entryList.Add(entryMenuBarWebside);

            plugInHost.PlugInMenubarAddMenuEntries(
              ResourceHelper.GetGuid("PlugInMenu"),
              ilMenuEntries,
              entryList
              );

            // Create Ribbon Tab Entry
            RibbonTabData newTab = new RibbonTabData(ApplicationRibbonTabs.Project.ToString(), ilMenuEntries);

            RibbonGroupData buildingGroup = new RibbonGroupData(BuildingRibbonGroups.Building.ToString());
            buildingGroup.MenuEntries.Add(entryCreateNewProject);
            buildingGroup.MenuEntries.Add(entryMenuBarNewProject);

            newTab.Groups.Add(buildingGroup);

            plugInHost.AddRibbonTabWithGroupsAndTools(newTab);

            VersionResources.ReadClose();
        }

        /// <summary>
        /// Disposes plug-in
        /// </summary>
        public void Dispose() {
            // release resources
            if (null != m_buildingImages) {
                // The keys are the loaded images, so disposing them releases their file handles.
                foreach (var kv in m_buildingImages) {
                    kv.Key.Dispose();
                }
            }
        }

        /// <summary>
        /// Short description of plug-in
        /// </summary>
        public string Description => this.desc;

        /// <summary>
        /// Author of plug-in
        /// </summary>
        public string Author => this.author;

        /// <summary>
        /// Name of plug-in
        /// </summary>
        public string Name => this.name;

        /// <summary>
        /// Version of plug-in
        /// </summary>
        public string Version => this.version;

        #endregion

        #region Event handler

        /// <summary>
        /// Called when Project wizard menu entry clicked
        /// </summary>
        /// <param name="view">Active view.</param>
        /// <param name="menuItemText">Text of clicked menu item.</param>
        private static void OnMenuEntrySW(IView view, string menuItemText) {
            LaunchStartWizardDialog();
        }

        /// <summary>
        /// Called when starting project menu entry clicked
        /// </summary>
        /// <param name="view">Active view</param>
        /// <param name="MDIWindow">MDI window Id</param>
        /// <param name="MDIChildWindow">MDI child window Id</param>
        private void OnMenuEntryStartWizard(IView view, Guid MDIWindow, bool MDIChildWindow) {
            LaunchStartWizardDialog();
        }

        /// <summary>
        /// Called when loading template project menu entry clicked
        /// </summary>
        /// <param name="view">Active view</param>
        /// <param name="MDIWindow">MDI window Id</param>
        /// <param name="MDIChildWindow">MDI child window Id</param>
        private void OnStartWizardLoadTemplateProject(IView view, Guid MDIWindow, bool MDIChildWindow) {
            // Errors while creating the project are logged and not passed on to the host.
            try {
                CreateProject();
            }
            catch (Exception ex) {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Called when youtube videos menu entry clicked
        /// </summary>
        /// <param name="view">Active view</param>
        /// <param name="MDIWindow">MDI window Id</param>
        /// <param name="MDIChildWindow">MDI child window Id</param>
        private void OnMenuEntryYoutubeVideos(IView view, Guid MDIWindow, bool MDIChildWindow) {
            LaunchYoutubeVideos();
        }

        /// <summary>
        /// Execute this when the application first loaded
        /// <see cref="IStartupPlugIn"/>
        /// </summary>
        public void OnStartup() {
            // check global config value for start wizard dialog show again
            if (Application.Settings.Message.MessageStates[ShowWizardGCKey]
                && Application.ActiveDocument == null) {
                LaunchStartWizardDialog();
            }
        }

        /// <summary>
        /// Should this plug-in be activated on startup (defaults to false);
        /// <see cref="IStartupPlugIn"/>
        /// </summary>
        public bool ShowOnStartup => true;

        #endregion

        #region Internal Events

        /// <summary>
        /// Launch the wizard dialog
        /// </summary>
        private static void LaunchStartWizardDialog() {
            // Any error in the dialog flow is logged, so startup continues.
            try {
                // initialy fill building image list in case not filled
                if (null == m_buildingImages) {
                    FillProjectImageList();
                }

                // The modal dialog is disposed once its results have been read.
                StartWizardDialog dialog = new StartWizardDialog(m_buildingImages ?? new Dictionary<Image, string>());
                dialog.CarouselClicked += new CarouselItemClicked(OnCarouselItemClck);
                // The dialog is modal. The carousel handler is unsubscribed once it closes, so the
                // static dialog event does not keep handlers piling up across launches.
                dialog.ShowDialog(Application.MDIForm);
                dialog.CarouselClicked -= new CarouselItemClicked(OnCarouselItemClck);

                if (dialog.ClosingReason == StartWizardClosingReason.ProjectWizard) {
                    CreateProject();
                }
                else if (dialog.ClosingReason == StartWizardClosingReason.YoutubeVideos) {
                    LaunchYoutubeVideos();
                }

                // set global config to show again
                Application.Settings.Message.MessageStates[ShowWizardGCKey] = dialog.ShowAgain;
                dialog.Dispose();
                // update config
                var name = Application.Settings.Message.GetCategoryName(CyConfigCategoryType.Data);
                CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
                args.ConfigCategory = GlobalConfig.Categories[name, true];
                Application.Settings.Message.WriteDefaults(args);
            }
            catch (Exception ex) {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Launch the default system browser with configured youtube adress
        /// </summary>
        private static void LaunchYoutubeVideos() {
            try {
                Process process = new Process();
                // ReadOpen and ReadClose are paired around each read of the version resources.
                VersionResources.ReadOpen();
                // If no URL is configured, the training-videos default is used. Process.Start
                // opens it through the shell in the default browser.
                process.StartInfo.FileName = VersionResources.ReadValue<string>("strWizardVideosButtonUrl", VersionResources.TrainingVideosUrl);
                VersionResources.ReadClose();
                process.Start();
            }
            catch (Exception ex) {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Read image files for project configuration
        /// </summary>
        private static void FillProjectImageList() {
            m_buildingImages = null;
            string defaultPath = IOManager.IORegistry[CyFileType.Project].DefaultPaths.GetDefaultPath();

            // Exclude images witout project file
            // A missing or unreadable folder leaves the list unset, so the dialog opens without
            // pictures and the next launch tries again.
            string[] pathNamesJpg;
            try {
                pathNamesJpg = Directory.GetFiles(defaultPath, "*.jpg", SearchOption.AllDirectories);
            }
            catch (Exception ex) {
                Logging.Log(null, ex);
                return;
            }
            List<string> pathNamesJpgEnhanced = new List<string>();
            // Only images that have a matching .cyp next to them are kept.
            foreach (string pathJpg in pathNamesJpg) {
                string pathCyp = Path.ChangeExtension(pathJpg, "cyp");
                if (File.Exists(pathCyp)) {
                    pathNamesJpgEnhanced.Add(pathJpg);
                }
            }

            // The filtered list is copied back over the array, so the loop below sees only images
            // that have a project.
            pathNamesJpg = new string[pathNamesJpgEnhanced.Count];
            for (int i = 0; i < pathNamesJpgEnhanced.Count; i++) {
                pathNamesJpg[i] = pathNamesJpgEnhanced[i];
            }

            m_buildingImages = new Dictionary<Image, string>();

            // check for found image files that there are project files with same name and then add them to the collection
            bool loadable = false;
            for (int i = 0; i < pathNamesJpg.Length; i++) {
                // find loadable project file if exists
                string pathProject = String.Empty;
                loadable = false;

                // Each loadable project extension is tried in turn. The first file that exists is
                // paired with the image.
                foreach (var ftd in IOManager.IORegistry[CyFileType.Project].LoadableFileTypes) {
                    foreach (string ext in ftd.Extensions) {
                        pathProject = Path.ChangeExtension(pathNamesJpg[i], ext);
                        if (File.Exists(pathProject)) {
                            loadable = true;
                            break;
                        }
                    }

                    if (loadable) {
                        break;
                    }
                }

                if (loadable) {
                    // Image.FromFile keeps the file open until the image is disposed.
                    Image image = Image.FromFile(pathNamesJpg[i]);
                    m_buildingImages.Add(image, pathProject);
                }
            }
        }

        /// <summary>
        /// Create the selected project
        /// </summary>
        private static void CreateProject() {
            CyDialogDataList dataList = new CyDialogDataList();

            // Despite its name, the flag is true when a document was already open before the
            // wizard ran. It is false when this method has to create the document itself.
            m_bLastDocumentWasNew = (null != Application.ActiveDocument);
            // if there is no document open a new one
            if (!m_bLastDocumentWasNew) {
                Application.DocManager.NewDocument();
            }

            ProjectData projectData = new ProjectData();
            dataList.Add(projectData);

            // create the floor plan settings configuration
            FloorPlanSettingsData floorPlanSettingsData = new FloorPlanSettingsData();
            CyDialogDefaultsEventArgs floorPlanArgs = new CyDialogDefaultsEventArgs();
            floorPlanArgs.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Data, floorPlanSettingsData), true];
            floorPlanSettingsData.ReadDefaults(floorPlanArgs);

            dataList.Add(floorPlanSettingsData);

            // create the size datas
            NewPlanData npData = new NewPlanData();
            CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
            args.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Data, npData), true];
            npData.ReadDefaults(args);

            dataList.Add(npData);

            // storys data
            NewStoryData storyData = new NewStoryData();
            dataList.Add(storyData);

            // roof data
            NewRoofData roofData = new NewRoofData();
            dataList.Add(roofData);

            // cladding data
            SpecialCladdingData cladData = null;

            CyWizard newWizard = new CyWizard();

            // memorize current unit if we have to be able to reset when wizard cancelled
            UnitFlags oldFlags = Unit.Flags;
            // Both the unit flags and a copy of the metric unit are kept. If the wizard is
            // cancelled, the changes it made to the units can be undone.
            Unit oldMetric = new Unit(Application.Settings.Unit.Units[(int)UnitMeasure.Metric]);

            if (DialogResult.OK == newWizard.ShowDialog(Application.MDIWindow, dataList)) {
                // Wizard has been completed, check and execute if necessary
                // <owner address>
                var pVOwnerAdressData = Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectOwnerAdressData)) as ProjectOwnerAdressData;
                if (pVOwnerAdressData != null)
                    projectData.OwnerData.CopyValuesTo(pVOwnerAdressData);

                // </owner address>
                // <site address>
                var pVSiteAdressData = Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectSiteAdressData)) as ProjectSiteAdressData;
                if (pVSiteAdressData != null)
                    projectData.SideData.CopyValuesTo(pVSiteAdressData);

                // </site address>
                // <planner address>
                var pVPlannerAdressData = Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;
                if (pVPlannerAdressData != null)
                    projectData.PlannerData.CopyValuesTo(pVPlannerAdressData);

                // </planner address>

                // <size data>
                if (npData.SaveSettings) {
                    npData.WriteDefaults(args);
                }

                // </size data>

                // <floor plan settings data>
                if (floorPlanSettingsData.SaveSettings) {
                    floorPlanSettingsData.WriteDefaults(floorPlanArgs);
                }

                // </floor plan settings data>

                AppSettings settings = Application.Settings;
                settings.Grid.GridSize = floorPlanSettingsData.GridSize;
                settings.Grid.Enabled = floorPlanSettingsData.ShowGrid;

                // This sets or clears only the imperial flag. All other unit flags are kept.
                if (floorPlanSettingsData.UseImperial) {
                    settings.Unit.Flags |= UnitFlags.Imperial;
                }
                else {
                    settings.Unit.Flags &= ~UnitFlags.Imperial;
                }

                // Set scale factor for the active view
                ViewMan2D viewMan2D = null;
                BView2D projectView = Application.ActiveView.ViewMap.ViewFoil as BView2D;
                if (null != projectView)
                    viewMan2D = projectView.View.ViewMap.ViewMan as ViewMan2D;
                if (null != viewMan2D) {
                    projectView.ViewProps.Scale = floorPlanSettingsData.Scale;
                    // The view manager's scale is changed only when it really differs, which
                    // avoids needless updates.
                    if (!Util.NearEqual(projectView.ViewProps.Scale, viewMan2D.Scale))
                        viewMan2D.Scale = projectView.ViewProps.Scale;
                }

                if (floorPlanSettingsData.Open3DView) {
                    bool bActiveDoc3DView = false;
                    foreach (IView view in Application.ActiveDocument.Views) {
                        if (view.ViewMap is ViewMap3D) {
                            bActiveDoc3DView = true;
                            break;
                        }
                    }

                    // A 3D view is opened only if the document has none yet.
                    if (!bActiveDoc3DView) {
                        Application.DocManager.New3DView();

                        if (!floorPlanSettingsData.ShowTerrain) {
                            ViewMan3D viewMan = null;
                            BView3D view = Application.ActiveView.ViewMap.ViewFoil as BView3D;
                            if (null != view)
                                viewMan = view.View.ViewMap.ViewMan as ViewMan3D;
                            // The terrain foil is added to the excluded list only once.
                            if (viewMan != null && !viewMan.ViewVisibilities.ExcludedFoils.Contains(Application.ActiveDocument.FoilShell)) {
                                viewMan.ViewVisibilities.ExcludedFoils.Add(Application.ActiveDocument.FoilShell);
                            }

                            int iNbWindows = 2;
                            if (iNbWindows == Application.MDIForm.MdiChildren.Length)
                                Application.MDIForm.LayoutMdi(MdiLayout.TileVertical);
                        }
                    }
                }

                //
                //  Start placing floor plan
                //
                if (floorPlanSettingsData.RoomType != RoomType.Free) {
                    Tools.ToolPlaceContour tool = new Tools.ToolPlaceContour(Application.ActiveDocument,
                                            Application.ActiveFoil,
                                            String.Empty,
                                            null,
                                            Tool.ExclusiveMode.OFF,
                                            npData,   // data contains primarily depth values
                                            storyData,
                                            roofData,
                                            cladData);

                    // The contour tool gets the wizard data and builds the floor plan once the
                    // user places the contour.
                    Application.ActiveDocument.ToolStack.Push(tool, true);
                }
            }
            else {
                // dialog was cancelled, reset to previous units
                Application.Settings.Unit.Units[(int)UnitMeasure.Metric] = oldMetric;
                Application.Settings.Unit.Flags = oldFlags;
                Unit.Flags = oldFlags;

                // Only a document that this method created itself is closed.
                if (!m_bLastDocumentWasNew) {
                    // close new document
                    Application.DocManager.CloseDocument(Application.MDIForm);
                }
            }

            // The wizard is disposed on both the OK and the cancel paths.
            newWizard.Dispose();
        }

        /// <summary>
        /// Called when an building image in the Universal Carousel clicked in the project wizard dialog
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="args">Event arguments</param>
        private static void OnCarouselItemClck(object sender, CarouselItemClickedEventArgs args) {
            // The project is opened only if the file still exists, so a missing file is silently
            // ignored.
            if (File.Exists(args.ItemName)) {
                Application.DocManager.OpenDocument(args.ItemName);
            }
        }

        /// <summary>
        /// Create the floor plan, new story etc.
        /// </summary>
        /// <param name="center">Center</param>
        /// <param name="plan">Plan</param>
        /// <param name="np">New plan data</param>
        /// <param name="ns">New story data</param>
        /// <param name="r">New roof data</param>
        /// <param name="c">Special cladding data</param>
        internal static void CreateFloorPlan(Vector3 center, Poly2 plan, NewPlanData np, NewStoryData ns, NewRoofData r, SpecialCladdingData c) {
            CyCore.Document doc = null;
            bool needEnable = false;
            bool entryOpen = false;
            try {
                int i;
                BStory s;
                ObjectSearchScope sonlyWalls = ObjectSearchScope.AllLayouts | ObjectSearchScope.Recursive;

                doc = Application.ActiveDocument;
                BEnvironment env = AECManager.GetEnvironment(doc);
                doc.DocUndoManager.OpenEntry(CyCore.UndoRedo.UndoManager.UndoType.ToolExecute, ResourceHelper.GetString("strUndoInsertPlan"));
                entryOpen = true;

                // View managers are disabled while many elements are inserted. They are re-enabled
                // below only if this call actually disabled them.
                needEnable = doc.DisableAllViewMans(ViewManEnableToggleFlags.TriggerUpdate);

                // first create and insert building
                if (m_bLastDocumentWasNew) {
                    // A new building is added only when a document was already open and its
                    // current building already has walls. Otherwise the plan goes into the
                    // existing current building.
                    BaseObjectCollList colList = env.GetObjects(sonlyWalls, env.CurrentBuilding, typeof(BaseWall));
                    if (colList.Count > 0) {
                        BBuilding building = new BBuilding(doc, env);
                        BasePropertiesCollList propsCollBuilding = new BasePropertiesCollList();
                        // CopyValuesFrom would overwrite the new building's own name, so the name
                        // is saved here and restored after the copy.
                        var name = building.Props.ObjectName;
                        building.Props.CopyValuesFrom(env.CurrentBuilding.Props);
                        building.Props.Parent = doc;
                        building.Props.ObjectName = name;
                        ((IList<BaseProperties>)propsCollBuilding).Add((BaseProperties)building.Props);

                        doc.Insert(building, env.Foil);

                        StoryProperties sprops = new StoryProperties();
                        sprops.ObjectName = ResourceHelper.GetString("strDefaultStoryName");

                        // Each new building gets one default storey at the building's base level.
                        // The plan walls are then drawn into it.
                        BStory story = new BStory(doc, building, sprops, building.Props.BaseLevel, true);
                        doc.Insert(story, env.Foil);

                        env.AddBuilding(building);
                        building.AddStory(story);

                        // Every view switches to the new storey's foil so the walls that follow
                        // are drawn where the user is looking.
                        foreach (IView view in doc.Views) {
                            view.ViewMap.ActiveFoil = building.CurrentStory.CurrentFoil;
                        }
                    }
                }

                // All plan walls go into the current storey of the current building.
                s = env.CurrentBuilding.CurrentStory;
                // create walls
                for (i = 0; i < plan.Points.Count; i++) {
                    Vector2 pt = (plan.Points)[i];
                    // The last point joins back to point 0, so a plan with n points gives n walls
                    // around a closed outline.
                    Line3 line = new Line3(new Vector3(pt), new Vector3((plan.Points)[(i < plan.Points.Count - 1) ? i + 1 : 0]));
                    // no BaseWallProperties, try to find walls
                    BasePropertiesCollList walls = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), 0);
                    Elements.Wall.BaseWallProperties wprops = walls.GetTypedObject(typeof(Elements.Wall.BaseWallProperties)) as Elements.Wall.BaseWallProperties;
                    Elements.Layer.BaseLayoutProperties lprops = new Elements.Layer.BaseLayoutProperties(typeof(BaseWall), 0, true);
                    // Every wall's first layer width comes from the wizard's wall depth.
                    lprops.Layers[0].Width = np.WallDepth;
                    if (wprops == null)  // no wall props? => default wall
                    {
                        wprops = new Elements.Wall.BaseWallProperties(typeof(BaseWall), 0, true);
                        wprops.ReadDefaults(new CyDialogDefaultsEventArgs(wprops, false));
                    }
                    // The wall height comes from the first storey entry, so StoryData must hold at
                    // least one entry.
                    wprops.Height = ns.StoryData[0].Height;
                    List<BaseProperties> propsColl = new List<BaseProperties>();
                    propsColl.Add(wprops);
                    propsColl.Add(lprops);
                    // Only the additional wall properties are cloned, so the walls do not share
                    // those instances.
                    foreach (BaseProperties props in walls) {
                        if (props is Elements.Wall.IAdditionalWallProperty)
                            propsColl.Add(props.Clone() as BaseProperties);
                    }
                    Elements.BaseWall wall = new Elements.BaseWall(doc, s, line.p1, line.p2, 0.0, 0.0, propsColl);
                    ((BGroup)s.CurrentFoil).AddBaseObject(wall);
                    doc.DocUndoManager.AddElement(wall);
                }

                // intersect all walls
                BaseObjectCollList allColl = env.GetObjects(sonlyWalls, s, typeof(BaseWall));
                BaseObjectCollList removeColl = new BaseObjectCollList();
                foreach (Elements.BaseWall wall in allColl) {
                    // Walls are intersected with a tolerance of 0.01. The walls that this replaces
                    // are collected in removeColl and passed to the following steps.
                    Elements.Wall.WallIntersector.AddOneWall(wall, wall.Foil, Elements.IntersectionMode.Normal, false, true, removeColl, 0.01);
                }
                // The intersections are run before AddNewWall, the layout intersection and the
                // inner segment update, because each step uses the results of the one before.
                foreach (Elements.BaseWall wall in allColl) {
                    s.AddNewWall(wall, removeColl);
                }
                foreach (BFoil foil in s.Foils.BaseObjectList) {
                    Elements.Wall.WallLayoutIntersector.IntersectAll(foil, removeColl);
                }
                foreach (Elements.BaseWall wall in allColl) {
                    wall.UpdateInnerSegmentData();
                }
                s.UpdateCeiling();
                // The storey height is set again after UpdateCeiling, so it matches the first
                // storey height the wizard entered.
                s.Props.Height = ns.StoryData[0].Height;

                // next stories if any
                for (int j = 1; j < ns.StoryData.Count; j++) {
                    StoryInfo info = ns.StoryData[j];
                    if (j != 0) {
                        BStory previous = env.CurrentBuilding.Stories[env.CurrentBuilding.Stories.Count - 1];
                        StoryTransferProperties sprops = new StoryTransferProperties(previous);
                        // Each new storey starts on top of the previous one. Example: level 0.0
                        // and height 2.5 put the next storey at 2.5.
                        sprops.StoryProps.Level = previous.Height + previous.Props.Level;
                        sprops.StoryProps.Height = info.Height;
                        sprops.StoryProps.ObjectName = info.Name;
                        env.CurrentBuilding.AddStory(sprops);

                        // resize last floor if roof higher than wall
                        if (j == ns.StoryData.Count - 1) {
                            BStory lastStory = env.CurrentBuilding.Stories[env.CurrentBuilding.Stories.Count - 1];
                            if (lastStory.Props.Level + lastStory.Height < r.RidgeHeight)
                                lastStory.Height = r.RidgeHeight - lastStory.Props.Level;
                        }
                    }
                }

                // Construct roof
                if (r.RoofType != RoofWizardType.Flat && r.RoofType != RoofWizardType.Attic) {
                    // This moves the roof outline by half the wall depth: outward normally, inward
                    // for an attika roof. Example: a wall depth of 0.3 moves each edge by 0.15.
                    plan.Inflate((r.AttikaRoof ? -0.5 : 0.5) * np.WallDepth);
                    Torvolio.CyMath.Geo3D.Poly3 center3D = new Torvolio.CyMath.Geo3D.Poly3(plan);
                    // The roof is lifted to the level of the chosen storey plus the roof height.
                    center3D.Translate(0, 0, env.CurrentBuilding.Stories[r.StoryIndex].Level + r.Height);
                    CreateRoof(env.CurrentBuilding.Stories[r.StoryIndex], center3D, r, c, false);
                }

                // For attic and attika roofs the top storey's walls get a bearing depth of 0 and
                // are updated, so only the roof shows there.
                if (r.RoofType == RoofWizardType.Attic || r.AttikaRoof) {
                    // roof existing => hide walls and floor of attic
                    allColl = env.GetObjects(sonlyWalls, env.CurrentBuilding.Stories[env.CurrentBuilding.Stories.Count - 1], typeof(Elements.BaseWall));
                    foreach (Elements.BaseWall wall in allColl) {
                        wall.Props.BearingDepth = 0;
                        AECManager.UpdateOneWall(wall, false);
                    }
                    // roof with storys => hide floor, otherwise change material
                    if (r.RoofType == RoofWizardType.Attic) {
                        allColl = env.GetObjects(sonlyWalls, env.CurrentBuilding.Stories[env.CurrentBuilding.Stories.Count - 1], typeof(Elements.BaseFloor));
                        foreach (Elements.BaseFloor floor in allColl) {
                            // The first floor material is changed only when it exists and has a
                            // visual material. Its texture is cleared and its colour set to dark
                            // grey.
                            if (floor.FloorProps.Materials.Count > 0 && floor.FloorProps.Materials[0].VisuMaterial != null) {
                                floor.FloorProps.Materials[0].VisuMaterial.BaseTexture = null;
                                floor.FloorProps.Materials[0].VisuMaterial.BaseColor = new CyVisu.Color4(Color.DarkGray);
                            }
                        }
                    }
                }

                AECManager.EnableClipping();
                // The undo entry is closed before clipping is updated and the views come back, so
                // all inserted elements form one undo step.
                doc.DocUndoManager.CloseEntry();
                entryOpen = false;
                AECManager.UpdateClipping(doc);
                if (needEnable) {
                    doc.EnableAllViewMans(true);
                    needEnable = false;
                }

                // adjust north arrow
                BNorthArrow northArrow = BNorthArrow.FindNorthArrow(doc);
                // The arrow is taken out of the view managers while it is rotated and put back in
                // afterwards.
                doc.ViewManRemove(northArrow, true);
                // The arrow is rotated by the difference between the wanted angle and its stored
                // angle, then the stored angle is set to the target. Example: alignment 90° with a
                // stored angle of 0 rotates it by π/2.
                northArrow.Rotate(northArrow.GetVisualizationObject().GetWorldPosition(), Vector3.unitZ, Util.DegreesToRadians(r.Alignment) - northArrow.OI().Rotation, false);
                northArrow.OI().Rotation = Util.DegreesToRadians(r.Alignment);

                doc.ViewManInsert(northArrow, true);
            }
            catch (Exception ex) {
                Logging.Log(null, ex);
                if (entryOpen) {
                    doc.DocUndoManager.CloseEntry();
                }
                if (needEnable) {
                    doc.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Create roof
        /// </summary>
        /// <param name="sect">Roof shape</param>
        /// <param name="center">Roof shape inner section poly</param>
        /// <param name="r">Roof info</param>
        /// <param name="c">Cladding info</param>
        internal static void CreateRoof(MelvaTix.Elements.Roof.BaseRoofShape sect, Poly3 center, NewRoofData r, SpecialCladdingData c) {
            MelvaTix.Elements.Roof.RoofShapeProperties shapeProps;

            try {
                shapeProps = sect.RoofProps as MelvaTix.Elements.Roof.RoofShapeProperties;
                if (shapeProps == null)
                    return;

                // attika roof
                if (r.AttikaRoof) {
                    // For attika roofs both structure material slots get a clone of the common
                    // ceiling material, so they do not share the database instance.
                    shapeProps.Materials[(int)Elements.Roof.RoofMaterialType.RoofStructure] = AECManager.MaterialDatabase.FindMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon")).Clone() as Materials.AECMaterial;
                    Materials.AECMaterial material = AECManager.MaterialDatabase.FindMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon")).Clone() as Materials.AECMaterial;
                    ((Materials.AECMaterial)shapeProps.Materials[(int)Elements.Roof.RoofMaterialType.RoofStructure]).CopyValuesFrom(material);
                    shapeProps.Materials[(int)Elements.Roof.RoofMaterialType.RoofStructureBack] = AECManager.MaterialDatabase.FindMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon")).Clone() as Materials.AECMaterial;

                    // Gutters, ridge, valley, internal and verge parts are turned off, and the
                    // cladding is kept very thin (0.01).
                    shapeProps.CladdingProps.WithGuttering = false;
                    shapeProps.CladdingProps.WithRidgeTiles = false;
                    shapeProps.CladdingProps.WithValleyFlashing = false;
                    shapeProps.CladdingProps.WithInternal = false;
                    shapeProps.CladdingProps.WithVergeTiles = false;
                    shapeProps.CladdingProps.CladdingThickness = 0.01;

                    // The visual materials are refreshed after the material slots are replaced, so
                    // the display uses the new materials.
                    sect.UpdateVisuMaterials();
                    ((Materials.AECMaterial)shapeProps.Materials[(int)Elements.Roof.RoofMaterialType.RoofStructure]).LoadVisuMaterial();
                }

                // first section
                MelvaTix.IxreTia.Section firstSection = shapeProps.DefaultSection;
                firstSection.CalcCreases();

                // all sections
                for (int i = 0; i < center.EdgeCount; i++) {
                    SectionPropertiesData spd = r.SectionPropertiesList[i];
                    Line3 edge = center.GetEdge(i);
                    // Each section starts as a copy of the default section, whose creases were
                    // calculated just above.
                    MelvaTix.IxreTia.Section section = new MelvaTix.IxreTia.Section(firstSection);

                    section.ReferenceEdge = (Line3)edge.Clone();
                    // This is read before SetCreasesFromCreaseInfos changes the crease heights, so
                    // the supp-height correction there can measure the change against the template
                    // height.
                    double firstCreaseHeight = section.RoofCreases[0].Height;
                    // section type
                    section.Type = spd.SectionType;

                    // first all creases and convert infos to pitch, height, overhang
                    SetCreasesFromCreaseInfos(section, spd, firstCreaseHeight, r);

                    MelvaTix.Elements.Roof.RoofSectionProperties sectionProps = new MelvaTix.Elements.Roof.RoofSectionProperties(typeof(MelvaTix.Elements.Roof.BaseRoofSection), section, 0);
                    MelvaTix.Elements.Roof.BaseRoofSection roofSection = new MelvaTix.Elements.Roof.BaseRoofSection(sect.Document, sectionProps);

                    sect.AddChildElement(roofSection, false);

                    // second change crease properties
                    MelvaTix.IxreTia.Crease crease = shapeProps.DefaultCrease as MelvaTix.IxreTia.Crease;
                    // The default crease's cladding is rewritten for every edge. The same values
                    // are then repeated on each new crease below.
                    if (c != null) {
                        crease.TrapezCladding.Create = (c.RoofCladdingType == Elements.Roof.RoofCladdingType.CassetteSheetCladding);
                        crease.StandingSeamCladding.Create = (c.RoofCladdingType == Elements.Roof.RoofCladdingType.StandingSeamCladding);
                        crease.CorrugatedSheetCladding.Create = (c.RoofCladdingType == Elements.Roof.RoofCladdingType.CorrugatedSheetCladding);

                        if (crease.TrapezCladding.Create) {
                            crease.TrapezCladding.LedgeHeight = c.Height;
                            crease.TrapezCladding.CntSegments = c.SegCount;
                            crease.TrapezCladding.SegmentWidth = c.SegmentWidth;
                            crease.TrapezCladding.LedgeWidthTop = c.UpperWidth;
                            // The slope ledge width is half the gap between the lower and upper
                            // widths. Example: a lower width of 0.20 and an upper width of 0.10
                            // give 0.05.
                            crease.TrapezCladding.LedgeWidthSlope = (c.LowerWidth - c.UpperWidth) / 2.0;
                        }
                        else if (crease.StandingSeamCladding.Create) {
                            crease.StandingSeamCladding.LedgeHeight = c.Height;
                            crease.StandingSeamCladding.SegmentWidth = c.SegmentWidth;
                        }
                        else if (crease.CorrugatedSheetCladding.Create) {
                            crease.CorrugatedSheetCladding.LedgeHeight = c.Height;
                            crease.CorrugatedSheetCladding.LedgeWidth = c.SegmentWidth;
                            crease.CorrugatedSheetCladding.CntSegments = c.SegCount;
                        }
                    }

                    // now check hall construction if necessary
                    shapeProps.IsHallConstruction = r.IsHallConstruction;

                    for (int j = 0; j < section.RoofCreases.Count; j++) {
                        MelvaTix.IxreTia.Crease newCrease = new MelvaTix.IxreTia.Crease(sectionProps.Data);
                        newCrease.CopyValuesFrom(section.RoofCreases[j]);
                        // The rafter spacing limit comes from the wizard for every crease.
                        newCrease.Rafter.MaxDistance = r.RafterDistance;
                        newCrease.OnReconstructReferences();

                        // after all can be set: if it is configured to hall construction: add additional purlin props
                        if (newCrease.HallPurlins != null) {
                            newCrease.HallPurlins.CreateHallPurlin = r.IsHallConstruction;
                            if (r.IsHallConstruction)
                                // as default is not to generate further eaves purlins then only for roofs
                                if (newCrease.ParentSection.Type == Elements.Roof.RoofSectionType.Roof)
                                    SetTrussProps(newCrease, c, shapeProps, r.HallPitch, r.HallPurlinDistance);

                            // set props for all other creases as well
                            if (i == 0 && r.IsHallConstruction)
                                SetTrussProps(shapeProps.DefaultCrease as MelvaTix.IxreTia.Crease, c, shapeProps, r.HallPitch, r.HallPurlinDistance);
                        }

                        if (c != null) {
                            newCrease.TrapezCladding.Create = (c.RoofCladdingType == Elements.Roof.RoofCladdingType.CassetteSheetCladding);
                            newCrease.StandingSeamCladding.Create = (c.RoofCladdingType == Elements.Roof.RoofCladdingType.StandingSeamCladding);
                            newCrease.CorrugatedSheetCladding.Create = (c.RoofCladdingType == Elements.Roof.RoofCladdingType.CorrugatedSheetCladding);

                            if (newCrease.TrapezCladding.Create) {
                                newCrease.TrapezCladding.LedgeHeight = c.Height;
                                newCrease.TrapezCladding.CntSegments = c.SegCount;
                                newCrease.TrapezCladding.SegmentWidth = c.SegmentWidth;
                                newCrease.TrapezCladding.LedgeWidthTop = c.UpperWidth;
                                newCrease.TrapezCladding.LedgeWidthSlope = (c.LowerWidth - c.UpperWidth) / 2.0;
                            }
                            else if (newCrease.StandingSeamCladding.Create) {
                                newCrease.StandingSeamCladding.LedgeHeight = c.Height;
                                newCrease.StandingSeamCladding.CntSegments = c.SegCount;
                                newCrease.StandingSeamCladding.SegmentWidth = c.SegmentWidth;
                            }
                            else if (newCrease.CorrugatedSheetCladding.Create) {
                                newCrease.CorrugatedSheetCladding.LedgeHeight = c.Height;
                                newCrease.CorrugatedSheetCladding.LedgeWidth = c.SegmentWidth;
                                newCrease.CorrugatedSheetCladding.CntSegments = c.SegCount;
                            }
                        }

                        // For attika roofs the crease height is set from the storey's floor height
                        // preset. The inferior purlin support is lowered by the same amount, so
                        // the structure keeps its position.
                        if (r.AttikaRoof) {
                            double h = newCrease.Height;
                            newCrease.Height = newCrease.ParentSection.JampSillProps.SetEavesHeightTopCladding(sect.ParentStory.Props.FloorHeightPreset);
                            newCrease.ParentSection.InferiorPurlin.SuppHeight -= (h - newCrease.Height);
                        }

                        roofSection.AddNewCrease(newCrease);
                    }
                }
            }
            catch (Exception ex) {
                Logging.Log(null, "CreateShapeStructureWithRoofInfo", ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Set flags for creases which are upper hall creases
        /// </summary>
        /// <param name="newCrease">Crease to be changed</param>
        /// <param name="c">Cladding info</param>
        /// <param name="shapeProps">Roof shape properties</param>
        /// <param name="truePitch">Truss pitch now used for all not trusses but grids</param>
        /// <param name="distance">New! Distance between trusses especially for the topedge of the outer hall creases</param>
        internal static void SetTrussProps(MelvaTix.IxreTia.Crease newCrease, SpecialCladdingData c, MelvaTix.Elements.Roof.RoofShapeProperties shapeProps, double truePitch, double distance) {
            // c is dereferenced here without a check, so callers must pass cladding data when hall
            // construction is on.
            shapeProps.TrussWith = c.TrussWidth;
            shapeProps.TrussHeight = c.TrussHeight;

            newCrease.Rafter.Width = c.DefaultCrease.HallPurlins.PurlinWidth;
            newCrease.Rafter.Height = c.DefaultCrease.HallPurlins.PurlinHeight;

            // Only non-verge creases get the truss pitch. Verges keep their own pitch.
            shapeProps.TrussPitchTopEdge = truePitch; // this seems to be working for all but not for verges
            if (!newCrease.IsVerge)
                newCrease.Pitch = shapeProps.TrussPitchTopEdge;

            newCrease.SetComponentUsed(Elements.Roof.RoofComponentType.RafterCovering, false);
            newCrease.SetComponentUsed(Elements.Roof.RoofComponentType.Rafter, true);

            newCrease.ParentSection.InferiorPurlin.ToCreate = true;

            newCrease.SetComponentUsed(Elements.Roof.RoofComponentType.Gutter, false);
            newCrease.SetComponentUsed(Elements.Roof.RoofComponentType.GutterCovering, false);

            shapeProps.TrussE = c.TrussE;   // distance between truss and wall = hall/truss length on eaves
            shapeProps.TrussE1 = c.TrussE1; // distance between wall and bridge = hall/roof surfaces length on eaves

            // changes to crease itself
            newCrease.Rafter.CutType1 = Elements.Roof.eRafterCutType.RafterCutTypeRafter;
            newCrease.Rafter.CutType2 = Elements.Roof.eRafterCutType.RafterCutTypeVertical;
            newCrease.RafterRidgeType = Elements.Roof.eRafterRidgeType.RafterRidgeTypeCross;
            newCrease.RafterRidgeCutProjection = 0;

            // mainly for distance changes
            newCrease.HallPurlins.CircaPurlinDistance = distance;
            newCrease.HallPurlins.PurlinDistance = distance;
            // inherited from settings of default: verges are an exception
            newCrease.HallPurlins.TypVarValue = c.DefaultCrease.HallPurlins.TypVarValue;

            // remove default combination fastening in case of trusses
            foreach (Elements.Roof.TemplatePurlin purlin in newCrease.Purlins)
                purlin.ToCreate = false;

            // A missing HallPurlins is created before it is switched on. The lines above already
            // read HallPurlins, so it must not be null by then.
            if (newCrease.HallPurlins == null)
                newCrease.HallPurlins = new MelvaTix.IxreTia.HallPurlins(newCrease);

            newCrease.HallPurlins.CreateHallPurlin = true;
        }

        /// <summary>
        /// Set sectionand creases props from sectioninfo and creaseinfo
        /// </summary>
        /// <param name="section">Roof section</param>
        /// <param name="sectionInfo">New! Section info</param>
        /// <param name="firstCreaseHeight">Height of first crease</param>
        /// <param name="r">New roof data</param>
        private static void SetCreasesFromCreaseInfos(Elements.Roof.RoofSection section, SectionPropertiesData sectionInfo, double firstCreaseHeight, NewRoofData r) {
            // now check and execute if necessary
            int upperValue = Util.Min(section.RoofCreases.Count, sectionInfo.CreaseInfoList.Count);
            for (int i = 0; i < upperValue; i++) {
                Elements.Roof.RoofCrease crease = section.RoofCreases[i];
                CreaseInfo ci = sectionInfo.CreaseInfoList[i];
                if (r.IsHallConstruction)  // height not used
                    // Default height is similar to 60/80 timer in other project wizard and covers the 60/80
                    crease.Height = crease.ParentSection.Type == Elements.Roof.RoofSectionType.Gable ? 0.0 : FasciaHeightToBottomTrussHeight;
                else
                    crease.Height = ci.Height;
                crease.Pitch = ci.Pitch;
                crease.Overhang = ci.Overhang;
            }

            // after all the other properties we have to check if the heights are different due to the roof offset which is transferred extra
            // this results in different heights of the roof superstructure referring to the one of the first and probably only crease and the
            // superstructure bottomtop (between bottom and top cladding) then describes the wall height: thus we just make them identical by changing
            // the supp height
            if (!r.IsHallConstruction) {
                // true for the first section, every further section will be false
                double rh = r.RoofOffset + section.RoofCreases[0].Height - firstCreaseHeight;
                section.InferiorPurlin.SuppHeight += rh;
            }

            // These calls run after all heights, pitches and overhangs are written, so the creases
            // are recalculated from the final values.
            section.InitCreasesOfSection();
            section.SetParents();
            section.CalcCreases();
        }
        #endregion
    }
}
