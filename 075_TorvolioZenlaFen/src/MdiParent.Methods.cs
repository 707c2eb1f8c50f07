/*
 * Lets plug-ins add menu entries, menu images, modification-toolbar category buttons and ribbon
 * tools to the Infragistics toolbars manager held by the MDI parent. AddPlugInMenuEntry first
 * records each entry through RegisterMenuEntry in one dictionary per menu category, which rejects
 * duplicate keys. It then chooses a fixed parent popup from the category and subcategory, creates
 * the tool in ToolbarsManager.Tools and places an instance of it in that popup. GetMenuEntryKey
 * later looks keys up in the file and output dictionaries. The ribbon methods find and reuse tools
 * by the string form of ToolID, so child tools only appear in a popup if they were registered
 * before the popup was filled.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics.CodeAnalysis;
using Infragistics.Win;
using Infragistics.Win.AppStyling;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGui.Forms;
using Torvolio.CyGui.Forms.UltraExplorer;
using Appearance = Infragistics.Win.Appearance;

namespace Torvolio.ZenlaFen {
    public partial class MDIParent : Form, IMDIParent {

        #region General Methods

        /// <summary>
        /// An entry needs a non-empty Name and either an EventHandler or SubEntries. It is
        /// registered even when no parent popup is found, for example for an unlisted subcategory
        /// or a missing base menu; in that case no tool is created.
        /// </summary>
        public void AddPlugInMenuEntry(PlugInMenuEntry menuEntry) {
            #region Argument check

            if (menuEntry == null) throw new BaseArgumentNullException("menuEntry");
            if (String.IsNullOrEmpty(menuEntry.Name)) throw new BaseArgumentOutOfRangeException("menuEntry.Name");
            if (menuEntry.EventHandler == null && menuEntry.SubEntries == null)
                throw new BaseArgumentOutOfRangeException("menuEntry.EventHandler");

            #endregion

            // Stays null unless a category branch finds a matching popup; all tool creation below
            // depends on it.
            PopupMenuTool baseMenuTool = null;

            // Set only for the first entry registered in a menu, so that its instance gets
            // IsFirstInGroup and a group separator is drawn above it.
            bool firstInGroup = false;

            switch (menuEntry.Category) {
                case MenuCategories.File:
                    // Registration runs before the menu lookup, so a duplicate key throws before
                    // any tool exists, and Count below already includes this entry.
                    this.RegisterMenuEntry(menuEntry, ref fileMenuEntries);

                    PopupMenuTool fileBaseMenu = this.ViewToolbar.Tools["FileMenu"] as PopupMenuTool;
                    if (fileBaseMenu != null) {
                        if (menuEntry.SubCategory == SubMenuCategories.FileNew) {
                            baseMenuTool = fileBaseMenu;
                            // Count is 1 only for the first registration in the file dictionary.
                            // An entry with sub-entries registers each sub-entry instead, so a
                            // first entry with three sub-entries gives Count 3 and gets no
                            // separator.
                            firstInGroup = (fileMenuEntries.Count == 1) ? true : false;
                        }
                        if (menuEntry.SubCategory == SubMenuCategories.FileImport) {
                            PopupMenuTool fileImportBaseMenu = fileBaseMenu.Tools["FileImport"] as PopupMenuTool;
                            if (fileImportBaseMenu != null) {
                                baseMenuTool = fileImportBaseMenu;
                                // The Import submenu is enabled as soon as a plug-in contributes
                                // to it.
                                fileImportBaseMenu.SharedProps.Enabled = true;
                            }
                        }
                    }
                    break;

                case MenuCategories.View:
                    this.RegisterMenuEntry(menuEntry, ref viewMenuEntries);

                    PopupMenuTool viewBaseMenu = this.ViewToolbar.Tools["ViewMenu"] as PopupMenuTool;
                    if (viewBaseMenu != null) {
                        if (menuEntry.SubCategory == SubMenuCategories.ViewForms) {
                            baseMenuTool = viewBaseMenu;
                            firstInGroup = (viewMenuEntries.Count == 1) ? true : false;
                        }
                        if (menuEntry.SubCategory == SubMenuCategories.ViewOptions) {
                            baseMenuTool = viewBaseMenu;
                            // Options entries never start a group. They are placed directly after
                            // the ToolTips item: if ToolTips is at index 4, EntryIndex becomes 5,
                            // replacing any index the plug-in supplied.
                            firstInGroup = false;
                            ToolBase viewTooltipBaseMenu = viewBaseMenu.Tools["ToolTips"];
                            if (viewTooltipBaseMenu != null)
                                menuEntry.EntryIndex = viewBaseMenu.Tools.IndexOf(viewTooltipBaseMenu) + 1;
                        }
                    }
                    break;

                case MenuCategories.SettingsMenu:
                    this.RegisterMenuEntry(menuEntry, ref settingsMenuEntries);

                    PopupMenuTool settingsBaseMenu = this.ViewToolbar.Tools["Settings"] as PopupMenuTool;
                    if (settingsBaseMenu != null) {
                        if (menuEntry.SubCategory == SubMenuCategories.Settings) {
                            baseMenuTool = settingsBaseMenu;
                            firstInGroup = (settingsMenuEntries.Count == 1) ? true : false;
                        }
                    }
                    break;

                case MenuCategories.Output:
                    this.RegisterMenuEntry(menuEntry, ref outputMenuEntries);

                    PopupMenuTool outputBaseMenu = this.ViewToolbar.Tools["OutputMenu"] as PopupMenuTool;
                    if (outputBaseMenu != null) {
                        // Lists, Roombook and Reports all live under the Reports popup, which is
                        // enabled here even if the Lists or Roombook popup is missing and
                        // baseMenuTool stays null.
                        if (menuEntry.SubCategory == SubMenuCategories.OutputLists || menuEntry.SubCategory == SubMenuCategories.OutputRoombook
                            || menuEntry.SubCategory == SubMenuCategories.OutputReports) {
                            PopupMenuTool reportsBaseMenu = outputBaseMenu.Tools["Reports"] as PopupMenuTool;
                            if (reportsBaseMenu != null) {
                                if (menuEntry.SubCategory == SubMenuCategories.OutputReports)
                                    baseMenuTool = reportsBaseMenu;
                                if (menuEntry.SubCategory == SubMenuCategories.OutputLists)
                                    baseMenuTool = reportsBaseMenu.Tools["Lists"] as PopupMenuTool;
                                else if (menuEntry.SubCategory == SubMenuCategories.OutputRoombook)
                                    baseMenuTool = reportsBaseMenu.Tools["Roombook"] as PopupMenuTool;
                                reportsBaseMenu.SharedProps.Enabled = true;
                            }
                        }
                        else if (menuEntry.SubCategory == SubMenuCategories.Output2DFormats)
                            baseMenuTool = outputBaseMenu.Tools["2DFormats"] as PopupMenuTool;
                        else if (menuEntry.SubCategory == SubMenuCategories.Output3DOutput)
                            baseMenuTool = outputBaseMenu.Tools["3DOutput"] as PopupMenuTool;
                        else if (menuEntry.SubCategory == SubMenuCategories.OutputBatch)
                            baseMenuTool = outputBaseMenu.Tools["BatchOutput"] as PopupMenuTool;
                        else if (menuEntry.SubCategory == SubMenuCategories.OutputCNC)
                            baseMenuTool = outputBaseMenu.Tools["CNC"] as PopupMenuTool;
                    }
                    break;

                case MenuCategories.Help:
                    this.RegisterMenuEntry(menuEntry, ref helpMenuEntries);

                    PopupMenuTool helpBaseMenu = this.ViewToolbar.Tools["HelpMenu"] as PopupMenuTool;
                    if (helpBaseMenu != null) {
                        if (menuEntry.SubCategory == SubMenuCategories.Help) {
                            baseMenuTool = helpBaseMenu;
                            firstInGroup = (helpMenuEntries.Count == 1) ? true : false;
                        }
                    }
                    break;
            }

            if (baseMenuTool != null) {

                // Parent popups may start disabled; adding an entry enables the one that receives
                // it.
                baseMenuTool.SharedProps.Enabled = true;

                ToolBase newTool;

                // IsCheckable only takes effect without sub-entries. An entry with sub-entries
                // always becomes a popup menu, and otherwise a plain button.
                if (menuEntry.IsCheckable && menuEntry.SubEntries == null) {
                    newTool = new StateButtonTool(menuEntry.Key);
                    ((StateButtonTool)newTool).MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;
                }
                else {
                    if (menuEntry.SubEntries == null) {
                        newTool = new ButtonTool(menuEntry.Key);
                    }
                    else {
                        newTool = new PopupMenuTool(menuEntry.Key);
                    }
                }

                // A negative ImageIndex means text only. An index outside the image list, or an
                // image list that was never created, throws; this is logged and the tool falls
                // back to text only.
                if (menuEntry.ImageIndex >= 0) {
                    try {
                        Appearance newAppearance = new Appearance();
                        newAppearance.Image = this.menuImages.Images[menuEntry.ImageIndex];
                        newTool.SharedProps.AppearancesSmall.Appearance = newAppearance;
                        newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars;
                    }
                    catch (Exception ex) {
                        Logging.Log(this, ex);
                        newTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                    }
                }
                else
                    newTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;

                newTool.SharedProps.Caption = menuEntry.Name;
                newTool.SharedProps.CustomizerCaption = menuEntry.Name;

                // The tool must be in the manager's collection before AddTool or InsertTool below
                // can place it in a menu by key.
                this.ToolbarsManager.Tools.Add(newTool);

                if (menuEntry.SubEntries != null) {

                    foreach (PlugInMenuEntry subEntry in menuEntry.SubEntries) {
                        // Sub-entries always become plain buttons; their own IsCheckable and
                        // SubEntries are not consulted.
                        ButtonTool subTool = new ButtonTool(subEntry.Key);

                        if (subEntry.ImageIndex >= 0) {
                            try {
                                Appearance newAppearance = new Appearance();
                                newAppearance.Image = this.menuImages.Images[subEntry.ImageIndex];
                                subTool.SharedProps.AppearancesSmall.Appearance = newAppearance;
                                subTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars;
                            }
                            catch (Exception ex) {
                                Logging.Log(this, ex);
                                subTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                            }
                        }
                        else
                            subTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;

                        subTool.SharedProps.Caption = subEntry.Name;
                        subTool.SharedProps.CustomizerCaption = subEntry.Name;

                        // Each sub-tool is registered with the manager first and then added as an
                        // instance to the new popup.
                        this.ToolbarsManager.Tools.Add(subTool);

                        ((PopupMenuTool)newTool).Tools.Add(subTool);
                    }
                }

                // Placement failures are logged, not rethrown, so the tool can remain registered
                // in the manager without appearing in any menu.
                try {
                    if (menuEntry.EntryIndex >= 0)
                        baseMenuTool.Tools.InsertTool(menuEntry.EntryIndex, menuEntry.Key);
                    else
                        baseMenuTool.Tools.AddTool(menuEntry.Key);

                    // create clone in order to display it in settings
                    if (menuEntry.SubCategory == SubMenuCategories.ViewOptions) {
                        if (menuEntry.SubCategory == SubMenuCategories.ViewOptions) {
                            ((PopupMenuTool)this.ToolbarsManager.Tools["UserInterface"]).Tools.Add(newTool);
                        }
                    }
                }
                catch (Exception ex) {
                    Logging.Log(this, ex);
                }

                // The separator flag is set on the instance inside the parent menu
                // (InstanceProps), so other placements of the same tool are unaffected.
                if (firstInGroup) {
                    ToolBase ti = baseMenuTool.Tools[menuEntry.Key];
                    ti.InstanceProps.IsFirstInGroup = true;
                }
            }
        }

        /// <summary>
        /// Stores the entry, or each of its sub-entries in place of the entry itself, under its
        /// key. The dictionary is created on first use, and ref passes it back into the caller's
        /// field. A duplicate key throws, but keys added earlier in the same sub-entry loop stay
        /// stored.
        /// </summary>
        void RegisterMenuEntry(PlugInMenuEntry e, ref StringObjectDictionary m) {
            if (m == null) m = new StringObjectDictionary();

            if (e.SubEntries != null) {
                foreach (PlugInMenuEntry item in e.SubEntries) {
                    if (m.ContainsKey(item.Key))
                        throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");

                    m.Add(item.Key, item);
                }
            }
            else {
                if (m.ContainsKey(e.Key))
                    throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");

                m.Add(e.Key, e);
            }
        }

        /// <summary>
        /// Searches the file entries first, then the output entries, and returns an empty string
        /// instead of null when neither matches.
        /// </summary>
        public string GetMenuEntryKey(string menuEntry, int index) {
            string result = this.FindMenuEntryKey(fileMenuEntries, menuEntry, index);
            if (result == null)
                result = this.FindMenuEntryKey(outputMenuEntries, menuEntry, index);
            return result ?? String.Empty;
        }

        /// <summary>
        /// A match needs an equal PlugInIndex, a PlugIn whose ToString equals the given name, and a
        /// tool with that key still present in the manager. The first match in enumeration order
        /// wins. Because only sub-entries of a parent are stored, a parent entry's own key is never
        /// returned.
        /// </summary>
        string FindMenuEntryKey(StringObjectDictionary col, string pluginName, int pluginIndex) {
            if (col == null) return null;

            foreach (StringObjectPair item in col) {
                PlugInMenuEntry ipg = item.Value as PlugInMenuEntry;
                if (ipg != null) {
                    if (ipg.PlugInIndex == pluginIndex) {
                        if (ipg.PlugIn.ToString() == pluginName) {
                            ToolBase ibase = this.ToolbarsManager.Tools[ipg.Key];
                            if (ibase != null)
                                return ipg.Key;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Creates the shared 16x16, 32-bit list on first use. The returned index is what plug-ins
        /// pass back as ImageIndex on their menu entries.
        /// </summary>
        public int AddPlugInMenuImage(Image menuImage, Color transparentColor) {
            if (menuImages == null) {
                this.menuImages = new ImageList();
                this.menuImages.ColorDepth = ColorDepth.Depth32Bit;
                this.menuImages.ImageSize = new Size(16, 16);
            }

            return this.menuImages.Images.Add(menuImage, transparentColor);
        }

        /// <summary>
        /// Does nothing unless a category name, a non-negative image index and an image list are
        /// all given. Finds or creates the category's state button, adds the tool to the
        /// modification toolbar, and mirrors it into a ribbon popup.
        /// </summary>
        public void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup) {
            if (categoryName != null && categoryImageIndex >= 0 && categoryImages != null) {
                StateButtonTool cButton = null;

                ToolDataCollection cvMapToolData = null;

                // Matches category buttons by key. A found button must already have a
                // categoryToolMap entry with the same key, otherwise the call throws.
                foreach (ToolBase item in this.categoryMenuTool.Tools) {
                    if (item.Key == categoryName) {
                        cButton = item as StateButtonTool;
                        foreach (var itemMap in this.categoryToolMap) {
                            if (itemMap.Key.Key == item.Key) {
                                cvMapToolData = itemMap.Value;
                                break;
                            }
                        }
                        if (cvMapToolData == null)
                            throw new BaseInvalidOperationException("No Map-Informations for the tool found");

                        break;
                    }
                }

                RibbonTab rt = getRibbonTab(ribbon);

                // The first call for a category creates the button, its map entry and, when a
                // ribbon tab exists, its popup; later calls reuse them. categoryImageIndex is only
                // read here.
                if (cButton == null) {
                    cButton = new StateButtonTool(categoryName);
                    Appearance cAp = new Appearance();
                    cAp.Image = categoryImages.Images[categoryImageIndex];
                    cButton.SharedProps.AppearancesSmall.Appearance.Image = cAp.Image;
                    cButton.SharedProps.Caption = categoryName;
                    cButton.SharedProps.CustomizerCaption = categoryName;
                    this.ToolbarsManager.Tools.Add(cButton);
                    this.categoryMenuTool.Tools.AddTool(cButton.Key);

                    cvMapToolData = new ToolDataCollection();
                    this.categoryToolMap.Add(new KeyValuePair<ToolBase, ToolDataCollection>(cButton, cvMapToolData));

                    if (rt != null) {
                        // The "Menu" prefix keeps the popup's key distinct from the category state
                        // button, which uses the bare category name as its key.
                        PopupMenuTool pbCategory = new PopupMenuTool("Menu" + categoryName);
                        pbCategory.SharedProps.AppearancesSmall.Appearance.Image = cAp.Image;
                        pbCategory.SharedProps.Caption = categoryName;
                        pbCategory.SharedProps.CustomizerCaption = categoryName;
                        this.ToolbarsManager.Tools.Add(pbCategory);


                        // If the group does not exist, the popup stays registered in the manager
                        // but is shown nowhere.
                        if (rt.Groups.Exists(ribbonGroup))
                            rt.Groups[ribbonGroup].Tools.Add(pbCategory);
                    }
                }

                if (tool != null) {

                    Appearance cAppearance = new Appearance();
                    // The tool button is keyed by the string form of ToolID and takes its image
                    // from ToolImageIndex, not from the category index.
                    ToolBase bButton = new StateButtonTool(tool.ToolID.ToString());
                    cAppearance.Image = categoryImages.Images[tool.ToolImageIndex];
                    bButton.SharedProps.AppearancesSmall.Appearance = cAppearance;
                    bButton.SharedProps.Caption = tool.ToolName;
                    bButton.SharedProps.CustomizerCaption = tool.ToolName;
                    // Nothing in this method enables or shows the button; it is added disabled and
                    // its toolbar instance hidden.
                    bButton.SharedProps.Enabled = false;
                    if (tool.DisplayStyle == ToolsData.ToolStyle.Image)
                        bButton.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars;

                    _ = this.ToolbarsManager.Tools.Add(bButton);
                    _ = modificationToolbar.Tools.AddTool(bButton.Key);

                    // Visibility is set on the modificationToolbar instance, so the copy added to
                    // the ribbon popup is not hidden by this.
                    ToolBase bs = modificationToolbar.Tools[bButton.Key];
                    bs.InstanceProps.Visible = DefaultableBoolean.False;

                    // Pairs the button with its data inside the category's collection, so both can
                    // be found later from the category key.
                    cvMapToolData.Add(new KeyValuePair<ToolBase, ToolsData>(bButton, tool));

                    if (rt != null) {
                        if (rt.Groups.Exists(ribbonGroup)) {
                            // The popup only exists if a call for this category created it while
                            // the ribbon tab was non-null; otherwise the tool is not mirrored.
                            PopupMenuTool cm = rt.Groups[ribbonGroup].Tools["Menu" + categoryName] as PopupMenuTool;
                            if (cm != null)
                                cm.Tools.Add(bButton);
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Does nothing unless a category name, a non-negative image index and an image list are
        /// given. Creates or reuses the tool keyed by ToolID, fills it with already-registered
        /// children if it is a popup, then places it in the ribbon group.
        /// </summary>
        public void RibbonTabAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool,
                                     ApplicationRibbonTabs ribbon, string ribbonGroup, bool createSubMenu) {

            if (categoryName != null && categoryImageIndex >= 0 && categoryImages != null) {
                ToolBase bButton = null;

                RibbonTab rt = getRibbonTab(ribbon);

                // An existing tool is reused as it is; its image, caption and tooltip are not
                // updated. New tools take the category image, not ToolImageIndex.
                if (!this.ToolbarsManager.Tools.Exists(tool.ToolID.ToString())) {
                    if (tool.RibbonToolType == ToolsData.TypeOfTool.ToolButton)
                        bButton = new ButtonTool(tool.ToolID.ToString());
                    else
                        bButton = new PopupMenuTool(tool.ToolID.ToString());

                    Appearance cAppearance = new Appearance();
                    cAppearance.Image = categoryImages.Images[categoryImageIndex];
                    bButton.SharedProps.AppearancesSmall.Appearance.Image = cAppearance.Image;
                    bButton.SharedProps.Caption = tool.ToolName;
                    bButton.SharedProps.ToolTipText = tool.ToolTipText;

                    _ = this.ToolbarsManager.Tools.Add(bButton);
                }
                else {
                    bButton = this.ToolbarsManager.Tools[tool.ToolID.ToString()];
                }

                // Children are only attached when the tool is a popup menu; a ButtonTool ignores
                // SubOrHowTools.
                if (tool.SubOrHowTools != null) {
                    PopupMenuTool pmButton = bButton as PopupMenuTool;
                    if (pmButton != null) {
                        // With createSubMenu set, each PopupMenu child becomes a nested popup that
                        // collects its own children. Grandchildren not yet registered in the
                        // manager are skipped without notice.
                        if (createSubMenu) {
                            for (int j = 0; j < tool.SubOrHowTools.Count; j++) {
                                ToolsData ipt = tool.SubOrHowTools[j];

                                if (ipt.RibbonToolType != ToolsData.TypeOfTool.PopupMenu) continue;

                                PopupMenuTool spm = new PopupMenuTool(ipt.ToolID.ToString());
                                Appearance cAppearance = new Appearance();
                                cAppearance.Image = categoryImages.Images[ipt.ToolImageIndex];
                                spm.SharedProps.AppearancesSmall.Appearance.Image = cAppearance.Image;
                                spm.SharedProps.Caption = ipt.ToolName;
                                spm.SharedProps.ToolTipText = ipt.ToolTipText;

                                if (!this.ToolbarsManager.Tools.Exists(spm.Key))
                                    _ = this.ToolbarsManager.Tools.Add(spm);

                                for (int i = 0; i < ipt.SubOrHowTools.Count; i++) {
                                    ToolsData ipd = ipt.SubOrHowTools[i];
                                    if (this.ToolbarsManager.Tools.Exists(ipt.SubOrHowTools[i].ToolID.ToString())) {
                                        _ = spm.Tools.Add(this.ToolbarsManager.Tools[ipd.ToolID.ToString()]);
                                    }
                                }

                                _ = pmButton.Tools.Add(spm);
                            }
                        }

                        // Adds the remaining children directly. Example: children [button A, popup
                        // B] with createSubMenu true nest B above and add A here; with false, both
                        // are added here if they are registered.
                        for (int j = 0; j < tool.SubOrHowTools.Count; j++) {
                            if (createSubMenu && tool.SubOrHowTools[j].RibbonToolType == ToolsData.TypeOfTool.PopupMenu)
                                continue;

                            if (this.ToolbarsManager.Tools.Exists(tool.SubOrHowTools[j].ToolID.ToString()))
                                _ = pmButton.Tools.Add(this.ToolbarsManager.Tools[tool.SubOrHowTools[j].ToolID.ToString()]);
                        }
                    }
                }

                // The tool reaches the ribbon only when the tab exists and already has a group
                // with that name.
                if (rt != null && rt.Groups.Exists(ribbonGroup)) {
                    rt.Groups[ribbonGroup].Tools.AddTool(bButton.Key);
                }
            }
        }

        /// <summary>
        /// Returns silently if the parent is missing or not a popup, or if the tool is a plain
        /// button. Otherwise it nests a popup for the tool under the parent.
        /// </summary>
        public void RibbonToolAddPopupMenu(ImageList imageList, ToolsData tool, string parentToolId, bool cretaSubPopupMenus = false) {
            if (!this.ToolbarsManager.Tools.Exists(parentToolId)) return;

            PopupMenuTool baseMenu = this.ToolbarsManager.Tools[parentToolId] as PopupMenuTool;
            if (baseMenu == null) return;

            if (tool.RibbonToolType == ToolsData.TypeOfTool.ToolButton) return;

            PopupMenuTool subToolsMenu = new PopupMenuTool(tool.ToolID.ToString());
            Appearance subToolsAppearance = new Appearance();
            subToolsAppearance.Image = imageList.Images[tool.ToolImageIndex];
            subToolsMenu.SharedProps.AppearancesSmall.Appearance.Image = subToolsAppearance.Image;
            subToolsMenu.SharedProps.Caption = tool.ToolName;
            subToolsMenu.SharedProps.ToolTipText = tool.ToolTipText;

            // Looks up whether a tool with this key is already registered. If so, the new popup is
            // discarded and the existing one is added again without re-collecting its children.
            int index = this.ToolbarsManager.Tools.IndexOf(subToolsMenu.Key);

            if (index < 0) {
                _ = this.ToolbarsManager.Tools.Add(subToolsMenu);

                // A null SubOrHowTools ends the loop at once. Only children already registered in
                // the manager are included.
                for (int i = 0; tool.SubOrHowTools != null && i < tool.SubOrHowTools.Count; i++) {
                    ToolsData actTool = tool.SubOrHowTools[i];
                    if (this.ToolbarsManager.Tools.Exists(actTool.ToolID.ToString())) {
                        _ = subToolsMenu.Tools.Add(this.ToolbarsManager.Tools[actTool.ToolID.ToString()]);
                    }
                }

                _ = baseMenu.Tools.Add(subToolsMenu);
            }
            else {
                _ = baseMenu.Tools.Add(this.ToolbarsManager.Tools[subToolsMenu.Key]);
            }
        }

        /// <summary>
        /// Checks the category button whose key matches the name. Null or empty names, and names
        /// with no button, change nothing, and a button that is already checked is left as it is.
        /// </summary>
        public void ModificationToolbarSelectCategory(string categoryName) {
            if (!string.IsNullOrEmpty(categoryName)) {
                foreach (ToolBase item in this.categoryMenuTool.Tools) {
                    if (item.Key == categoryName) {
                        StateButtonTool categoryButton = item as StateButtonTool;
                        if (categoryButton != null && !categoryButton.Checked) {
                            categoryButton.Checked = true;
                        }
                        break;
                    }
                }
            }
        }

        #endregion

    }
}
