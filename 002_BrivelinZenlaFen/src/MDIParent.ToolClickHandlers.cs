/*
 * Routes clicks on toolbar, menu and ribbon tools of the MDI parent window to the code registered
 * for them, with one bool-returning method per kind of tool. Each method first works out where the
 * clicked tool lives by climbing its owner chain (toolbar, popup menu or ribbon group). It then
 * looks up registered data by the tool's Key in collections held as fields of this partial class
 * and calls the handler it finds, passing the active MDI child as an IView, which is null when no
 * child is active or the child is not a view. The methods do not call each other; they share only
 * those fields and the Key conventions the lookups rely on.
 */
using System;
using System.Text;

// use as new alias 
using Language = System.Globalization.CultureInfo; 

using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;
using System.Collections.Generic;

using Brivelin.CyCore;
using Brivelin.CyCore.PlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Win32;
using Brivelin.PrilaZo.Configuration;

using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;


namespace Brivelin.ZenlaFen
{
    /// <summary>
    /// This class is the outer mdi container window.
    /// It's used to combine toolbars and tools in a form layout.
    /// Every plug-in merges his commands here and could handle events.
    /// </summary>

    public partial class MDIParent : Form, IMDIParent
    {
        #region Handler for UpdateToolbar event related child form toolbar instance
        /// <summary>
        /// Resolves a click on a tool in the "Modification" toolbar, in one of its menus or in a
        /// ribbon group, and forwards it to the left- or right-click handler stored in the tool's
        /// ToolsData. It returns true only on the early exits for the category list and its
        /// entries, or when no category or no data is found. After a handler has been dispatched it
        /// returns false.
        /// </summary>
        private bool HandleModificationToolClick(ToolBase tool, MouseButtons button)
        {
            // With no tool there is nothing to resolve.
            if (tool == null) return false;

            //-------------------------------------------------------------
            // first see if it's really a PlugIn tool

            UltraToolbar toolbar = null;
            // Either toolbar or ribbonGroup ends up set, and later branches depend on which one it
            // is.
            RibbonGroup ribbonGroup = null;

            IView view = ActiveMdiChild as IView;

            if (tool.OwnerIsToolbar)
            {
                toolbar = tool.Owner as UltraToolbar;
            }
            else if (tool.OwnerIsMenu) // this is valid for a lot tools that has sub menues, in effect of all application menus (application button - drop down menu)
            {
                ToolBase rootTool = tool;

                // Climbs from a nested menu item up to the top-level popup. For example, for a
                // button inside a submenu of a popup that sits on a toolbar, the walk goes button,
                // then submenu, then popup, and stops there because the popup's owner is not a
                // menu.
                while (rootTool != null && rootTool.Owner != null && rootTool.OwnerIsMenu)
                {
                    rootTool = rootTool.Owner as ToolBase;
                }

                if (rootTool != null)
                {
                    // The root popup may sit on a toolbar or, failing that, in a ribbon group.
                    toolbar = rootTool.Owner as UltraToolbar;
                    if (toolbar == null)
                    {
                        ribbonGroup = rootTool.Owner as RibbonGroup;
                    }
                }
            }
            else if (tool.OwnerIsRibbonGroup)
            {
                ToolBase groupTool = tool;

                // Walks up through any menus until it reaches the tool that the ribbon group owns
                // directly.
                while (groupTool != null && groupTool.Owner != null && groupTool.OwnerIsMenu)
                {
                    groupTool = groupTool.Owner as ToolBase;
                }

                if (groupTool != null)
                {
                    ribbonGroup = groupTool.Owner as RibbonGroup;
                }
            }
            else
            {
                // Tools owned by anything other than a toolbar, menu or ribbon group are not
                // handled here.
                return false;
            }
            // Because && binds tighter than ||, this exits when neither an owner toolbar nor a
            // ribbon group was found, or when a toolbar was found whose Key is not "Modification".
            // A ribbon group with no toolbar passes through.
            if (ribbonGroup == null && toolbar == null || toolbar != null && toolbar.Key != "Modification") return false;

            // displaying of the list modification category! only for click of the plugin category
            if (ribbonGroup == null && tool.Key == "ModificationCategories")
            {
                // A click on the category list tool itself only opens the list, so it is reported
                // as handled without dispatching anything.
                return true;
            }

            // for the modification categories tool, merge main toolbar-specific categories
            if (tool.OwnerIsMenu && ((ToolBase)tool.Owner).Key == "ModificationCategories")
            {
                // plug-in menu toolbar image (static)
                el.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
                // The chosen category's image and caption are copied onto el so that it shows the
                // current selection.
                el.SharedProps.Caption = tool.SharedProps.Caption;

                // retrieve ribbon group data!
                v categoryTools = null;
                // Linear search over db for the first entry whose key tool has the same Key as the
                // clicked category.
                foreach (KeyValuePair<ToolBase, v> categoryEntry in db)
                {
                    if (categoryEntry.Key.Key == tool.Key)
                    {
                        categoryTools = categoryEntry.Value;
                        break;
                    }
                }
                if (categoryTools != null)
                {
                    // Each tool listed for the category is looked up by Key in eh.Tools and made
                    // visible. Tools that are not found there are skipped.
                    foreach (KeyValuePair<ToolBase, ToolsData> toolEntry in categoryTools)
                    {
                        // trick to set all other commands equal visibility
                        ToolBase mainTool = eh.Tools[toolEntry.Key.Key];
                        if (mainTool != null)
                        {
                            mainTool.InstanceProps.Visible = DefaultableBoolean.True;
                        }
                    }
                }

                // done
                return true;
            }

            //-------------------------------------------------------------
            // PlugIn command toolbars

            ToolBase categoryTool = null;
            //-------------------------------------------------------------
            // determine the PlugIn category tool for the toolbar tool in every case

            // ...with a pull-down menu designed toolbar... 
            if (toolbar != null)
            {
                // In the toolbar case, the category is the first checked StateButtonTool in
                // el.Tools, so only one checked button is expected.
                foreach (ToolBase candidate in el.Tools)
                {
                    StateButtonTool checkedButton = candidate as StateButtonTool;
                    if (checkedButton != null && checkedButton.Checked)
                    {
                        categoryTool = checkedButton;
                        break;
                    }
                }
            }
            else // ...or some other tool in an main application menu
            {
                // A tool inside a menu is matched through its menu's Key with "Menu" removed. For
                // example, an owner keyed "XMenu" matches a candidate keyed "X"; Replace removes
                // every occurrence of "Menu", not only a trailing one.
                ToolBase ownerTool = tool.Owner as ToolBase;
                if (ownerTool != null)
                {
                    foreach (ToolBase candidate in el.Tools)
                    {
                        if (ownerTool.Key.Replace("Menu", "") == candidate.Key)
                        {
                            if (candidate is StateButtonTool menuButton)
                            {
                                categoryTool = menuButton;
                                break;
                            }
                        }
                    }
                }
                else
                {
                    // ...or ribbon drop down window toggle button - of course we need a very fuzzy fallback for the edit wizards that uses a different key
                    RibbonGroup ownerGroup = tool.Owner as RibbonGroup;
                    // The ribbon group fallback only matches when the group Key is "EditWizards".
                    // The candidate is compared against the localized resource string
                    // strEditingToolbar, so it depends on the current UI culture.
                    foreach (ToolBase candidate in el.Tools)
                    {
                        if (ownerGroup.Key == "EditWizards" && candidate.Key == ResourceHelper.GetString("strEditingToolbar"))
                        {
                            if (candidate is StateButtonTool wizardButton)
                            {
                                categoryTool = wizardButton;
                                break;
                            }
                        }
                    }
                }
                // home, insert, format, design...
                if (categoryTool == null)
                {
                    // No matching category state button here means the tool belongs to an ordinary
                    // ribbon tab, which this method leaves to others.
                    return false;
                }
            }
            // Only the toolbar branch can arrive here with null, because the other branch has
            // already returned false.
            if (categoryTool == null)
            {
                // can't identify the tool or something wrong with the Guids (ID changed, tool not removed earlier)
                return true;
            }


            //-------------------------------------------------------------
            // retrieve real PlugIn tool data

            v pluginTools = null;
            // Finds the tool table that db holds for the resolved category tool, matching by Key.
            foreach (KeyValuePair<ToolBase, v> pluginEntry in db)
            {
                if (pluginEntry.Key.Key == categoryTool.Key)
                {
                    pluginTools = pluginEntry.Value;
                    break;
                }
            }

            // A category with no table ends handling as consumed, without any dispatch.
            if (pluginTools == null)
            {
                // typically there is no ribbon data at all...
                return true;
            }

            ToolsData toolsData = null;
            // toolId is never reassigned, so the handlers below always receive Guid.Empty.
            Guid toolId = Guid.Empty;
            // Matches the clicked tool by Key within the category's table. If there is no match,
            // toolsData stays null and the method falls through to return false.
            foreach (KeyValuePair<ToolBase, ToolsData> pluginTool in pluginTools)
            {
                if (pluginTool.Key.Key == tool.Key)
                {
                    toolsData = pluginTool.Value;
                    break;
                }
            }

            //----------
            if (toolsData != null)
            {
                // Left and right buttons dispatch separately, and a middle click dispatches
                // nothing. The CategoryToolsData argument is cast to null so that the intended fs
                // overload is chosen.
                if (button == MouseButtons.Left)
                {
                    if (toolsData.ToolClickHandler != null)
                    {
                        // stage II: call event handler method
                        fs(toolsData.ToolClickHandler, view, toolId, (CategoryToolsData)null, toolsData);
                    }
                }
                else if (button == MouseButtons.Right)
                {
                    if (toolsData.ToolRightClickHandler != null)
                    {
                        // stage II: call event handler method
                        fs(toolsData.ToolRightClickHandler, view, toolId, (CategoryToolsData)null, toolsData);
                    }
                    else
                    {
                        // Without a right-click handler, fs is called with only the tool data and
                        // a null category.
                        fs(toolsData, (CategoryToolsData)null);
                    }
                }

                // group with state button always popped up...
                if (tool.OwnerIsRibbonGroup && tool is StateButtonTool)
                {
                    ((StateButtonTool)tool).InitializeChecked(false);
                }
            }

            // False is returned even after a handler has run.
            return false;
        }
        /// <summary>
        /// Dispatches clicks on menu entries and ribbon buttons to the MenuEntry or PlugInMenuEntry
        /// click handlers. Tools owned directly by a toolbar only report whether that toolbar is
        /// the same instance as ei.
        /// </summary>
        private bool HandleMenuEntryClick(ToolBase tool)
        {
            if (tool == null) return false;

            UltraToolbar toolbar = null;
            if (tool.OwnerIsToolbar)
            {
                toolbar = tool.Owner as UltraToolbar;
                // A reference comparison. Nothing is dispatched for toolbar tools.
                return toolbar == ei;
            }

            //-------------------------------------------------------------
            // ribbon button
            MenuEntry menuEntry;
            IView view;
            bool isChecked;
            StateButtonTool stateButton;
            // For ribbon tools, each group in ds is tried in order: first as a MenuEntry with a
            // ClickHandler, then as a PlugInMenuEntry with an EventHandler. The first hit wins.
            if (tool.OwnerIsRibbonGroup)
            {
                // search for menu entry in list
                foreach (RibbonGroupData groupData in ds)
                {
                    menuEntry = groupData.FindMenuEntry(tool.Key);
                    if (menuEntry != null && menuEntry.ClickHandler != null)
                    {
                        // stage II: call event handler method
                        view = ActiveMdiChild as IView;
                        isChecked = false;
                        stateButton = tool as StateButtonTool;
                        if (stateButton != null)
                        {
                            // The handler receives the button's checked state, which is false for
                            // tools that are not state buttons.
                            isChecked = stateButton.Checked;
                        }
                        menuEntry.ClickHandler(view, menuEntry.EntryID, isChecked);
                        return true;
                    }
                    PlugInMenuEntry plugInEntry = groupData.FindPlugInMenuEntry(tool.Key);
                    if (plugInEntry != null && plugInEntry.EventHandler != null)
                    {
                        // PlugIns can handle a copy of this button thats isn't inserted into the ribbon group collection with "InstanceOf"
                        view = ActiveMdiChild as IView;
                        // Plug-in entries receive only the view and their own Key, with no checked
                        // state.
                        plugInEntry.EventHandler(view, plugInEntry.Key);
                        return true;
                    }
                }
            }
            //-------------------------------------------------------------
            // main application and other pull down menus
            else if (tool.OwnerIsMenu || tool.OwnerIsRibbonGroup)
            {
                // Ribbon-group tools were handled by the branch above, so only menu-owned tools
                // reach this walk up to the top-level popup.
                ToolBase rootTool = tool;

                while (rootTool != null && rootTool.Owner != null && rootTool.OwnerIsMenu)
                {
                    rootTool = rootTool.Owner as ToolBase;
                }

                if (rootTool != null)
                {
                    toolbar = rootTool.Owner as UltraToolbar;
                }
                // Only menus whose root popup sits on the toolbar ei are dispatched here.
                if (toolbar != ei) return false;

                // The root must be a PopupMenuTool because its Key is matched against menuID
                // below.
                PopupMenuTool rootMenu = rootTool as PopupMenuTool;
                if (rootMenu == null)
                {
                    return false;
                }

                // Finds the dh entry whose menuID, as a string, equals the root popup's Key. If
                // that entry has no handler for the tool, the search continues with the remaining
                // entries.
                foreach (ab menuData in dh)
                {
                    if (menuData != null && menuData.menuID.ToString() == rootMenu.Key)
                    {
                        // stage II: call event handler method
                        MenuEntry foundEntry = menuData.FindTool(tool);
                        if (foundEntry != null && foundEntry.ClickHandler != null)
                        {
                            view = ActiveMdiChild as IView;
                            isChecked = false;
                            stateButton = tool as StateButtonTool;
                            if (stateButton != null)
                            {
                                isChecked = stateButton.Checked;
                            }
                            foundEntry.ClickHandler(view, foundEntry.EntryID, isChecked);
                            return true;
                        }
                    }
                }
            }

            // False means no entry with a handler was found.
            return false;
        }

