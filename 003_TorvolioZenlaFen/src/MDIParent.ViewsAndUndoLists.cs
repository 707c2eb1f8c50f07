/*
 * Main MDI window members that plug-ins and documents call to change the ribbon and menus, open
 * and close views, and keep the undo and redo lists in step with the buttons. Plug-in menus are
 * tracked in menuBindings: each binding links a top-level menu tool to a map of its entry tools,
 * and the removal and enabling methods search that map by tool key. CreateView and RecreateView
 * build 2D or 3D child windows, attach foils to their view maps and register them with the
 * document. At start-up, file loaders and writers are registered, the language menu is built from
 * folders beside the executable, and a background thread listens on a named pipe. Received pipe
 * text is handed to the UI thread through a window message. Plug-in click handlers run inside a
 * catch that shows and logs any exception.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Views;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
    {
        /// <summary>
        /// Merges a plug-in's tab description into the ribbon, looking the tab and each group up by
        /// id and creating them only when absent, so a second call with the same ids reuses them.
        /// Menu entries must already be registered as tools under the string form of their EntryID.
        /// Tool data entries are created on demand.
        /// </summary>
        public void AddRibbonTabWithExistingTools(RibbonTabData ribbonTabData)
        {
            RibbonTab ribbonTab;
            if (!toolbarsManager.Ribbon.Tabs.Exists(ribbonTabData.RibbonId))
            {
                ribbonTab = new RibbonTab(ribbonTabData.RibbonId);
                ribbonTab.Caption = ribbonTabData.RibbonText;
                toolbarsManager.Ribbon.Tabs.Add(ribbonTab);
            }

            // Re-read by id so that ribbonTab refers to the tab in the ribbon both when it was
            // just added and when it already existed.
            ribbonTab = (RibbonTab)toolbarsManager.Ribbon.Tabs[ribbonTabData.RibbonId];

            foreach (RibbonGroupData ribbonGroupData in ribbonTabData.Groups)
            {
                RibbonGroup ribbonGroup = null;

                if (!ribbonTab.Groups.Exists(ribbonGroupData.GroupId))
                {
                    ribbonGroup = new RibbonGroup(ribbonGroupData.GroupId);
                    ribbonGroup.Caption = ribbonGroupData.GroupText;
                    ribbonTab.Groups.Add(ribbonGroup);
                }
                else
                {
                    ribbonGroup = ribbonTab.Groups[ribbonGroupData.GroupId];
                }

                foreach (MenuEntry menuEntry in ribbonGroupData.MenuEntries)
                {
                    string key = menuEntry.EntryID.ToString();

                    // The indexer lookup expects a tool registered earlier under this key; nothing
                    // here creates one for menu entries.
                    ribbonGroup.Tools.Add(toolbarsManager.Tools[key]);
                }

                foreach (ToolsData toolsData in ribbonGroupData.ToolsDataList)
                {
                    string key = toolsData.ToolID.ToString();

                    if (!toolbarsManager.Tools.Exists(key))
                    {
                        var foundIcon = false;
                        // The foundIcon flag is required by the signature but not read afterwards.
                        // Once AddRibbonTool has created the tool under its ToolID key, the lookup
                        // below finds it.
                        AddRibbonTool(ref foundIcon, ribbonTabData.ToolsImageList, toolsData, default(ApplicationRibbonTabs), null);
                    }

                    ribbonGroup.Tools.Add(toolbarsManager.Tools[key]);
                }

                // ribbonGroups keeps each group data object once, even when the same tab data is
                // merged several times.
                if (!ribbonGroups.Contains(ribbonGroupData))
                    ribbonGroups.Add(ribbonGroupData);
            }
        }

        /// <summary>
        /// Matches a binding by comparing the Guid's string form with the bound tool's key. The
        /// menu is then removed from the menubar, from the tools manager and from menuBindings. An
        /// unknown id does nothing.
        /// </summary>
        public void PlugInMenubarRemoveMenu(Guid menuID)
        {
            if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");

            string stringMenuID = menuID.ToString();

            foreach (MenuBinding menuBinding in menuBindings)
            {
                if (stringMenuID == menuBinding.tool.Key)
                {
                    mainMenubar.Tools.Remove(menuBinding.tool);
                    toolbarsManager.Tools.Remove(menuBinding.tool);
                    // Removing from the list being enumerated would make the enumerator throw on
                    // its next step, so the loop must stop right after the removal.
                    menuBindings.Remove(menuBinding);
                    break;
                }
            }
        }

        /// <summary>
        /// Unlike the removal methods, this finds the binding by its stored menuID rather than by
        /// tool key. Entries are added only when the bound tool is a popup menu; an unknown id or
        /// any other tool type returns without a change.
        /// </summary>
        public void PlugInMenubarAddMenuEntries(Guid menuID, ImageList entryImages, MenuEntryList menuEntryList)
        {
            if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
            if (entryImages == null) throw new BaseArgumentNullException("entryImages");
            if (menuEntryList == null) throw new BaseArgumentNullException("menuEntryList");

            MenuBinding menuBinding = null;

            foreach (MenuBinding menuBindingElement in menuBindings)
            {
                if (menuID == menuBindingElement.menuID)
                {
                    menuBinding = menuBindingElement;
                    break;
                }
            }

            if (menuBinding != null)
            {
                if (!(menuBinding.tool is PopupMenuTool)) return;

                PopupMenuTool popupMenuTool = menuBinding.tool as PopupMenuTool;

                foreach (MenuEntry menuEntry in menuEntryList)
                {
                    // The binding's toolMenuEntryMap is passed along. This is the same map that
                    // PlugInMenubarRemoveEntry and PlugInMenubarEnableEntry search by tool key. A
                    // null result skips the entry.
                    ToolBase tool = CreateMenuTool(menuEntry, entryImages, menuBinding.toolMenuEntryMap);

                    if (tool != null)
                    {
                        // AddTool puts an instance of the registered tool into the popup by key.
                        // That instance is looked up again so the group separator can be set on
                        // it.
                        popupMenuTool.Tools.AddTool(tool.Key);
                        ToolBase foundTool = popupMenuTool.Tools[tool.Key];

                        if (foundTool != null && foundTool.InstanceProps != null)
                            foundTool.InstanceProps.IsFirstInGroup = menuEntry.FirstInGroup;
                    }
                }
            }
        }

        /// <summary>
        /// Searches the bindings whose tool key equals the menu id, then that binding's map for a
        /// tool whose key equals the entry id. The tool is taken out of its owning popup, if it has
        /// one, then out of the tools manager and out of the map.
        /// </summary>
        public void PlugInMenubarRemoveEntry(Guid menuID, Guid menuEntryID)
        {
            if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
            if (menuEntryID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuEntryID");

            string stringMenuID = menuID.ToString();

            foreach (MenuBinding menuBinding in menuBindings)
            {
                if (stringMenuID == menuBinding.tool.Key)
                {
                    string stringMenuItemID = menuEntryID.ToString();

                    foreach (KeyValuePair<ToolBase, MenuEntry> pair in menuBinding.toolMenuEntryMap)
                    {
                        ToolBase foundTool = pair.Key;

                        if (foundTool.Key == stringMenuItemID)
                        {
                            var parent = foundTool.Owner as PopupMenuTool;
                            if (parent != null) parent.Tools.Remove(foundTool);
                            toolbarsManager.Tools.Remove(foundTool);
                            menuBinding.toolMenuEntryMap.Remove(pair);
                            // Returning right after changing the map ends both loops before either
                            // enumerator moves on. If no entry matches, later bindings with the
                            // same key are still searched.
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same two-level search as PlugInMenubarRemoveEntry. An id pair that matches nothing
        /// leaves every tool unchanged.
        /// </summary>
        public void PlugInMenubarEnableEntry(Guid menuID, Guid menuEntryID, bool enable)
        {
            if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
            if (menuEntryID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuEntryID");

            string stringMenuID = menuID.ToString();

            foreach (MenuBinding menuBinding in menuBindings)
            {
                if (stringMenuID == menuBinding.tool.Key)
                {
                    string stringMenuItemID = menuEntryID.ToString();

                    foreach (KeyValuePair<ToolBase, MenuEntry> pair in menuBinding.toolMenuEntryMap)
                    {
                        ToolBase foundTool = pair.Key;

                        if (foundTool.Key == stringMenuItemID)
                        {
                            // SharedProps are common to every instance of the tool, so all places
                            // showing this entry are enabled or disabled together.
                            foundTool.SharedProps.Enabled = enable;
                            return;
                        }
                    }
                }
            }
        }

        public void TaskbarAddEntry(Guid entryGuid, string entryText, Image entryImage)
        {
        }

        public void TaskbarRemoveEntry(Guid entryGuid)
        {
        }

        /// <summary>
        /// Returns null when any argument is null or when viewMan is neither a 2D nor a 3D view
        /// manager. Otherwise the view is built, its view foil is created from the active foil's
        /// working plane, and both are registered with the document. The view is shown modeless
        /// inside the MDI area, or full screen as a modal dialog.
        /// </summary>
        public IView CreateView(Document document, ViewMan viewMan, BFoil activeFoil, bool fullscreen) {
            if (document == null || viewMan == null || activeFoil == null) {
                return null;
            }
            MDIChild view = null;
            BView viewFoil = null;

            ViewMan2D viewMan2D = viewMan as ViewMan2D;
            if (viewMan2D != null) {
                view = new View2D(this, document, viewMan2D);
                // For a 2D view, the property list holds only the view's own View2DProperties.
                BasePropertiesCollList propertiesList = new BasePropertiesCollList(null, 1);
                View2DProperties viewProperties = new View2DProperties(viewMan2D is ViewManSection);
                viewProperties.ObjectName = view.GetViewTitle();
                viewProperties.Scale = viewMan2D.Scale;
                // Each bit of RepresentationFlags sets one display option. For example, flags 5
                // (bits 1 and 4) set Exact3DObjects and SectionHiddenLine and leave
                // Contour3DObjects false.
                viewProperties.Exact3DObjects = ((int)viewMan2D.RepresentationFlags & 1) == 1;
                viewProperties.Contour3DObjects = ((int)viewMan2D.RepresentationFlags & 2) == 2;
                viewProperties.SectionHiddenLine = ((int)viewMan2D.RepresentationFlags & 4) == 4;
                ViewManSection viewManSection = viewMan2D as ViewManSection;
                // Only section views carry clip line and fill properties, which are copied onto
                // the property object so the property grid shows them.
                if (viewManSection != null) {
                    viewProperties.SectionView = true;
                    viewProperties.ClipLineProps = viewManSection.ClipLineProps;
                    viewProperties.ClipFillProps = viewManSection.ClipDefaultFillProps;
                }
                propertiesList.Add(viewProperties);
                viewFoil = new BView2D(view, document, view.ViewName, new WorkingPlane(activeFoil.WorkingPlane), propertiesList);
            }

            ViewMan3D viewMan3D = viewMan as ViewMan3D;
            if (viewMan3D != null) {
                if (fullscreen) {
                    // A view of its own (no MDI child), without border, shown modal over the screen.
                    view = new View3D(null, document, viewMan3D);
                    view.FormBorderStyle = FormBorderStyle.None;
                } else {
                    view = new View3D(this, document, viewMan3D);
                }
                // The 3D property list starts with the view's own properties, followed by five
                // visual settings groups taken from the application.
                BasePropertiesCollList propertiesList = new BasePropertiesCollList(null, 3);
                View3DProperties viewProperties = new View3DProperties();
                viewProperties.ObjectName = view.GetViewTitle();
                propertiesList.Add(viewProperties);
                propertiesList.Add(Torvolio.CyCore.Application.VisuSettings.View);
                propertiesList.Add(Torvolio.CyCore.Application.VisuSettings.Snap3d);
                propertiesList.Add(Torvolio.CyCore.Application.VisuSettings.SunAndMoon);
                propertiesList.Add(Torvolio.CyCore.Application.VisuSettings.Raytrace);
                propertiesList.Add(Torvolio.CyCore.Application.VisuSettings.Walkthrough);
                viewFoil = new BView3D(view, document, view.ViewName, new WorkingPlane(activeFoil.WorkingPlane), propertiesList);
            }

            if (view == null) {
                return null;
            }
            // The active foil and the view foil are set on the view map before the manager is
            // filled and the view and foil are registered with the document.
            view.ViewMap.ActiveFoil = activeFoil;
            view.ViewMap.ViewFoil = viewFoil;
            viewMan.InsertAllObjects();
            document.AddViewMan(viewMan);
            document.Views.Add(view);
            document.AddFoil(viewFoil, true);

            // A full-screen view copies the viewpoint, background, display mode, internal lights
            // and projection of the currently active 3D child. When the active child is not a 3D
            // view, the new view keeps its own settings.
            if (fullscreen) {
                View3D activeView3D = ActiveMdiChild as View3D;
                if (activeView3D != null) {
                    ViewMap3D sourceMap = activeView3D.ViewMap as ViewMap3D;
                    ViewMap3D targetMap = view.ViewMap as ViewMap3D;
                    if (sourceMap != null && targetMap != null) {
                        BViewPoint viewPoint = sourceMap.ExtractViewPoint();
                        targetMap.SetViewpoint(viewPoint);
                        targetMap.Renderer.BackgroundColor = sourceMap.Renderer.BackgroundColor;
                        targetMap.Renderer.BackgroundImage = sourceMap.Renderer.BackgroundImage;
                        targetMap.Renderer.BackgroundMode = sourceMap.Renderer.BackgroundMode;
                        targetMap.Renderer.TopColor = sourceMap.Renderer.TopColor;
                        targetMap.Renderer.HighColor = sourceMap.Renderer.HighColor;
                        targetMap.Renderer.LowColor = sourceMap.Renderer.LowColor;
                        targetMap.Renderer.BottomColor = sourceMap.Renderer.BottomColor;
                        targetMap.Renderer.DisplayMode = sourceMap.Renderer.DisplayMode;
                        targetMap.InternalLightsOn = sourceMap.InternalLightsOn;
                        targetMap.IsOrtho = sourceMap.IsOrtho;
                    }
                }
                // The view is sized to the screen holding the main window's client area. If no
                // screen is found, the primary screen is used.
                Screen screen = Screen.FromRectangle(RectangleToScreen(ClientRectangle));
                if (screen == null) {
                    screen = Screen.PrimaryScreen;
                }
                Rectangle bounds = screen.Bounds;
                view.Location = new Point(bounds.Left, bounds.Top);
                view.Size = new Size(bounds.Width, bounds.Height);
                // ShowDialog blocks until the full-screen view closes, so in this branch the
                // method returns only after that view is gone.
                view.ShowDialog();
            } else {
                view.Show();
                // Mono leaves the child that was active before active: the new view is made the active one.
                view.Activate();
            }
            return view;
        }

        /// <summary>
        /// Rebuilds a view from stored identity and form properties. Unlike CreateView, it does not
        /// add the view manager or the view foil to the document; it only links the given view
        /// foil. A null document, manager or view foil gives null.
        /// </summary>
        public IView RecreateView(Document document, ViewMan viewMan, Guid viewGuid, CyFormProps formProps, Guid activeFoilGuid, BView viewFoil)
        {
            if (document != null && viewMan != null && viewFoil != null)
            {
                MDIChild view = null;
                ViewMan2D viewMan2D = viewMan as ViewMan2D;

                if (viewMan2D != null)
                {
                    view = new View2D(this, document, viewMan2D, viewGuid, formProps);
                }

                if (viewMan is ViewMan3D)
                {
                    view = new View3D(this, document, viewMan as ViewMan3D, viewGuid, formProps);
                }

                if (view != null)
                {
                    // If the stored active foil is no longer found, the first selectable foil in
                    // the document group is used. When there is none, ActiveFoil is set to null.
                    BFoil foundFoil = document.FindBaseObjectByGuid(activeFoilGuid) as BFoil;

                    if (foundFoil == null)
                    {
                        foreach (IBaseObject baseObject in document.DocumentGroup.BaseObjectList)
                        {
                            BFoil currentFoil = baseObject as BFoil;

                            if (currentFoil != null && currentFoil.IsSelectable)
                            {
                                foundFoil = currentFoil;
                                break;
                            }
                        }
                    }

                    view.ViewMap.ActiveFoil = foundFoil;
                    view.ViewMap.ViewFoil = viewFoil;
                    document.Views.Add(view);

                    // A view saved as hidden is not shown; its form properties are told instead
                    // that it was recreated invisibly. Without saved form properties the view is
                    // always shown.
                    if (formProps != null)
                    {
                        if (formProps.Visible)
                        {
                            view.Show();
                            // as below: Mono leaves the child that was active before active
                            view.Activate();
                        }
                        else view.FormProps.OnInvisibleRecreation();
                    }
                    else
                    {
                        view.Show();
                        // Mono leaves the child that was active before active: the new view is made the active one.
                        view.Activate();
                    }
                }

                // Null here means the manager was neither 2D nor 3D.
                return view;
            }

            return null;
        }

        /// <summary>
        /// Compares each MDI child with the given view by reference and closes the match.
        /// MdiChildren returns an array, so closing a form does not disturb the loop.
        /// </summary>
        public void CloseView(IView view)
        {
            foreach (Form form in MdiChildren)
            {
                if (form == view)
                {
                    form.Close();
                }
            }
        }

        /// <summary>
        /// A view already in customViews is made visible and brought to the front instead of being
        /// added twice. A new one is recorded and then shown.
        /// </summary>
        public void AddCustomView(CyBaseChild childView)
        {
            foreach (Control control in customViews)
            {
                if (control == childView)
                {
                    control.Visible = true;
                    control.BringToFront();
                    return;
                }
            }

            customViews.Add(childView);
            childView.Show();
        }

        /// <summary>
        /// Closes the first recorded custom view that is the given one. A view that is not in the
        /// list is ignored.
        /// </summary>
        public void RemoveCustomView(CyBaseChild childView)
        {
            foreach (Form form in customViews)
            {
                if (form == childView)
                {
                    form.Close();
                    return;
                }
            }
        }

        /// <summary>
        /// The newest undo text goes to index 0, so the list reads newest first. The undo button is
        /// enabled even when the text is null.
        /// </summary>
        public void AddToUndoListBox(string undoText)
        {
            if (undoText != null) undoList.Items.Insert(0, undoText);
            EnableUndoButton(true);
        }

        public void AddToRedoListBox(string redoText)
        {
            if (redoText != null) redoList.Items.Insert(0, redoText);
            EnableRedoButton(true);
        }

        /// <summary>
        /// A negative index skips the removal, but the count is still checked. Removing index 0
        /// from a one-item list leaves it empty and disables the button.
        /// </summary>
        public void RemoveFromUndoListBox(int index)
        {
            if (index >= 0) undoList.Items.RemoveAt(index);
            if (undoList.Items.Count == 0) EnableUndoButton(false);
        }

        public void RemoveFromRedoListBox(int index)
        {
            if (index >= 0) redoList.Items.RemoveAt(index);
            if (redoList.Items.Count == 0) EnableRedoButton(false);
        }

        public void ClearUndoListBox()
        {
            undoList.Items.Clear();
            EnableUndoButton(false);
        }

        public void ClearRedoListBox()
        {
            redoList.Items.Clear();
            EnableRedoButton(false);
        }

        /// <summary>
        /// Relies on tools registered under the keys "undo" and "redo"; every list method above
        /// keeps the button state matched to its list.
        /// </summary>
        public void EnableUndoButton(bool enabled)
        {
            toolbarsManager.Tools["undo"].SharedProps.Enabled = enabled;
        }

        public void EnableRedoButton(bool enabled)
        {
            toolbarsManager.Tools["redo"].SharedProps.Enabled = enabled;
        }

        public void UnPinDockManager()
        {
            // Only the first dock area is used, and it must be a group pane. Each of its panes is
            // unpinned, so it collapses to auto-hide.
            foreach (DockableControlPane pane in ((DockableGroupPane)dockManager.DockAreas[0]).Panes)
            {
                pane.Pinned = false;
            }
        }

        /// <summary>
        /// Registers this window as the application's MDI parent before any loader is created. Each
        /// file type's register then gets loaders and, where files are saved, writers. Several
        /// types share the same loader class, so many kinds of files go through the same loading
        /// path.
        /// </summary>
        private void RegisterIoHandlers()
        {
            Torvolio.CyCore.Application.MDIParent = this;

            var documentRegister = IOManager.IORegistry[CyFileType.CyDocument];
            documentRegister.Loaders.Add(new DocumentLoader());
            documentRegister.Writers.Add(new DocumentWriter());
            // files dropped on the window open when the register of XFLR5 reads them; the start wizard lists the
            // projects of the register of Project
            IOManager.IORegistry[CyFileType.XFLR5].Loaders.Add(new DocumentLoader());
            IOManager.IORegistry[CyFileType.Project].Loaders.Add(new DocumentLoader());
            // the catalog lists its projects by the loaders of cyProject
            IOManager.IORegistry[CyFileType.cyProject].Loaders.Add(new DocumentLoader());

            var symbolRegister = IOManager.IORegistry[CyFileType.Cy2DSymbol];
            symbolRegister.Loaders.Add(new SymbolLoader());
            symbolRegister.Writers.Add(new SymbolWriter());
            // the chimney and the line pages pick symbols with the loaders of Symbol3D and BinaryFile, the catalog
            // lists and opens them with those of cySymbol, the plan places a dropped symbol with those of Symbol_2D
            foreach (CyFileType symbolFileType in new[] { CyFileType.Symbol3D, CyFileType.BinaryFile, CyFileType.cySymbol, CyFileType.Symbol_2D })
                IOManager.IORegistry[symbolFileType].Loaders.Add(new SymbolLoader());

            var exportRegister = IOManager.IORegistry[CyFileType.CyExport];
            exportRegister.Writers.Add(new ReportWriter(new ReportData(), false));
            // the report writer's save dialog offers the writers of Export (ReportWriter.GetExportFile)
            IOManager.IORegistry[CyFileType.Export].Writers.Add(exportRegister.Writers[0]);

            var exportTemplateRegister = IOManager.IORegistry[CyFileType.CyExportTemplate];
            exportTemplateRegister.Loaders.Add(new ReportTemplateLoader());

            var libraryRegister = IOManager.IORegistry[CyFileType.BrasaVelLibrary];
            libraryRegister.Loaders.Add(new Torvolio.BrasaVelLibrary.Loader());
            libraryRegister.Writers.Add(new Torvolio.BrasaVelLibrary.Writer());

            var objectGroupRegister = IOManager.IORegistry[CyFileType.CyObjectGroup];
            objectGroupRegister.Loaders.Add(new ObjectGroupLoader());
            objectGroupRegister.Writers.Add(new ObjectGroupWriter());
            // dropped on a view, object groups are mesh data files placed by their category's tool; the catalog's
            // group pages find their loader in the registers of CyGroup and Group, the catalog lists them by cyObjectGroup
            foreach (CyFileType groupFileType in new[] { CyFileType.MeshData, CyFileType.CyGroup, CyFileType.Group, CyFileType.cyObjectGroup })
                IOManager.IORegistry[groupFileType].Loaders.Add(new ObjectGroupLoader());

            // After the handlers are registered, the document manager's loaded and written events
            // are hooked. Both handlers then run on every document loaded or written.
            AECManager.Initialize();

            Torvolio.CyCore.Application.DocManager.DocumentLoaded += HandleDocumentActivated;
            Torvolio.CyCore.Application.DocManager.DocumentWritten += HandleDocumentClosed;
        }

        private void InitializeLanguagesMenu()
        {
            // Tool click events are switched off while tools are created and checked, so marking
            // the current language does not run the language click handler. The finally block
            // switches them back on even after an error.
            toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);

            try
            {
                PopupMenuTool languagePopupMenuTool =
                  toolbarsManager.Tools["Language"] as PopupMenuTool;

                if (languagePopupMenuTool != null)
                {
                    string selectedLanguageName =
                      RegistryAccess.GetStringRegistryValue("Language",
                        GlobalConfig.LanguageDefault);
                    CultureInfo[] allCultures = CultureInfo.GetCultures(CultureTypes.SpecificCultures);

                    string exePath = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
                    // Languages are found from the names of the subfolders next to the executable.
                    // The default language is added at the front when it has no folder, so it is
                    // always offered if it is a specific culture name.
                    List<string> languagesLists = new List<string>(Directory.GetDirectories(exePath));

                    for (int dirCt = 0; dirCt < languagesLists.Count; dirCt++)
                        languagesLists[dirCt] = Path.GetFileName(languagesLists[dirCt]);

                    if (!languagesLists.Contains(GlobalConfig.LanguageDefault))
                        languagesLists.Insert(0, GlobalConfig.LanguageDefault);

                    // The menu follows the order of the system's culture list, not the folder
                    // order. A folder such as "plugins", which names no specific culture, is left
                    // out. For a folder "de-DE", a state button keyed "de-DE" is created and
                    // captioned with the culture's display name.
                    for (int ct = 0; ct < allCultures.Length; ct++)
                    {
                        foreach (string dirName in languagesLists)
                        {
                            if (Path.GetFileName(dirName) == allCultures[ct].Name)
                            {
                                StateButtonTool tool = new StateButtonTool(allCultures[ct].Name);
                                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;
                                tool.SharedProps.Caption = allCultures[ct].DisplayName;

                                // The Exists checks keep repeated runs from adding a second tool
                                // with the same key to the manager or to the popup.
                                if (!toolbarsManager.Tools.Exists(tool.Key))
                                    toolbarsManager.Tools.Add(tool);

                                if (!languagePopupMenuTool.Tools.Exists(tool.Key))
                                    languagePopupMenuTool.Tools.Add(tool);

                                if (allCultures[ct].Name == selectedLanguageName)
                                {
                                    // The popup's Tag stores the key of the language read from the
                                    // registry, which is the one shown checked.
                                    languagePopupMenuTool.Tag = tool.Key;
                                    tool.Checked = true;
                                }

                                // A culture matches at most one folder, so the search over folders
                                // stops at the first match.
                                break;
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, "InitializeLanguagesMenu", ex.Message, LoggingType.Error);
            }
            finally
            {
                toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
            }
        }

        private void ListenOnPipe()
        {
            // An exception while reading or handing on one client's message is logged and the next
            // client is awaited; any other exception ends listening for the rest of the session.
            try
            {
                // Opens a named message-mode pipe whose calls block until they complete. The
                // listener runs on its own thread, so these blocking calls never hold up the UI.
                viewerPipe = new ManagedPipe("CyViewerTransfer",
                    ManagedPipe.ManagedPipeType.MessageType, ManagedPipe.BlockingMode.Wait, 4096);
                viewerPipe.Open();

                while (true)
                {
                    // Blocks until a client connects; each pass through the loop serves exactly
                    // one client.
                    viewerPipe.WaitForClientToConnect();
                    try
                    {
                        string receivedString = viewerPipe.Receive();

                        if (receivedString != null)
                        {
                            // The text is handed over in a field. The window message with
                            // m_viewerInteropMessage tells the UI thread to read it.
                            m_draggedObjectBitmapFilename = receivedString;
                            // Invoke hands the message to the window's handler on the UI thread. This
                            // thread waits until it is handled, so the next client cannot overwrite
                            // the field first.
                            Invoke((MethodInvoker) delegate
                            {
                                // The message is created with this window's handle and passed
                                // straight to WndProc, so the interop case there runs
                                // synchronously on the UI thread.
                                Message msg = Message.Create(Handle, m_viewerInteropMessage, new IntPtr(1), IntPtr.Zero);
                                WndProc(ref msg);
                            });
                        }
                    }
                    catch (Exception ex)
                    {
                        Logging.Log(this, "ListenOnPipe", ex.Message, LoggingType.Error);
                        // Once the form is disposed, Invoke can no longer reach it, so the loop
                        // ends instead of waiting for more clients.
                        if (IsDisposed)
                            break;
                    }

                    // Disconnecting frees the pipe instance so the next WaitForClientToConnect can
                    // accept a new client.
                    viewerPipe.DisconnectClient();
                }
            }
            catch
            {
            }
        }

        private void StartPipeListener()
        {
            try
            {
                // A background thread does not keep the process alive, so the endless pipe loop
                // ends when the application exits. A failure to start the thread is swallowed and
                // leaves the pipe unused.
                pipeThread = new Thread(ListenOnPipe);
                pipeThread.IsBackground = true;
                pipeThread.Start();
            }
            catch
            {
            }
        }

        private void ApplyVersionResources()
        {
            Icon = VersionResources.AppIcon;
            Text = VersionResources.Caption;
            BackgroundImage = VersionResources.Background;

            // The ribbon's application menu button keeps its current image when no
            // version-specific image is provided.
            if (VersionResources.ApplicationMenuButtonImage != null)
                toolbarsManager.Ribbon.ApplicationMenuButtonImage = VersionResources.ApplicationMenuButtonImage;
        }

        private void AbortActiveTool()
        {
            try
            {
                // Only an active child that is an MDIChild has a document. All tools on that
                // document's tool stack are aborted, and any error is shown to the user.
                MDIChild mdiChild = ActiveMdiChild as MDIChild;

                if (mdiChild != null)
                {
                    Document document = mdiChild.Document;
                    document.ToolStack.AbortAllTools();
                }
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Runs the tool's default right-click handler. On an exception, the plug-in's name is used
        /// when known, otherwise the localized "unknown" text. The name, the exception message and
        /// the stack trace are filled into the localized template, then shown in a dialog and
        /// logged.
        /// </summary>
        private void ShowRightClickError(ToolsData tool, CategoryToolsData category)
        {
            if (tool == null) throw new BaseArgumentNullException("tool");

            try
            {
                tool.DefaultRightClickHandler();
            }
            catch (System.Exception ex)
            {
                string categoryName = ResourceHelper.GetString("strUnknown");

                if (category != null && category.CategoryPlugIn != null && category.CategoryPlugIn.Name != null)
                {
                    categoryName = category.CategoryPlugIn.Name;
                }

                string title = ResourceHelper.GetString("strPlugInExceptionTitle");
                string message =
                        string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), categoryName, ex.Message,
                            ex.StackTrace);

                MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                Logging.Log(this, message, LoggingType.Error);
            }
        }

        private void InvokeToolClick(object clickHandler, IView view, Guid id, CategoryToolsData category, ToolsData tool)
        {
            if (clickHandler == null) throw new BaseArgumentNullException("clickHandler");

            // The clicked id is recorded before the handler runs, so it is stored even when the
            // handler throws.
            lastClickedGuid = id.ToString();

            try
            {
                // Left-click handlers first bring the tool's object into view. They receive the
                // tool's own ToolID instead of the clicked id when the tool has UseIdAsParentId
                // set. Right-click handlers always get the clicked id. Any other handler type does
                // nothing.
                if (clickHandler is Torvolio.CyCore.PlugIn.ToolClickEventHandler)
                {
                    if (tool != null)
                        tool.EnsureObjectVisibility(view);

                    var toolClickHandler = clickHandler as Torvolio.CyCore.PlugIn.ToolClickEventHandler;
                    toolClickHandler(view, tool != null && tool.UseIdAsParentId ? tool.ToolID : id);
                }
                else if (clickHandler is ToolRightClickEventHandler)
                {
                    var toolRightClickHandler = clickHandler as ToolRightClickEventHandler;
                    toolRightClickHandler(view, id);
                }
            }
            catch (System.Exception ex)
            {
                // Same report as in ShowRightClickError: a plug-in exception becomes an error
                // dialog and a log entry instead of reaching the toolbar's event code.
                string categoryName = ResourceHelper.GetString("strUnknown");

                if (category != null && category.CategoryPlugIn != null && category.CategoryPlugIn.Name != null)
                {
                    categoryName = category.CategoryPlugIn.Name;
                }

                string title = ResourceHelper.GetString("strPlugInExceptionTitle");
                string message =
                        string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), categoryName, ex.Message,
                            ex.StackTrace);

                MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                Logging.Log(this, message, LoggingType.Error);
            }
        }
    }
}
