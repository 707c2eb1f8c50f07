using System;
using System.Windows.Forms;
using System.Globalization;
using System.Threading;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.ComponentModel;
using System.Drawing;

using Infragistics.Win;
using Infragistics.Shared;
using Infragistics.Win.UIElementActions;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinEditors;

using Brivelin.CyAEC;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Win32;
using Brivelin.BrasaVelLibrary;
using Brivelin.CyCore;
using Brivelin.CyCore.Serialization;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Reports.Constructor;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Design;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.Export;
using Brivelin.CyCore.Properties;
using Brivelin.CyCore.Views;
using Brivelin.CyCore.Tools;

using Application = Brivelin.CyCore.Application;

namespace Brivelin.ZenlaFen
{
    /// <summary>
	/// The CyViewer's MDIParent class.
	/// Responsible for all ui features.
    /// </summary>
    public partial class MDIParent : Form, IMDIParent
    {
        #region Application Events

        /// <summary>
        /// Removes the specified system tray entry.
        /// </summary>
        /// <param name="entryGuid">Guid of the system tray entry to be removed.</param>
        public void TaskbarRemoveEntry(Guid entryGuid)
        {
        }

        #endregion

        #region Construction

        /// <summary>
        /// Initializes the controls in the form.
        /// </summary>
        private void InitializeApplication()
        {
            // Set first so that loaders, writers and the AEC setup below can reach the main window
            // through Application.
            Application.MDIParent = this;

            // Each file type gets its loader and writer added before any document is opened;
            // without this the matching load or save finds no handler.
            IORegister iOLoadOnly = IOManager.IORegistry[CyFileType.Ficus2DDocument];
            // add new Loaders
            iOLoadOnly.Loaders.Add(new DocumentLoader());
            // add new Writers
            iOLoadOnly.Writers.Add(new DocumentWriter());

            IORegister symLoadSave = IOManager.IORegistry[CyFileType.Ficus2DSymbol];
            // add new Loaders
            symLoadSave.Loaders.Add(new SymbolLoader());
            // add new Writers
            symLoadSave.Writers.Add(new SymbolWriter());

            IORegister reportSave = IOManager.IORegistry[CyFileType.Report];
            // add new Writers
            reportSave.Writers.Add(new ReportWriter(new ReportData(), false));

            IORegister reportTemplateSave = IOManager.IORegistry[CyFileType.ReportTemplate];
            // add new Loaders
            reportTemplateSave.Loaders.Add(new ReportTemplateLoader());

            // add new drawing3d serialization
            IORegister library3DLoadSave = IOManager.IORegistry[CyFileType.Library3D];
            library3DLoadSave.Loaders.Add(new BrasaVelLibrary.Loader());
            library3DLoadSave.Writers.Add(new BrasaVelLibrary.Writer());

            // Called after all IO registrations are made.
            AECManager.Initialize();

            // Handlers are attached last, once every loader and writer is in place.
            Application.DocManager.DocumentLoaded += new DocumentEventHandler(DocMan_DocumentLoaded);
            Application.DocManager.DocumentWritten += new DocumentEventHandler(DocMan_DocumentWritten);
        }

        #endregion // Construction

        #region Public Methods

