/*
 * Runs the startup plug-in that offers a start dialog and a new-project wizard, and builds a
 * simple building from the wizard's data. Initialize registers a menu entry, a menubar menu with
 * three entries and a ribbon group, which all lead to ShowStartWizard, RunProjectWizard or the
 * training-video page. ShowStartWizard loads preview images of sample projects once, shows the
 * dialog, and then runs the chosen follow-up. RunProjectWizard fills the wizard data objects,
 * applies grid, unit and view settings on OK, and pushes a contour-placing tool that carries the
 * plan, story and roof data. InsertPlan builds walls, stories, a roof and attic details from a
 * contour, reading the static hadActiveDocument, so RunProjectWizard has to run first.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using FenviVan.MelvaTix.IxreTia;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CyGUI.Base;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Floor;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win64;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

using Torvolio.CyGUI.Controls;

using ProjectWizard;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.StartWizard
{

    /// <summary>
    /// The startup wizard
    /// </summary>
    /// <remarks></remarks>
    public partial class StartWizard : IPlugIn, IStartupPlugIn
    {
        /// <summary>
        /// Maps each loaded preview picture to the path of the project file beside it.
        /// LoadPreviewImages builds it on the first ShowStartWizard call, later calls reuse it, and
        /// Dispose releases the images.
        /// </summary>
        private static Dictionary<Image, string> previewImages;

        /// <summary>
        /// Defines if a document was already open when the project wizard was started.
        /// </summary>
        /// <remarks></remarks>
        private static bool hadActiveDocument;



        /// <summary>
        /// Defines if the wizard is opened.
        /// </summary>
        private static bool isWizardOpen;

        /// <summary>
        /// The message for the plugin.
        /// </summary>
        internal const string ShowWizardMessageId = "Torvolio.PlugIns.StartWizard.ShowWizard";



        /// <summary>
        /// Represents the default height of a roof construction.
        /// </summary>
        /// <remarks></remarks>
        internal const double HallConstructionHeight = 1.4687;

        /// <summary>
        /// The name of the plugin
        /// </summary>
        /// <remarks></remarks>
        private readonly string pluginName = ResourceHelper.GetString("strPlugInName");

        /// <summary>
        /// Describes the plugin with a short example.
        /// </summary>
        /// <remarks></remarks>
        private readonly string pluginDescription = ResourceHelper.GetString("strPlugInDescription");

        /// <summary>
        /// Read from the resources when the plug-in is constructed and returned unchanged by
        /// Author.
        /// </summary>
        private readonly string pluginAuthor = ResourceHelper.GetString("strPlugInAuthor");

        /// <summary>
        /// The executing assembly's version in dotted form, built once at construction and returned
        /// by Version.
        /// </summary>
        private readonly string pluginVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Initialzing the menus and so on.
        /// </summary>
        /// <param name="plugInHost"></param>
        /// <remarks></remarks>
        public void Initialize(IPlugInHost plugInHost)
        {
            // Add the menu.

            PlugInMenuEntry plugInMenuEntry = new PlugInMenuEntry(this, ResourceHelper.GetString("strProjectWizard"),
                MenuCategories.Desk3D, SubMenuCategories.Planwork, OnMenuEntryStartWizard, -1, null);
            
            // The entry calls OnMenuEntryStartWizard, so it shows the same start dialog as the
            // menubar's select-projects entry.
            plugInMenuEntry.EntryIndex = 1;
            plugInMenuEntry.Activate = MenuEntryActivation.ActiveAndBlocked;
            plugInHost.MenuAddEntry(plugInMenuEntry);

            // OnStartup and ShowStartWizard read and write the show-again state under this same
            // message id, which is why the id is a shared constant.
            Application.RegisterAppMessage(StartWizard.ShowWizardMessageId, ResourceHelper.GetString("strStartWizard"), true);

            // Every VersionResources.ReadValue call below falls back to a resource string or
            // bitmap, and all of them sit between this ReadOpen and the ReadClose at the end of
            // the method.
            VersionResources.ReadOpen();
            // The menu is created under the "PlugInMenu" GUID, and entries are later added with
            // that same GUID, so it has to exist before PlugInMenubarAddMenuEntries runs.
            plugInHost.PlugInMenubarAddMenu(ResourceHelper.GetGuid("PlugInMenu"),
               VersionResources.ReadValue("strWizardMenuBarMainMenu",
                ResourceHelper.GetString("strStartWizardMainMenu")),
                VersionResources.ReadValue("imgWizardMenuBarMainButton",
                ResourceHelper.LoadBitmap("imgButtonMenuBar")), "", "");


            // One 16x16, 32-bit list serves all entries. Each ImageIndex is the index returned by
            // Images.Add, and the same list goes to both the menubar and the ribbon tab, so the
            // indices stay valid in both.
            ImageList imageList = new ImageList();
            imageList.ColorDepth = ColorDepth.Depth32Bit;
            imageList.ImageSize = new Size(16, 16);

            MenuEntryList menuEntryList = new MenuEntryList();
            // DocumentRelated is false for all three entries built here.
            MenuEntry selectProjectsEntry = new MenuEntry(ResourceHelper.GetGuid("PlugInMenuSelectProjects"));
            selectProjectsEntry.DocumentRelated = false;
            // Only this first entry has FirstInGroup set; the other two have it cleared.
            selectProjectsEntry.FirstInGroup = true;
            selectProjectsEntry.Text = VersionResources.ReadValue("strWizardMenuBarProjects",
               ResourceHelper.GetString("strStartWizardMenuBarProjects"));
            selectProjectsEntry.ImageIndex = imageList.Images.Add(VersionResources.ReadValue("imgWizardMenuBarMainButton",
                ResourceHelper.LoadBitmap("imgButtonMenuBar")), Color.Transparent);
            // Each click handler has the MenuEntryClickEventHandler signature (view, entry id,
            // state), unlike the PlugInMenuEntry callback above.
            selectProjectsEntry.ClickHandler = new MenuEntryClickEventHandler(this.OnMenuEntrySelectProjectsClick);
            menuEntryList.Add(selectProjectsEntry);

            MenuEntry newProjectEntry = new MenuEntry(ResourceHelper.GetGuid("PlugInMenuLoadProject"));
            newProjectEntry.DocumentRelated = false;
            newProjectEntry.FirstInGroup = false;
            newProjectEntry.Text = VersionResources.ReadValue("strWizardMenuBarNewProject",
                ResourceHelper.GetString("strStartWizardMenuBarNewProject"));
            newProjectEntry.ImageIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("imgNewProject16"), Color.Transparent);
            newProjectEntry.ClickHandler = new MenuEntryClickEventHandler(this.OnMenuEntryNewProjectClick);
            menuEntryList.Add(newProjectEntry);

            // The third entry opens the training-video page through
            // OnMenuEntryTrainingVideosClick.
            MenuEntry menuEntryWebSite = new MenuEntry(ResourceHelper.GetGuid("PlugInMenuWebside"));
            menuEntryWebSite.DocumentRelated = false;
            menuEntryWebSite.FirstInGroup = false;
            menuEntryWebSite.Text = VersionResources.ReadValue("strWizardMenuBarVideos",
                ResourceHelper.GetString("strStartWizardMenuBarVideos"));
            menuEntryWebSite.ImageIndex = imageList.Images.Add(VersionResources.ReadValue("imgWizardMenuBarVideos",
                ResourceHelper.LoadBitmap("imgInternet")), Color.Transparent);
            menuEntryWebSite.ClickHandler = new MenuEntryClickEventHandler(this.OnMenuEntryTrainingVideosClick);
            menuEntryList.Add(menuEntryWebSite);

            plugInHost.PlugInMenubarAddMenuEntries(ResourceHelper.GetGuid("PlugInMenu"), imageList, menuEntryList);

            // The ribbon group gets only the select-projects and new-project entries; the video
            // entry stays in the menubar alone.
            RibbonTabData applicationTabData = new RibbonTabData(ApplicationRibbonTabs.Application.ToString(), imageList);
            RibbonGroupData planingGroupData = new RibbonGroupData(BuildingRibbonGroups.BuildingPlaning.ToString());
            planingGroupData.MenuEntries.Add(selectProjectsEntry);
            planingGroupData.MenuEntries.Add(newProjectEntry);
            applicationTabData.Groups.Add(planingGroupData);

            plugInHost.AddRibbonTabWithGroupsAndTools(applicationTabData);

            // Closes the resource source opened by ReadOpen once all menu texts and images have
            // been read.
            VersionResources.ReadClose();
        }
        #region IPlugIn Member

        /// <summary>
        /// Releases the loaded preview pictures.
        /// </summary>
        public void Dispose()
        {
            // previewImages stays null until the start dialog has been shown once, so Dispose may
            // find nothing to release.
            if (previewImages != null)
            {
                foreach (KeyValuePair<Image, string> previewImage in previewImages)
                {
                    // Disposing each key image releases the file that Image.FromFile keeps open
                    // for it.
                    previewImage.Key.Dispose();
                }
            }
        }

        /// <summary>
        /// Describes the plugin with a short example.
        /// </summary>
        /// <remarks></remarks>
        public string Description
        {
            get
            {
                return this.pluginDescription;
            }
        }

        public string Author
        {
            get
            {
                return this.pluginAuthor;
            }
        }

        public string Name
        {
            get
            {
                return this.pluginName;
            }
        }

        public string Version
        {
            get
            {
                return this.pluginVersion;
            }
        }

        /// <summary>
        /// Behandelt das Menu-Ereignis "Projekte auswählen"
        /// </summary>
        /// <param name="view"></param>
        /// <param name="menuEntryCaption"></param>
        private static void OnMenuEntryStartWizard(IView view, string menuEntryCaption)
        {
            // The plug-in menu entry and the menubar entry share this path into ShowStartWizard.
            ShowStartWizard();
        }

        private void OnMenuEntrySelectProjectsClick(IView view, Guid entryID, bool state)
        {
            ShowStartWizard();
        }

        private void OnMenuEntryNewProjectClick(IView view, Guid entryID, bool state)
        {
            try
            {
                // Errors from the wizard or from document handling are logged here instead of
                // reaching the menu host.
                RunProjectWizard();
            }
            catch (Exception exception)
            {
                Logging.Log(null, exception);
            }
        }

        private void OnMenuEntryTrainingVideosClick(IView view, Guid entryID, bool state)
        {
            OpenTrainingVideos();
        }

        /// <summary>
        /// Will be called on startup of the application.
        /// </summary>
        /// <remarks></remarks>
        public void OnStartup()
        {
            // The dialog appears at startup only when the stored show-again state is true and no
            // document is active. If the application starts with a document already loaded, the
            // dialog is skipped.
            if (Application.Settings.Message.MessageStates[StartWizard.ShowWizardMessageId]
                && Application.ActiveDocument == null)
            {
                ShowStartWizard();
            }
        }

        public bool ShowOnStartup
        {
            get
            {
                // Always true: the real decision about showing the dialog is made inside
                // OnStartup.
                return true;
            }
        }
        #endregion

        /// <summary>
        /// Displays the wizard and react on the results.
        /// </summary>
        private static void ShowStartWizard()
        {
            // The flag is set before any work starts and is reset only at the end of InsertPlan.
            isWizardOpen = true;

            try
            {
                // get list of preview pictures
                if (previewImages == null)
                {
                    // The disk scan runs only on the first call; later calls show the dictionary
                    // that was already loaded.
                    LoadPreviewImages();
                }

                StartWizardDialog startWizardDialog = new StartWizardDialog(previewImages);
                // ShowDialog blocks until the dialog closes, so carousel clicks open documents
                // while it is shown, and the handler is detached right after it returns.
                startWizardDialog.CarouselClicked += new CarouselItemClicked(OnCarouselClicked);
                startWizardDialog.ShowDialog(Application.MDIForm);
                startWizardDialog.CarouselClicked -= new CarouselItemClicked(OnCarouselClicked);

                // A ProjectWizard reason runs the wizard and a Training reason opens the videos,
                // while any other reason does neither. Both follow-ups run before ShowAgain is
                // read and the dialog is disposed.
                switch (startWizardDialog.ClosingReason)
                {
                    case StartWizardClosingReason.ProjectWizard:

                        RunProjectWizard();
                        break;

                    case StartWizardClosingReason.Training:
                        OpenTrainingVideos();
                        break;
                }

                // show dialog next time?
                Application.Settings.Message.MessageStates[StartWizard.ShowWizardMessageId] = startWizardDialog.ShowAgain;
                startWizardDialog.Dispose();

                // store new dialog settings
                MessageSettings messageSettings = Application.Settings.Message;

                // The message settings are written into the configuration category for default
                // dialog data, so the show-again choice persists.
                string categoryName = messageSettings.GetCategoryName(CyConfigCategoryType.DefaultDialogData);
                CyDialogDefaultsEventArgs e = new CyDialogDefaultsEventArgs();
                e.ConfigCategory = GlobalConfig.Categories[categoryName, true];
                messageSettings.WriteDefaults(e);
            }
            catch (Exception exception)
            {
                // Any failure while loading previews, showing the dialog or running the follow-up
                // is logged. In that case isWizardOpen keeps the value set above.
                Logging.Log(null, exception);
            }
        }

        private static void OpenTrainingVideos()
        {
            try
            {
                // Hands the "tutorials" target to the native web API to open in the browser, and a
                // failure is logged under the handler's name.
                AshInet2Api64.ainet_OpenWebTargetInBrowser("tutorials");
            }
            catch (Exception exception1)
            {
                Logging.Log("OnMenuEntryTrainingVideosClick", exception1);
            }
        }

        /// <summary>
        /// Loads all preview pictures
        /// </summary>
        private static void LoadPreviewImages()
        {
            // Searches the default folder of the project file type, including subfolders, for JPG
            // pictures.
            StartWizard.previewImages = new Dictionary<Image, string>();
            string pathImage = IOManager.IORegistry[CyFileType.Project].DefaultPaths.GetDefaultPath();

            // Directory.GetFiles throws if the folder is missing; the exception reaches
            // ShowStartWizard's catch, and the dialog is then not shown.
            string[] files = Directory.GetFiles(pathImage, "*.jpg", SearchOption.AllDirectories);
            // get list of JPG files which have a CYP file twin
            List<string> filesTemp = new List<string>();
            foreach (string file in files)
            {
                // Path.ChangeExtension replaces only the extension, so a picture "house.jpg" is
                // paired with "house.cyp" in the same folder.
                string pathProject = Path.ChangeExtension(file, "cyp");
                if (File.Exists(pathProject))
                {
                    filesTemp.Add(file);
                }
            }

            // Copies the pictures that passed the filter into a plain array for the indexed loop
            // below.
            files = new string[filesTemp.Count];
            for (int i = 0; i < filesTemp.Count; i++)
            {
                files[i] = filesTemp[i];
            }

            // for each JPG-file check if a project file with the same name
            // does exist
            StartWizard.previewImages = new Dictionary<Image, string>();
            for(int j = 0; j < files.Length; j++)
            {
                string projectFile = string.Empty;
                bool fileFound = false;

                // The loadable project file types are tried in registry order, each with its
                // extensions, and the first sibling file that exists becomes the dictionary value.
                // Path.ChangeExtension accepts extensions with or without a leading dot.
                foreach (IFileTypeDescription fileTypeDescription in IOManager.IORegistry[CyFileType.Project].LoadableFileTypes)
                {
                    foreach (string extension in fileTypeDescription.Extensions)
                    {
                        // Only the ending of the path is changed; folder names stay as they are.
                        projectFile = Path.ChangeExtension(files[j], extension);
                        if (File.Exists(projectFile))
                        {
                            fileFound = true;
                            break;
                        }
                    }

                    if (fileFound)
                    {
                        break;
                    }
                }

                // A picture whose sibling project file is not found under any loadable extension
                // is skipped and never loaded.
                if (fileFound)
                {
                    // Image.FromFile keeps the JPG open until the image is disposed, which happens
                    // in Dispose.
                    Image image = Image.FromFile(files[j]);
                    StartWizard.previewImages.Add(image, projectFile);
                }
            }
        }

        /// <summary>
        /// Starts the wizard to create a project.
        /// </summary>
        /// <remarks></remarks>
        private static void RunProjectWizard()
        {
            // define some data objects
            CyDialogDataList wizardDataList = new CyDialogDataList();

            // Records whether a document was open. That decides whether a new document is created
            // here and closed again on cancel, and whether InsertPlan adds a separate building.
            hadActiveDocument = Application.ActiveDocument != null;
            if (!hadActiveDocument)
            {
                // The new project opens in a plan view (no start category's view: a thermal bridge
                // detail shows none of the building that the wizard places).
                Application.DocManager.NewDocument(false, null);
            }

            // The wizard receives the whole list and fills these instances, and the code after OK
            // reads the same objects back.
            ProjectWizardData projectWizardData = new ProjectWizardData();
            wizardDataList.Add(projectWizardData);

            // Loads the general settings. General settings determine
            // some of the units
            NewProjectData gridDialogData = new NewProjectData();
            // The configuration category is named from the General type and this data object. The
            // same event args are reused to write the settings back, so reading and writing hit
            // the same category.
            CyDialogDefaultsEventArgs loadEventArgs = new CyDialogDefaultsEventArgs();
            loadEventArgs.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(
                CyConfigCategoryType.General, gridDialogData), true];
            gridDialogData.ReadDefaults(loadEventArgs);
            wizardDataList.Add(gridDialogData);

            // create data for the first story
            NewPlanData newPlanData = new NewPlanData();

            // Load default data including depts newly defined in a
            // previous Wizard run.
            CyDialogDefaultsEventArgs eLoad2 = new CyDialogDefaultsEventArgs();
            // Reads the plan defaults from their own General category. If SaveSettings is set,
            // eLoad2 writes the changes back to that same category after OK.
            eLoad2.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(
                CyConfigCategoryType.General, newPlanData), true];
            newPlanData.ReadDefaults(eLoad2);

            wizardDataList.Add(newPlanData);


           // data for additional stories

           NewStoryData newStoryData = new NewStoryData();

            wizardDataList.Add(newStoryData);

           // data for roof creation

            NewRoofData newRoofData = new NewRoofData();

            wizardDataList.Add(newRoofData);


            // Remains null throughout this method, so the contour tool receives no special
            // cladding, and CreateRoofStructure skips its cladding block when given null.
            SpecialCladdingData specialCladdingData = null;

            // show dialog
            CyWizard wizard = new CyWizard();
            wizard.Text = ResourceHelper.GetString("strStartWizardMenuBarNewProject");
            // The static unit flags and the second application unit are saved before the dialog
            // opens, because the wizard can change them and the cancel branch puts both back.
            UnitFlags unitBackup = Unit.Flags;
            Unit oldUnit = new Unit(Application.Settings.Unit.Units[1]);
            // On OK a document is always active: either the one that was already open or the one
            // created above.
            if (wizard.ShowDialog(Application.MDIWindow, wizardDataList) == DialogResult.OK)
            {
                // Check if a title block exists and copy data from the wizard.
                ProjectOwnerAdressData projectAddress1 =
                    Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectOwnerAdressData)) as ProjectOwnerAdressData;

                // The `as` cast yields null when the document has no object of that type, and the
                // wizard's owner data is then not copied.
                if (projectAddress1 != null)
                {
                    projectWizardData.OwnerData.CopyValuesTo(projectAddress1);
                }

                // Check if a title block exists and copy data from the wizard.
                ProjectSiteAdressData projectSiteAdressData = 
                    Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectSiteAdressData)) as ProjectSiteAdressData;

                if (projectSiteAdressData != null)
                {
                    projectWizardData.SideData.CopyValuesTo(projectSiteAdressData);
                }

                // Check if a title block exists and copy data from the wizard.
                ProjectPlannerAdressData projectPlannerAdressData =
                    Application.ActiveDocument.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;

                if (projectPlannerAdressData != null)
                {
                    projectWizardData.PlannerData.CopyValuesTo(projectPlannerAdressData);
                }

                // Store using-selection.
                if (newPlanData.SaveSettings)
                {
                    newPlanData.WriteDefaults(eLoad2);
                }

                // Store unit- and grid-settings.
                if (gridDialogData.SaveSettings)
                {
                    gridDialogData.WriteDefaults(loadEventArgs);
                }

                // Read set unit settings...
                AppSettings settings = Application.Settings;
                    
                // Apply new grid data
                settings.Grid.GridSize = gridDialogData.GridSize;
                settings.Grid.Enabled = gridDialogData.ShowGrid;

                // Apply new unit settings
                if (!gridDialogData.UseImperial)
                {
                    settings.Unit.Flags &= ~(UnitFlags.UseImperial);
                }
                else
                {
                    settings.Unit.Flags |= UnitFlags.UseImperial;
                }


                 // Update scale of view.
                ViewMan2D viewMan2D = null;
                // If there is no active view, or the view is not a 2D view, activeView and
                // viewMan2D stay null, and the scale and terrain steps for 2D are skipped.
                BView2D activeView = Application.ActiveView?.ViewMap.ViewFoil as BView2D;

                if (activeView != null)
                {
                    viewMan2D = activeView.View.ViewMap.ViewMan as ViewMan2D;
                }

                if (viewMan2D != null)
                {
                    // Set current scale into settings
                    activeView.ViewProps.Scale = gridDialogData.Scale;
                    // Scale changed? Update view manager...
                    if (!Util.NearEqual(activeView.ViewProps.Scale, viewMan2D.Scale))
                    {
                        viewMan2D.Scale = activeView.ViewProps.Scale;
                    }
                }

                // insert environment building
                BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);

                // hide terrain?
                if (!gridDialogData.ShowTerrain)
                {
                    if (viewMan2D != null)
                    {
                        if (!viewMan2D.ViewVisibilities.ExcludedFoils.Contains(environment.Terrain.Foil))
                        {
                            viewMan2D.ViewVisibilities.ExcludedFoils.Add(environment.Terrain.Foil);
                        }
                        viewMan2D.AdjustVisibility();
                    }

                }

                // open 3D view
                if (gridDialogData.Open3DView)
                {
                    // Only a document without any 3D view gets a new one, so running the wizard in
                    // a document that already has a 3D view adds none.
                    bool h3DView = false;

                    foreach (IView activeView2 in Application.ActiveDocument.Views)
                    {
                        if (activeView2.ViewMap is ViewMap3D)
                        {
                            h3DView = true;
                            break;
                        }
                    }

                    if (!h3DView)
                    {
                        Application.DocManager.New3DView();

                        ViewMan3D viewMan3D = null;

                        // Update scale of view.
                        BView3D activeView3D = Application.ActiveView.ViewMap.ViewFoil as BView3D;

                        if (activeView3D != null)
                        {
                            viewMan3D = activeView3D.View.ViewMap.ViewMan as ViewMan3D;
                        }

                        // show / hide terrain?
                        if (!gridDialogData.ShowTerrain && viewMan3D != null)
                        {
                            if (!viewMan3D.ViewVisibilities.ExcludedFoils.Contains(Application.ActiveDocument.FoilShell))
                            {
                                viewMan3D.ViewVisibilities.ExcludedFoils.Add(Application.ActiveDocument.FoilShell);
                            }
                        }

                        // Because this runs only when no 3D view existed, the plan view and the
                        // new 3D view give a count of 2 here.
                        int startupViewCount = 2;

                        // The windows are tiled only when exactly two MDI children exist, for
                        // example the plan and the new 3D view; with a third window open the
                        // layout is left alone.
                        if (Application.MDIForm.MdiChildren.Length == startupViewCount)
                        {
                            Application.MDIForm.LayoutMdi(MdiLayout.TileVertical);
                        }
                    }
                }

                // insert contour to place the wall
                if (gridDialogData.RoomType != RoomType.Free)
                {
                    Tools.ToolPlaceContour toolPlaceContour = new Tools.ToolPlaceContour(
                        Application.ActiveDocument,
                        Application.ActiveFoil,
                        string.Empty,
                        null,
                        Tool.ExclusiveMode.Normal,
                        newPlanData,
                        newStoryData,
                        newRoofData,
                        specialCladdingData);

                    Application.ActiveDocument.ToolStack.Push(toolPlaceContour, true);
                }
            }

            #region Reset Unit Factor and Flags when cancle wizard

            else
            {
                // Cancel restores both the application settings and the static Unit.Flags, and
                // closes the document only if it was created at the start of this method.
                Application.Settings.Unit.Units[1] = oldUnit;
                Application.Settings.Unit.Flags = unitBackup;
                Unit.Flags = unitBackup;
                if (!hadActiveDocument)
                {
                    Application.DocManager.CloseDocument(Application.MDIForm);
                }
            }
            #endregion

            // The wizard dialog is disposed after either branch has finished.
            wizard.Dispose();
        }

        /// <summary>
        /// Called when the user has pressed one of the cuboids in the wizard dialog.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private static void OnCarouselClicked(object sender, CarouselItemClickedEventArgs e)
        {
            // The document is opened only if a file exists at the clicked item's name; otherwise
            // the click does nothing.
            if (File.Exists(e.ItemName))
            {
                Application.DocManager.OpenDocument(e.ItemName);
            }
        }

        /// <summary>
        /// Create a new plan.
        /// </summary>
        /// <param name="northArrowOrientation"></param>
        /// <param name="floorContour"></param>
        /// <param name="newPlanData"></param>
        /// <param name="newStoryData"></param>
        /// <param name="newRoofData"></param>
        internal static void InsertPlan(Vector3 northArrowOrientation, Poly2 floorContour, NewPlanData newPlanData, 
            NewStoryData newStoryData, NewRoofData newRoofData, SpecialCladdingData specialCladdingData)
        {
            try
            {
                Document doc = Application.ActiveDocument;

                // All changes below go into one user undo entry, which is closed after the roof
                // and attic steps, so a single undo removes the whole plan.
                doc.DocUndoManager.OpenEntry(UndoManager.UndoType.User,
                    ResourceHelper.GetString("strUndoInsertPlan"));

                // The result decides whether the view managers are re-enabled once the building is
                // complete.
                bool isViewManDisabled = doc.DisableAllViewMans(
                   ViewManEnableToggleFlags.CheckIfEnabled);

                // first story

                BEnvironment environment = AECManager.GetEnvironment(doc);

                #region Create first default story

                // Only when the wizard ran on an existing document: if the current building
                // already has walls, a new building with a default story is added, and every view
                // switches to that story's foil so the new walls don't land in the old building.
                if (hadActiveDocument)
                {
                    // create a new Building and story object
                    BaseObjectCollList buildings = environment.GetObjects(ObjectSearchScope.WholeModel, environment.CurrentBuilding, typeof(BaseWall));
                    if (buildings.Count > 0)
                    {
                        BBuilding building = new BBuilding(doc, environment);
                        BasePropertiesCollList props = new BasePropertiesCollList();
                        // The generated name is saved before CopyValuesFrom and restored
                        // afterwards, so the new building keeps its own name instead of the copied
                        // one.
                        string name = building.Props.ObjectName;
                        building.Props.CopyValuesFrom(environment.CurrentBuilding.Props);
                        building.Props.Parent = doc;
                        building.Props.ObjectName = name;
                        props.Add(building.Props);

                        doc.Insert(building, environment.Foil);

                        StoryProperties pStoryProps = new StoryProperties();
                        pStoryProps.ObjectName = ResourceHelper.GetString("strDefaultStoryName");
                        BStory story = new BStory(doc, building, pStoryProps,
                            building.Props.BaseLevel, true);

                        doc.Insert(story, environment.Foil);
                        environment.AddBuilding(building);
                        building.AddStory(story);

                        foreach (IView view in doc.Views)
                        {
                            view.ViewMap.ActiveFoil = building.CurrentStory.CurrentFoil;
                        }
                    }
                }

                #endregion

                // This is the story just created when a new building was added, and otherwise the
                // current story of the existing building.
                BStory story1 = environment.CurrentBuilding.CurrentStory;

                // One wall is made per contour edge, and the last point joins back to the first.
                // For a four-point contour, edge 3 runs from point 3 to point 0, giving four
                // walls.
                for (int i = 0; i < floorContour.Points.Count; i++)
                {
                    Vector2 p1 = floorContour.Points[i];
                    Line3 wallLocationLine = new Line3(new Vector3(p1), new Vector3(floorContour.Points[(i < floorContour.Points.Count - 1) ? i + 1 : 0]));
                    // The wall properties come from the application's base property list for
                    // BaseWall variant 0. If that list has no BaseWallProperties, a new one is
                    // made and filled from defaults.
                    BasePropertiesCollList wallPropList = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), 0);

                    BaseWallProperties baseWallProperties = wallPropList.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;
                    BaseLayoutProperties layoutProperties = new BaseLayoutProperties(typeof(BaseWall), 0,true);
                    // Each wall gets a new layout whose first layer width is the wizard's wall
                    // depth.
                    layoutProperties.Layers[0].Width = newPlanData.WallDepth;

                    if (baseWallProperties == null)
                    {
                        baseWallProperties = new BaseWallProperties(typeof(BaseWall), 0,true);
                        baseWallProperties.ReadDefaults(
                            new CyDialogDefaultsEventArgs(baseWallProperties, false));
                    }

                    // Every first-story wall takes the height of the first story entry.
                    baseWallProperties.Height = newStoryData.StoryData[0].Height;

                    List<BaseProperties> baseWallPropertyList = new List<BaseProperties>();
                    baseWallPropertyList.Add(baseWallProperties);
                    baseWallPropertyList.Add(layoutProperties);

                    // add the additional wall properties... 
                    foreach (BaseProperties addProps in wallPropList)
                    {
                        // Additional wall properties are cloned, so each wall gets its own
                        // instance rather than the one in the shared list.
                        if (addProps is IAdditionalWallProperty)
                        {
                            baseWallPropertyList.Add(addProps.Clone() as BaseProperties);
                        }
                    }

                    // Create a new Wall object.
                    BaseWall wall = new BaseWall(doc, story1, wallLocationLine.p1, wallLocationLine.p2, 0, 0, baseWallPropertyList);

                    story1.CurrentFoil.AddBaseObject(wall);
                    doc.DocUndoManager.AddElement(wall);
                }

                // After we got the completed floor, we can work on the walls (when inserted).
                BaseObjectCollList objects = environment.GetObjects(ObjectSearchScope.WholeModel, story1, typeof(BaseWall));

                BaseObjectCollList recentlyUpdatedIntersectionObjects = new BaseObjectCollList();
                foreach (IBaseObject bo in objects)
                {
                    BaseWall wall = (BaseWall)bo;

                    // First pass: each wall is intersected with its neighbours before any of them
                    // is added to the story.
                    WallIntersector.AddOneWall(wall, wall.Foil, IntersectionMode.Normal, false, true, recentlyUpdatedIntersectionObjects);
                }

                foreach (IBaseObject bo in objects)
                {
                    BaseWall wall = (BaseWall)bo;

                    // Second pass: the intersected walls are registered with the story.
                    story1.AddNewWall(wall, recentlyUpdatedIntersectionObjects);
                }

                foreach (IBaseObject bo in story1.Foils.BaseObjectList)
                {
                    BFoil foil = (BFoil)bo;
                    // Third pass: the layouts are intersected on every foil of the story, and then
                    // each wall's inner segments are rebuilt.
                    WallLayoutIntersector.IntersectAll(foil, recentlyUpdatedIntersectionObjects);
                }

                foreach (IBaseObject bo in objects)
                {
                    BaseWall wall = (BaseWall)bo;

                    wall.UpdateInnerSegmentData();
                }

                // Update floor and ceiling.
                story1.UpdateCeiling();
                story1.Props.Height = newStoryData.StoryData[0].Height;


                #region Create the additional stories


                // The loop starts at index 1 because entry 0 is the first story built above. Each
                // new story sits on the highest existing one: a lower story at level 0 with height
                // 2.75 puts the next story at level 2.75.
                for (int i = 1; i < newStoryData.StoryData.Count; i++)
                {
                    StoryInfo storyData = newStoryData.StoryData[i];
                    if (i != 0)
                    {
                        BStory storyLower = environment.CurrentBuilding.Stories[environment.CurrentBuilding.Stories.Count - 1];
                        StoryTransferProperties storyProps = new StoryTransferProperties(storyLower);
                        storyProps.StoryProps.Level = storyLower.Height + storyLower.Props.Level;
                        storyProps.StoryProps.Height = storyData.Height;
                        storyProps.StoryProps.ObjectName = storyData.Name;

                        environment.CurrentBuilding.AddStory(storyProps);

                        // The top story is stretched to reach the ridge. For example, level 5.5
                        // with height 2.5 reaches 8, which is below a ridge of 9, so its height
                        // becomes 3.5.
                        if (i == (newStoryData.StoryData.Count - 1))
                        {
                            BStory lastStory = environment.CurrentBuilding.Stories[environment.CurrentBuilding.Stories.Count - 1];

                            // The topmost story is raised only when its top lies below the ridge;
                            // its height is measured from its own level.
                            if (lastStory.Props.Level + lastStory.Height < newRoofData.RidgeHeight)
                            {
                                lastStory.Height = newRoofData.RidgeHeight - lastStory.Props.Level;
                            }
                        }
                    }
                }

                #endregion

                #region Roof

                // shift the wall contour by half of the wall width which is then
                // taken for the roof

                if (newRoofData.RoofType != RoofWizardType.Flat && newRoofData.RoofType != RoofWizardType.Attic)
                {
                    // create roof

                    floorContour.Inflate((newRoofData.AttikaRoof) ? -1.0 * newPlanData.WallDepth / 2.0 : +1.0 * newPlanData.WallDepth / 2.0);

                    // The contour is lifted to the chosen story's level plus the roof height. A
                    // story level of 2.75 with a roof height of 2.5 gives z = 5.25.
                    Poly3 floorContourGeo3D = new Poly3(floorContour);

                    floorContourGeo3D.Translate(0, 0, environment.CurrentBuilding.Stories[newRoofData.StoryIndex].Level
                        + newRoofData.Height);

                    // Passing false makes CreateRoof use the wizard's section data instead of the
                    // shape's own structure.
                    CreateRoof(environment.CurrentBuilding.Stories[newRoofData.StoryIndex], floorContourGeo3D,
                        newRoofData, specialCladdingData, false);
                }


                #endregion

                #region Attic

                // For an Attic type or an attika roof, each wall of the top story gets a bearing
                // depth of 0 and is updated.
                if (newRoofData.RoofType == RoofWizardType.Attic || newRoofData.AttikaRoof)
                {
                    objects = environment.GetObjects(ObjectSearchScope.WholeModel, environment.CurrentBuilding.Stories[environment.CurrentBuilding.Stories.Count - 1], typeof(BaseWall));

                    foreach (IBaseObject bo in objects)
                    {
                        BaseWall wall = (BaseWall)bo;
                        wall.Props.BearingDepth = 0.0;
                        AECManager.UpdateOneWall(wall, false);
                    }

                    // For the Attic type only, each top-story floor whose first material has a
                    // visual material loses its texture and turns dark gray.
                    if (newRoofData.RoofType == RoofWizardType.Attic)
                    {
                        BaseObjectCollList floors = environment.GetObjects(ObjectSearchScope.WholeModel, 
                            environment.CurrentBuilding.Stories[environment.CurrentBuilding.Stories.Count - 1],
                            typeof(BaseFloor));
                        foreach (IBaseObject bo in floors)
                        {
                            BaseFloor floor = (BaseFloor)bo;

                            if (floor.FloorProps.Materials.Count > 0 &&
                                floor.FloorProps.Materials[0].VisuMaterial != null)
                            {
                                floor.FloorProps.Materials[0].VisuMaterial.BaseTexture = null;
                                floor.FloorProps.Materials[0].VisuMaterial.BaseColor = new Color4(Color.DarkGray);
                            }
                        }
                    }

                }

                #endregion

                // Clipping is enabled and the undo entry is closed before the clipping is updated
                // for the finished model.
                AECManager.EnableClipping();

                doc.DocUndoManager.CloseEntry();

                AECManager.UpdateClipping(doc);

                if (isViewManDisabled)
                {
                    doc.EnableAllViewMans(true);
                }

                // Apply orientation
                BNorthArrow northArrow = BNorthArrow.FindNorthArrow(doc);
                doc.ViewManRemove(northArrow);
                northArrow.Rotate(northArrow.GetVisualizationObject().GetWorldPosition(), 
                    Vector3.unitZ, Util.DegreesToRadians((double)newRoofData.Alignment) - northArrow.Props.Rotation, false);
                northArrow.Props.Rotation = Util.DegreesToRadians((double)newRoofData.Alignment);
                doc.ViewManInsert(northArrow);
            }
            catch (Exception exception)
            {
                Logging.Log(null, exception);
            }

            // The flag is reset even after a logged exception, because it sits outside the try
            // block.
            isWizardOpen = false;
        }
        
        /// <summary>
        /// Creates the roof over the given contour on the story and inserts it: a roof shape with the
        /// default roof properties, whose sections are those of the wizard (CreateRoofStructure) unless
        /// <paramref name="createShapeStructure"/> lets the shape build its own.
        /// </summary>
        internal static void CreateRoof(BStory story, Poly3 wallContour, NewRoofData newRoofData,
            SpecialCladdingData specialCladdingData, bool createShapeStructure)
        {
            // The `??` operator falls back to new shape properties when the application has no
            // RoofShapeProperties for BaseRoofShape variant 0.
            Document doc = story.Document;
            RoofShapeProperties defaultProps =
                Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0) as RoofShapeProperties ?? new RoofShapeProperties();
            BaseRoofShape roofShape = new BaseRoofShape(doc, story, wallContour, defaultProps, createShapeStructure);
            if (!createShapeStructure)
            {
                // Sections are added before the surface and solid rebuilds below, so the shape is
                // built from the wizard's sections.
                CreateRoofStructure(roofShape, wallContour, newRoofData, specialCladdingData);
            }
            roofShape.UpdateVisuMaterials();
            roofShape.RebuildSurfaces(true);
            roofShape.ConstructSolidGeometryEx(true, true);
            // The roof is attached to the story first and then inserted into the document on the
            // story's current foil.
            story.AddRoof(roofShape);
            doc.Insert(roofShape, story.CurrentFoil);
        }

        internal static void CreateRoofStructure(BaseRoofShape roofShape, Poly3 wallContour, NewRoofData newRoofData, SpecialCladdingData specialCladdingData)
        {
            try
            {
                RoofShapeProperties roofShapeProps = roofShape.RoofProps as RoofShapeProperties;

                // A shape whose properties are not RoofShapeProperties is left without sections.
                if (roofShapeProps == null)
                {
                    return;
                }

                // An attika roof gets the default common-ceiling material in slots 1 and 11, and
                // guttering, ridge tiles, valley flashing, the internal option and verge tiles are
                // switched off.
                if (newRoofData.AttikaRoof)
                {
                    roofShapeProps.Materials[1] =
                        AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon"), false, true);

                    AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(
                        AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon"), false, true);

                    ((AECMaterial)roofShapeProps.Materials[1]).CopyValuesFrom(material);

                    roofShapeProps.Materials[11] =
                        AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingCommon"), false, true);

                    roofShapeProps.CladdingProps.WithGuttering = false;
                    roofShapeProps.CladdingProps.WithRidgeTiles = false;
                    roofShapeProps.CladdingProps.WithValleyFlashing = false;
                    roofShapeProps.CladdingProps.WithInternal = false;
                    roofShapeProps.CladdingProps.WithVergeTiles = false;
                    roofShapeProps.CladdingProps.CladdingThickness = 0.01;

                    roofShape.UpdateVisuMaterials();
                    (roofShapeProps.Materials[1] as AECMaterial).LoadVisuMaterial();
                }

                // The default section's creases are calculated once, and each edge then gets its
                // own copy of that section.
                Section section2 = roofShapeProps.DefaultSection;

                section2.CalcCreases();
                for (int i = 0; i < wallContour.EdgeCount; i++)
                {
                    // The section list is indexed by edge, so it needs at least EdgeCount entries;
                    // if it has fewer, the exception is logged and the roof keeps only the
                    // sections built so far.
                    RoofSectionCreases roofSectionCreases = newRoofData.SectionPropertiesList[i];

                    Line3 referenceEdge = wallContour.GetEdge(i);
                    Section section = new Section(section2);

                    section.ReferenceEdge = referenceEdge.Clone() as Line3;

                    // The first crease's height is captured before InitialCreaseProperties changes
                    // it, and that method uses it to compute the purlin offset.
                    double baseRoofHeight = section.RoofCreases[0].Height;

                    section.Type = roofSectionCreases.SectionType;

                    InitialCreaseProperties(section,
                        roofSectionCreases, baseRoofHeight, newRoofData);

                    RoofSectionProperties roofSectionProps = new RoofSectionProperties(typeof(BaseRoofSection), section, 0);
                    BaseRoofSection roofSection = new BaseRoofSection(roofShape.Document, roofSectionProps);
                    roofShape.AddChildElement(roofSection, false);

                    Crease roofCrease = roofShapeProps.DefaultCrease as Crease;

                    if (specialCladdingData != null)
                    {
                        // Each Create flag compares against a different cladding type, so at most
                        // one of the three is true.
                        roofCrease.TrapezCladding.Create = specialCladdingData.RoofCladdingType == RoofCladdingType.Trapez;
                        roofCrease.StandingSeamCladding.Create = specialCladdingData.RoofCladdingType == RoofCladdingType.Trapezbinder;
                        roofCrease.CorrugatedSheetCladding.Create = specialCladdingData.RoofCladdingType == RoofCladdingType.Wellblech;

                        if (roofCrease.TrapezCladding.Create)
                        {
                            roofCrease.TrapezCladding.LedgeHeight = specialCladdingData.Height;
                            roofCrease.TrapezCladding.CntSegments = specialCladdingData.SegCount;
                            roofCrease.TrapezCladding.SegmentWidth = specialCladdingData.SegmentWidth;
                            roofCrease.TrapezCladding.LedgeWidthTop = specialCladdingData.UpperWidth;
                            // The slope width is half the difference between the lower and upper
                            // widths. A lower width of 0.1 and an upper width of 0.04 give 0.03.
                            roofCrease.TrapezCladding.LedgeWidthSlope = (specialCladdingData.LowerWidth - specialCladdingData.UpperWidth) / 2.0;

                        }
                        else if (roofCrease.StandingSeamCladding.Create)
                        {
                            roofCrease.StandingSeamCladding.LedgeHeight = specialCladdingData.Height;
                            roofCrease.StandingSeamCladding.SegmentWidth = specialCladdingData.SegmentWidth;
                        }
                        else if (roofCrease.CorrugatedSheetCladding.Create)
                        {
                            roofCrease.CorrugatedSheetCladding.LedgeHeight = specialCladdingData.Height;
                            roofCrease.CorrugatedSheetCladding.LedgeWidth = specialCladdingData.SegmentWidth;
                            roofCrease.CorrugatedSheetCladding.CntSegments = specialCladdingData.SegCount;
                        }
                    }
                    
                    // The hall-construction flag is the same for every edge, so setting it on each
                    // pass gives the same result.
                    roofShapeProps.IsHallConstruction = newRoofData.IsHallConstruction;

                    for (int j = 0; j < section.RoofCreases.Count; j++)
                    {
                        // Each crease is copied into a new Crease bound to this section's data,
                        // gets the wizard's maximum rafter distance, and has its references
                        // rebuilt before being added.
                        Crease roofCrease2 = new Crease(roofSectionProps.Data);
                        roofCrease2.CopyValuesFrom(section.RoofCreases[j]);
                        (roofCrease2 as RoofCrease).Rafter.MaxDistance = newRoofData.RafterDistance;
                        roofCrease2.OnReconstructReferences();
                        roofSection.AddNewCrease(roofCrease2);
                    }
                }
            }
            catch (Exception exception)
            {
                // Failures are logged at debug level under the method's name, and the roof shape
                // keeps whatever was added before the failure.
                Logging.Log(null, "CreateShapeStructureWithRoofInfo", exception, LoggingType.Debug);
            }
            
        }

        internal static void ApplyTrussSettings(Crease crease, SpecialCladdingData specialCladdingData, RoofShapeProperties roofShapeProps,
            double pTopEdge, double rafterDistance)
        {
            // The truss dimensions go to the shape, and the default crease's purlin sizes become
            // this crease's rafter size.
            roofShapeProps.TrussWith = specialCladdingData.TrussWidth;
            roofShapeProps.TrussHeight = specialCladdingData.TrussHeight;

            crease.Rafter.Width = specialCladdingData.DefaultCrease.HallPurlins.PurlinWidth;
            crease.Rafter.Height = specialCladdingData.DefaultCrease.HallPurlins.PurlinHeight;

            roofShapeProps.TrussPitchTopEdge = pTopEdge;

            // Verge creases keep their own pitch; all other creases take the truss pitch at the
            // top edge.
            if (!crease.IsVerge)
            {
                crease.Pitch = roofShapeProps.TrussPitchTopEdge;
            }

            // The hall-purlin component is switched off and the ordinary purlin on, and the
            // section's inferior purlin is marked for creation.
            crease.SetComponentUsed(RoofComponentType.HallPurlin, false);
            crease.SetComponentUsed(RoofComponentType.Purlin, true);
            crease.ParentSection.InferiorPurlin.ToCreate = true;

            crease.SetComponentUsed(RoofComponentType.MiddlePurlin, false);
            crease.SetComponentUsed(RoofComponentType.Eaves, false);

            roofShapeProps.TrussE = specialCladdingData.TrussE;
            roofShapeProps.TrussE1 = specialCladdingData.TrussE1;

            // The rafter ends are set to a centre cut at one end and a plain cut at the other,
            // with no projection at the ridge cut.
            crease.Rafter.CutType1 = eRafterCutType.ToCenter;
            crease.Rafter.CutType2 = eRafterCutType.Cutted;

            crease.RafterRidgeType = eRafterRidgeType.RafterPlusHeight;
            crease.RafterRidgeCutProjection = 0.0;

            // Both purlin distances take the given rafter distance.
            crease.HallPurlins.CircaPurlinDistance = rafterDistance;
            crease.HallPurlins.PurlinDistance = rafterDistance;

            crease.HallPurlins.TypVarValue = specialCladdingData.DefaultCrease.HallPurlins.TypVarValue;

            // Every template purlin of the crease is switched off.
            foreach (TemplatePurlin templatePurlin in crease.Purlins)
            {
                templatePurlin.ToCreate = false;
            }

            if (crease.HallPurlins == null)
            {
                crease.HallPurlins = new HallPurlins(crease);
            }

            // Hall-purlin creation is enabled as the last step.
            crease.HallPurlins.CreateHallPurlin = true;
        }

        /// <summary>
        /// Initialies the roof section crease properties.
        /// </summary>
        /// <param name="section">The roof section</param>
        /// <param name="roofSectionCreases">The information how the section should look.</param>
        /// <param name="baseRoofHeight">The base roof height which is used for wall based heights.</param>
        private static void InitialCreaseProperties(RoofSection section, RoofSectionCreases roofSectionCreases, 
            double baseRoofHeight, NewRoofData newRoofData)
        {
            // Only as many creases as both lists share are set. With 3 section creases and 2
            // crease entries, the third crease keeps the values copied from the default section.
            for (int i = 0,
                     toValue = Util.Min(section.RoofCreases.Count,
                      roofSectionCreases.CreaseInfoList.Count); i < toValue; i++)
            {
                RoofCrease roofCrease = section.RoofCreases[i];
                CreaseInfo creaseInfo = roofSectionCreases.CreaseInfoList[i];

                if (newRoofData.IsHallConstruction)
                {
                    // Hall constructions ignore the wizard's heights: Straight sections get 0 and
                    // every other type gets HallConstructionHeight.
                    roofCrease.Height = (roofCrease.ParentSection.Type == RoofSectionType.Straight) ? 0 : HallConstructionHeight;
                }
                else
                {
                    roofCrease.Height = creaseInfo.Height;
                }

                // Pitch and overhang always come from the wizard's crease entry, whether or not it
                // is a hall construction.
                roofCrease.Pitch = creaseInfo.Pitch;
                roofCrease.Overhang = creaseInfo.Overhang;
            }

            if (!newRoofData.IsHallConstruction)
            {
                // The inferior purlin is raised by the roof offset plus the change in the first
                // crease's height. For example, an offset of 0.2 with the height going from 0.3 to
                // 0.5 adds 0.4.
                double offset = newRoofData.RoofOffset + section.RoofCreases[0].Height - baseRoofHeight;
                section.InferiorPurlin.SuppHeight += offset;
            }

            // The creases are initialised, the parent links set, and the creases recalculated, in
            // that order, after all values are in place.
            section.InitCreasesOfSection();
            section.SetParents();
            section.CalcCreases();
        }
    }
}