        #endregion

        #region Settings menu wrapper (more tools in one category)
        /// <summary>
        /// Applies show/hide state to toolbars: a "ShowAllToolbars" or "HideAllToolbars" tool sets
        /// all of them at once, and a "ToolbarMenu" state button toggles one. Each changed toolbar
        /// is passed to fs and then to fu together with the category that fs returned.
        /// </summary>
        private bool HandleToolbarVisibilityClick(ToolBase tool)
        {
            CyConfigCategory category;
            StateButtonTool menuButton;
            string toolbarKey;
            UltraToolbar targetToolbar;
            CyConfigCategory targetCategory;

            // Both keys share this branch; the Visible value is true only for "ShowAllToolbars".
            if (tool.Key == "ShowAllToolbars" || tool.Key == "HideAllToolbars")
            {
                foreach (UltraToolbar toolbar in fn.Toolbars)
                {
                    // The main menu bar is always left as it is.
                    if (toolbar.Key == "MainMenubar")
                    {
                        continue;
                    }
                    toolbar.Visible = tool.Key == "ShowAllToolbars";
                    category = fs(toolbar, true);
                    fu(toolbar, category, true);
                }
                return true;
            }

            // The toolbar key is taken from the button key. For example, "ToolbarMenuX" targets
            // the toolbar keyed "X".
            if (tool.Key.StartsWith("ToolbarMenu"))
            {
                menuButton = tool as StateButtonTool;
                if (menuButton == null)
                {
                    return false;
                }
                toolbarKey = menuButton.Key.Replace("ToolbarMenu", "");

                targetToolbar = null;
                // Exists is checked before indexing, so unknown keys return false instead of
                // failing on the lookup.
                if (fn.Toolbars.Exists(toolbarKey))
                {
                    targetToolbar = fn.Toolbars[toolbarKey];
                }
                if (targetToolbar == null)
                {
                    return false;
                }

                // The button's Checked state, already toggled by the click, decides whether the
                // toolbar is shown.
                targetToolbar.Visible = menuButton.Checked;
                targetCategory = fs(targetToolbar, true);
                fu(targetToolbar, targetCategory, true);
                return true;
            }

            // Keys that match neither pattern are not handled here.
            return false;
        }
        #endregion

