/*
 * Builds the main window's toolbar, ribbon and menu tools from tool and menu descriptions, and
 * saves and restores their layout in the user configuration. AddRibbonTool registers each
 * described tool with toolbarsManager and adds a hidden instance to mainToolbar2. It can also
 * mirror a popup into a ribbon group, and it passes nested sub tools to AddSubTools and
 * AddRibbonSubTool. The Is* predicates decide whether a kind becomes a state button, a push button
 * or a popup; kinds matching none are skipped. CreateMenuTool builds menu tools recursively and
 * records each tool with its entry, which SetDocumentToolsEnabled later walks. LoadSettings and
 * SaveSettings share one configuration category holding recent files, numbered toolbar layouts,
 * tabbed MDI and ribbon state, and Quick Access Toolbar keys.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Appearance = Infragistics.Win.Appearance;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
    {
        #region Private Methods

        /// <summary>
        /// The ref flag lets a caller mark only the first tool of a batch: pass true before the
        /// first call, and that tool starts a group while the flag is cleared for every later call.
        /// </summary>
        private void AddRibbonTool(ref bool isFirstInGroup, ImageList imgList, ToolsData toolsData, ApplicationRibbonTabs ribbonTab, string ribbonGroup)
        {
            ToolBase tool;
            Appearance appearance = new Appearance();
            // The three kind lists below share no member, so the order of these tests never
            // changes which tool class is made; a kind in none of them returns before anything is
            // registered.
            if (IsStateButton(toolsData.ToolType))
                tool = new StateButtonTool(toolsData.ToolID.ToString());
            else if (IsPushButton(toolsData.ToolType))
                tool = new ButtonTool(toolsData.ToolID.ToString());
            else if (IsPopUpMenu(toolsData.ToolType))
            {
                tool = new PopupMenuTool(toolsData.ToolID.ToString()) {DropDownArrowStyle = DropDownArrowStyle.SegmentedStateButton};
            }
            else
                return;

            // The small image is taken from the caller's ImageList by the data's index, and the
            // same Appearance object is reused for the ribbon mirror further down.
            appearance.Image = imgList.Images[toolsData.ToolImageIndex];

            tool.SharedProps.AppearancesSmall.Appearance = appearance;
            tool.SharedProps.Caption = toolsData.ToolName;
            tool.SharedProps.CustomizerCaption = toolsData.ToolName;
            // The tool is added to the manager's shared collection first, because mainToolbar2
            // adds instances by key and needs the key to exist there.
            toolbarsManager.Tools.Add(tool);
            mainToolbar2.Tools.AddTool(tool.Key);
            // The instance is fetched back by key because Visible and IsFirstInGroup are
            // per-instance properties of this toolbar's copy, not shared ones.
            ToolBase newTool = mainToolbar2.Tools[tool.Key];
            newTool.InstanceProps.Visible = DefaultableBoolean.False;
            newTool.InstanceProps.IsFirstInGroup = toolsData.FirstInGroup;
            // The ref flag overrides the data's FirstInGroup only to force true; it never clears a
            // group start the data asked for.
            if (isFirstInGroup)
            {
                newTool.InstanceProps.IsFirstInGroup = true;
                isFirstInGroup = false;
            }
            RibbonTab ribbonTabPage = GetRibbonTab(ribbonTab);
            ToolBase childPopUpTool = null;
            ToolBase mirrorTool = null;
            // Returning here still leaves the tool registered with its hidden main-toolbar
            // instance, but it gets no ribbon placement and none of its sub tools are built.
            if (toolsData.IgnoreRibbonOnAddingTool) return;
            // Existence is checked for the passed group name, yet a non-null RibbonGroup on the
            // data then picks the group actually used, so that group must also exist on the tab.
            if (ribbonTabPage != null && ribbonTabPage.Groups.Exists(ribbonGroup))
            {
                RibbonGroup rbgGroup;
                if (toolsData.RibbonGroup != null)
                    rbgGroup = ribbonTabPage.Groups[toolsData.RibbonGroup.ToString()];
                else
                    rbgGroup = ribbonTabPage.Groups[ribbonGroup];
                if (IsPopUpMenu(toolsData.RibbonToolType))
                {
                    // The mirror's key joins the tab key and the tool key, keeping it apart from
                    // the main tool's key; for example, tab key "T" and ToolID 42 give "T42".
                    mirrorTool = new PopupMenuTool(ribbonTabPage.Key + tool.Key);
                    mirrorTool.SharedProps.AppearancesSmall.Appearance = appearance;
                    mirrorTool.SharedProps.Caption = toolsData.ToolName;
                    mirrorTool.SharedProps.CustomizerCaption = toolsData.ToolName;
                    toolbarsManager.Tools.Add(mirrorTool);
                    rbgGroup.Tools.Add(mirrorTool);
                }
                else
                {
                    // For a non-popup ribbon kind nothing is created yet; only the group name is
                    // replaced, so the later RibbonTabAddExistingTool or AddSubTools call targets
                    // the data's own group.
                    if (toolsData.RibbonGroup != null) ribbonGroup = toolsData.RibbonGroup.ToString();
                }
            }

            // Three cases follow: a popup with sub tools builds its menu, other tools with sub
            // tools go through AddSubTools, and plain tools are placed straight on the ribbon tab.
            if (IsPopUpMenu(toolsData.ToolType) && toolsData.SubOrHowTools != null)
            {
                foreach (ToolsData dataTool in toolsData.SubOrHowTools)
                {
                    Appearance childPuApperance = new Appearance();
                    // The ribbon copy of a child popup goes into the ribbon copy of the menu; a tab without the
                    // group has none.
                    if (mirrorTool != null && dataTool.SubOrHowTools != null && dataTool.SubOrHowTools.Count > 0)
                    {
                        // Like the mirror, the ribbon copy of a child popup is keyed as tab key
                        // plus the child's ToolID, so it never collides with the child itself.
                        childPopUpTool = new PopupMenuTool(ribbonTabPage.Key + dataTool.ToolID.ToString());
                        childPuApperance.Image = imgList.Images[dataTool.ToolImageIndex];
                        childPopUpTool.SharedProps.AppearancesSmall.Appearance = childPuApperance;
                        childPopUpTool.SharedProps.Caption = dataTool.ToolName;
                        childPopUpTool.SharedProps.CustomizerCaption = dataTool.ToolName;
                        childPopUpTool.ToolClick += OnToolClick;
                        toolbarsManager.Tools.Add(childPopUpTool);
                        // the ribbon mirror exists only where the tab has the tool's group
                        if (mirrorTool != null)
                            ((PopupMenuTool)mirrorTool).Tools.Add(childPopUpTool);
                    }

                    ToolBase childTool;
                    // A sub tool already registered by key is reused as it is, so a tool that
                    // appears in several menus keeps the image and caption from its first
                    // creation.
                    if (!toolbarsManager.Tools.Exists(dataTool.ToolID.ToString()))
                    {
                        if (IsStateButton(dataTool.ToolType))
                            childTool = new StateButtonTool(dataTool.ToolID.ToString());
                        else if (IsPushButton(dataTool.ToolType))
                            childTool = new ButtonTool(dataTool.ToolID.ToString());
                        else if (IsPopUpMenu(dataTool.ToolType))
                            childTool = new PopupMenuTool(dataTool.ToolID.ToString());
                        else
                        {
                            continue;
                        }

                        childPuApperance.Image = imgList.Images[dataTool.ToolImageIndex];

                        childTool.SharedProps.AppearancesSmall.Appearance = childPuApperance;
                        childTool.SharedProps.Caption = dataTool.ToolName;
                        childTool.SharedProps.CustomizerCaption = dataTool.ToolName;
                        // Only the first sub tool in the list is checked, and only when it is a
                        // state button, so a group of state buttons opens with that one selected.
                        if (dataTool == toolsData.SubOrHowTools[0] && childTool is StateButtonTool)
                            ((StateButtonTool) childTool).Checked = true;
                        toolbarsManager.Tools.Add(childTool);
                    }
                    else
                    {
                        childTool = toolbarsManager.Tools[dataTool.ToolID.ToString()];
                    }

                    ((PopupMenuTool) tool).Tools.AddTool(childTool.Key);
                    // The child's instance inside this menu is fetched back so FirstInGroup
                    // applies to this menu only and not to other menus holding the same tool.
                    ToolBase newChildTool = ((PopupMenuTool) tool).Tools[childTool.Key];
                    newChildTool.InstanceProps.IsFirstInGroup = dataTool.FirstInGroup;

                    // A child that has its own sub tools recurses with its ribbon popup copy as
                    // parent; that copy is null when the tab lacks the group. Any other child is
                    // placed in the ribbon mirror.
                    if (dataTool.SubOrHowTools != null) AddSubTools(imgList, dataTool, childPopUpTool, ribbonTab, ribbonGroup);
                    else
                        AddToolToRibbonTab(childTool.Key, ribbonTab.ToString(), ribbonGroup, mirrorTool as PopupMenuTool);
                }
            }
            else if (toolsData.SubOrHowTools != null && toolsData.SubOrHowTools.Count > 0)
            {
                // mirrorTool is non-null here only when the ribbon kind is a popup; when null,
                // AddRibbonSubTool puts each sub tool straight into the ribbon group instead.
                AddSubTools(imgList, toolsData, mirrorTool, ribbonTab, ribbonGroup);
            }
            else if (ribbonTab != ApplicationRibbonTabs.None)
            {
                // A plain tool is placed in the ribbon by key, reusing the tool already registered
                // above.
                RibbonTabAddExistingTool(tool.Key, ribbonTab.ToString(), ribbonGroup);
            }
        }


        /// <summary>
        /// The kinds the window shows as a state button: StateButton, and the plug-ins' kinds of tools that place
        /// objects, wait for clicks in the view or toggle (the Brivelin window makes a state button of its
        /// ToggleSingle): SpecializedTool, ToggleSingle, ToggleButton, StateObject, BaseObject, MouseClick,
        /// TYPE_2, DropDownItem and SubAndHowTools (the stair's object tool with its how tools, as SpecializedTool).
        /// </summary>
        private static bool IsStateButton(ToolsData.TypeOfTool kind)
        {
            // Any kind not listed, including every push-button and popup kind, returns false.
            switch (kind)
            {
                case ToolsData.TypeOfTool.StateButton:
                case ToolsData.TypeOfTool.SpecializedTool:
                case ToolsData.TypeOfTool.ToggleSingle:
                case ToolsData.TypeOfTool.ToggleButton:
                case ToolsData.TypeOfTool.StateObject:
                case ToolsData.TypeOfTool.BaseObject:
                case ToolsData.TypeOfTool.MouseClick:
                case ToolsData.TypeOfTool.TYPE_2:
                case ToolsData.TypeOfTool.DropDownItem:
                case ToolsData.TypeOfTool.SubAndHowTools:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// The kinds the window's toolbars and menus make a ButtonTool of: Button, the core's PushButton, and the
        /// plug-ins' kinds of tools that act at once: CommandButton, Immediate, PostFused and TYPE_1.
        /// </summary>
        private static bool IsButton(ToolsData.TypeOfTool kind)
        {
            switch (kind)
            {
                case ToolsData.TypeOfTool.Button:
                case ToolsData.TypeOfTool.PushButton:
                case ToolsData.TypeOfTool.CommandButton:
                case ToolsData.TypeOfTool.Immediate:
                case ToolsData.TypeOfTool.PostFused:
                case ToolsData.TypeOfTool.TYPE_1:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// The kinds the window shows as a push button: the button kinds, and the plain Tool, Simple and SimpleTool
        /// of the Brivelin window (its Command and Simple make a ButtonTool).
        /// </summary>
        private static bool IsPushButton(ToolsData.TypeOfTool kind)
        {
            // Builds on IsButton, adding three more kinds, so any kind IsButton accepts is also a
            // push button here.
            return IsButton(kind) || kind == ToolsData.TypeOfTool.Tool || kind == ToolsData.TypeOfTool.Simple || kind == ToolsData.TypeOfTool.SimpleTool;
        }

        /// <summary>
        /// The kinds the window's toolbars and menus make a menu of their sub tools: PopUpMenu, and the plug-ins'
        /// kinds of tools holding sub tools: SubTool, Sub, TYPE_0, CategoryTool, CategoryRelated and its ribbon kind
        /// RibbonGroupRelated.
        /// </summary>
        private static bool IsMenu(ToolsData.TypeOfTool kind)
        {
            switch (kind)
            {
                case ToolsData.TypeOfTool.PopUpMenu:
                case ToolsData.TypeOfTool.SubTool:
                case ToolsData.TypeOfTool.Sub:
                case ToolsData.TypeOfTool.TYPE_0:
                case ToolsData.TypeOfTool.CategoryTool:
                case ToolsData.TypeOfTool.CategoryRelated:
                case ToolsData.TypeOfTool.RibbonGroupRelated:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// The kinds the window shows as a popup menu of their sub tools: the menu kinds, the category tool
        /// SimpleToolObject, and DropDown (the Torvolio window takes it as a popup).
        /// </summary>
        private static bool IsPopUpMenu(ToolsData.TypeOfTool kind)
        {
            // Builds on IsMenu the same way, so every menu kind is also shown as a popup.
            return IsMenu(kind) || kind == ToolsData.TypeOfTool.SimpleToolObject || kind == ToolsData.TypeOfTool.DropDown;
        }


        /// <summary>
        /// Walks the tool and entry pairs recorded by CreateMenuTool for each binding, to flip the
        /// tools that act on an open document.
        /// </summary>
        private void SetDocumentToolsEnabled(bool state)
        {
            foreach (MenuBinding syncInfo in menuBindings)
            {
                if (syncInfo != null)
                {
                    foreach (KeyValuePair<ToolBase, MenuEntry> pair in syncInfo.toolMenuEntryMap)
                    {
                        ToolBase tool = pair.Key;
                        MenuEntry entry = pair.Value;

                        if (tool != null)
                        {
                            // Popup menus are never disabled here, so their sub menus stay
                            // reachable while individual items inside them are switched.
                            if (tool is PopupMenuTool) continue;

                            // A tool whose entry is null is still switched; only a non-null entry
                            // that is not document-related protects a tool from the change.
                            if ((entry != null && !entry.DocumentRelated)) continue;
                            tool.SharedProps.Enabled = state;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Recurses through sub entries, so a popup's children are added to syncInfo before the
        /// popup itself. A null entry or an unknown entry type gives null, and the calling popup
        /// skips such results.
        /// </summary>
        private ToolBase CreateMenuTool(MenuEntry entry, ImageList imgList, ToolEntryList syncInfo)
        {
            if (entry == null) return null;
            ToolBase tool;
            Appearance appearance = new Appearance();

            // Document-related buttons take their enabled state from whether any document is open
            // at creation time; later changes are left to SetDocumentToolsEnabled.
            bool hasDocs = Torvolio.CyCore.Application.DocList.Count > 0;
            if (entry.MenuEntryType == MenuEntry.EntryType.Button)
            {
                var bTool = new ButtonTool(entry.EntryID.ToString());
                if (entry.DocumentRelated)
                    bTool.SharedProps.Enabled = hasDocs;

                tool = bTool;
                toolbarsManager.Tools.Add(tool);
                syncInfo.Add(new KeyValuePair<ToolBase, MenuEntry>(tool, entry));
            }
            else if (entry.MenuEntryType == MenuEntry.EntryType.StateButton)
            {
                var sbTool = new StateButtonTool(entry.EntryID.ToString());
                if (entry.DocumentRelated)
                    sbTool.SharedProps.Enabled = hasDocs;

                // A state button with no image shows a checkmark in menus, and one with an image
                // shows the image as its checked state.
                if (entry.ImageIndex < 0)
                    sbTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                else
                    sbTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;

                if (entry.InitiallyChecked)
                    sbTool.Checked = true;
                tool = sbTool;
                toolbarsManager.Tools.Add(tool);
                syncInfo.Add(new KeyValuePair<ToolBase, MenuEntry>(tool, entry));
            }
            else if (entry.MenuEntryType == MenuEntry.EntryType.PopUp)
            {
                var puTool = new PopupMenuTool(entry.EntryID.ToString())
                {
                    DropDownArrowStyle = DropDownArrowStyle.Standard
                };

                tool = puTool;
                toolbarsManager.Tools.Add(tool);

                foreach (MenuEntry subEntry in entry.SubMenuEntries)
                {
                    ToolBase newTool = CreateMenuTool(subEntry, imgList, syncInfo);
                    if (newTool != null)
                        puTool.Tools.AddTool(newTool.Key);
                }

                syncInfo.Add(new KeyValuePair<ToolBase, MenuEntry>(tool, entry));
            }
            else
            {
                return null;
            }

            if (tool != null)
            {
                // A negative ImageIndex means no image, so the tool is shown as text only and the
                // empty Appearance is still assigned.
                if (entry.ImageIndex >= 0)
                {
                    appearance.Image = imgList.Images[entry.ImageIndex];
                    tool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
                }
                else
                {
                    tool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                }

                tool.SharedProps.AppearancesSmall.Appearance = appearance;
                tool.SharedProps.Caption = entry.Text;
                tool.SharedProps.CustomizerCaption = entry.Text;
            }

            return tool;
        }


        /// <summary>
        /// Picks the first sub tool not hidden by default to be checked. For example, hidden flags
        /// true, false, true give index 1. If every sub tool is hidden, the index stays 0, so the
        /// first one is still chosen.
        /// </summary>
        private void AddSubTools(ImageList imgList, ToolsData toolsData, ToolBase tool, ApplicationRibbonTabs ribbonTab, string ribbonGroup)
        {
            int firstVisversibleIndex = 0;
            int childCount = toolsData.SubOrHowTools.Count;
            for (int i = 0; i < childCount; i++)
            {
                if (!toolsData.SubOrHowTools[i].IsHiddenByDefault)
                {
                    firstVisversibleIndex = i;
                    break;
                }
            }

            for (int i = 0; i < childCount; i++)
            {
                // Every sub tool is added, hidden ones included; the flag only decides which one
                // starts checked.
                AddRibbonSubTool(imgList, toolsData.SubOrHowTools[i], firstVisversibleIndex == i, tool, ribbonTab, ribbonGroup);
            }
        }


        /// <summary>
        /// makeFirstInGroup only sets Checked on a state button; grouping on the secondary toolbar
        /// comes from the data's FirstInGroup instead.
        /// </summary>
        private void AddRibbonSubTool(ImageList imgList, ToolsData toolsData, bool makeFirstInGroup, ToolBase tool, ApplicationRibbonTabs ribbonTab, string ribbonGroup)
        {
            ToolBase newTool;
            Appearance appearance = new Appearance();
            if (IsStateButton(toolsData.ToolType))
                newTool = new StateButtonTool(toolsData.ToolID.ToString());
            else if (IsPushButton(toolsData.ToolType))
                newTool = new ButtonTool(toolsData.ToolID.ToString());
            else if (IsPopUpMenu(toolsData.ToolType))
                newTool = new PopupMenuTool(toolsData.ToolID.ToString());
            else
                return;
            appearance.Image = imgList.Images[toolsData.ToolImageIndex];
            newTool.SharedProps.AppearancesSmall.Appearance = appearance;
            newTool.SharedProps.Caption = toolsData.ToolName;
            newTool.SharedProps.CustomizerCaption = toolsData.ToolName;
            // The instance-level Visible set here belongs to a tool not yet placed on any toolbar.
            newTool.InstanceProps.Visible = DefaultableBoolean.False;
            if (makeFirstInGroup && newTool is StateButtonTool) ((StateButtonTool) newTool).Checked = true;
            try
            {
                PopupMenuTool parentTool;
                // When the key already exists, the object built above is dropped and only its key
                // is used, so the parent menu or ribbon gets the tool registered earlier, and no
                // new secondary-toolbar instance is added.
                if (!toolbarsManager.Tools.Exists(newTool.Key))
                {
                    toolbarsManager.Tools.Add(newTool);
                    ToolBase pmaTool = secondaryToolbar.Tools.AddTool(newTool.Key);
                    // The secondary-toolbar instance is only marked as a group start; it is never
                    // set back, so a false FirstInGroup leaves the toolbar's default.
                    if (pmaTool != null && toolsData.FirstInGroup)
                        pmaTool.InstanceProps.IsFirstInGroup = true;
                }

                parentTool = tool as PopupMenuTool;
                if (parentTool != null)
                {
                    parentTool.Tools.AddTool(newTool.Key);
                }
                else
                {
                    // Without a parent popup the sub tool goes straight to the ribbon, but only
                    // when both a tab and a non-empty group name are given; otherwise it stays on
                    // the secondary toolbar only.
                    if (ribbonTab != ApplicationRibbonTabs.None && !string.IsNullOrEmpty(ribbonGroup))
                        RibbonTabAddExistingTool(newTool.Key, ribbonTab.ToString(), ribbonGroup);
                }
            }
            catch (Exception ex)
            {
                // Any failure while registering or placing the sub tool is shown to the user, and
                // the rest of the sub tools are still added by the caller's loop.
                MessageBox.Show(ex.Message);
            }
        }


        /// <summary>
        /// Undoes SetToolVisible for every tool it showed, hiding each instance and emptying the
        /// list; entries that are not tools are skipped.
        /// </summary>
        private void HideTemporaryTools()
        {
            if (hiddenTools != null)
            {
                for (int i = 0; i < hiddenTools.Count; i++)
                {
                    ToolBase tempTool = hiddenTools[i] as ToolBase;
                    if (tempTool != null) tempTool.InstanceProps.Visible = DefaultableBoolean.False;
                }

                hiddenTools.Clear();
            }
        }

        private void HideDocumentTools()
        {
            // Starts at index 1, so the document toolbar's first tool keeps its visibility.
            for (int i = 1; i < documentToolbar.Tools.Count; i++)
            {
                ToolBase tempTool = documentToolbar.Tools[i];
                tempTool.InstanceProps.Visible = DefaultableBoolean.False;
            }
        }

        /// <summary>
        /// Starts a batch update only if none is running and returns whether this call started it.
        /// That value must be passed to EndToolbarUpdate so an outer update is never ended by an
        /// inner caller.
        /// </summary>
        private bool BeginToolbarUpdate()
        {
            bool hasOwnedEndUpdate = false;

            if (!toolbarsManager.IsUpdating)
            {
                toolbarsManager.BeginUpdate();
                hasOwnedEndUpdate = true;
            }

            // ToolVisibleChanged is switched off whether or not this call started the update, so
            // the many visibility changes made during the batch raise no events.
            toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolVisibleChanged, false);

            return hasOwnedEndUpdate;
        }


        private void EndToolbarUpdate(bool hasEndedCurrentUpdate)
        {
            // The event is switched back on by every call, while the update is ended only by the
            // caller that began it and only if it is still running.
            toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolVisibleChanged, true);

            if (hasEndedCurrentUpdate && toolbarsManager.IsUpdating)
                toolbarsManager.EndUpdate();
        }

        /// <summary>
        /// Shown tools are also enabled and recorded in hiddenTools, so HideTemporaryTools can hide
        /// them all at once; hiding disables the tool and removes it from that list.
        /// </summary>
        private void SetToolVisible(ToolBase tool, bool bind)
        {
            if (tool == null) return;
            tool.SharedProps.Enabled = bind;
            if (bind)
            {
                tool.InstanceProps.Visible = DefaultableBoolean.True;
                hiddenTools.Add(tool);
            }
            else
            {
                tool.InstanceProps.Visible = DefaultableBoolean.False;
                hiddenTools.Remove(tool);
            }
        }


        private void LoadSettings()
        {
            // The second indexer argument is false on this load path and true on the save paths;
            // here a null result means no settings were saved yet.
            CyConfigCategory cyCfgCat = GlobalConfig.Categories[MDIParentPath, false];
            if (cyCfgCat == null)
            {
                //设置默认的参数
                SetTabbedMdiEnabled(GlobalConfig.DefaultTabbedMdiManagerState);
                ribbonEnabled = GlobalConfig.DefaultRibbonState;
                // On first run with the ribbon on, the current toolbar layout is written into the
                // category at once and persisted.
                if (ribbonEnabled)
                {
                    SaveToolbars(GlobalConfig.Categories[MDIParentPath, true]);
                    GlobalConfig.UserConfig.PersistChanges();
                }

                return;
            }

            ListTool mruFilesTool = toolbarsManager.Tools["MRUFiles"] as ListTool;
            // Without the recent-files list tool the method returns here, so ribbon, toolbar,
            // tabbed MDI, path and Quick Access settings are not loaded either.
            if (mruFilesTool == null || mruFilesTool.ListToolItems == null) return;
            mruFilesTool.ListToolItems.Clear();
            // Reads MRUFile:0, MRUFile:1 and so on up to the tool's maximum, stopping at the first
            // missing index; saved entries 0, 1 and 3 give only 0 and 1.
            for (int i = 0; i < mruFilesTool.MaxItemsToDisplay; i++)
            {
                string catName = "MRUFile:" + i;
                CyConfigCategory mruFilesCat = cyCfgCat.Categories[catName, false];
                if (mruFilesCat != null)
                {
                    string key = mruFilesCat.GetValue("Key", string.Empty);
                    string text = mruFilesCat.GetValue("Text", string.Empty);
                    if (!string.IsNullOrEmpty(key) && !string.IsNullOrEmpty(text))
                    {
                        // An entry is kept only if its key names an existing file and is not
                        // already listed, so moved or deleted files drop out of the list.
                        if (System.IO.File.Exists(key) && !mruFilesTool.ListToolItems.Exists(key))
                            mruFilesTool.ListToolItems.Add(key, text);
                    }
                }
                else
                {
                    break;
                }
            }

            // The ribbon state must be read before LoadToolbars, because LoadToolbarLayout ignores
            // every toolbar while the ribbon is on.
            ribbonEnabled = cyCfgCat.GetValue("Ribbon", GlobalConfig.DefaultRibbonState);
            LoadToolbars(cyCfgCat);
            SetTabbedMdiEnabled(cyCfgCat.GetValue("TabbedMdiManager", GlobalConfig.DefaultTabbedMdiManagerState));
            IOManager.LoadMRUPaths(cyCfgCat);
            IOManager.LoadFavPaths(cyCfgCat);

            //QuickToolbar
            CyConfigCategory qatCat = cyCfgCat.Categories["QuickAccessToolbar", false];
            // The Quick Access Toolbar is replaced only when saved keys exist, and each key is
            // restored only if a tool with that key is registered.
            if (qatCat != null && qatCat.Options.Count > 0)
            {
                toolbarsManager.Ribbon.QuickAccessToolbar.Tools.Clear();
                foreach (CyConfigOption option in qatCat.Options)
                {
                    string key = option.Value.ToString();
                    if (toolbarsManager.Tools.Exists(key)) toolbarsManager.Ribbon.QuickAccessToolbar.Tools.AddTool(key);
                }
            }

            ((StateButtonTool) toolbarsManager.Tools["UIRibbon"]).Checked = ribbonEnabled;
            ((StateButtonTool) toolbarsManager.Tools["UIToolBars"]).Checked = ribbonEnabled;
        }

        /// <summary>
        /// Reads Toolbar:0 up to Toolbar:99 and stops at the first missing one. Each category is
        /// matched to a toolbar by its saved Key, not by its number, and an unknown key gives null,
        /// which LoadToolbarLayout ignores.
        /// </summary>
        private void LoadToolbars(CyConfigCategory cyCfgCat)
        {
            if (cyCfgCat == null) return;

            int i = 0;
            do
            {
                CyConfigCategory toolbarCat;
                string catName = "Toolbar:" + i;
                toolbarCat = cyCfgCat.Categories[catName, false];
                if (toolbarCat == null) return;
                try
                {
                    string toolKey = toolbarCat.GetValue("Key", string.Empty);
                    UltraToolbar ultraToolbar = null;
                    if (toolbarsManager.Toolbars.Exists(toolKey)) ultraToolbar = toolbarsManager.Toolbars[toolKey];

                    LoadToolbarLayout(ultraToolbar, toolbarCat, false);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                finally
                {
                    // Incrementing in finally keeps the loop moving past a toolbar whose load
                    // failed, after it has been logged.
                    i++;
                }
            } while (i < 100);
        }

        private void LoadToolbarLayout(UltraToolbar tool, CyConfigCategory cyCfg, bool mustRestore)
        {
            // Skipped entirely while the ribbon is on. mustRestore forces the toolbar visible
            // whatever was saved, and missing values fall back to empty points and sizes, position
            // 0 and visible.
            if (ribbonEnabled || tool == null) return;
            try
            {
                tool.FloatingLocation = cyCfg.GetValue("FloatingLocation", Point.Empty);
                tool.FloatingSize = cyCfg.GetValue("FloatingSize", Size.Empty);
                tool.DockedPosition = (DockedPosition) cyCfg.GetValue("DockedPosition", 0);
                tool.DockedRow = cyCfg.GetValue("DockedRow", 0);
                tool.DockedColumn = cyCfg.GetValue("DockedColumn", 0);
                tool.Visible = mustRestore || cyCfg.GetValue("Visible", true);
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Salva o estado atual do cambiente do documento. 
        /// Salva a configuração das ferramentas Docking, as recentes abertas e os Favoritos.
        /// </summary>
        private void SaveSettings()
        {
            // Recent files are written as MRUFile:0, MRUFile:1 and so on, in list order, matching
            // the numbering LoadSettings reads.
            CyConfigCategory cyCfgCat = GlobalConfig.Categories[MDIParentPath, true];

            if (cyCfgCat == null) return;

            ListTool mruFilesTool = toolbarsManager.Tools["MRUFiles"] as ListTool;
            if (mruFilesTool == null || mruFilesTool.ListToolItems == null) return;
            cyCfgCat.Options.Clear();

            int optCount = 0;
            foreach (ListToolItem toolItem in mruFilesTool.ListToolItems)
            {
                string catName = "MRUFile:" + optCount;
                CyConfigCategory optCat = cyCfgCat.Categories[catName, true];
                if (optCat == null)
                {
                    break;
                }
                optCat.SetValue("Key", toolItem.Key);
                optCat.SetValue("Text", toolItem.Text);
                optCount++;
            }

            // Layouts are saved only with the ribbon off, the same condition under which
            // LoadToolbarLayout applies them.
            if (!ribbonEnabled) SaveToolbars(cyCfgCat);
            cyCfgCat.SetValue("TabbedMdiManager", tabbedMdiManager.Enabled);
            cyCfgCat.SetValue("Ribbon", ribbonEnabled);

            //QuickToolbar
            CyConfigCategory qatCat = cyCfgCat.Categories["QuickAccessToolbar", true];
            qatCat.Options.Clear();
            // Quick Access keys are stored as options named by position, and LoadSettings adds
            // them back in option order.
            for (int i = 0; i < toolbarsManager.Ribbon.QuickAccessToolbar.Tools.Count; i++)
            {
                qatCat.SetValue(i.ToString(), toolbarsManager.Ribbon.QuickAccessToolbar.Tools[i].Key);
            }

            //IO
            IOManager.WriteMRUPaths(cyCfgCat);
            IOManager.WriteFavPaths(cyCfgCat);
            // Persisted once after all values, including the recent and favourite paths, have been
            // written.
            GlobalConfig.UserConfig.PersistChanges();

            //DockManager
            string fileString = System.IO.Path.Combine(GlobalConfig.GetLocalStoragePath(CyConfigStorageType.User, true), "DockManager.xml");
        }

        /// <summary>
        /// Numbers categories by each toolbar's position in the collection. The counter rises even
        /// when a category is missing or saving fails, so numbering stays aligned with position, as
        /// FindToolbarConfig expects.
        /// </summary>
        private void SaveToolbars(CyConfigCategory cyCfgCat)
        {
            int i = 0;
            foreach (UltraToolbar ultraToolbar in toolbarsManager.Toolbars)
            {
                try
                {
                    string catName = "Toolbar:" + i;
                    CyConfigCategory toolbarCat = cyCfgCat.Categories[catName, true];
                    if (toolbarCat == null) continue;
                    SaveToolbarLayout(ultraToolbar, toolbarCat, true);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                finally
                {
                    i++;
                }
            }
        }

        /// <summary>
        /// saveDocPosition controls only whether Visible is written; key, dock position, row,
        /// column and floating bounds are always saved.
        /// </summary>
        private void SaveToolbarLayout(UltraToolbar tool, CyConfigCategory cyCfg, bool saveDocPosition)
        {
            if (tool == null || cyCfg == null) return;
            try
            {
                cyCfg.SetValue("Key", tool.Key);
                cyCfg.SetValue("DockedPosition", (int) tool.DockedPosition);
                cyCfg.SetValue("DockedColumn", tool.DockedColumn);
                cyCfg.SetValue("DockedRow", tool.DockedRow);
                cyCfg.SetValue("FloatingLocation", tool.FloatingLocation);
                cyCfg.SetValue("FloatingSize", tool.FloatingSize);
                if (saveDocPosition) cyCfg.SetValue("Visible", tool.Visible);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }


        /// <summary>
        /// Finds the toolbar's position in the collection to name its category, so the third
        /// toolbar maps to Toolbar:2. A toolbar not in the collection ends with the count as its
        /// number.
        /// </summary>
        private CyConfigCategory FindToolbarConfig(UltraToolbar tool, bool loading)
        {
            int c = 0;
            foreach (UltraToolbar ultraToolbar in toolbarsManager.Toolbars)
            {
                if (ultraToolbar == tool)
                {
                    break;
                    //结果会停留到此ultraToolbar处，其值就是该工具的序号
                }
                c++;
            }

            try
            {
                CyConfigCategory cyCfgCat = GlobalConfig.Categories[MDIParentPath, loading];
                if (cyCfgCat == null) return null;
                String catName = "Toolbar:" + c;
                // The loading flag is passed through as the indexer's second argument for both the
                // window's category and the toolbar's category.
                return cyCfgCat.Categories[catName, loading];
            }
            catch (Exception toolEx)
            {
                Logging.Log(this, toolEx);
            }

            return null;
        }


        private void SetTabbedMdiEnabled(bool state)
        {
            tabbedMdiManager.Enabled = state;
            // The menu's state button is set from the manager's Enabled after assignment, and is
            // left alone when that tool is missing or is not a state button.
            if (toolbarsManager.Tools["TabbedMDI"] is StateButtonTool sbtn)
                sbtn.Checked = tabbedMdiManager.Enabled;
        }

        #endregion
    }
}
