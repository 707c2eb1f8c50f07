/*
 * Lets plugins extend the main window's menus and their shared image list. AddPlugInMenuEntry
 * checks an entry, records it in a per-category dictionary (file, view, settings, output or help)
 * keyed by its entry key, and picks a target popup in mainMenuBar from the category and
 * subcategory. It then builds a button or state button, registers it with appToolbarManager and
 * links it into that popup. AddPlugInMenuImage fills menuImages, and entries refer to those images
 * through ImageIndex, so images must be added before the entries that use them. GetMenuEntryKey
 * finds the key of an entry that a given plugin and index registered and whose tool exists.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Brivelin.PrilaZo;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Collections;
using Brivelin.CyPlugIn;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win;

namespace Brivelin.ZenlaFen
{
    partial class MDIParent
    {
        //========================================================================================
        #region Events, Methods
        //========================================================================================
        #region IMDIParent

        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Adds an additional/new menu-entry to the given category-menu.
        /// This event/method is called by plugins/plugcomponents.
        /// </summary>
        /// <param name="menuEntry">Name of the menu to add.</param>
        /// <exception cref="BaseArgumentNullException">Thrown is menuEntry exception is null.</exception>
        /// <exception cref="BaseArgumentOutOfRangeException">Thrown if the name or the event-handler is missing or the entry-key is already present.</exception>
        public void AddPlugInMenuEntry(PlugInMenuEntry menuEntry)
        {
            // All argument checks run before any dictionary or menu is touched, so a rejected
            // entry leaves no trace.
            if (menuEntry == null)
                throw new BaseArgumentNullException("menuEntry");
            else if (menuEntry.Name == null || menuEntry.Name == string.Empty)
                throw new BaseArgumentOutOfRangeException("menuEntry.Name");
            else if (menuEntry.EventHandler == null)
                throw new BaseArgumentOutOfRangeException("menuEntry.EventHandler");

            // Stays null when the category, subcategory or target popup is not found; in that case
            // no tool is created at the end.
            PopupMenuTool iPopupMenuTool = null;// the popup menu-tool to add the new menu to
            bool isFirst = false;// flag if the menu will be the first to be added

            // A category without a case here is neither recorded nor shown.
            switch (menuEntry.Category)
            {
                #region File-Menu

                case MenuCategories.File:

                    #region Lists                    
                    // The dictionary is created on the first entry of this category. A duplicate
                    // key throws before Add, so the first entry with a key keeps it.
                    if (file == null)
                        file = new StringObjectDictionary();
                    else if (file.ContainsKey(menuEntry.Key))
                        throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");
                    // The entry is recorded before the menu is looked up, so its key is taken even
                    // if no tool is created later.
                    file.Add(menuEntry.Key, menuEntry);
                    #endregion

                    // The as-cast gives null if the tool is not a PopupMenuTool; the entry stays
                    // recorded but gets no button.
                    PopupMenuTool fileMenu = mainMenuBar.Tools["FileMenu"] as PopupMenuTool;
                    if (fileMenu != null)
                    {
                        switch (menuEntry.SubCategory)
                        {
                            case SubMenuCategories.FileNew:
                                iPopupMenuTool = fileMenu;
                                // Count covers every file entry, not just FileNew ones. If an
                                // import entry came first, a later FileNew entry sees Count 2 and
                                // starts no new group.
                                isFirst = file.Count == 1;
                                break;

                            case SubMenuCategories.FileImport:
                                PopupMenuTool fileImportMenu = fileMenu.Tools["FileImport"] as PopupMenuTool;
                                if (fileImportMenu != null)
                                {
                                    iPopupMenuTool = fileImportMenu;
                                    // The import submenu is enabled only once some plugin targets
                                    // it.
                                    fileImportMenu.SharedProps.Enabled = true;
                                }
                                break;
                        }                        
                    }
                    break;
                #endregion
                #region View-Menu

                case MenuCategories.View:

                    #region Lists
                    if (view == null)
                        view = new StringObjectDictionary();
                    else if (view.ContainsKey(menuEntry.Key))
                        throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");
                    // The same lazy-create and duplicate-key rule as for the file dictionary
                    // applies to view entries.
                    view.Add(menuEntry.Key, menuEntry);
                    #endregion

                    PopupMenuTool viewMenu = mainMenuBar.Tools["ViewMenu"] as PopupMenuTool;
                    if (viewMenu != null)
                    {
                        switch (menuEntry.SubCategory)
                        {
                            case SubMenuCategories.ViewOther:
                                iPopupMenuTool = viewMenu;
                                // As with file entries, Count includes entries of every view
                                // subcategory.
                                isFirst = view.Count == 1;// set to true if it's the first entry
                                break;

                            case SubMenuCategories.ViewUserInterface:
                                iPopupMenuTool = viewMenu;
                                // These entries are placed next to a known tool, not grouped after
                                // the other entries.
                                isFirst = false;

                                // store index to add new entry after:
                                ToolBase viewMenuToolTips = viewMenu.Tools["ToolTips"];
                                // This overwrites the caller's EntryIndex. If ToolTips sits at
                                // index 3, the entry gets 4 and is inserted right after it. If
                                // ToolTips is not found, EntryIndex keeps its value.
                                if (viewMenuToolTips != null)
                                    menuEntry.EntryIndex = viewMenu.Tools.IndexOf(viewMenuToolTips) + 1;
                                break;                                                        
                        } // switch (menuEntry.SubCategory)
                    } // if (viewMenu != null)
                    break;
                #endregion
                #region Settings-Menu

                case MenuCategories.Settings:

                    #region Lists                    
                    if (settings == null)
                        settings = new StringObjectDictionary();
                    else if (settings.ContainsKey(menuEntry.Key))
                        throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-key already present");
                    // Settings entries are recorded for every subcategory, but only SettingsOther
                    // entries get a button.
                    settings.Add(menuEntry.Key, menuEntry);
                    #endregion

                    PopupMenuTool settingsMenu = mainMenuBar.Tools["Settings"] as PopupMenuTool;
                    if (settingsMenu != null)
                    {
                        if (menuEntry.SubCategory == SubMenuCategories.SettingsOther)
                        {
                            iPopupMenuTool = settingsMenu;
                            isFirst = settings.Count == 1;
                        }
                    }
                    break;
                #endregion
                #region Output-Menu

                case MenuCategories.Output:

                    #region Lists                    
                    if (output == null)
                        output = new StringObjectDictionary();
                    else if (output.ContainsKey(menuEntry.Key))
                        throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");
                    output.Add(menuEntry.Key, menuEntry);
                    #endregion

                    PopupMenuTool outputMenu = mainMenuBar.Tools["OutputMenu"] as PopupMenuTool;
                    if (outputMenu != null)
                    {
                        switch (menuEntry.SubCategory)
                        {
                            // Both subcategories live under the Reports submenu and differ only in
                            // which nested popup is targeted.
                            case SubMenuCategories.OutputReports:
                            case SubMenuCategories.OutputRoombook:
                                PopupMenuTool outputReportsMenu = outputMenu.Tools["Reports"] as PopupMenuTool;
                                if (outputReportsMenu != null)
                                {
                                    if (menuEntry.SubCategory == SubMenuCategories.OutputReports)
                                        iPopupMenuTool = outputReportsMenu.Tools["Lists"] as PopupMenuTool;
                                    else if (menuEntry.SubCategory == SubMenuCategories.OutputRoombook)
                                        iPopupMenuTool = outputReportsMenu.Tools["Roombook"] as PopupMenuTool;

                                    // Reports is enabled even when the nested Lists or Roombook
                                    // popup is not found, in which case iPopupMenuTool stays null
                                    // and no button is made.
                                    outputReportsMenu.SharedProps.Enabled = true;
                                }
                                break;

                            // These subcategories target nested popups directly; isFirst stays
                            // false, so no new group is started.
                            case SubMenuCategories.Output2DFormats:
                                iPopupMenuTool = outputMenu.Tools["2DFormats"] as PopupMenuTool;
                                break;

                            case SubMenuCategories.Output3DOutput:
                                iPopupMenuTool = outputMenu.Tools["3DOutput"] as PopupMenuTool;
                                break;

                            case SubMenuCategories.OutputBatch:
                                iPopupMenuTool = outputMenu.Tools["BatchOutput"] as PopupMenuTool;
                                break;

                            case SubMenuCategories.OutputCNC:
                                iPopupMenuTool = outputMenu.Tools["CNC"] as PopupMenuTool;
                                break;
                        } // switch (menuEntry.SubCategory)
                    } // if (outputMenu != null)
                    break;
                #endregion
                #region Help-Menu

                case MenuCategories.Help:

                    #region Lists                    
                    if (help == null)
                        help = new StringObjectDictionary();
                    else if (help.ContainsKey(menuEntry.Key))
                        throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");
                    help.Add(menuEntry.Key, menuEntry);
                    #endregion

                    PopupMenuTool helpMenu = mainMenuBar.Tools["HelpMenu"] as PopupMenuTool;
                    if (helpMenu != null)
                    {
                        switch (menuEntry.SubCategory)
                        {
                            case SubMenuCategories.HelpOther:
                                iPopupMenuTool = helpMenu;
                                // As with the other categories, Count covers help entries of both
                                // subcategories.
                                isFirst = help.Count == 1;
                                break;

                            case SubMenuCategories.HelpPlugIn:
                                PopupMenuTool helpPluginsMenu = helpMenu.Tools["PlugInHelp"] as PopupMenuTool;
                                if (helpPluginsMenu != null)
                                {
                                    iPopupMenuTool = helpPluginsMenu;
                                    // The plugin help submenu is enabled only once a plugin adds
                                    // an entry to it.
                                    helpPluginsMenu.SharedProps.Enabled = true;
                                }
                                break;
                        }
                    }
                    break;
                    #endregion
            } // switch (menuEntry.Category)

            // new Item/Entry so Enabled it:
            if (iPopupMenuTool != null)
            {
                // Every target popup is enabled on each call, including the main menus.
                iPopupMenuTool.SharedProps.Enabled = true;

                #region Create a CommandButton or/and a StateButton and add it to the collection
                ButtonTool newTool;// the new tool
                // Checkable entries become state buttons that show their image in the menu; others
                // are plain buttons. Both are keyed by the entry key.
                if (menuEntry.IsCheckable)
                {
                    newTool = new StateButtonTool(menuEntry.Key);
                    (newTool as StateButtonTool).MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;
                }
                else
                {
                   newTool = new ButtonTool(menuEntry.Key);
                }

                // try to add the menu-entry image:
                if (menuEntry.ImageIndex >= 0)
                {
                    // The lookup fails if menuImages was never created by AddPlugInMenuImage (null
                    // reference) or if the index is past the image count. Either failure is logged
                    // and the button falls back to text only.
                    try
                    {
                        Infragistics.Win.Appearance appear = new Infragistics.Win.Appearance();
                        appear.Image = menuImages.Images[menuEntry.ImageIndex];
                        newTool.SharedProps.AppearancesSmall.Appearance = appear;
                        newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars;
                    } // try
                    catch (Exception exc)
                    {
                        Logging.Log(this, exc);
                        newTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                    } // catch
                }
                else
                {
                    // A negative ImageIndex means the entry has no image.
                    newTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                } // if (menuEntry.ImageIndex >= 0)

                // Name was checked as non-empty above, so the caption is never empty.
                newTool.SharedProps.Caption = menuEntry.Name;
                newTool.SharedProps.CustomizerCaption = menuEntry.Name;
                #endregion

                // add new ToolBase instance to all tools
                appToolbarManager.Tools.Add(newTool);

                #region  Add it to its corresponding ...                
                // The tool must already be registered with appToolbarManager, because the popup
                // links to it by key only. Failures here are logged and not rethrown, so the entry
                // stays recorded and the tool stays registered.
                try
                {
                    // A non-negative EntryIndex inserts at that position, such as the slot after
                    // ToolTips set above; otherwise the entry is appended.
                    if (menuEntry.EntryIndex >= 0)
                    {
                        iPopupMenuTool.Tools.InsertTool(menuEntry.EntryIndex, menuEntry.Key);
                    }
                    else
                    {
                        iPopupMenuTool.Tools.AddTool(menuEntry.Key);
                    }

                    // User-interface entries also appear in the UserInterface popup. A missing
                    // tool or a failed cast there throws and is logged by the catch below.
                    if (menuEntry.SubCategory == SubMenuCategories.ViewUserInterface)
                    {
                        ((PopupMenuTool)appToolbarManager.Tools["UserInterface"]).Tools.Add(newTool);
                    }
                }
                catch (Exception exc)
                {
                    Logging.Log(this, exc);
                }
                #endregion

                // Only the first entry of a category's main popup starts a new group, which sets
                // plugin entries apart from the built-in ones above them.
                if (isFirst)
                {
                    iPopupMenuTool.Tools[menuEntry.Key].InstanceProps.IsFirstInGroup = true;
                }
            }// if (iPopupMenuTool != null)
        } // AddPlugInMenuEntry()


        //----------------------------------------------------------------------------------------    
        /// <summary>
        /// Returns the corresponding item-key.
        /// </summary>
        /// <param name="menuEntry">The menu entry.</param>
        /// <param name="index">The index of plugin.</param>
        /// <returns>The corresponding item-key, if success; otherwise <see cref="string.Empty" />.</returns>
        public string GetMenuEntryKey(string menuEntry, int index)
        {
            // search in file-menus first
            string key = GetMenuEntryKey(file, menuEntry, index);

            // The file entries are searched first, so a match there hides any output entry for the
            // same plugin and index.
            if (key == null)
            {
                // next: search in output-menus
                key = GetMenuEntryKey(output, menuEntry, index);
            }

            // Both searches give null when nothing matches; callers get an empty string instead.
            return key ?? string.Empty;
        } // GetMenuEntryKey(string, index)


        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Returns the corresponding item-key.
        /// </summary>
        /// <param name="targetDictionary">The target dictionary.</param>
        /// <param name="menu">The menu.</param>
        /// <param name="index">The index of plugin.</param>
        /// <returns>
        ///	The corresponding item-key, if success; otherwise null.
        /// </returns>        
        private string GetMenuEntryKey(StringObjectDictionary targetDictionary, string menu, int index)
        {
            // A null dictionary means no entry of that category was ever added.
            if (targetDictionary == null)
                return null;

            string menuItemKey = null;

            // The dictionary is walked in its own order and the first match ends the search.
            foreach (StringObjectPair pair in targetDictionary)
            {
                PlugInMenuEntry menuEntry = pair.Value as PlugInMenuEntry;
                // An entry matches only if both its plugin index and its plugin's string form
                // equal the given values.
                if (menuEntry != null && menuEntry.PlugInIndex == index && menuEntry.PlugIn.ToString() == menu)
                {
                    // Entries that never got a tool registered, for example because their target
                    // popup was not found, are skipped and the search goes on.
                    ToolBase iToolBase = appToolbarManager.Tools[menuEntry.Key];
                    if (iToolBase != null)
                    {
                        menuItemKey = menuEntry.Key;
                        break;
                    }
                }
            }

            return menuItemKey;
        } // GetMenuEntryKey(StringObjectDictionary, string, int)


        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Adds an additional menu-image to the list.
        /// </summary>
        /// <param name="menuImage">The menu-image to add.</param>
        /// <param name="transparentColor">Thre color which become transparent.</param>
        /// <returns>The index of the added plugin-menu-image.</returns>
        public int AddPlugInMenuImage(Image menuImage, Color transparentColor)
        {
            // The image list is created on the first call, so plugins that add no images leave
            // menuImages null.
            if (menuImages == null)
            {
                menuImages = new ImageList();
                // All plugin menu images share a single 16x16, 32-bit list; images of other sizes
                // are scaled to 16x16 when added.
                menuImages.ColorDepth = ColorDepth.Depth32Bit;
                menuImages.ImageSize = new Size(16, 16);
            } // if (menuImages = null)

            // The returned index is what callers pass as ImageIndex. The first image gets 0, the
            // next 1, and so on. Pixels in transparentColor are drawn transparent.
            return menuImages.Images.Add(menuImage, transparentColor);
        } // AddPlugInMenuImage()
        #endregion IMDIParent
        #endregion Events, Methods
    } // class MDIParent
} // namespace Brivelin.ZenlaFen