        #region Handling tool clicks - get tool within a menu or directly from toolbar container
        /// <summary>
        /// Finds the PlugInMenuEntry for a clicked menu item or ribbon tool and runs its
        /// EventHandler, catching any exception it throws. The collection searched is chosen by the
        /// Key of the outermost owning menu, or by the PlugIn ribbon tab.
        /// </summary>
        private bool HandlePlugInMenuClick(ToolBase tool)
        {
            if (tool == null) return false;

            string key = tool.Key;
            // Lookups are by Key, so a tool with no key cannot match anything.
            if (string.IsNullOrEmpty(key)) return false;

            PlugInMenuEntry entry = null;

            PopupMenuTool menu = tool.OwningMenu;
            if (menu == null)
            {
                // Without an owning menu, the tool is resolved only when it sits in a ribbon group
                // on the PlugIn tab. Any other group leaves both menu and entry null, which leads
                // to false.
                RibbonGroup ribbonGroup = tool.OwningRibbonGroup;
                if (ribbonGroup == null) return false;


                // in case if the ribbon tab contains menu entries instead of tools we have to retrieve the menu entry from plug-in main menu
                if (ribbonGroup.Tab.Key == ApplicationRibbonTabs.PlugIn.ToString() &&
                    cz != null)
                {
                    entry = cz.GetByKey(key) as PlugInMenuEntry;
                }
            }
            else
            {
                // Climbs to the outermost menu, whose Key selects the collection to search.
                while (menu.OwningMenu != null)
                {
                    menu = menu.OwningMenu;
                }
            }

            //--
            if (menu != null || entry != null)
            {
                #region find out

                //--
                if (entry == null)
                {
                    // When entry is null at this point, menu cannot be null, because the ribbon
                    // path only reaches here after setting entry.
                    if (menu.Key == "OutputMenu")
                    {
                        if (cy == null) return false;
                        entry = cy.GetByKey(key) as PlugInMenuEntry;
                    }
                    else if (menu.Key == "HelpMenu" || menu.Key == "PlugInHelp")
                    {
                        if (cz == null) return false;
                        entry = cz.GetByKey(key) as PlugInMenuEntry;
                    }
                    else if (menu.Key == "FileMenu")
                    {
                        if (cv == null) return false;
                        entry = cv.GetByKey(key) as PlugInMenuEntry;
                    }
                    else if (menu.Key == "ViewMenu")
                    {
                        if (cw == null)
                        {
                            return false;
                        }
                        entry = cw.GetByKey(key) as PlugInMenuEntry;
                    }
                    else if (menu.Key == "Settings" && !menu.OwnerIsApplicationMenuArea)
                    {
                        if (cx == null)
                        {
                            return false;
                        }
                        entry = cx.GetByKey(key) as PlugInMenuEntry;
                    }
                    else if (menu.OwnerIsApplicationMenuArea)
                    {
                        // The application menu tries cv first and then cw, and returns false if
                        // neither has the key.
                        if (cv != null)
                        {
                            entry = cv.GetByKey(key) as PlugInMenuEntry;
                        }
                        if (entry == null && cw != null)
                        {
                            entry = cw.GetByKey(key) as PlugInMenuEntry;
                        }
                        if (entry == null)
                        {
                            return false;
                        }
                    }
                }



                // Menus keyed differently from those above leave entry null and end at the final
                // false.
                if (entry != null && entry.EventHandler != null)
                {
                    #region safety mechanism
                    // PlugIn exceptions are caught and reported here
                    try
                    {
                        // The handler receives the active child as an IView, which may be null,
                        // together with the entry's Key.
                        entry.EventHandler(ActiveMdiChild as IView, entry.Key);
                    }
                    catch (Exception ex)
                    {
                        // source of exception
                        string source = ResourceHelper.GetString("strUnknown");
                        // The message names the plug-in when it has a name, and otherwise uses the
                        // localized "unknown" text.
                        if (entry.PlugIn != null && entry.PlugIn.Name != null)
                        {
                            source = entry.PlugIn.Name;
                        }

                        string title = ResourceHelper.GetString("strPlugInExceptionTitle");
                        // The format string receives, in order, the source, the exception message
                        // and the stack trace.
                        string message = string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), source, ex.Message, ex.StackTrace);

                        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);

                        Logging.Log(this, message, LoggingType.Error);
                    }
                    #endregion

