/*
 * Builds the plug-in and menu-entry tools of the MDI parent's toolbars and ribbon, switches their
 * enabled and visible state, and loads and saves the user's window settings. AddPlugInTool
 * registers each plug-in tool in fn.Tools and places an instance in ee. Unless told to skip the
 * ribbon, it also puts the tool into a ribbon group, and it hands child tools to AddSubTools and
 * AddSubTool. BuildMenuEntryTool instead walks a MenuEntry tree recursively and records each tool
 * with its entry, so UpdateDocumentRelatedTools can later enable or disable them. Context tools
 * are tracked in co so HideContextTools can hide them together. LoadUserSettings and
 * SaveUserSettings mirror each other through the MDIParentPath config category, using numbered
 * sub-categories such as MRUFile:n and Toolbar:n, and the toolbar layout is only restored or saved
 * while dt is false.
 */
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Infragistics.Win;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinToolbars;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Appearance = Infragistics.Win.Appearance;
using PlugIn = Torvolio.CyCore.PlugIn;
using MenuEntry = Torvolio.CyCore.PlugIn.MenuEntry;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
    {
        /// <summary>
        /// Adds a new tool to the mdiparent's toolsmanager
        /// </summary>
        /// <param name="firstGroup">if true the tool will be set first in its group e.g. in the ToolBar.</param>
        /// <param name="imageList">An ImageList as icon source for the new tool.</param>
        /// <param name="tool">The new tool to add.</param>
        /// <param name="ribbons">the ribbon tabs the new tool should be added to.</param>
        /// <param name="group">A specific ribbongroup the new tool should appear.</param>
        private void AddPlugInTool(ref bool firstGroup, ImageList imageList, PlugIn.ToolsData tool, ApplicationRibbonTabs ribbons, string group)
        {
            // Only the three plug-in tool types produce a tool; any other ToolType leaves toolBase
            // null and the method returns before anything is registered.
            ToolBase toolBase;
            Appearance appearance = new Appearance();
            if (tool.ToolType == PlugIn.ToolsData.TypeOfTool.ButtonWithState)
            {
				toolBase = new StateButtonTool(tool.ToolID.ToString());
			}
			else if (tool.ToolType == PlugIn.ToolsData.TypeOfTool.ButtonWithoutState)
			{
				toolBase = new ButtonTool(tool.ToolID.ToString());
			}
			else if (tool.ToolType == PlugIn.ToolsData.TypeOfTool.Menu)
			{
				// A menu tool is always a PopupMenuTool, which is what lets the sub-tool loop
				// below cast toolBase2 to PopupMenuTool without a check.
				toolBase = new PopupMenuTool(tool.ToolID.ToString())
				{
					DropDownArrowStyle = DropDownArrowStyle.Segmented
				};
			}
			else
			{
				toolBase = null;
			}
            ToolBase toolBase2 = toolBase;
            if (toolBase2 == null)
            {
                return;
            }
            // ToolImageIndex must be a valid index into imageList; the same Appearance object is
            // reused by the ribbon copy created below.
            appearance.Image = imageList.Images[tool.ToolImageIndex];
            toolBase2.SharedProps.AppearancesSmall.Appearance = appearance;
            toolBase2.SharedProps.Caption = tool.ToolName;
            toolBase2.SharedProps.CustomizerCaption = tool.ToolName;
            // The tool is registered in fn.Tools under its ToolID key, and ee gets an instance
            // that is looked up again by key so its instance properties can be set; that instance
            // starts hidden.
            fn.Tools.Add(toolBase2);
            ee.Tools.AddTool(toolBase2.Key);
            ToolBase item = ee.Tools[toolBase2.Key];
            item.InstanceProps.Visible = DefaultableBoolean.False;
            item.InstanceProps.IsFirstInGroup = tool.FirstInGroup;
            // firstGroup is passed by reference, so only the first tool added while it is set gets
            // the group separator, and later calls see false.
            if (firstGroup)
            {
                item.InstanceProps.IsFirstInGroup = true;
                firstGroup = false;
            }
            RibbonTab ribbonTab = ge(ribbons);
            ToolBase toolBase3 = null;
			ToolBase toolBase4 = null;
            // Tools that ignore the ribbon stop here, after being registered in fn and ee, so
            // neither a ribbon copy nor any sub-tools are added for them.
            if (tool.IgnoreRibbonOnAddingTool)
            {
                return;
            }
            // The ribbon part only runs when the tab exists and already has the requested group; a
            // tool-specific RibbonGroup overrides the group argument when the target group is
            // picked.
            if (ribbonTab != null && ribbonTab.Groups.Exists(group))
            {
                RibbonGroup ribbonGroup = ((tool.RibbonGroup == null) ? ribbonTab.Groups[group] : ribbonTab.Groups[tool.RibbonGroup.ToString()]);
                if (tool.RibbonToolType == PlugIn.ToolsData.TypeOfTool.Menu)
                {
					// The ribbon copy's key is the tab key followed by the tool key, so it does
					// not clash with the tool already in fn.Tools; toolBase4 stays null unless
					// this branch runs.
					toolBase4 = new PopupMenuTool(ribbonTab.Key + toolBase2.Key)
					{
						SharedProps = 
						{
							AppearancesSmall = 
							{
								Appearance = appearance
							},
							Caption = tool.ToolName,
							CustomizerCaption = tool.ToolName
						}
					};
                    fn.Tools.Add(toolBase4);
                    ribbonGroup.Tools.Add(toolBase4);
                }
                else if (tool.RibbonGroup != null)
                {
                    // For non-menu ribbon tools the tool's own RibbonGroup replaces group, so the
                    // later calls that place tools in the ribbon use that group name.
                    group = tool.RibbonGroup.ToString();
                }
            }
            if (tool.ToolType == PlugIn.ToolsData.TypeOfTool.Menu && tool.SubOrHowTools != null)
            {
				// Each child of a menu tool is attached to the popup toolBase2. A tool already in
				// fn.Tools with the same ToolID is reused instead of a second one being created.
				foreach (var subOrHowTool in tool.SubOrHowTools)
				{
					Appearance appearance2 = new Appearance();
					// A nested popup for the ribbon copy is only built when the ribbon popup
					// exists and the child has children of its own; its key is prefixed by the tab
					// key like the parent's copy.
					if (ribbonTab != null && toolBase4 != null && subOrHowTool.SubOrHowTools != null && subOrHowTool.SubOrHowTools.Count > 0)
					{
						toolBase3 = new PopupMenuTool(ribbonTab.Key + subOrHowTool.ToolID.ToString());
						appearance2.Image = imageList.Images[subOrHowTool.ToolImageIndex];
						toolBase3.SharedProps.AppearancesSmall.Appearance = appearance2;
						toolBase3.SharedProps.Caption = subOrHowTool.ToolName;
						toolBase3.SharedProps.CustomizerCaption = subOrHowTool.ToolName;
						toolBase3.ToolClick += this.ht;
						fn.Tools.Add(toolBase3);
						((PopupMenuTool)toolBase4).Tools.Add(toolBase3);
					}
					ToolBase toolBase5;
					// New child tools are only created when no tool with that key exists. A new
					// child of an unknown type is skipped entirely by continue, whereas an
					// existing tool is reused whatever its type.
					if (!fn.Tools.Exists(subOrHowTool.ToolID.ToString()))
					{
						if (subOrHowTool.ToolType == PlugIn.ToolsData.TypeOfTool.ButtonWithState)
						{
							toolBase5 = new StateButtonTool(subOrHowTool.ToolID.ToString());
						}
						else if (subOrHowTool.ToolType == PlugIn.ToolsData.TypeOfTool.ButtonWithoutState)
						{
							toolBase5 = new ButtonTool(subOrHowTool.ToolID.ToString());
						}
						else
						{
							if (!(subOrHowTool.ToolType == PlugIn.ToolsData.TypeOfTool.Menu))
							{
								continue;
							}
							toolBase5 = new PopupMenuTool(subOrHowTool.ToolID.ToString());
						}
						appearance2.Image = imageList.Images[subOrHowTool.ToolImageIndex];
						toolBase5.SharedProps.AppearancesSmall.Appearance = appearance2;
						toolBase5.SharedProps.Caption = subOrHowTool.ToolName;
						toolBase5.SharedProps.CustomizerCaption = subOrHowTool.ToolName;
						// Only the first child in the list starts checked, and only if it is a
						// state button, which gives the menu a default selection.
						if (subOrHowTool == tool.SubOrHowTools[0] && toolBase5 is StateButtonTool)
						{
							((StateButtonTool)toolBase5).Checked = true;
						}
						fn.Tools.Add(toolBase5);
					}
					else
					{
						toolBase5 = fn.Tools[subOrHowTool.ToolID.ToString()];
					}
                    ((PopupMenuTool)toolBase2).Tools.AddTool(toolBase5.Key);
                    ToolBase toolBase6 = ((PopupMenuTool)toolBase2).Tools[toolBase5.Key];
					toolBase6.InstanceProps.IsFirstInGroup = subOrHowTool.FirstInGroup;
					// Children that have children of their own go through AddSubTools with
					// toolBase3 as host; the others are passed to gd together with the ribbon
					// popup, which may be null.
					if (subOrHowTool.SubOrHowTools != null) AddSubTools(imageList, subOrHowTool, toolBase3, ribbons, group);
					else gd(toolBase5.Key, ribbons.ToString(), group, toolBase4 as PopupMenuTool);
				}
            }
            else if (tool.SubOrHowTools != null && tool.SubOrHowTools.Count > 0)
            {
                // Non-menu tools with children add them through AddSubTools, hosted by the ribbon
                // popup if one was built, otherwise placed directly into the ribbon group.
                AddSubTools(imageList, tool, toolBase4, ribbons, group);
            }
            else if (ribbons != ApplicationRibbonTabs.NoRibbonTab)
            {
                // A plain tool without children is added to the ribbon tab by key, unless
                // NoRibbonTab was requested.
                RibbonTabAddExistingTool(toolBase2.Key, ribbons.ToString(), group);
            }
        }

        // Enables or disables the document related tools
        private void UpdateDocumentRelatedTools(bool isDocumentActive)
        {
			// Every tool set in dh is checked, and a null set is skipped.
			foreach (j toolSet in dh)
			{
				if (toolSet == null) continue;
				foreach (KeyValuePair<ToolBase, Torvolio.CyCore.PlugIn.MenuEntry> pair in toolSet.toolMenuEntryMap)
				{
					ToolBase tool = pair.Key;
					MenuEntry entry = pair.Value;

					if (tool == null)
						continue;

					// popup entries having a distinct handling
					if (tool is PopupMenuTool)
						continue;

					// tools not related to a document stay as they are
					if (entry != null && entry.DocumentRelated == false)
						continue;
					// Only entries explicitly marked as not document related are skipped, so a
					// tool whose entry is null is treated as document related and follows
					// isDocumentActive.
					SharedProps sharedProps = tool.SharedProps;
					if (sharedProps != null)
					{
						sharedProps.Enabled = isDocumentActive;
					}
				}
			}
        }

        // Builds recursively the tools of a menu entry and fills toolDisplayMenuEntrySets
        private ToolBase BuildMenuEntryTool(MenuEntry entry, ImageList imageList, i toolDisplayMenuEntrySets)
        {
            // A null entry yields null, which the recursive call for popup children simply skips.
            if (entry == null)
                return null;

            // get a main display menu entry and add it to the toolmap in memory
            ToolBase toolBase = null;
            Appearance appearance = new Appearance();
            // Document-related buttons and check tools start enabled only when at least one
            // document is open; UpdateDocumentRelatedTools keeps them in step afterwards.
            bool bHasDocument = (Torvolio.CyCore.Application.DocList.Count > 0);
            if (entry.MenuEntryType == MenuEntry.EntryType.Button)
            {
                ButtonTool t = new ButtonTool(entry.EntryID.ToString());
                if (entry.DocumentRelated) // document related tools
                    t.SharedProps.Enabled = bHasDocument;

                toolBase = t;
                fn.Tools.Add(toolBase);
                toolDisplayMenuEntrySets.Add(new KeyValuePair<ToolBase, MenuEntry>(toolBase, entry));
            }
            else if (entry.MenuEntryType == MenuEntry.EntryType.Check)
            {
                StateButtonTool t = new StateButtonTool(entry.EntryID.ToString());
                if (entry.DocumentRelated) // document related tools
                    t.SharedProps.Enabled = bHasDocument;

                // A check entry without an image shows a checkmark in menus; with an image, the
                // image itself shows the checked state.
                if (entry.ImageIndex < 0)
                    t.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                else
                    t.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;

                if (entry.InitiallyChecked)
                    t.Checked = true;

                toolBase = t;
                fn.Tools.Add(toolBase);
                toolDisplayMenuEntrySets.Add(new KeyValuePair<ToolBase, MenuEntry>(toolBase, entry));
            }
            else if (entry.MenuEntryType == MenuEntry.EntryType.Popup)
            {
                PopupMenuTool t = new PopupMenuTool(entry.EntryID.ToString());
                t.DropDownArrowStyle = DropDownArrowStyle.None;

                toolBase = t;
                fn.Tools.Add(toolBase);

                // Children are built first, recursively, and linked to the popup by key. Because
                // the popup's own pair is added after this loop, toolDisplayMenuEntrySets lists
                // children before their parent. Children of unknown type return null and are left
                // out.
                foreach (MenuEntry subEntry in entry.SubMenuEntries)
                {
                    ToolBase subNode = BuildMenuEntryTool(subEntry, imageList, toolDisplayMenuEntrySets);
                    if (subNode != null)
                        t.Tools.AddTool(subNode.Key);
                }
                toolDisplayMenuEntrySets.Add(new KeyValuePair<ToolBase, MenuEntry>(toolBase, entry));
            }
            else
            {
                /* unknow entry type -> skip */
                return null;
            }

            // Applies to every built tool: an ImageIndex of 0 or more shows only the image on
            // toolbars, a negative one shows only text, and the caption always comes from
            // entry.Text.
            if (toolBase != null)
            {
                if (entry.ImageIndex >= 0)
                {
                    appearance.Image = imageList.Images[entry.ImageIndex];
                    toolBase.SharedProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars;
                }
                else
                {
                    toolBase.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                }
                toolBase.SharedProps.AppearancesSmall.Appearance = appearance;
                toolBase.SharedProps.Caption = entry.Text;
                toolBase.SharedProps.CustomizerCaption = entry.Text;
            }

            return toolBase;
        }

        private void AddSubTools(ImageList imageList, PlugIn.ToolsData tool, ToolBase hostTool, ApplicationRibbonTabs ribbonTab, string ribbonGroup)
        {
            // The first child not hidden by default becomes the selected one, and index 0 is used
            // if all are hidden. For example, hidden flags true, false, false select index 1.
            int selectedIndex = 0;
            int count = tool.SubOrHowTools.Count;
			for (int i = 0; i < count; i++)
			{
				if (!tool.SubOrHowTools[i].IsHiddenByDefault)
				{
					selectedIndex = i;
					break;
				}
			}
			for (int j = 0; j < count; j++)
			{
				// Every child is passed on with only the selected index flagged, so at most one
				// state button starts checked.
				AddSubTool(imageList, tool.SubOrHowTools[j], selectedIndex == j, hostTool, ribbonTab, ribbonGroup);
			}
        }

        private void AddSubTool(ImageList imageList, PlugIn.ToolsData tool, bool useAsSelectedTool, ToolBase hostTool, ApplicationRibbonTabs ribbonTab, string ribbonGroup)
        {
            ToolBase toolBase;
            Appearance appearance = new Appearance();
            // A tool type other than the three handled ones returns before anything is created or
            // attached.
            if (tool.ToolType == PlugIn.ToolsData.TypeOfTool.ButtonWithState)
            {
				toolBase = new StateButtonTool(tool.ToolID.ToString());
			}
			else if (tool.ToolType == PlugIn.ToolsData.TypeOfTool.ButtonWithoutState)
			{
				toolBase = new ButtonTool(tool.ToolID.ToString());
			}
			else
			{
				if (tool.ToolType != PlugIn.ToolsData.TypeOfTool.Menu)
				{
					return;
				}
				toolBase = new PopupMenuTool(tool.ToolID.ToString());
			}
            appearance.Image = imageList.Images[tool.ToolImageIndex];
            toolBase.SharedProps.AppearancesSmall.Appearance = appearance;
            toolBase.SharedProps.Caption = tool.ToolName;
            toolBase.SharedProps.CustomizerCaption = tool.ToolName;
            // The shared tool starts hidden; the checked flag is only applied to state buttons.
            toolBase.InstanceProps.Visible = DefaultableBoolean.False;
            if (useAsSelectedTool && toolBase is StateButtonTool)
            {
				((StateButtonTool)toolBase).Checked = true;
			}
            try
            {
                // A tool whose key already exists in fn.Tools is neither added again nor given an
                // ef instance, but it is still attached to the host below by key.
                if (!fn.Tools.Exists(toolBase.Key))
                {
                    fn.Tools.Add(toolBase);
                    ToolBase toolBase2 = ef.Tools.AddTool(toolBase.Key);
                    if (toolBase2 != null && tool.FirstInGroup)
                        toolBase2.InstanceProps.IsFirstInGroup = true;
                }
				// A popup host receives the child. Without one, the child goes into the ribbon
				// group only when a tab is given and the group name is not empty.
				var popupMenuTool = hostTool as PopupMenuTool;
				if (popupMenuTool != null)
				{
					popupMenuTool.Tools.AddTool(toolBase.Key);
				}
				else
				{
					if (ribbonTab != ApplicationRibbonTabs.NoRibbonTab && !string.IsNullOrEmpty(ribbonGroup))
						RibbonTabAddExistingTool(toolBase.Key, ribbonTab.ToString(), ribbonGroup);
				}
            }
            catch (Exception ex)
            {
                // Any failure while registering or placing the tool is shown to the user in a
                // message box, and the caller continues.
                MessageBox.Show(ex.Message);
            }
        }

        private void HideContextTools()
        {
            // Hides every tool recorded by SetContextToolState and empties the list, so the next
            // context starts with none of them visible.
            if (co != null)
            {
                for (int i = 0; i < co.Count; i++)
                {
                    ToolBase toolBase = co[i] as ToolBase;
                    if (toolBase != null) toolBase.InstanceProps.Visible = DefaultableBoolean.False;
                }
                co.Clear();
            }
        }

		private void HideToolbarTools()
		{
			// The loop starts at index 1, so the first tool in eh.Tools keeps its current
			// visibility.
			for (int i = 1; i < eh.Tools.Count; i++)
			{
				ToolBase toolBase = eh.Tools[i];
				toolBase.InstanceProps.Visible = DefaultableBoolean.False;
			}
		}

        private bool BeginToolsUpdate()
        {
            // Returns true only when this call started the update. Nested callers therefore pass
            // false to EndToolsUpdate, and only the outermost one ends it. ToolValueChanged events
            // are suppressed in either case.
            bool result = false;
            if (!fn.IsUpdating)
            {
                fn.BeginUpdate();
                result = true;
            }
            fn.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, false);
            return result;
        }

        private void EndToolsUpdate(bool updateStarted)
        {
            // Events are re-enabled whatever updateStarted is, while EndUpdate only runs for the
            // caller that began the update.
            fn.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, true);
            if (updateStarted && fn.IsUpdating) fn.EndUpdate();
        }

        private void SetContextToolState(ToolBase tool, bool enabled)
        {
            // Enabling shows the tool and records it in co for HideContextTools; disabling hides
            // it and drops it from co.
            if (tool == null) return;
            tool.SharedProps.Enabled = enabled;
            if (enabled)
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
        /// Load user configuration, including remember tabs, most recently used files, etc..
        /// </summary>
        private void LoadUserSettings()
        {
            // Without a stored category, defaults are applied and the method returns. When the
            // default ribbon state is on, the toolbar layout is first saved into a newly created
            // category and persisted.
            CyConfigCategory appCategory = GlobalConfig.Categories[MDIParentPath, false];
            if (appCategory == null)
            {
                SetTabbedMdiEnabled(GlobalConfig.DefaultTabbedMdiManagerState);
                dt = GlobalConfig.DefaultRibbonState;
                if (dt == true)
                {
                    SaveToolbars(GlobalConfig.Categories[MDIParentPath, true]);
                    GlobalConfig.UserConfig.PersistChanges();
                }
                return;
            }
            ListTool mruTool = fn.Tools["MRUFiles"] as ListTool;
            // Without a MRUFiles list tool the method returns here, and none of the settings below
            // are loaded.
            if (mruTool == null || mruTool.ListToolItems == null) return;
            {
                mruTool.ListToolItems.Clear();
                // Reads MRUFile:0 upwards, at most MaxItemsToDisplay entries, and stops at the
                // first missing category. Entries with an empty path or text, a file that no
                // longer exists, or a duplicate path are skipped.
                for (int i = 0; i < mruTool.MaxItemsToDisplay; i++)
                {
                    string key = "MRUFile:" + i.ToString();
                    CyConfigCategory category = appCategory.Categories[key, false];

                    if (category == null) break;

                    string path = category.GetValue<string>("Key", string.Empty);
                    string text = category.GetValue<string>("Text", string.Empty);

                    if (string.IsNullOrEmpty(path) == false && string.IsNullOrEmpty(text) == false)
                    {
                        if (File.Exists(path) == true && mruTool.ListToolItems.Exists(path) == false)
                            mruTool.ListToolItems.Add(path, text);
                    }
                }
            }

            // RestoreToolbar does nothing while dt is true, and at this point dt still holds its
            // earlier value; the stored Ribbon option is only read into dt further down.
            RestoreToolbars(appCategory);
            SetTabbedMdiEnabled(appCategory.GetValue<bool>("TabbedMdiManager", GlobalConfig.DefaultTabbedMdiManagerState));

            // Load MRU and Fav Paths
            IOManager.LoadMRUPaths(appCategory);
            IOManager.LoadFavPaths(appCategory);

            // Load Toolbars QuikAccessToolbar
            CyConfigCategory quicAccessCategory = appCategory.Categories["QuickAccessToolbar", false];
            // The quick access toolbar is only replaced when stored options exist, and stored keys
            // of tools no longer in fn.Tools are dropped.
            if (quicAccessCategory != null && quicAccessCategory.Options.Count > 0)
            {
                fn.Ribbon.QuickAccessToolbar.Tools.Clear();
                foreach (CyConfigOption option in quicAccessCategory.Options)
                {
                    string value = option.Value.ToString();
                    if (fn.Tools.Exists(value)) fn.Ribbon.QuickAccessToolbar.Tools.AddTool(value);
                }
            }

            // Set toggle state to correct value. Since the menu is loaded before the user settings, we need to manually update the toggle
            // state of the DisplayUIRibbon tool.
            dt = appCategory.GetValue<bool>("Ribbon", GlobalConfig.DefaultRibbonState);
            ((StateButtonTool)fn.Tools["UIRibbon"]).Checked = dt;
            ((StateButtonTool)fn.Tools["UIToolBars"]).Checked = dt;
        }

        /// <summary>
        /// Restores the user settings of each toolbar
        /// </summary>
        private void RestoreToolbars(CyConfigCategory cyCat)
        {
            // Reads Toolbar:0 upwards and stops at the first missing index or after 100. A stored
            // key with no matching toolbar passes null, which RestoreToolbar ignores, and an error
            // on one toolbar is logged without stopping the rest.
            if (cyCat == null)
                return;

            for (int i = 0; i < 100; i++)
            {
                string key = "Toolbar:" + i.ToString();
                CyConfigCategory category = cyCat.Categories[key, false];

                if (category == null)
                    break;

                try
                {
                    string  toolbarKey = category.GetValue<string>("Key", string.Empty);

                    UltraToolbar toolbar = null;
                    if (fn.Toolbars.Exists(toolbarKey))
                        toolbar = fn.Toolbars[toolbarKey];

                    RestoreToolbar(toolbar, category, false);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
            }
        }

        /// <summary>
        /// Restores the user settings of a toolbar
        /// </summary>
        void RestoreToolbar(UltraToolbar toolbar, CyConfigCategory cyCat, bool bVisible)
        {
            // Nothing is restored while dt is true or the toolbar is null. Missing values fall
            // back to an empty point and size, position 0 and row and column 0. Visible is forced
            // on when bVisible is true; otherwise the stored value is used, true by default.
            if (dt) return;
            if (toolbar == null) return;
            try
            {
                toolbar.FloatingLocation = cyCat.GetValue<Point>("FloatingLocation", Point.Empty);
                toolbar.FloatingSize = cyCat.GetValue<Size>("FloatingSize", Size.Empty);
                toolbar.DockedPosition = (DockedPosition)(cyCat.GetValue<int>("DockedPosition", (int)0));
                toolbar.DockedRow = cyCat.GetValue<int>("DockedRow", 0);
                toolbar.DockedColumn = cyCat.GetValue<int>("DockedColumn", 0);
                toolbar.Visible = bVisible || cyCat.GetValue<bool>("Visible", true);
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Save user configuration
        /// </summary>
        private void SaveUserSettings()
        {
            // The category is created if it does not exist yet.
            CyConfigCategory appCategory = GlobalConfig.Categories[MDIParentPath, true];
            if (appCategory == null) return;

            ListTool mruTool = fn.Tools["MRUFiles"] as ListTool;
            if (mruTool == null || mruTool.ListToolItems == null) return;

            // Clears the options of the category; the numbered MRU and toolbar entries are
            // sub-categories and are overwritten in place by index.
            appCategory.Options.Clear();

            int i = 0;
            // MRU items are written as MRUFile:0, MRUFile:1 and so on in list order, the layout
            // LoadUserSettings reads back.
            foreach (ListToolItem item in mruTool.ListToolItems)
            {
                string key = "MRUFile:" + i.ToString();
                CyConfigCategory category = appCategory.Categories[key, true];
                if (category == null) break;
                category.SetValue("Key", item.Key);
                category.SetValue("Text", item.Text);
                i++;
            }

            // Save toolbar settings
            if (dt == false) SaveToolbars(appCategory);

            // Save settings of type bool
            appCategory.SetValue("TabbedMdiManager", this.es.Enabled);
            // This Ribbon value is what LoadUserSettings reads back into dt and into the UIRibbon
            // and UIToolBars check states; the toolbar layout above is only written while dt is
            // false, matching the check in RestoreToolbar.
            appCategory.SetValue("Ribbon", dt);

            // Save Toolbars QuikAccessToolbar
            CyConfigCategory quicAccessCategory = appCategory.Categories["QuickAccessToolbar", true];
            // Quick access tools are stored by position as options named 0, 1, 2 and so on, each
            // holding a tool key; loading adds them in option order.
            quicAccessCategory.Options.Clear();

            for (i = 0; i < fn.Ribbon.QuickAccessToolbar.Tools.Count; i++)
            {
                quicAccessCategory.SetValue(i.ToString(), fn.Ribbon.QuickAccessToolbar.Tools[i].Key);
            }

            // Changes are persisted before the MRU and favourite paths are written through
            // IOManager.
            GlobalConfig.UserConfig.PersistChanges();

            // Save MRU and Fav Paths
            IOManager.WriteMRUPaths(appCategory);
            IOManager.WriteFavPaths(appCategory);

			string dockManagerPath = Path.Combine(GlobalConfig.GetLocalStoragePath(CyConfigStorageType.ApplicationLocalSettingsFolder, true), "DockManager.xml");
        }

        /// <summary>
        /// Saves the settings of each toolbar
        /// </summary>
        private void SaveToolbars(CyConfigCategory cyCat)
        {
            // i counts toolbars in collection order and is advanced in finally. A toolbar whose
            // save fails therefore still uses up its slot, and later toolbars keep the index
            // GetToolbarCategory computes for them.
            int i = 0;

			ToolbarsCollection.ToolbarEnumerator enumerator = fn.Toolbars.GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    UltraToolbar toolbar = enumerator.Current;
                    try
                    {
                        string key = "Toolbar:" + i.ToString();
                        CyConfigCategory category = cyCat.Categories[key, true];
                        if (category == null) continue;
                        SaveToolbar(toolbar, category, true);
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
            finally
            {
                // The enumerator is disposed only if it implements IDisposable.
                IDisposable d = enumerator as IDisposable;
                if (d != null) d.Dispose();
            }
        }

        /// <summary>
        /// Saves the settings of a toolbar
        /// </summary>
        private void SaveToolbar(UltraToolbar toolbar, CyConfigCategory cyCat, bool bSaveVisibility)
        {
            // A null toolbar or category is skipped. DockedPosition is stored as int, matching the
            // cast in RestoreToolbar, and Visible is only stored when bSaveVisibility is true.
            if (toolbar == null || cyCat == null) return;
            try
            {
                cyCat.SetValue("Key", toolbar.Key);
                cyCat.SetValue("DockedPosition", (int)toolbar.DockedPosition);
                cyCat.SetValue("DockedColumn", toolbar.DockedColumn);
                cyCat.SetValue("DockedRow", toolbar.DockedRow);
                cyCat.SetValue("FloatingLocation", toolbar.FloatingLocation);
                cyCat.SetValue("FloatingSize", toolbar.FloatingSize);
                if (bSaveVisibility) cyCat.SetValue("Visible", toolbar.Visible);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

		private CyConfigCategory GetToolbarCategory(UltraToolbar toolbar, bool create)
		{
			// The toolbar's position in the collection gives its category name; for the third
			// toolbar num is 2, so the name is Toolbar:2. If the toolbar is not found, num ends
			// equal to the toolbar count, one past the last saved index.
			int num = 0;
			ToolbarsCollection.ToolbarEnumerator enumerator = fn.Toolbars.GetEnumerator();
			UltraToolbar ultraToolbar;
			try
			{
				while (enumerator.MoveNext())
				{
					ultraToolbar = enumerator.Current;
					if (ultraToolbar == toolbar)
					{
						break;
					}
					num++;
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null) disposable.Dispose();
			}
			CyConfigCategory toolbarCategory;
			try
			{
				// With create false, a missing MDIParentPath or Toolbar category yields null; any
				// exception is logged and also yields null.
				CyConfigCategory appCategory = GlobalConfig.Categories[MDIParentPath, create];
				if (appCategory == null)
				{
					return null;
				}
				string name = "Toolbar:" + num.ToString();
				toolbarCategory = appCategory.Categories[name, create];
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				toolbarCategory = null;
			}
			return toolbarCategory;
		}

		private void SetTabbedMdiEnabled(bool enabled)
		{
			// The TabbedMDI check state is read back from es.Enabled after it is set, keeping the
			// button in step. A missing TabbedMDI tool, or one that is not a state button, is
			// ignored.
			this.es.Enabled = enabled;
			StateButtonTool stateButtonTool = this.fn.Tools["TabbedMDI"] as StateButtonTool;
			if (stateButtonTool != null)
			{
				stateButtonTool.Checked = this.es.Enabled;
			}
		}
	}
}
