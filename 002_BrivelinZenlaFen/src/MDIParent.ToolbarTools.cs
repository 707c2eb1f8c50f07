/*
 * Creates, places, finds, enables and removes toolbar, popup-menu and ribbon tools for the MDI
 * parent, keying every tool by the string form of its Guid. Each tool is added once to fn.Tools
 * and then placed by key on a named toolbar, a ribbon group, the quick access toolbar or a parent
 * popup. Pairs of tool key and ToolsData go into di, and plug-in menus are tracked as ab objects
 * in dh, so that later remove, enable and click calls can find them again. The toolbar methods
 * wrap their work between fu() and fu(flag). Ribbon placement goes through
 * GetUltraRibbonTabAndGroup, which creates missing tabs and groups on demand.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Brivelin.CyCore;
using Brivelin.PrilaZo;
using Brivelin.CyCore.PlugIn;
using Brivelin.DalbeNia;
using Brivelin.CyGUI;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win;
using Appearance = Infragistics.Win.Appearance;

namespace Brivelin.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
    {
        #region IMDIParent Member
        /// <summary>
        /// Builds one tool from a ToolsData descriptor and puts it on the chosen toolbar at
        /// position. The empty-list check comes first, so toolImages[0] is always readable later; a
        /// null list fails on Count with a NullReferenceException instead. These argument
        /// exceptions are thrown before the try, so they reach the caller. An unmapped toolbar
        /// value, or a ToolType other than the three handled ones, ends the call without adding
        /// anything.
        /// </summary>
        public void ToolbarAddTool(ApplicationToolbars toolBar,
            List<Image> toolImages,
            ToolsData toolDescriptor, int position)
        {
            if (toolImages.Count == 0)
            {
                throw new BaseArgumentNullException("toolImages");
            }

            if (toolDescriptor == null)
            {
                throw new BaseArgumentNullException("toolDescriptor");
            }

            if (toolDescriptor.ToolID == Guid.Empty)
            {
                throw new BaseArgumentException("toolDescriptor.ToolID is empty Guid!");
            }

            // Starts as true so that, if fu() itself throws, the finally block still has a value
            // to pass back.
            bool flag = true;

            try
            {
                flag = fu();
                UltraToolbar addToolBar = null;

                // The same enum-to-key mapping appears in ToolbarRemoveTool and ToolbarEnableTool,
                // so a new toolbar must be added to all three to work.
                if (toolBar == ApplicationToolbars.Standard)
                {
                    addToolBar = fn.Toolbars["Standard"];
                }
                else if (toolBar == ApplicationToolbars.Window)
                {
                    addToolBar = fn.Toolbars["Window"];
                }
                else if (toolBar == ApplicationToolbars.View3D)
                {
                    addToolBar = fn.Toolbars["View3D"];
                }
                else if (toolBar == ApplicationToolbars.Taskbar)
                {
                    addToolBar = fn.Toolbars["Taskbar"];
                }
                else if (toolBar == ApplicationToolbars.SimplePlugIn)
                {
                    addToolBar = fn.Toolbars["SimplePlugIn"];
                }

                if (addToolBar == null)
                {
                    // Returning here still runs the finally block, so fu(flag) is still called.
                    return;
                }

                ToolBase addTool = null;
                Appearance tempAppearance = new Appearance();

                if (toolDescriptor.ToolType == ToolsData.TypeOfTool.Stateful)
                {
                    addTool = new StateButtonTool(toolDescriptor.ToolID.ToString());
                }
                else if (toolDescriptor.ToolType == ToolsData.TypeOfTool.Command)
                {
                    addTool = new ButtonTool(toolDescriptor.ToolID.ToString());
                }
                else if (toolDescriptor.ToolType == ToolsData.TypeOfTool.PopUpMenu)
                {
                    // The key is ToolID.ToString(), so the same Guid always gives the same key,
                    // and later lookups by Guid find this tool.
                    addTool = new PopupMenuTool(toolDescriptor.ToolID.ToString());

                    // Starts at 1 because toolImages[0] belongs to the popup itself. Sub-entries
                    // take images in depth-first order: for a popup whose first child has one
                    // child of its own, followed by a second child, the popup gets 0, the first
                    // child 1, its child 2 and the second child 3.
                    int counter = 1;
                    // The sub-entries are registered in di and fn.Tools here, before the popup
                    // itself is added to fn.Tools further down.
                    AddSubMenuEntries(addTool, toolDescriptor.SubOrHowTools, toolImages, ref counter);
                }

                if (addTool == null)
                {
                    return;
                }

                // Every tool type gets the first image; for a popup, the later images go only to
                // its sub-entries.
                tempAppearance.Image = toolImages[0];

                addTool.SharedProps.AppearancesSmall.Appearance = tempAppearance;
                addTool.SharedProps.Caption = toolDescriptor.ToolName;
                addTool.SharedProps.CustomizerCaption = toolDescriptor.ToolName;

                // Only IconAndText changes the style; any other value leaves the tool's default
                // display style.
                if (toolDescriptor.DisplayStyle == ToolsData.ToolStyle.IconAndText)
                {
                    addTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
                }

                fn.Tools.Add(addTool);

                // The descriptor is recorded under the tool key once the tool is added, so click
                // handling can map the key back to its ToolsData.
                di.Add(new KeyValuePair<String, ToolsData>(addTool.Key, toolDescriptor));

                ToolBase newTool;

                // A position inside the current range inserts the tool there; a negative or
                // too-large position appends it. With 3 tools on the bar, position 1 makes the
                // tool the second one, while 3 or -1 put it at the end.
                if (position >= 0 && position < addToolBar.Tools.Count)
                {
                    newTool = addToolBar.Tools.InsertTool(position, addTool.Key);
                }
                else
                {
                    newTool = addToolBar.Tools.AddTool(addTool.Key);
                }

                // FirstInGroup goes on the instance props, so it affects only this placement and
                // not other places where the same tool is shown.
                if (newTool != null && toolDescriptor.FirstInGroup)
                {
                    newTool.InstanceProps.IsFirstInGroup = true;
                }
            }
            catch (Exception ex)
            {
                // The caller gets no signal of failure; the exception is only logged.
                Logging.Log(this, "ToolbarAddTool", ex, LoggingType.Error);
            }
            finally
            {
                fu(flag);
            }
        }
        /// <summary>
        /// Adds tools already in fn.Tools to a toolbar and/or a ribbon tab. Only Taskbar and
        /// SimplePlugIn map to a toolbar key, and any other value adds to no toolbar. Keys not
        /// found in fn.Tools are skipped.
        /// </summary>
        public void ToolbarAddExistingTools(List<String> toolkeys,
            ApplicationToolbars toolbar,
            ApplicationRibbonTabs ribbon, string ribbonGroupKey)
        {
            string addToolBarKey = null;
            switch (toolbar)
            {
                case ApplicationToolbars.Taskbar:
                    addToolBarKey = "Taskbar";
                    break;
                case ApplicationToolbars.SimplePlugIn:
                    addToolBarKey = "SimplePlugin";
                    break;
            }

            UltraToolbar addToolBar = !String.IsNullOrEmpty(addToolBarKey) ?
                fn.Toolbars[addToolBarKey] : null;
            // Is null when the ribbon value has no mapping, so tools then go to the toolbar only.
            RibbonTab ribbonTab = AppRibbonToRibbonTab(ribbon);

            foreach (String key in toolkeys)
            {
                if (fn.Tools.Exists(key))
                {
                    if (addToolBar != null)
                    {
                        addToolBar.Tools.Add(fn.Tools[key]);
                    }
                    if (ribbonTab != null)
                    {
                        if (!String.IsNullOrEmpty(ribbonGroupKey))
                        {
                            RibbonTab groupTab;
                            RibbonGroup ribbonGroup;
                            // The group is looked up, or created, under the mapped tab's key, so
                            // ribbonGroup is set before the tool is added.
                            GetUltraRibbonTabAndGroup(out groupTab, out ribbonGroup, ribbonTab.Key, ribbonGroupKey);
                            ribbonGroup.Tools.Add(fn.Tools[key]);
                        }
                        else if (ribbonTab.Groups.Count > 0)
                        {
                            // Without a group key the tool goes into the first group of the tab;
                            // a tab without groups gets nothing.
                            ribbonTab.Groups[0].Tools.Add(fn.Tools[key]);
                        }
                    }
                }
                // This is checked on each pass, so the toolbar becomes visible in the list once it
                // holds any tool; an empty toolkeys list leaves it unchanged.
                if (addToolBar != null && addToolBar.Tools.Count > 0)
                {
                    addToolBar.ShowInToolbarList = true;
                }
            }
        }
        /// <summary>
        /// Adds an existing tool to a ribbon group, creating the tab and group if needed. The key
        /// "None" means no ribbon placement.
        /// </summary>
        public void RibbonTabAddExistingTool(String toolKey, String ribbonTabKey, String ribbonGroupKey)
        {
            if (ribbonTabKey == "None")
            {
                return;
            }

            RibbonTab ribbonTab;
            RibbonGroup ribbonGroup;
            // This runs before the tool is checked, so an unknown toolKey still leaves an empty
            // tab and group behind. Because the group now exists, the Exists test below depends
            // only on the tool.
            GetUltraRibbonTabAndGroup(out ribbonTab, out ribbonGroup, ribbonTabKey, ribbonGroupKey);

            if (fn.Tools.Exists(toolKey) &&
                ribbonTab.Groups.Exists(ribbonGroupKey))
            {
                ribbonTab.Groups[ribbonGroupKey].Tools.Add(fn.Tools[toolKey]);
            }
        }
        /// <summary>
        /// Maps a ribbon enum value to the key of its tab. The default branch, and any value
        /// without a case, return null without looking in the Tabs collection.
        /// </summary>
        private RibbonTab AppRibbonToRibbonTab(ApplicationRibbonTabs ribbonButton)
        {
            string ribbonKey = null;
            switch (ribbonButton)
            {
                case ApplicationRibbonTabs.Building:
                    ribbonKey = "RibbonBuilding";
                    break;
                case ApplicationRibbonTabs.Construction:
                    ribbonKey = "RibbonConstruction";
                    break;
                case ApplicationRibbonTabs.Edit:
                    ribbonKey = "RibbonEdit";
                    break;
                case ApplicationRibbonTabs.Help:
                    ribbonKey = "RibbonHelp";
                    break;
                case ApplicationRibbonTabs.Layout:
                    ribbonKey = "RibbonLayout";
                    break;
                case ApplicationRibbonTabs.Terrain:
                    ribbonKey = "RibbonTerrain";
                    break;
                case ApplicationRibbonTabs.View:
                    ribbonKey = "RibbonView";
                    break;
                default:
                    break;
            }
            return !String.IsNullOrEmpty(ribbonKey) ? fn.Ribbon.Tabs[ribbonKey] : null;
        }
        /// <summary>
        /// Fills a popup with the entries of toolsList, recursing depth-first. A descriptor with
        /// children becomes a nested PopupMenuTool, and one without becomes a ButtonTool. The
        /// recursive call for a button passes a null or empty list, so the cast result is only used
        /// when toolBase really is a popup. imageIndex is shared by ref across the whole tree, so
        /// the images are used in visiting order.
        /// </summary>
        private void AddSubMenuEntries(ToolBase toolBase, ToolsDataList toolsList, List<Image> imageList,
            ref int imageIndex)
        {
            PopupMenuTool popUpMenuTool = toolBase as PopupMenuTool;
            if (toolsList != null)
            {
                for (int i = 0; i < toolsList.Count; i++)
                {
                    ToolsData subToolDescriptor = toolsList[i];
                    ToolBase subToolBase;

                    if (subToolDescriptor.SubOrHowTools != null &&
                        subToolDescriptor.SubOrHowTools.Count > 0)
                    {
                        subToolBase = new PopupMenuTool(subToolDescriptor.ToolID.ToString());
                    }
                    else
                    {
                        subToolBase = new ButtonTool(subToolDescriptor.ToolID.ToString());
                    }

                    subToolBase.SharedProps.Caption = subToolDescriptor.ToolName;
                    Appearance appearance = new Appearance();
                    // When the images run out, the entry gets no image and the index stays put.
                    // With 3 images and a start index of 1, the first two entries take images 1
                    // and 2, and every later entry has none.
                    appearance.Image = imageList.Count <= imageIndex ? null : imageList[imageIndex++];

                    subToolBase.SharedProps.AppearancesSmall.Appearance = appearance;
                    subToolBase.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;

                    // Each sub-entry is registered in di and in fn.Tools before it goes into its
                    // parent popup, so clicks on nested entries can be mapped to their descriptor
                    // too.
                    this.di.Add(new KeyValuePair<String, ToolsData>(subToolBase.Key, subToolDescriptor));

                    fn.Tools.Add(subToolBase);
                    popUpMenuTool.Tools.Add(subToolBase);

                    AddSubMenuEntries(subToolBase, subToolDescriptor.SubOrHowTools, imageList, ref imageIndex);
                }
            }
        }
        /// <summary>
        /// Removes a tool from the chosen toolbar and from fn.Tools, then drops its descriptor pair
        /// from di. An empty Guid throws before the try; other failures are logged.
        /// </summary>
        public void ToolbarRemoveTool(ApplicationToolbars toolBar, Guid toolGuid)
        {
            if (toolGuid == Guid.Empty)
            {
                throw new BaseArgumentException("toolGuid is empty Guid!");
            }

            bool flag = true;

            try
            {
                flag = fu();
                string key = toolGuid.ToString();
                UltraToolbar removeFromToolbar = null;

                if (toolBar == ApplicationToolbars.Standard)
                {
                    removeFromToolbar = fn.Toolbars["Standard"];
                }
                else if (toolBar == ApplicationToolbars.Window)
                {
                    removeFromToolbar = fn.Toolbars["Window"];
                }
                else if (toolBar == ApplicationToolbars.View3D)
                {
                    removeFromToolbar = fn.Toolbars["View3D"];
                }
                else if (toolBar == ApplicationToolbars.Taskbar)
                {
                    removeFromToolbar = fn.Toolbars["Taskbar"];
                }
                else if (toolBar == ApplicationToolbars.SimplePlugIn)
                {
                    removeFromToolbar = fn.Toolbars["SimplePlugIn"];
                }

                // Guid.ToString() never returns an empty string, so in practice only a missing
                // toolbar leads to this return.
                if (removeFromToolbar == null || String.IsNullOrEmpty(key))
                {
                    return;
                }

                // The tool is looked up on the given toolbar only, so a tool placed on a different
                // toolbar is not removed.
                ToolBase toolBase = removeFromToolbar.Tools[key];

                if (toolBase != null)
                {
                    removeFromToolbar.Tools.Remove(toolBase);
                    fn.Tools.Remove(toolBase);

                    ToolsData toolsData;

                    foreach (KeyValuePair<String, ToolsData> item in this.di)
                    {
                        // A pair is removed only when both its key and its descriptor's ToolID
                        // match the tool key.
                        if (item.Key != null && item.Key == toolBase.Key)
                        {
                            toolsData = item.Value;
                            if (toolsData != null && toolsData.ToolID.ToString() == toolBase.Key)
                            {
                                this.di.Remove(item);
                                // Breaking right after Remove ensures enumeration never resumes
                                // over the changed collection.
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                fu(flag);
            }
        }
        /// <summary>
        /// Enables or disables a tool found on the chosen toolbar. SharedProps is used, so the
        /// change shows in every place the tool is displayed. An empty Guid throws before the try.
        /// </summary>
        public void ToolbarEnableTool(ApplicationToolbars toolBar, Guid toolGuid, bool enable)
        {
            if (toolGuid == Guid.Empty)
            {
                throw new BaseArgumentException("toolGuid is empty Guid!");
            }

            bool flag = true;

            try
            {
                flag = fu();
                string key = toolGuid.ToString();
                UltraToolbar enableTool = null;

                if (toolBar == ApplicationToolbars.Standard)
                {
                    enableTool = fn.Toolbars["Standard"];
                }
                else if (toolBar == ApplicationToolbars.Window)
                {
                    enableTool = fn.Toolbars["Window"];
                }
                else if (toolBar == ApplicationToolbars.View3D)
                {
                    enableTool = fn.Toolbars["View3D"];
                }
                else if (toolBar == ApplicationToolbars.Taskbar)
                {
                    enableTool = fn.Toolbars["Taskbar"];
                }
                else if (toolBar == ApplicationToolbars.SimplePlugIn)
                {
                    enableTool = fn.Toolbars["SimplePlugIn"];
                }

                if (enableTool == null || String.IsNullOrEmpty(key))
                {
                    return;
                }

                ToolBase toolBase = enableTool.Tools[key];

                if (toolBase != null)
                {
                    toolBase.SharedProps.Enabled = enable;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "ToolbarEnableTool", ex, LoggingType.Error);
            }
            finally
            {
                fu(flag);
            }
        }
        /// <summary>
        /// Inserts an existing tool at Count - 1, just before the quick access toolbar's current
        /// last tool. With 4 tools it goes in at index 3, ahead of the previous last one.
        /// </summary>
        public void QuickAccessToolBarAddExistingTools(Guid key)
        {
            int index = fn.Ribbon.QuickAccessToolbar.Tools.Count;
            ToolBase tool = this.fn.Tools[key.ToString()];
            if (tool != null)
            {
                fn.Ribbon.QuickAccessToolbar.Tools.Insert(index - 1, tool);
            }
        }
        /// <summary>
        /// Finds a tool by key and passes it to fs together with fn and a new ToolClickEventArgs.
        /// Toolbars are searched in order: first each toolbar's own tools, then the popup menus on
        /// it, and the first match wins. Only fn.Toolbars are searched, so a tool placed only on a
        /// ribbon group or the quick access toolbar is not found, and then nothing is passed.
        /// </summary>
        public void InvokeToolClickEvent(String toolKey)
        {
            ToolBase toolBaseFound = null;

            foreach (UltraToolbar startToolbar in this.fn.Toolbars)
            {
                // Stops the outer loop once an inner popup search has found the tool.
                if (toolBaseFound != null)
                {
                    break;
                }

                if (startToolbar.Tools.Exists(toolKey))
                {
                    toolBaseFound = startToolbar.Tools[toolKey];
                }
                else
                {
                    foreach (ToolBase toolBase in startToolbar.Tools)
                    {
                        PopupMenuTool popUpMenuTool = toolBase as PopupMenuTool;

                        if (popUpMenuTool != null)
                        {
                            toolBaseFound = this.InvokePopUpMenuKeyFinding(toolBase as PopupMenuTool, toolKey);
                        }

                        if (toolBaseFound != null)
                        {
                            break;
                        }
                    }
                }
            }
            if (toolBaseFound != null)
            {
                this.fs(this.fn, new ToolClickEventArgs(toolBaseFound, null));
            }
        }
        /// <summary>
        /// Searches a popup's direct children for the key and then searches each child popup
        /// depth-first, returning the first match or null. A null popup returns null at once.
        /// </summary>
        private ToolBase InvokePopUpMenuKeyFinding(PopupMenuTool popUpMenuTool, String toolKey)
        {
            if (popUpMenuTool == null)
            {
                return null;
            }

            if (popUpMenuTool.Tools.Exists(toolKey))
            {
                return popUpMenuTool.Tools[toolKey];
            }
            else
            {
                foreach (ToolBase toolBase in popUpMenuTool.Tools)
                {
                    PopupMenuTool subMenuTool = toolBase as PopupMenuTool;
                    if (subMenuTool != null)
                    {
                        // The direct check on the child popup comes before the recursion; the
                        // recursion then repeats it one level down, so no key is missed.
                        if (subMenuTool.Tools.Exists(toolKey))
                        {
                            return subMenuTool.Tools[toolKey];
                        }
                        else
                        {
                            ToolBase result = this.InvokePopUpMenuKeyFinding(subMenuTool, toolKey);
                            if (result != null)
                            {
                                return result;
                            }
                        }
                    }
                }
            }

            return null;
        }
        /// <summary>
        /// Adds a top-level plug-in popup menu with a segmented drop-down arrow to ei and fn.Tools,
        /// and records it as an ab in dh. Empty Guids and empty texts throw. A menuID already in dh
        /// returns without change, so repeated calls add the menu only once.
        /// </summary>
        public void PlugInMenubarAddMenu(Guid menuID, String menuText, Image menuImage,
            String ribbonTabKey, String ribbonGroupKey)
        {
            if (menuID == Guid.Empty)
            {
                throw new BaseArgumentException("Invalid Guid (Guid is empty).",
                    "menuID");
            }

            if (String.IsNullOrEmpty(menuText))
            {
                throw new BaseArgumentException("Menu-Text is missing",
                    "menuText");
            }

            foreach (ab mapping in this.dh)
            {
                if (mapping.menuID == menuID)
                {
                    return;
                }
            }

            ToolBase newMenubar = new PopupMenuTool(menuID.ToString());
            (newMenubar as PopupMenuTool).DropDownArrowStyle = DropDownArrowStyle.Segmented;
            Appearance appearance = new Appearance();

            newMenubar.SharedProps.AppearancesSmall.Appearance = appearance;
            newMenubar.SharedProps.Caption = menuText;
            newMenubar.SharedProps.CustomizerCaption = menuText;

            // Without an image the menu is set to text only; otherwise it shows image and text.
            if (menuImage != null)
            {
                appearance.Image = menuImage;
                newMenubar.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
            }
            else
            {
                newMenubar.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
            }

            this.fn.Tools.Add(newMenubar);
            this.ei.Tools.AddTool(newMenubar.Key);

            ab mapping2 = new ab(menuID, menuText, newMenubar);

            this.dh.Add(mapping2);

            // Ribbon placement needs both keys; if either is missing, the menu goes only to ei.
            if (!String.IsNullOrEmpty(ribbonTabKey) && !String.IsNullOrEmpty(ribbonGroupKey))
            {
                RibbonTab tab;
                RibbonGroup group;
                GetUltraRibbonTabAndGroup(out tab, out group, ribbonTabKey, ribbonGroupKey);
                group.Tools.Add(newMenubar);
            }
        }
        /// <summary>
        /// Get-or-create lookup: a missing tab or group is created under its key and then read back
        /// from the collection, so both out values are set on return. Groups created here get no
        /// caption, unlike those made in AddRibbonTabWithExistingTools.
        /// </summary>
        private void GetUltraRibbonTabAndGroup(out RibbonTab tab, out RibbonGroup group,
            String ribbonTabKey, String ribbonGroupKey)
        {

            if (!fn.Ribbon.Tabs.Exists(ribbonTabKey))
            {
                tab = new RibbonTab(ribbonTabKey);
                fn.Ribbon.Tabs.Add(tab);
            }
            tab = fn.Ribbon.Tabs[ribbonTabKey];

            if (!tab.Groups.Exists(ribbonGroupKey))
            {
                group = new RibbonGroup(ribbonGroupKey);
                tab.Groups.Add(group);
            }
            group = tab.Groups[ribbonGroupKey];
        }
        /// <summary>
        /// Builds or extends a ribbon tab from RibbonTabData. An existing tab or group is reused
        /// and keeps its caption; the captions are set only on creation. Menu entries are added
        /// from fn.Tools by key with no existence check. ToolsData items that are missing are first
        /// created through fs with position 0, and each group's data is added to ds once.
        /// </summary>
        public void AddRibbonTabWithExistingTools(RibbonTabData ribbonTabData)
        {
            RibbonTab ribbonTab;
            if (!fn.Ribbon.Tabs.Exists(ribbonTabData.RibbonId))
            {
                ribbonTab = new RibbonTab(ribbonTabData.RibbonId);
                ribbonTab.Caption = ribbonTabData.RibbonText;
                fn.Ribbon.Tabs.Add(ribbonTab);
            }
            ribbonTab = fn.Ribbon.Tabs[ribbonTabData.RibbonId];

            RibbonGroup ribbonGroup;
            foreach (RibbonGroupData ribbonGroupData in ribbonTabData.Groups)
            {
                ribbonGroup = null;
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
                foreach (MenuEntry entry in ribbonGroupData.MenuEntries)
                {
                    String key = entry.EntryID.ToString();
                    ribbonGroup.Tools.Add(fn.Tools[key]);
                }
                foreach (ToolsData toolData in ribbonGroupData.ToolsDataList)
                {
                    String key = toolData.ToolID.ToString();
                    if (!fn.Tools.Exists(key))
                    {
                        // A fresh false is passed by ref for each tool that has to be created.
                        bool checkFirstInGroup = false;
                        this.fs(ref checkFirstInGroup, ribbonTabData.ToolsImageList,
                            toolData, 0, null);
                    }
                    ribbonGroup.Tools.Add(fn.Tools[key]);
                }
                // The Contains check keeps repeated calls for the same group data from adding it
                // to ds twice.
                if (!this.ds.Contains(ribbonGroupData))
                {
                    ds.Add(ribbonGroupData);
                }
            }
        }
        /// <summary>
        /// Removes a plug-in menu whose tool key equals the Guid string from ei, fn.Tools and dh.
        /// An unknown Guid changes nothing, and breaking after the Remove keeps enumeration from
        /// resuming over dh.
        /// </summary>
        public void PlugInMenubarRemoveMenu(Guid menuID)
        {
            if (menuID == Guid.Empty)
            {
                throw new BaseArgumentException("Invalid Guid (Guid is empty).",
                    "menuID");
            }

            string menuIdString = menuID.ToString();

            foreach (ab mapping in this.dh)
            {
                if (menuIdString == mapping.tool.Key)
                {
                    this.ei.Tools.Remove(mapping.tool);
                    this.fn.Tools.Remove(mapping.tool);
                    this.dh.Remove(mapping);
                    break;
                }
            }
        }
        /// <summary>
        /// Adds entries to a menu registered in dh. Each MenuEntry becomes a tool through fs, which
        /// also receives the mapping's toolMenuEntryMap and the image list. The tool is added to
        /// the popup by key, and the entry's FirstInGroup is copied to that popup instance. An
        /// unknown menuID, or a mapped tool that is not a popup, adds nothing.
        /// </summary>
        public void PlugInMenubarAddMenuEntries(Guid menuID, ImageList entryImages,
             MenuEntryList menuEntryList)
        {
            if (menuID == Guid.Empty)
            {
                throw new BaseArgumentException("Invalid Guid (Guid is empty).",
                    "menuID");
            }

            if (entryImages == null)
            {
                throw new BaseArgumentNullException("entryImages");
            }

            if (menuEntryList == null)
            {
                throw new BaseArgumentNullException("menuEntryList");
            }

            ab existingMapping = null;

            foreach (ab mapping in this.dh)
            {
                if (menuID == mapping.menuID)
                {
                    existingMapping = mapping;
                    break;
                }
            }

            if (existingMapping != null)
            {
                PopupMenuTool existingTool = existingMapping.tool as PopupMenuTool;
                if (existingTool == null)
                {
                    return;
                }

                foreach (MenuEntry entry in menuEntryList)
                {
                    ToolBase entryTool = this.fs(entry, entryImages,
                        existingMapping.toolMenuEntryMap);
                    if (entryTool != null)
                    {
                        existingTool.Tools.AddTool(entryTool.Key);
                        ToolBase newTool = existingTool.Tools[entryTool.Key];
                        if (newTool != null && newTool.InstanceProps != null)
                        {
                            newTool.InstanceProps.IsFirstInGroup = entry.FirstInGroup;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Removes one entry of a plug-in menu. Both Guids must be non-empty. The menu is matched
        /// by its tool key, and then the entry by its tool key within toolMenuEntryMap. The entry
        /// is taken from its owning popup, if the owner is one, and from fn.Tools and the map. The
        /// method returns right after the removal, so neither loop continues over the changed map,
        /// and an unknown menu or entry changes nothing.
        /// </summary>
        public void PlugInMenubarRemoveEntry(Guid menuID, Guid menuEntryID)
        {
            if (menuID == Guid.Empty)
            {
                throw new BaseArgumentException("Invalid Guid (Guid is empty).",
                    "menuID");
            }

            if (menuEntryID == Guid.Empty)
            {
                throw new BaseArgumentException("Invalid Guid (Guid is empty).",
                    "menuEntryID");
            }

            String menuIdString = menuID.ToString();

            foreach (ab mapping in this.dh)
            {
                if (menuIdString == mapping.tool.Key)
                {
                    String menuEntryIdString = menuEntryID.ToString();

                    foreach (KeyValuePair<ToolBase, MenuEntry> entry in mapping.toolMenuEntryMap)
                    {
                        ToolBase entryTool = entry.Key;
                        if (entryTool.Key == menuEntryIdString)
                        {
                            PopupMenuTool subMenuTool = entryTool.Owner as PopupMenuTool;
                            if (subMenuTool != null)
                            {
                                subMenuTool.Tools.Remove(entryTool);
                            }
                            this.fn.Tools.Remove(entryTool);
                            mapping.toolMenuEntryMap.Remove(entry);
                            return;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Enables or disables one plug-in menu entry through its SharedProps, so the change shows
        /// in every place the tool is displayed. The lookup is the same as in
        /// PlugInMenubarRemoveEntry, and an unknown menu or entry changes nothing.
        /// </summary>
        public void PlugInMenubarEnableEntry(Guid menuID, Guid menuEntryID,
            Boolean enable)
        {
            if (menuID == Guid.Empty)
            {
                throw new BaseArgumentException("Invalid Guid (Guid is empty).",
                    "menuID");
            }

            if (menuEntryID == Guid.Empty)
            {
                throw new BaseArgumentException("Invalid Guid (Guid is empty).",
                    "menuEntryID");
            }

            String menuIdString = menuID.ToString();

            foreach (ab mapping in this.dh)
            {
                if (menuIdString == mapping.tool.Key)
                {
                    String menuEntryIdString = menuEntryID.ToString();

                    foreach (KeyValuePair<ToolBase, MenuEntry> entry in mapping.toolMenuEntryMap)
                    {
                        ToolBase entryTool = entry.Key;
                        if (entryTool.Key == menuEntryIdString)
                        {
                            entryTool.SharedProps.Enabled = enable;
                            return;
                        }
                    }
                }
            }
        }
        public void TaskbarAddEntry(Guid entryGuid, String entryText, Image entryImage)
        {
        }
        #endregion
    }
}
