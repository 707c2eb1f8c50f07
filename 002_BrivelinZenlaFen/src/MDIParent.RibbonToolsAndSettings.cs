/*
 * Builds the form's menu and ribbon tools, and saves and restores its toolbar layout, MRU file
 * list and tabbed MDI state in the config category under MDIParentPath. ConfigureMenuEntry turns
 * menu entries into Infragistics tools, recursing into sub-menus, while LoadRibbonTab and
 * LoadRibbonTool add ribbon tools one at a time. FreezeTool and Ribbon_RemoveOldTools share the co
 * collection: tools shown and added by the first are hidden and dropped by the second.
 * Ribbon_BeginUpdate and Ribbon_EndUpdate must be called as a pair, with the returned flag passed
 * back. LoadMyConfig and SaveMyConfig use matching "MRUFile:n" and "Toolbar:n" sub-category keys,
 * and the dt flag decides whether toolbar layout is written and applied.
 */
namespace Brivelin.ZenlaFen
{
    #region Usings

    using CyUtil.Configuration;
    using Brivelin.CyCore;
    using Brivelin.CyCore.PlugIn;
    using Brivelin.PrilaZo;
    using Brivelin.PrilaZo.IO;
    using Infragistics.Shared;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinDock;
    using Infragistics.Win.UltraWinTabbedMdi;
    using Infragistics.Win.UltraWinToolbars;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;

    #endregion

    public partial class MDIParent : Form, IMDIParent
    {
        #region Private Methods

        /// <summary>
        /// Creates one tool for the entry, registers it in fn.Tools and records the tool/entry pair
        /// in menuEntryTools. It returns null for a null entry or an unknown entry type, so callers
        /// must skip nulls. Sub-menus recurse depth first, so each child's pair is added to
        /// menuEntryTools before its parent's.
        /// </summary>
        private ToolBase ConfigureMenuEntry(MenuEntry menuEntry, ImageList imageList, MenuEntryToolList menuEntryTools)
        {

            if (menuEntry == null)
            {
                return null;
            }

            ToolBase baseTool = null;

            // Gets an image only when the entry has a non-negative ImageIndex, but it is assigned
            // as the small appearance in every case.
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();

            // Read once, so every document-related tool built in this call gets the same enabled
            // state. With no open documents, those tools start disabled.
            bool docListCountHigherThanZero = Brivelin.CyCore.Application.DocList.Count > 0;

            if (menuEntry.MenuEntryType == MenuEntry.EntryType.ActionMenu)
            {
                //Die Sachen in dem ActionMenu also die Menu Entrys des Plugins
                ButtonTool actionTool = new ButtonTool(menuEntry.EntryID.ToString());
                //Wenn action Related dann den enabled Status auf die Doclist zählen ist die count über 0 dann Button wird aktiv.
                if (menuEntry.DocumentRelated == true)
                    actionTool.SharedProps.Enabled = docListCountHigherThanZero;
                baseTool = actionTool;
                fn.Tools.Add(baseTool);
                menuEntryTools.Add(new KeyValuePair<ToolBase, MenuEntry>(baseTool, menuEntry));

            }
            else if (menuEntry.MenuEntryType == MenuEntry.EntryType.ToggleMenu)
            {
                StateButtonTool toggleTool = new StateButtonTool(menuEntry.EntryID.ToString());
                if (menuEntry.DocumentRelated == true)
                    toggleTool.SharedProps.Enabled = docListCountHigherThanZero;
                // A toggle entry without an image (ImageIndex below zero) shows a checkmark in
                // menus instead of a tool image.
                if (menuEntry.ImageIndex < 0)
                    toggleTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                else
                    toggleTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;
                if (menuEntry.InitiallyChecked)
                {
                    toggleTool.Checked = true;
                }
                baseTool = toggleTool;
                fn.Tools.Add(baseTool);

                menuEntryTools.Add(new KeyValuePair<ToolBase, MenuEntry>(baseTool, menuEntry));
            }
            else if (menuEntry.MenuEntryType == MenuEntry.EntryType.SubMenu)
            {
                PopupMenuTool popupTool = new PopupMenuTool(menuEntry.EntryID.ToString());
                // Only the parent popup is added to fn.Tools here. Each child tool was added to
                // fn.Tools by the recursive call, so the popup links to the child by key alone.
                popupTool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                baseTool = popupTool;
                fn.Tools.Add(baseTool);

                foreach (MenuEntry subMenuEntry in menuEntry.SubMenuEntries)
                {
                    ToolBase subBase = ConfigureMenuEntry(subMenuEntry, imageList, menuEntryTools);
                    // Children with an unknown type or a null entry come back as null and are left
                    // out of the popup, while their siblings are still added.
                    if (subBase != null)
                    {
                        popupTool.Tools.AddTool(subBase.Key);
                    }
                }

                menuEntryTools.Add(new KeyValuePair<ToolBase, MenuEntry>(baseTool, menuEntry));
            }
            else
            {
                return null;
            }

            if (baseTool != null)
            {
                // With an image index, the tool shows image and text. Otherwise it is forced to
                // text only, so it never shows an empty image slot.
                if (menuEntry.ImageIndex >= 0)
                {
                    appearance3.Image = imageList.Images[menuEntry.ImageIndex];
                    baseTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
                }
                else
                {
                    baseTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                }
                baseTool.SharedProps.AppearancesSmall.Appearance = appearance3;
                baseTool.SharedProps.Caption = menuEntry.Text;
                baseTool.SharedProps.CustomizerCaption = menuEntry.Text;
            }
            return baseTool;
        }