                    // Returns true even when the handler threw, because the error has already been
                    // shown and logged.
                    return true;
                }
                #endregion
            }
            return false;
        }

        ///<summary>Get language from state button - settings toolbar! Note: don't call the click event by itself (not responsible for old states of others)</summary>
        private bool HandleLanguageClick(StateButtonTool tool)
        {
            // Only buttons that exist in the "Language" popup are handled, and their Key must be a
            // culture name. Otherwise the CultureInfo constructor throws.
            if (tool != null)
            {
                PopupMenuTool languageMenu = fn.Tools["Language"] as PopupMenuTool;
                if (languageMenu != null && languageMenu.Tools.Exists(tool.Key))
                {
                    // The normalized culture name is what gets stored, not the raw Key.
                    Language culture = new Language(tool.Key);
                    // set value in current section
                    RegistryAccess.SetStringRegistryValue("Language", culture.Name);

                    // get state button from Tag
                    StateButtonTool previousButton = languageMenu.Tools[languageMenu.Tag.ToString()] as StateButtonTool;
                    // The menu's Tag must already hold the Key of the checked button. That button
                    // is unchecked by hand so that only one language remains checked.
                    if (previousButton != null)
                    {
                        previousButton.Checked = false; // thats why it needs a state button
                    }
                    tool.Checked = true;
                    // The new Key is stored in Tag so that the next click can find this button.
                    languageMenu.Tag = tool.Key;

                    // The restart notice appears only when a previous button was found and a
                    // different language was chosen.
                    if (previousButton != null && tool.Key != previousButton.Key)
                    {
                        MessageBox.Show(ResourceHelper.GetString("strRestartNeeded"), VersionResources.Caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    // Only the calling thread's UI culture changes; this affects resources loaded
                    // on that thread afterwards.
                    Thread.CurrentThread.CurrentUICulture = new Language(tool.Key);
                    return true;
                }
            }
            return false;
        }
        #endregion

        #region Handling tool clicks of PlugIn tools
        /// <summary>
        /// Runs the left- or right-click handler of a plug-in tool found in di by the tool's Key.
        /// </summary>
        private bool HandlePlugInToolClick(ToolBase tool, MouseButtons button)
        {
            if (tool == null) return false;

            //-------------------------------------------------------------
            // retrieve real PlugIn tool data
            ToolsData toolsData = null;
            // Linear search over di for the first pair whose non-null key equals the tool Key.
            foreach (KeyValuePair<string, ToolsData> toolEntry in di)
            {
                if (toolEntry.Key != null && toolEntry.Key == tool.Key)
                {
                    toolsData = toolEntry.Value;
                    break;
                }
            }


            //----------
            if (toolsData != null)
            {
                // The tool Key must also equal the string form of ToolID. For example, a tool
                // added under a different key is ignored even if di holds data for it.
                if (tool.Key == toolsData.ToolID.ToString())
                {
                    IView view = ActiveMdiChild as IView; // could be null if no child form is active
                    if (button == MouseButtons.Left)
                    {
                        if (toolsData.ToolClickHandler != null)
                        {
                            // Handlers are always called with Guid.Empty as the id.
                            toolsData.ToolClickHandler(view, Guid.Empty);
                        }
                    }
                    else if (button == MouseButtons.Right)
                    {
                        if (toolsData.ToolRightClickHandler != null)
                        {
                            toolsData.ToolRightClickHandler(view, Guid.Empty);
                        }
                    }
                    // True is returned for any button once the Key matches, even when no handler
                    // was called.
                    return true;
                }
            }
            return false;
        }
        #endregion
    }
}