        /// <summary>
        /// Initialize the languages menu
        /// </summary>
        private void InitializeLanguagesMenu()
        {
            // AfterToolCloseup events are switched off while language tools are created and
            // checked, so building the menu is not taken as a user's language choice; the finally
            // block switches them back on even after an error.
            this.fn.EventManager.SetEnabled(ToolbarEventIds.AfterToolCloseup, false);
            try
            {
                // create languages dropdown tool
                PopupMenuTool languagetool = this.fn.Tools["Language"] as PopupMenuTool;
                if (languagetool != null)
                {
                    //read current language from registry
                    string currentLanguage = RegistryAccess.GetStringRegistryValue("Language", "de-DE");
                    // get all available cultures installed
                    CultureInfo[] installedCultures = CultureInfo.GetCultures(CultureTypes.SpecificCultures);
                    //get the .\en en-US etc resource directorys
                    string currentDir = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
                    List<string> directorys = new List<string>(Directory.GetDirectories(currentDir));
                    // strip the paths, just leav the names e.g. 'en-US'
                    for (int i2 = 0; i2 < directorys.Count; i2++)
                    {
                        directorys[i2] = Path.GetFileName(directorys[i2]);
                    }
                    // de-DE is offered even without a resource folder, because the base resources
                    // serve that language and the registry default is also de-DE.
                    if (!directorys.Contains("de-DE"))
                    {
                        directorys.Insert(0, "de-DE");
                    }
                    // create menu subentries
                    for (int i = 0; i < installedCultures.Length; i++)
                    {
                        // Only folders whose name exactly matches a specific culture name become
                        // entries; other folders are skipped.
                        foreach (string dir in directorys)
                        {
                            if (Path.GetFileName(dir) == installedCultures[i].Name)
                            {
                                StateButtonTool languageButton = new StateButtonTool(installedCultures[i].Name);
                                languageButton.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                                languageButton.SharedProps.Caption = installedCultures[i].DisplayName;
                                this.fn.Tools.Add(languageButton);

                                languagetool.Tools.Add(languageButton);

                                // The tool's Tag holds the key of the checked button, which equals
                                // the culture name, for example "en-US".
                                if (installedCultures[i].Name == currentLanguage)
                                {
                                    languagetool.Tag = languageButton.Key;
                                    languageButton.Checked = true;
                                    // only one is allowed
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "InitializeLanguagesMenu", ex.Message, LoggingType.Error);
            }
            finally
            {
                this.fn.EventManager.SetEnabled(ToolbarEventIds.AfterToolCloseup, true);
            }
        }

        /// <summary>
        /// Inits the single instance thread.
        /// </summary>
        private void InitSingleInstanceThread()
        {
            string openingFilename;
            MethodInvoker callback = null;
            try
            {
                this.dd = new ManagedPipe("BrivelinCyViewerTransfer",
                    ManagedPipe.ManagedPipeType.Server, ManagedPipe.BlockingMode.Blocking, 4096);
                this.dd.Open();
                // Serves one client at a time: waits for a connection, reads one name, then
                // disconnects so the next client can connect.
                while (true)
                {
                    // wait for signal that there is data available to receive
                    this.dd.WaitForClientToConnect();
                    try
                    {
                        openingFilename = this.dd.Receive();
                        // A null from Receive means nothing was read; the client is still disconnected
                        // below.
                        if (openingFilename != null)
                        {
                            // The name is stored in df before the message is sent, so the message
                            // handler reads it from df rather than from the message arguments.
                            this.df = openingFilename;
                            if (callback == null)
                            {
                                // The delegate is built once and reused for every later connection,
                                // since it captures nothing but this.
                                callback = delegate()
                                {
                                    // Hands message dc with wParam 0x01 straight to the form's message
                                    // handler, which runs on the UI thread before Invoke returns.
                                    System.Windows.Forms.Message msg = System.Windows.Forms.Message.Create(this.Handle, (int)MDIParent.dc, new IntPtr(0x01), IntPtr.Zero);
                                    this.WndProc(ref msg);
                                };
                            }
                            // Invoke blocks this background thread until the UI thread has run the
                            // callback, so df is not overwritten by the next client before the message
                            // is handled.
                            this.Invoke(callback);
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failed read or hand-over of one client's message is logged and the
                        // next client is awaited.
                        Logging.Log(this, "InitSingleInstanceThread", ex.Message, LoggingType.Error);
                        if (this.IsDisposed)
                        {
                            break;
                        }
                    }
                    this.dd.DisconnectClient();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Initializes the single instance thread.
        /// </summary>
        private void InitializeSingleInstanceThread()
        {
            try
            {
                // Runs as a background thread so the blocking pipe wait does not keep the process
                // alive when the main form closes.
                this.de = new Thread(new ThreadStart(InitSingleInstanceThread));
                this.de.IsBackground = true;
                this.de.Start();
            }
            catch
            {
            }
        }
        #endregion // Public Methods

        #region Private Methods

        /// <summary>
        /// Initializes the UI strings.
        /// </summary>
        private void InitCaptions()
        {
            this.Icon = VersionResources.AppIcon;
            this.Text = VersionResources.Caption;
            this.BackgroundImage = VersionResources.Background;
            if (VersionResources.ApplicationMenuButtonImage != null)
            {
                this.fn.Ribbon.ApplicationMenuButtonImage = VersionResources.ApplicationMenuButtonImage;
            }
        }

        /// <summary>
        /// Aborts the latest tool.
        /// </summary>
        void AbortToolHandling()
        {
            try
            {
                MDIChild childView = ActiveMdiChild as MDIChild;
                if (childView != null)
                {
                    Document activeDocument = childView.Document;
                    activeDocument.ToolStack.AbortAllTools();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        #region PlugIn handling

        /// <summary>
        /// Handler, which is thrown is a registered tool fails with an Exception.
        /// </summary>
        /// <param name="tool"></param>
        /// <param name="menuEntry"></param>
        void OnToolInvokeFailedHandler(ToolsData tool, CategoryToolsData menuEntry)
        {
            // A null tool is thrown before the try block, so it reaches the caller instead of the
            // plug-in error box.
            if (tool == null)
            {
                throw new BaseArgumentNullException("tool");
            }
            try
            {
                // Falls back to the tool's default right-click behaviour; only if that also throws
                // is the error reported.
                tool.DefaultRightClickHandler();
            }
            catch (Exception ex)
            {
                string categoryName = ResourceHelper.GetString("strUnknown");
                // The category name falls back to the localized "unknown" text when any link of
                // the chain is null.
                if (menuEntry != null && menuEntry.CategoryPlugIn != null && menuEntry.CategoryPlugIn.Name != null)
                {
                    categoryName = menuEntry.CategoryPlugIn.Name;
                }
                string title = ResourceHelper.GetString("strPlugInExceptionTitle");
                string msg = string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), categoryName, ex.Message, ex.StackTrace);
                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                Logging.Log(this, msg, LoggingType.Error);
            }
        }

        /// <summary>
        /// Handler for the invokation of a registered tool click method, either after a left or a right click.
        /// </summary>
        /// <param name="clickHandler"></param>
        /// <param name="actView"></param>
        /// <param name="guidKey"></param>
        /// <param name="menuEntry"></param>
        void OnToolInvokeHandler(object clickHandler, IView actView, Guid guidKey,
            CategoryToolsData menuEntry, ToolsData toolsData)
        {
            if (clickHandler == null)
            {
                throw new BaseArgumentNullException("clickHandler");
            }
            // to be able to cancel a tool progress using the ESc key, we have to know the context of a tool!
            this.du = guidKey.ToString();

            try
            {
                // The left-click delegate type is tested first; a right-click delegate is only
                // tried if it is not one.
                if (clickHandler is Brivelin.CyCore.PlugIn.ToolClickEventHandler)
                {
                    if (toolsData != null)
                    {
                        // The plug-in's objects are made visible in the view before its click
                        // handler runs.
                        toolsData.EnsureObjectVisibility(actView);
                    }

                    Brivelin.CyCore.PlugIn.ToolClickEventHandler handler = clickHandler as Brivelin.CyCore.PlugIn.ToolClickEventHandler;
                    handler(actView, guidKey);
                    // A handler of neither delegate type is ignored with no message.
                    return;
                }
                else if (clickHandler is ToolRightClickEventHandler)
                {
                    ToolRightClickEventHandler handler = clickHandler as ToolRightClickEventHandler;
                    handler(actView, guidKey);
                    return;
                }
            }
            catch (Exception ex)
            {
                // A plug-in exception is shown and logged but not rethrown, so a faulty plug-in
                // does not end the program.
                string categoryName = ResourceHelper.GetString("strUnknown");
                if (menuEntry != null && menuEntry.CategoryPlugIn != null && menuEntry.CategoryPlugIn.Name != null)
                {
                    categoryName = menuEntry.CategoryPlugIn.Name;
                }
                string title = ResourceHelper.GetString("strPlugInExceptionTitle");
                string msg = string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), categoryName, ex.Message, ex.StackTrace);
                MessageBox.Show(msg, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                Logging.Log(this, msg, LoggingType.Error);
            }
        }

        /// <summary>
        /// Activates / Deactivates the document dependent menu entries.
        /// </summary>
        /// <param name="activate"></param>
        void ActivateMenuEntries(bool activate)
        {
            foreach (View2DActivationHandler item in this.dh)
            {
                if (item != null)
                {
                    foreach (KeyValuePair<ToolBase, MenuEntry> kvp in item.toolMenuEntryMap)
                    {
                        ToolBase tool = kvp.Key;
                        MenuEntry menu = kvp.Value;

                        // Popup menus are left alone so their drop-downs stay usable; their
                        // sub-tools are handled as separate entries.
                        if (tool != null && !(tool is PopupMenuTool))
                        {
                            // A tool with no menu entry is treated as document related and follows
                            // the activate flag.
                            if (menu == null || menu.DocumentRelated)
                            {
                                tool.SharedProps.Enabled = activate;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Inserts the plug-in tools using the indicated image list,
        /// plug-in tool date and plug-in category data to the ribbon control.
        /// </summary>
        /// <param name="imageList"></param>
        /// <param name="tool"></param>
        /// <param name="tabConst"></param>
        /// <param name="groupKeyString"></param>
        void InsertPlugInTools(ref Boolean firstInGroup, ImageList imageList, ToolsData tool,
            ApplicationRibbonTabs tabConst, string groupKeyString)
        {
            ToolBase toolButton = null;
            Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
            // Tool types other than StateButton, Button and PopupMenu create nothing and the
            // method returns early.
            if (tool.ToolType == ToolsData.TypeOfTool.StateButton)
            {
                toolButton = new StateButtonTool(tool.ToolID.ToString());
            }
            else if (tool.ToolType == ToolsData.TypeOfTool.Button)
            {
                toolButton = new ButtonTool(tool.ToolID.ToString());
            }
            else if (tool.ToolType == ToolsData.TypeOfTool.PopupMenu)
            {
                toolButton = new PopupMenuTool(tool.ToolID.ToString());
                (toolButton as PopupMenuTool).DropDownArrowStyle = DropDownArrowStyle.Segmented;
            }

            if (toolButton == null)
            {
                return;
            }

            // The image index must be valid for imageList; an index out of range throws here.
            appearance.Image = imageList.Images[tool.ToolImageIndex];
            toolButton.SharedProps.AppearancesSmall.Appearance = appearance;
            toolButton.SharedProps.Caption = tool.ToolName;
            toolButton.SharedProps.CustomizerCaption = tool.ToolName;
            this.fn.Tools.Add(toolButton);

            // The tool is added to group ee but kept hidden there.
            this.ee.Tools.AddTool(toolButton.Key);
            ToolBase toolBaseInGroup = this.ee.Tools[toolButton.Key];
            toolBaseInGroup.InstanceProps.Visible = DefaultableBoolean.False;
            toolBaseInGroup.InstanceProps.IsFirstInGroup = tool.FirstInGroup;

            // only first item must be an FirstInGroup - elsewhere there are double-lines in that group 
            if (firstInGroup)
            {
                toolBaseInGroup.InstanceProps.IsFirstInGroup = true;
                firstInGroup = false;
            }

            RibbonTab defaultTab = GetRibbonTab(tabConst);
            PopupMenuTool documentMenu = null;
            PopupMenuTool subMenu = null;
            if (defaultTab != null)
            {
                // A document-menu copy is only made if the group exists and the ribbon type is
                // PopupMenu; otherwise documentMenu stays null.
                if (defaultTab.Groups.Exists(groupKeyString) && tool.RibbonToolType == ToolsData.TypeOfTool.PopupMenu)
                {
                    // The key joins tab key and tool key, so the same tool can have one menu per
                    // tab without a duplicate key.
                    documentMenu = new PopupMenuTool(defaultTab.Key + toolButton.Key);
                    documentMenu.SharedProps.AppearancesSmall.Appearance = appearance;
                    documentMenu.SharedProps.Caption = tool.ToolName;
                    documentMenu.SharedProps.CustomizerCaption = tool.ToolName;
                    this.fn.Tools.Add(documentMenu);

                    RibbonGroup documentRibbonGroup;
                    if (tool.RibbonGroup != null)
                    {
                        // An explicit RibbonGroup on the tool overrides groupKeyString.
                        documentRibbonGroup = defaultTab.Groups[tool.RibbonGroup.ToString()];
                    }
                    else
                    {
                        documentRibbonGroup = defaultTab.Groups[groupKeyString];
                    }
                    (documentRibbonGroup.Tools as ToolsCollectionBase).Add(documentMenu);
                }
            }

            if (tool.ToolType == ToolsData.TypeOfTool.PopupMenu && tool.SubOrHowTools != null)
            {
                foreach (ToolsData item in tool.SubOrHowTools)
                {
                    Infragistics.Win.Appearance appear = new Infragistics.Win.Appearance();
                    // A sub-menu is only built for items that have their own sub-tools; it is
                    // added to documentMenu, so the tool needs a document menu in this tab.
                    if (defaultTab != null && item.SubOrHowTools != null && item.SubOrHowTools.Count > 0)
                    {
                        // register clicks on dropdown menus, e.g. 'Rev. Section' in 'Discretization'-ribbon-tab
                        subMenu = new PopupMenuTool(defaultTab.Key + item.ToolID.ToString());
                        appear.Image = imageList.Images[item.ToolImageIndex];
                        subMenu.SharedProps.AppearancesSmall.Appearance = appear;
                        subMenu.SharedProps.Caption = item.ToolName;
                        subMenu.SharedProps.CustomizerCaption = item.ToolName;
                        subMenu.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(tool_DropDownClick);
                        this.fn.Tools.Add(subMenu);
                        if (documentMenu != null)
                        {
                            (documentMenu.Tools as ToolsCollectionBase).Add(subMenu);
                        }
                    }

                    ToolBase toolCls = null;
                    if (item.ToolType == ToolsData.TypeOfTool.StateButton)
                    {
                        toolCls = new StateButtonTool(item.ToolID.ToString());
                    }
                    else if (item.ToolType == ToolsData.TypeOfTool.Button)
                    {
                        toolCls = new ButtonTool(item.ToolID.ToString());
                    }
                    else if (item.ToolType == ToolsData.TypeOfTool.PopupMenu)
                    {
                        toolCls = new PopupMenuTool(item.ToolID.ToString());
                    }
                    else
                    {
                        continue;
                    }

                    appear.Image = imageList.Images[item.ToolImageIndex];
                    toolCls.SharedProps.AppearancesSmall.Appearance = appear;
                    toolCls.SharedProps.Caption = item.ToolName;
                    toolCls.SharedProps.CustomizerCaption = item.ToolName;
                    // The first sub-tool, if it is a state button, starts checked, so one option
                    // is always selected at first.
                    if (item == tool.SubOrHowTools[0] && toolCls is StateButtonTool)
                    {
                        (toolCls as StateButtonTool).Checked = true;
                    }
                    this.fn.Tools.Add(toolCls);
                    (toolButton as PopupMenuTool).Tools.AddTool(toolCls.Key);
                    ToolBase subToolBase = (toolButton as PopupMenuTool).Tools[toolCls.Key];
                    subToolBase.InstanceProps.IsFirstInGroup = item.FirstInGroup;

                    // A non-null sub-list sends the item to the sub-menu made above, which is null
                    // unless that list had entries.
                    if (item.SubOrHowTools != null)
                    {
                        // a third stack exists below, add its tools to the sub menu
                        InsertPlugInSubTools(imageList, item, subMenu, tabConst, groupKeyString);
                    }
                    else
                    {
                        // add all items of the second stack to the document ribbon tab
                        RibbonTabAddExistingTool(toolCls.Key, tabConst.ToString(), groupKeyString);
                    }
                }
            }
            else
            {
                // The second stack is only handled when it has at least one entry; an empty list
                // falls through to the single-tool case.
                if (tool.SubOrHowTools != null && tool.SubOrHowTools.Count > 0)
                {
                    // a seconds stack exists below - add its tools to the document menu
                    InsertPlugInSubTools(imageList, tool, documentMenu, tabConst, groupKeyString);
                }
                else
                {
                    // With no target tab the tool stays only in the ribbon tools and the hidden
                    // group entry.
                    if (tabConst != ApplicationRibbonTabs.None)
                    {
                        // add a single tool to the document dependent tab
                        RibbonTabAddExistingTool(toolButton.Key, tabConst.ToString(), groupKeyString);
                    }
                }
            }
        }

        #endregion // PlugIn handling

        #endregion // Private Methods

        /// <summary>
        /// Builds a 2D, 3D or fullscreen 3D child view for the document, registers it and shows it;
        /// returns null on missing inputs or an unknown view manager type.
        /// </summary>
        public IView CreateView(Document document, ViewMan viewMan, BFoil activeFoil, bool fullscreen)
        {
            if (document == null || viewMan == null)
            {
                return null;
            }
            // we need either a valid Foil or a valid ViewMan yields the FrontView
            if (activeFoil == null && !(viewMan is ViewManFrontView))
            {
                return null;
            }
            MDIChild childView = null;
            BView viewFoil = null;
            ViewMan2D viewMan2D = viewMan as ViewMan2D;
            if (viewMan2D != null)
            {
                childView = new View2D(this, document, viewMan2D); // view control of the 2d window
                BasePropertiesCollList viewProps = new BasePropertiesCollList(null, 1); // one view property

                View2DProperties View2DValues = new View2DProperties(viewMan2D is ViewManSection);
                View2DValues.ObjectName = childView.GetViewTitle();
                View2DValues.Scale = viewMan2D.Scale;
                // The flag bits map as 1 exact 3D objects, 2 contour 3D objects, 4 hidden lines in
                // section; a value of 5 sets the first and third.
                View2DValues.Exact3DObjects = (((int)viewMan2D.RepresentationFlags & 1) == 1);
                View2DValues.Contour3DObjects = (((int)viewMan2D.RepresentationFlags & 2) == 2);
                View2DValues.SectionHiddenLine = (((int)viewMan2D.RepresentationFlags & 4) == 4);

                ViewManSection viewManSection = viewMan2D as ViewManSection;
                if (viewManSection != null)
                {
                    View2DValues.SectionView = true;
                    View2DValues.ClipLineProps = viewManSection.ClipLineProps;
                    View2DValues.ClipFillProps = viewManSection.ClipDefaultFillProps;
                }
                // add the view properties to the collection
                viewProps.Add(View2DValues);
                // if no active foil is available, use the viewports foil
                if (activeFoil == null)
                {
                    activeFoil = viewMan2D.ViewMap.ViewFoil;
                }
                // create the base view that's saved in a document
                viewFoil = new BView2D(childView, document,
                    childView.ViewName, new WorkingPlane(activeFoil.WorkingPlane), viewProps);
            }
            // The 2D and 3D tests are separate ifs; a manager of neither type leaves childView
            // null and null is returned.
            if (viewMan is ViewMan3D)
            {
                if (fullscreen)
                {
                    childView = new View3DFullscreen(this, document, viewMan as ViewMan3D);
                }
                else
                {
                    childView = new View3D(this, document, viewMan as ViewMan3D); // view control of the 3d window
                }

                // The capacity argument is only an initial size; six property sets are added
                // below.
                BasePropertiesCollList viewProps = new BasePropertiesCollList(null, 3); // three view property

                View3DProperties View3DValues = new View3DProperties();
                View3DValues.ObjectName = childView.GetViewTitle();
                viewProps.Add(View3DValues);

                viewProps.Add(Application.VisuSettings.View);
                viewProps.Add(Application.VisuSettings.Snap3d);
                viewProps.Add(Application.VisuSettings.SunAndMoon);
                viewProps.Add(Application.VisuSettings.Raytrace);
                viewProps.Add(Application.VisuSettings.Walkthrough);

                // create the base view that's saved in a document
                viewFoil = new BView3D(childView, document,
                    childView.ViewName, new WorkingPlane(activeFoil.WorkingPlane), viewProps);
            }

            if (childView == null)
            {
                return null;
            }
            // The foils are set on the view map before the view manager inserts its objects.
            childView.ViewMap.ActiveFoil = activeFoil; // so the 2d view knows what is active
            childView.ViewMap.ViewFoil = viewFoil; // assign view foil to Mdi-child window
            viewMan.InsertAllObjects();

			// The view manager, view and foil are registered with the document only after the view
			// is fully built.
			document.AddViewMan(viewMan);
            document.Views.Add(childView);
            document.AddFoil(viewFoil, true); // notify the document about the new foil
			// For fullscreen, the viewpoint and background are copied from the active 3D view
			// before the dialog opens; without an active 3D view the new scene keeps its own
			// settings.
			if (fullscreen)
			{
                View3D activeView3D = this.ActiveMdiChild as View3D;
                if (activeView3D != null)
                {
                    ViewMap3D oldScene = activeView3D.ViewMap as ViewMap3D;
                    if (oldScene != null)
                    {
                        ViewMap3D scene = childView.ViewMap as ViewMap3D;
                        if (scene != null)
                        {
                            // transfer viewpoint and 3D-background configuration
                            BViewPoint viewPoint = oldScene.ExtractViewPoint();
                            scene.SetViewpoint(viewPoint);


                            scene.Renderer.BackgroundColor = oldScene.Renderer.BackgroundColor;
                            scene.Renderer.BackgroundImage = oldScene.Renderer.BackgroundImage;
                            scene.Renderer.BackgroundMode = oldScene.Renderer.BackgroundMode;
                            scene.Renderer.TopColor = oldScene.Renderer.TopColor;
                            scene.Renderer.HighColor = oldScene.Renderer.HighColor;
                            scene.Renderer.LowColor = oldScene.Renderer.LowColor;
                            scene.Renderer.BottomColor = oldScene.Renderer.BottomColor;
                            scene.Renderer.DisplayMode = oldScene.Renderer.DisplayMode;

                            scene.InternalLightsOn = oldScene.InternalLightsOn;
                            scene.IsOrtho = oldScene.IsOrtho;
                        }
                    }
                }

                // The screen is taken from the client rectangle, so the fullscreen window covers
                // that whole screen.
                Screen screen = Screen.FromControl(this);
                if (screen == null)
				{
					screen = Screen.PrimaryScreen;
				}
                Rectangle rect = screen.Bounds;
                childView.Location = new Point(rect.Left, rect.Top);
                childView.Size = new Size(rect.Width, rect.Height);

				// ShowDialog blocks until the fullscreen view closes; the view is returned only
				// after that.
				childView.ShowDialog();
			}
			else
			{
				childView.Show();
			}
            return childView;
        }

        /// <summary>
        /// Rebuilds a view saved in a document; viewFoil must be given, and the active foil is
        /// looked up by guid.
        /// </summary>
        public IView RecreateView(Document document, ViewMan viewMan, Guid viewGuid, CyFormProps formProps, Guid activeFoilGuid, BView viewFoil)
        {
            if (document == null || viewMan == null || viewFoil == null)
            {
                return null;
            }

            MDIChild childView = null;
            ViewMan2D viewMan2D = viewMan as ViewMan2D;
            if (viewMan2D != null)
            {
                childView = new View2D(this, document, viewMan2D, viewGuid, formProps);
            }
            if (viewMan is ViewMan3D)
            {
                childView = new View3D(this, document, viewMan as ViewMan3D, viewGuid, formProps);
            }

            if (childView != null)
            {
                BFoil activeFoil = document.FindBaseObjectByGuid(activeFoilGuid) as BFoil;
                if (activeFoil == null)
                {
                    // If the saved active foil is gone, the first selectable foil is used; if none
                    // is, the active foil stays null.
                    foreach (IBaseObject baseObject in document.DocumentGroup.BaseObjectList)
                    {
                        BFoil foil = baseObject as BFoil;
                        if (foil != null && foil.IsSelectable)
                        {
                            activeFoil = foil;
                            // get first available foil
                            break;
                        }
                    }
                }

                // assign active foil to Mdi-child window
                childView.ViewMap.ActiveFoil = activeFoil;
                // assign view foil to Mdi-child window
                childView.ViewMap.ViewFoil = viewFoil;
                // regist view (child window)
                document.Views.Add(childView);

                // let the child window be visible or not during loadtime
                if (formProps != null)
                {
                    // Hidden views are recreated without showing them so their saved invisible
                    // state is kept.
                    if (formProps.Visible)
                    {
                        childView.Show();
                    }
                    else
                    {
                        childView.FormProps.OnInvisibleRecreation();
                    }
                }
                else
                {
                    // this case applies to old files ( < 5.0) where the FormProps are missing.
                    // all old documents are visible so far

                    // set the current visibility state
                    childView.Show();
                }
            }

            return childView;
        }

        public void CloseView(IView view)
        {
            // The view is compared by reference with each MDI child; a view that is not a child is
            // ignored.
            foreach (Form mdiChild in this.MdiChildren)
            {
                if (mdiChild == view)
                {
                    mdiChild.Close();
                }
            }
        }

        /// <summary>
        /// Shows the indicated custom view. A view that is not yet known is added to the list.
        /// </summary>
        /// <param name="childView"></param>
        public void AddCustomView(CyBaseChild childView)
        {
            // Views are matched by reference; a known view is shown again and raised instead of
            // added twice.
            foreach (CyBaseChild child in this.ct)
            {
                if (object.ReferenceEquals(child, childView))
                {
                    child.Visible = true;
                    child.BringToFront();
                    return;
                }
            }
            this.ct.Add(childView);
            childView.Show();
        }

        /// <summary>
        /// Closes the indicated custom view, if it is in the list.
        /// </summary>
        /// <param name="childView"></param>
        public void RemoveCustomView(CyBaseChild childView)
        {
            // Closing does not take the view out of ct; only the Close call is made.
            foreach (CyBaseChild child in this.ct)
            {
                if (object.ReferenceEquals(child, childView))
                {
                    child.Close();
                    return;
                }
            }
        }

        /// <summary>
        /// Updates the Undo-Listbox.
        /// </summary>
        /// <param name="undoText"></param>
        public void AddToUndoListBox(string undoText)
        {
            if (undoText != null)
            {
                // New entries go to the top, so index 0 is always the latest step.
                this.ex.Items.Insert(0, undoText);
            }
            // The button is enabled even when the text is null and no entry is added.
            EnableUndoButton(true);
        }

        /// <summary>
        /// Updates the Redo-Listbox.
        /// </summary>
        /// <param name="redoText"></param>
        public void AddToRedoListBox(string redoText)
        {
            if (redoText != null)
            {
                this.fb.Items.Insert(0, redoText);
            }
            EnableRedoButton(true);
        }

        /// <summary>
        /// Removes an Entry from the Updo-Listbox.
        /// </summary>
        /// <param name="index"></param>
        public void RemoveFromUndoListBox(int index)
        {
            // A negative index removes nothing, but the empty check below still runs.
            if (index >= 0)
            {
                this.ex.Items.RemoveAt(index);
            }

            // The button is disabled only when the list is empty, so it stays enabled while any
            // step remains.
            if (this.ex.Items.Count == 0)
            {
                EnableUndoButton(false);
            }
        }

        /// <summary>
        /// Removes an Entry from the Redo-Listbox.
        /// </summary>
        /// <param name="index"></param>
        public void RemoveFromRedoListBox(int index)
        {
            if (index >= 0)
            {
                this.fb.Items.RemoveAt(index);
            }

            if (this.fb.Items.Count == 0)
            {
                EnableRedoButton(false);
            }
        }

        /// <summary>
        /// Clears the Updo-Listbox.
        /// </summary>
        public void ClearUndoListBox()
        {
            this.ex.Items.Clear();
            EnableUndoButton(false);
        }

        /// <summary>
        /// Clears the Redotext-Listbox.
        /// </summary>
        public void ClearRedoListBox()
        {
            this.fb.Items.Clear();
            EnableRedoButton(false);
        }

        /// <summary>
        /// Grays or anables the Undo button.
        /// </summary>
        public void EnableUndoButton(bool enabled)
        {
            // Tools "undo" and "redo" must exist in fn; a missing key fails here.
            this.fn.Tools["undo"].SharedProps.Enabled = enabled;
        }

        /// <summary>
        /// Grays or anables the Redo button.
        /// </summary>
        public void EnableRedoButton(bool enabled)
        {
            this.fn.Tools["redo"].SharedProps.Enabled = enabled;
        }

        /// <summary>
        /// Unpins all dockable windows
        /// </summary>
        public void UnPinDockManager()
        {
            // Only panes of the first dock area are unpinned.
            foreach (DockableControlPane dockwindow in this.fe.DockAreas[0].Panes)
            {
                dockwindow.Pinned = false;
            }
        }

    }
}