        #region RibbonFunction
        /// <summary>
        /// Finds the index of the first tool not hidden by default, then loads every tool in order
        /// and marks only that one as first. If all tools are hidden, index 0 is used. For example,
        /// with hidden, hidden, visible, index 2 is flagged.
        /// </summary>
        private void LoadRibbonTab(ImageList imageList, ToolsData toolsData, ToolBase RibbonTool, ApplicationRibbonTabs ApplicationRibbonTabAttribute, string ApplicationRibbonTabPluginName)
        {
            int firstVisibleTool = 0;
            int countOfTools = toolsData.SubOrHowTools.Count;
            for (int i = 0; i < countOfTools; i++)
            {
                if (toolsData.SubOrHowTools[i].IsHiddenByDefault == false)
                {
                    firstVisibleTool = i;
                    break;
                }
            }

            for (int j = 0; j < countOfTools; j++)
            {
                LoadRibbonTool(imageList, toolsData.SubOrHowTools[j], firstVisibleTool == j, RibbonTool, ApplicationRibbonTabAttribute, ApplicationRibbonTabPluginName);
            }
        }
        /// <summary>
        /// Builds a state button, button or popup tool for the given data and starts it hidden.
        /// Tool types other than these three are ignored. If the parent is a popup, the tool is
        /// placed inside it. Otherwise it goes onto the application ribbon tab, but only when a tab
        /// and a plugin name are both given.
        /// </summary>
        private void LoadRibbonTool(ImageList imageList, ToolsData toolsData, bool firstVisibleTool, ToolBase RibbonTool, Brivelin.CyCore.ApplicationRibbonTabs ApplicationRibbonTabAttribute, string ApplicationRibbonTabPluginName)
        {
            ToolBase toolBase;
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();

            ToolBase tool;

            if (toolsData.ToolType == ToolsData.TypeOfTool.StateButtonTool)
            {
                toolBase = new StateButtonTool(toolsData.ToolID.ToString());

            }
            else if (toolsData.ToolType == ToolsData.TypeOfTool.ButtonTool)
            {
                toolBase = new ButtonTool(toolsData.ToolID.ToString());

            }
            else if (toolsData.ToolType == ToolsData.TypeOfTool.PopUpMenu)
            {
                toolBase = new PopupMenuTool(toolsData.ToolID.ToString());

            }
            else
                return;

            appearance3.Image = imageList.Images[toolsData.ToolImageIndex];
            toolBase.SharedProps.AppearancesSmall.Appearance = appearance3;
            toolBase.SharedProps.Caption = toolsData.ToolName;
            toolBase.SharedProps.CustomizerCaption = toolsData.ToolName;
            toolBase.InstanceProps.Visible = DefaultableBoolean.False;

            // Only a state button can be checked, so a first visible tool of another type stays
            // unchecked.
            if (firstVisibleTool && toolBase is StateButtonTool)
            {
                ((StateButtonTool)toolBase).Checked = true;
            }

            try
            {
                // The tool is added to fn and ef only the first time its key is seen. Later calls
                // with the same key still attach it to the popup or ribbon tab below.
                if (!fn.Tools.Exists(toolBase.Key))
                {

                    fn.Tools.Add(toolBase);
                    tool = ef.Tools.AddTool(toolBase.Key);
                    if (tool != null)
                    {
                        if (toolsData.FirstInGroup)
                            tool.InstanceProps.IsFirstInGroup = true;
                    }
                }

                var popupTool = RibbonTool as PopupMenuTool;
                if (popupTool != null)
                {
                    popupTool.Tools.AddTool(toolBase.Key);
                }
                else
                {

                    if (ApplicationRibbonTabAttribute != Brivelin.CyCore.ApplicationRibbonTabs.None && string.IsNullOrEmpty(ApplicationRibbonTabPluginName) == false)
                    {
                        RibbonTabAddExistingTool(toolBase.Key, ApplicationRibbonTabAttribute.ToString(), ApplicationRibbonTabPluginName);
                    }
                }

            }
            catch (Exception ex)
            {
                // Any failure while adding the tool is shown to the user in a message box and not
                // rethrown, so the remaining tools of the tab still load.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// When DisableTool is true, the tool is enabled, made visible and added to co. When it is
        /// false, the tool is disabled, hidden and removed from co. Passing null does nothing.
        /// </summary>
        private void FreezeTool(ToolBase tool, bool DisableTool)
        {
            if (tool == null)
                return;

            tool.SharedProps.Enabled = DisableTool;

            if (DisableTool)
            {
                tool.InstanceProps.Visible = DefaultableBoolean.True;
                co.Add(tool);
            }
            else
            {
                tool.InstanceProps.Visible = DefaultableBoolean.False;
                co.Remove(tool);
            }


        }

        /// <summary>
        /// Hides every ToolBase held in co, then empties co, undoing the tools that FreezeTool
        /// showed. Entries that are not ToolBase are dropped without being hidden.
        /// </summary>
        private void Ribbon_RemoveOldTools()
        {
            if (co != null && co.Count > 0)
            {
                for (int i = 0; i < co.Count; i++)
                {
                    var Tool = co[i] as ToolBase;
                    if (Tool != null)
                        Tool.InstanceProps.Visible = DefaultableBoolean.False;
                }
                co.Clear();
            }
        }

        private void Ribbon_HideRibbonTools()
        {
            // Starts at index 1, so the tool at index 0 of eh.Tools keeps its visibility while all
            // the others are hidden.
            for (int i = 1; i < eh.Tools.Count; i++)
            {
                var toolvisib = eh.Tools[i];
                toolvisib.InstanceProps.Visible = DefaultableBoolean.False;
            }
        }

        /// <summary>
        /// Starts a batch update on fn only if none is running, and returns true only when this
        /// call started it. ToolVisibleChanged events are switched off in either case, so hiding
        /// and showing tools in bulk raises no visibility events.
        /// </summary>
        private bool Ribbon_BeginUpdate()
        {

            bool ribbonWasUpdating = false;
            if (fn.IsUpdating == false)
            {
                fn.BeginUpdate();
                ribbonWasUpdating = true;
            }
            fn.EventManager.SetEnabled(ToolbarEventIds.ToolVisibleChanged, false);
            return ribbonWasUpdating;
        }
        /// <summary>
        /// Turns ToolVisibleChanged events back on, and ends the update only if the matching
        /// Ribbon_BeginUpdate started it. This leaves an outer caller's update running.
        /// </summary>
        private void Ribbon_EndUpdate(bool a_RibbonWasUpdating)
        {
            fn.EventManager.SetEnabled(ToolbarEventIds.ToolVisibleChanged, true);
            if (a_RibbonWasUpdating && fn.IsUpdating)
            {
                fn.EndUpdate();
            }
        }


        #endregion

        /// <summary>
        /// Returns null when the collection is null, the name is not found, or the item found is
        /// not a StateButtonTool.
        /// </summary>
        private static StateButtonTool GetToolByName(ToolsCollectionBase tools, string name)
        {
            if (tools == null)
                return null;
            int index = tools.IndexOf(name);
            if (index >= 0)
            {
                return tools.GetItem(index) as StateButtonTool;
            }
            return null;
        }

        #region SaveLoad
        /// <summary>
        /// Reads the MDIParentPath category without creating it. If it is missing, defaults are
        /// applied and, when the default dt is true, the current toolbar state is written into a
        /// newly created category and persisted at once. If the MRUFiles list tool is missing, the
        /// method returns before dt, the layout, the tabbed state or the paths are loaded.
        /// </summary>
        private void LoadMyConfig()
        {
            CyConfigCategory category = GlobalConfig.Categories[MDIParentPath, false];
            //no Settings found
            if (category == null)
            {
                //set Default TabbedMdiManager
                SetTabbedMdiState(GlobalConfig.DefaultTabbedMdiManagerState);
                dt = GlobalConfig.DefaultRibbonState;
                if (dt)
                {
                    SaveToolState(GlobalConfig.Categories[MDIParentPath, true]);
                    GlobalConfig.UserConfig.PersistChanges();
                }
                return;
            } //if
            //load MRU files from existing Settings
            ListTool listTool = fn.Tools["MRUFiles"] as ListTool;
            // Without the list tool, nothing after this point is loaded, including dt and the
            // UIRibbon and UIToolBars check states.
            if (listTool == null || listTool.ListToolItems == null)
            {
                return;
            }

            listTool.ListToolItems.Clear();
            //load MRU files from existing Settings
            for (int index = 0; index < listTool.MaxItemsToDisplay; ++index)
            {
                //look at Mainsettings.cfg e.g. 
                //<Category Text="MRUFile:0" Value="">
                //<Option Text="Key" Value="F:/Chemnitz/Java/ScreenCapture.gif" />
                //<Option Text="Text" Value="ScreenCapture.gif" />
                //</Category>
                string key = "MRUFile:" + index;
                // Entries are read in index order up to MaxItemsToDisplay and stop at the first
                // missing index. So with MRUFile:0 and MRUFile:2 present but MRUFile:1 absent,
                // only the first is loaded.
                CyConfigCategory MRUFile = category.Categories[key, false];
                if (MRUFile == null)
                    break;
                string fileName = MRUFile.GetValue("Key", string.Empty);
                string fileDisplayName = MRUFile.GetValue("Text", string.Empty);

                // An entry is skipped if its key or text is empty, its file no longer exists, or
                // its key is already in the list, so stale and duplicate files never reach the
                // menu.
                if (!string.IsNullOrEmpty(fileName) && !string.IsNullOrEmpty(fileDisplayName)
                    && System.IO.File.Exists(fileName) && !listTool.ListToolItems.Exists(fileName))
                {
                    listTool.ListToolItems.Add(fileName, fileDisplayName);
                }
            } //for
            // dt has to be read before LoadToolbarLayout, because LoadToolbarSetting does nothing
            // while dt is true.
            dt = category.GetValue("Ribbon", GlobalConfig.DefaultRibbonState);
            LoadToolbarLayout(category);
            SetTabbedMdiState(category.GetValue("TabbedMdiManager", GlobalConfig.DefaultTabbedMdiManagerState));
            IOManager.LoadMRUPaths(category);
            IOManager.LoadFavPaths(category);

            // Both state buttons are set from the same dt value. These are direct casts, unlike
            // the as-casts used elsewhere in this file.
            var stateButtonRibbon = (StateButtonTool)fn.Tools["UIRibbon"];
            stateButtonRibbon.Checked = dt;

            var stateButtonToolBars = (StateButtonTool)fn.Tools["UIToolBars"];
            stateButtonToolBars.Checked = dt;
        }

        /// <summary>
        /// Reads the "Toolbar:n" categories in order, with at most 100 of them, and stops at the
        /// first missing one. Each toolbar is matched by its saved Key. Keys with no matching
        /// toolbar pass null on to LoadToolbarSetting, which ignores it.
        /// </summary>
        private void LoadToolbarLayout(CyConfigCategory category)
        {
            if (category == null)
                return;
            int index = 0;


            //alle Toolbars durchtingeln
            while (index < 100)
            {
                CyConfigCategory toolbarCategory;
                string key = "Toolbar:" + index;

                toolbarCategory = category.Categories[key, false];

                if (toolbarCategory == null)
                    break;

                try
                {
                    string toolbarKey = toolbarCategory.GetValue("Key", string.Empty);
                    UltraToolbar toolbar = null;
                    if (fn.Toolbars.Exists(toolbarKey))
                        toolbar = fn.Toolbars[toolbarKey];

                    LoadToolbarSetting(toolbar, toolbarCategory, false);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                finally
                {
                    // Advancing in finally keeps the loop moving after a logged failure, so one
                    // bad entry does not hold the loop on the same index.
                    index++;
                }
            }


        }
        /// <summary>
        /// Applies the saved floating, docked and visible settings, but only while dt is false and
        /// the toolbar exists. Missing values fall back to empty points or sizes, zero, and
        /// visible. The visible result is true if RibbonVisible is true; otherwise the saved value
        /// is used.
        /// </summary>
        private void LoadToolbarSetting(UltraToolbar toolbar, CyConfigCategory CyConfigCategory, bool RibbonVisible)
        {

            if (dt || toolbar == null)
                return;

            try
            {
                toolbar.FloatingLocation = CyConfigCategory.GetValue("FloatingLocation", Point.Empty);
                toolbar.FloatingSize = CyConfigCategory.GetValue("FloatingSize", Size.Empty);
                // DockedPosition is stored as an int by GetToolbarSettings and cast back to the
                // enum here.
                toolbar.DockedPosition = (DockedPosition)CyConfigCategory.GetValue("DockedPosition", 0);
                toolbar.DockedRow = CyConfigCategory.GetValue("DockedRow", 0);
                toolbar.DockedColumn = CyConfigCategory.GetValue("DockedColumn", 0);
                toolbar.Visible = RibbonVisible || CyConfigCategory.GetValue("Visible", true);
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }

        }
        //save settings and state
        private void SaveMyConfig()
        {
            // Opens the category with a create flag of true. The method still returns if it comes
            // back null, and also if the MRUFiles list tool is absent, in which case nothing is
            // saved or persisted.
            CyConfigCategory category = GlobalConfig.Categories[MDIParentPath, true];

            if (category == null)
                return;
            //list to save MRU paths
            ListTool listTool = fn.Tools["MRUFiles"] as ListTool;

            if (listTool == null || listTool.ListToolItems == null)
                return;

            // Clears only this category's own options. The MRU entries are sub-categories, which
            // are overwritten by index below.
            category.Options.Clear();
            int counter = 0;
            foreach (ListToolItem item in listTool.ListToolItems)
            {
                // Entries are numbered from 0 in list order, matching the "MRUFile:n" keys that
                // LoadMyConfig reads in sequence.
                string key = "MRUFile:" + counter;
                CyConfigCategory MRUFile = category.Categories[key, true];
                if (MRUFile == null)
                    break;
                MRUFile.SetValue("Key", item.Key);
                MRUFile.SetValue("Text", item.Text);
                counter++;
            }

            // Toolbar layout is saved only while dt is false, the same condition under which
            // LoadToolbarSetting applies it.
            if (dt == false)
            {
                SaveToolState(category);
            }
            category.SetValue("TabbedMdiManager", es.Enabled);
            category.SetValue("Ribbon", dt);


            //write full path lists to settings XML file
            IOManager.WriteMRUPaths(category);
            IOManager.WriteFavPaths(category);
            // Persisting happens after IOManager writes its path lists into the category.
            GlobalConfig.UserConfig.PersistChanges();
        }

        /// <summary>
        /// Writes each toolbar of fn.Toolbars to "Toolbar:n", where n is its position in the
        /// collection, which is the order GetToolbarConfig relies on. The counter advances in
        /// finally, even after a skip or a logged failure, so the indices stay aligned with the
        /// positions.
        /// </summary>
        private void SaveToolState(CyConfigCategory category)
        {
            int counter = 0;
            foreach (UltraToolbar toolbar in fn.Toolbars)
            {
                try
                {

                    string key = "Toolbar:" + counter;
                    CyConfigCategory toolbarCategory = category.Categories[key, true];
                    if (toolbarCategory == null)
                        continue;

                    GetToolbarSettings(toolbar, toolbarCategory, true);

                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                finally
                {
                    counter++;
                }
            }
        }

        /// <summary>
        /// Writes the same value names that LoadToolbarSetting reads. When saveVisibleState is
        /// false, no Visible value is written, so a later load treats the toolbar as visible by
        /// default.
        /// </summary>
        private void GetToolbarSettings(UltraToolbar toolbar, CyConfigCategory CyConfigCategory, bool saveVisibleState)
        {
            if (toolbar == null || CyConfigCategory == null)
                return;
            try
            {
                CyConfigCategory.SetValue("Key", toolbar.Key);
                CyConfigCategory.SetValue("DockedPosition", (int)toolbar.DockedPosition);
                CyConfigCategory.SetValue("DockedColumn", toolbar.DockedColumn);
                CyConfigCategory.SetValue("DockedRow", toolbar.DockedRow);
                CyConfigCategory.SetValue("FloatingLocation", toolbar.FloatingLocation);
                CyConfigCategory.SetValue("FloatingSize", toolbar.FloatingSize);
                if (saveVisibleState)
                {
                    CyConfigCategory.SetValue("Visible", toolbar.Visible);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Finds the config category for a toolbar from its position in fn.Toolbars, for example
        /// "Toolbar:2" for the third one. A toolbar that is not in the collection gets an index
        /// equal to the collection's count. The fullWrite flag is passed to both category lookups.
        /// </summary>
        private CyConfigCategory GetToolbarConfig(UltraToolbar toolbar, bool fullWrite)
        {
            //search ultraToolbar to get Key correct.
            int counter = 0;
            foreach (UltraToolbar toolBar in fn.Toolbars)
            {
                if (ReferenceEquals(toolBar, toolbar))
                    break;
                counter++;
            }


            try
            {
                string key = "Toolbar:" + counter;
                CyConfigCategory category = GlobalConfig.Categories[MDIParentPath, fullWrite];
                if (category == null)
                    return null;

                return category.Categories[key, fullWrite];
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            return null;
        }
        #endregion

        /// <summary>
        /// Sets es.Enabled first, then copies es.Enabled back to the TabbedMDI button, so the check
        /// mark shows the value es actually holds.
        /// </summary>
        private void SetTabbedMdiState(bool value)
        {
            es.Enabled = value;
            var stateButtonTabbedMDI = fn.Tools["TabbedMDI"] as StateButtonTool;
            if (stateButtonTabbedMDI != null)
            {
                stateButtonTabbedMDI.Checked = es.Enabled;
            }
        }

        /// <summary>
        /// Adds a checkmark state button to the ViewToolbars popup for each toolbar except
        /// MainMenubar, checked when that toolbar is visible. Each button is keyed "ToolbarMenu"
        /// plus the toolbar key, and carries the toolbar key in both its instance Tag and its
        /// shared Tag. The method does nothing if the popup is missing.
        /// </summary>
        private void ViewToolbarDropdownToolbarsVisiblyStateSwich()
        {
            PopupMenuTool viewToolbarTools = fn.Tools["ViewToolbars"] as PopupMenuTool;
            if (viewToolbarTools == null)
                return;

            foreach (UltraToolbar toolBar in fn.Toolbars)
            {
                if (toolBar.Key == "MainMenubar")
                    continue;
                var newState = new StateButtonTool("ToolbarMenu" + toolBar.Key);
                newState.Checked = toolBar.Visible;
                newState.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                newState.SharedProps.Caption = toolBar.Text;
                newState.InstanceProps.Tag = toolBar.Key;
                newState.Tag = toolBar.Key;
                fn.Tools.Add(newState);
                viewToolbarTools.Tools.Add(newState);
            }

        }
        #endregion

    }
}
