/*
 * These methods decide what a click on a tool of the Infragistics toolbars manager means and carry
 * out the matching action. Each one checks the tool's owner chain or key against a different kind
 * of registration: modification categories and their tools, main menu bindings and ribbon groups,
 * toolbar visibility entries, plug-in menu entry collections, language choices, view visibility
 * templates and tools stored by key. Handlers receive the active MDI child cast to IView, which is
 * null when no child is open or the child is not an IView. The shared maps and menus are read here
 * and filled elsewhere in the class.
 */
namespace Torvolio.ZenlaFen
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Windows.Forms;
    using System.Threading;
    using System.Globalization;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinDock;
    using Infragistics.Win.UltraWinStatusBar;
    using Infragistics.Win.UltraWinTabbedMdi;
    using Infragistics.Win.UltraWinToolbars;
    using Infragistics.Win.UltraWinEditors;
    using Infragistics.Win.UltraWinTabControl;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Licensing;
    using Torvolio.PrilaZo.Configuration;
    using Torvolio.PrilaZo.IO;
    using Torvolio.PrilaZo.Win32;
    using Torvolio.CyCore;
    using Torvolio.CyCore.PlugIn;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.ViewVisibilityTemplates;
    using Torvolio.CyGUI;
    using Torvolio.CyVisu;
    using System.Drawing;
    using System.Linq;

    public partial class MDIParent : Form, Torvolio.CyCore.IMDIParent
    {
        #region Private methods

        /// <summary>
        /// If tool is located in toolbar or menu or ribbon group category 'Modification' then perform action for it.
        /// </summary>
        /// <param name="p_Tool">Tool.</param>
        /// <param name="p_Button">Mouse button.</param>
        /// <returns>True when the click was handled as a category selection, false otherwise.</returns>
        private bool ProcessToolClick(ToolBase p_Tool, MouseButtons p_Button)
        {
            // A null tool has no owner to classify, so it is never treated as handled.
            if (p_Tool == null)
            {
                return false;
            }

            UltraToolbar parentToolbar = null;
            RibbonGroup parentRibbonGroup = null;

            // Read once up front and passed unchanged to whichever tool handler runs below; it may
            // be null.
            IView selectedView = this.ActiveMdiChild as IView;

            // The tool is classified by its owner kind: directly on a toolbar, inside a menu
            // (possibly nested), or directly on a ribbon group.
            if (p_Tool.OwnerIsToolbar)
            {
                parentToolbar = p_Tool.Owner as UltraToolbar;
            }
            else if (p_Tool.OwnerIsMenu)
            {
                ToolBase currentToolToCheck = p_Tool;

                // Climbs through nested popup menus until it reaches a tool whose owner is not a
                // menu. For an item in a submenu of a popup on a toolbar, the walk goes item, then
                // submenu, then popup, and the popup's owner is the toolbar.
                while (currentToolToCheck != null && currentToolToCheck.Owner != null && currentToolToCheck.OwnerIsMenu)
                {
                    currentToolToCheck = currentToolToCheck.Owner as ToolBase;
                }

                if (currentToolToCheck != null)
                {
                    // The topmost tool sits either on a toolbar or in a ribbon group; any other
                    // owner leaves both results null and the click is rejected below.
                    parentToolbar = currentToolToCheck.Owner as UltraToolbar;

                    if (parentToolbar == null)
                    {
                        parentRibbonGroup = currentToolToCheck.Owner as RibbonGroup;
                    }
                } 
            }
            else if (p_Tool.OwnerIsRibbonGroup)
            {
                ToolBase currentToolToCheck = p_Tool;

                // For a tool owned directly by a ribbon group, OwnerIsMenu is false, so the loop
                // body does not run and the owner is read from the tool itself.
                while (currentToolToCheck != null && currentToolToCheck.Owner != null && currentToolToCheck.OwnerIsMenu)
                {
                    currentToolToCheck = currentToolToCheck.Owner as ToolBase;
                }

                if (currentToolToCheck != null)
                {
                    parentRibbonGroup = currentToolToCheck.Owner as RibbonGroup;
                }
            }
            else
            {
                // Any other owner kind is not handled by this method.
                return false;
            }

            // The tool is not located on any ribbon group or toolbar that we have, this might be containing a Context
            // Menu E.g. Right Click Toolbar
            if (parentRibbonGroup == null && parentToolbar == null)
            {
                return false;
            }

            // Must be in plugin modification area so far.
            if (parentToolbar != null && parentToolbar.Key != "Modification")
            {
                // Only a toolbar keyed "Modification" qualifies; tools in ribbon groups pass this
                // check whatever the group's key.
                return false;
            }

            // A click on the category selector itself outside a ribbon group is consumed without
            // any action.
            if (parentRibbonGroup == null && p_Tool.Key == "ModificationCategories")
            {
                return true;
            }

            // Menu entry for ribbon group or for toolbar
            if (p_Tool.OwnerIsMenu && ((ToolBase)p_Tool.Owner).Key == "ModificationCategories")
            {
                // The category dropdown copies the chosen entry's small image and caption, so it
                // shows the current category.
                this.categoryMenu.SharedProps.AppearancesSmall.Appearance.Image =
                p_Tool.SharedProps.AppearancesSmall.Appearance.Image;
                this.categoryMenu.SharedProps.Caption = p_Tool.SharedProps.Caption;

                // Find the data for the tools created for this category.
                ToolCategoryEntries categoryTools = null;

                // Linear scan comparing the Key of each map key with the clicked entry's key; the
                // first match wins.
                foreach (var toolData in this.toolCategoryMap)
                {
                    if (toolData.Key.Key == p_Tool.Key)
                    {
                        categoryTools = toolData.Value;
                        break;
                    }
                }

                // Find corresponding toolbar for current category to display
                if (categoryTools != null)
                {
                    // Makes each tool of the chosen category visible on the document toolbar. Keys
                    // that the toolbar does not hold are skipped. Nothing here hides the tools of
                    // other categories.
                    foreach (var t in categoryTools)
                    {
                        var tempToolBase = this.documentToolbar.Tools[t.Key.Key];
                        if (tempToolBase != null)
                            tempToolBase.InstanceProps.Visible = DefaultableBoolean.True;
                    }
                }

                return true;
            }

            // From here the clicked tool is a tool inside a category, and the owning category
            // entry in categoryMenu must be found.
            ToolBase parentTool = null;

            if (parentToolbar != null)
            {
                // On the toolbar path the category is the state button currently checked in
                // categoryMenu; the first checked one wins.
                foreach (ToolBase toolToCheck in this.categoryMenu.Tools)
                {
                    StateButtonTool stateButton = toolToCheck as StateButtonTool;

                    if (stateButton != null && stateButton.Checked)
                    {
                        parentTool = stateButton;
                        break;
                    }
                }
            }
            else
            {
                // A tool in a menu is matched by its owner's key with every "Menu" removed. For
                // example, an owner keyed "XMenu" matches a category entry keyed "X".
                ToolBase toolToCheck = p_Tool.Owner as ToolBase;
                if (toolToCheck != null)
                {
                    foreach (ToolBase menuItem in this.categoryMenu.Tools)
                    {
                        if (toolToCheck.Key.Replace("Menu", "") == menuItem.Key)
                        {
                            StateButtonTool sbTool = menuItem as StateButtonTool;
                            if (sbTool != null)
                            {
                                parentTool = sbTool;
                                break;
                            }
                        }
                    }
                }
                else
                {
                    // A tool placed directly on a ribbon group maps only when the group is keyed
                    // "EditWizards". It then maps to the category entry whose key equals the
                    // localized "strEditingToolbar" string.
                    RibbonGroup ownerRibbonGroup = p_Tool.Owner as RibbonGroup;
                    
                    foreach (ToolBase menuItem in this.categoryMenu.Tools)
                    {
                        if (ownerRibbonGroup.Key == "EditWizards" && menuItem.Key == Torvolio.CyCore.ResourceHelper.GetString("strEditingToolbar"))
                        {
                            StateButtonTool sbTool = menuItem as StateButtonTool;
                            if (sbTool != null)
                            {
                                parentTool = sbTool;
                                break;
                            }
                        }
                    }
                }
                
                // On the menu and ribbon paths an unmatched category rejects the click. The
                // toolbar path instead reaches the check below.
                if (parentTool == null)
                    return false;
            }

            // Toolbar path with no checked category: the click is consumed without running
            // anything.
            if (parentTool == null)
            {
                return true;
            }

            ToolCategoryEntries plugInTools = null;

            // Second lookup in the same map, this time by category key, to get the tool entries
            // registered for that category.
            foreach (var toolData in this.toolCategoryMap)
            {
                if (toolData.Key.Key == parentTool.Key)
                {
                    plugInTools = toolData.Value;
                    break;
                }
            }

            // An unknown category also consumes the click without action.
            if (plugInTools == null)
            {
                return true;
            }

            ToolsData foundToolData = null;

            // Finds the ToolsData of the clicked tool within its category by comparing keys.
            foreach (var toolData in plugInTools)
            {
                if (toolData.Key.Key == p_Tool.Key)
                {
                    foundToolData = toolData.Value;
                    break;
                }
            }

            if (foundToolData != null)
            {
                //execute tools on signle left/right click.
                if (p_Button == MouseButtons.Left)
                {
                    if (foundToolData.ToolClickHandler != null)
                    {
                        this.InvokeToolClick(foundToolData.ToolClickHandler, selectedView, Guid.Empty,
                            null, foundToolData);
                    }
                }
                else if (p_Button == MouseButtons.Right)
                {
                    if (foundToolData.ToolRightClickHandler != null)
                    {
                        this.InvokeToolClick(foundToolData.ToolRightClickHandler, selectedView,
                            Guid.Empty,
                            null, foundToolData);
                    }
                    else
                    {
                        this.ShowRightClickError(foundToolData, null);
                    }
                }

                // Ribbon state buttons are reset to unchecked after the tool ran, so they do not
                // stay pressed.
                if (p_Tool.OwnerIsRibbonGroup &&
                    p_Tool is StateButtonTool)
                {
                    ((StateButtonTool)p_Tool).InitializeChecked(false);
                }
            }

            // Running a category tool still returns false; true only ever signals a category
            // selection or a consumed click.
            return false;
        }

        /// <summary>
        /// Checks if tool is located in toolbar or menu or ribbon group category other than 'Modification' and perform action for it.
        /// </summary>
        /// <param name="p_Tool">Tool.</param>
        /// <returns>True when tool belongs to any of the described conditions, false if otherwise.</returns>
        private bool InvokeMenuTool(ToolBase p_Tool)
        {
            if (p_Tool == null)
            {
                return false;
            }

            UltraToolbar parentToolbar = null;

            // Main menu entry
            if (p_Tool.OwnerIsToolbar)
            {
                parentToolbar = p_Tool.Owner as UltraToolbar;

                // Not plug-in menu entry
                return parentToolbar == this.mainMenubar;
            }

            // Plugin entry in ribbon group
            if (p_Tool.OwnerIsRibbonGroup)
            {
                // Each ribbon group is searched first for a MenuEntry, then for a PlugInMenuEntry,
                // under the tool key. The first group that yields an entry with a handler runs it
                // and stops the search.
                foreach (var ribbonGroup in this.ribbonGroups)
                {
                    MenuEntry menuEntry = ribbonGroup.FindMenuEntry(p_Tool.Key);
                    if (menuEntry != null && menuEntry.ClickHandler != null)
                    {
                        // A menu entry was clicked. Execute the command handler
                        IView view = this.ActiveMdiChild as IView;
                        // The selection flag passed to the handler is the Checked state of a state
                        // button; plain buttons always pass false.
                        bool selarction = false;
                        var temp = p_Tool as StateButtonTool;
                        if (temp != null)
                            selarction = temp.Checked;
                        menuEntry.ClickHandler.Invoke(view, menuEntry.EntryID, selarction);
                        return true;
                    }

                    PlugInMenuEntry plugInMenuEntry = ribbonGroup.FindPlugInMenuEntry(p_Tool.Key);
                    if (plugInMenuEntry != null && plugInMenuEntry.EventHandler != null)
                    {
                        // A menu entry was clicked. Execute the command handler
                        IView view = this.ActiveMdiChild as IView;
                        plugInMenuEntry.EventHandler.Invoke(view, plugInMenuEntry.Key);
                        return true;
                    }
                }

                // A ribbon tool without a handler in any group is not handled here.
                return false;
            }

            // Ribbon group menu entry
            if (p_Tool.OwnerIsMenu || p_Tool.OwnerIsRibbonGroup)
            {
                // Check to see if this is our menu item
                ToolBase currentToolToCheck = p_Tool;

                // Same upward walk as in ProcessToolClick, ending at the top-level popup of the
                // menu.
                while (currentToolToCheck != null && currentToolToCheck.Owner != null && currentToolToCheck.OwnerIsMenu)
                {
                    currentToolToCheck = currentToolToCheck.Owner as ToolBase;
                }

                if (currentToolToCheck != null)
                {
                    parentToolbar = currentToolToCheck.Owner as UltraToolbar;
                }

                // Only popups placed on the main menu bar are bound to menu entries.
                if (parentToolbar != this.mainMenubar)
                {
                    return false;
                }

                PopupMenuTool popupMenu = currentToolToCheck as PopupMenuTool;

                if (popupMenu == null)
                {
                    return false;
                }

                // Find which entry has been clicked
                foreach (MenuBinding menuStripEntry in this.menuBindings)
                {
                    if (menuStripEntry == null ||
                        menuStripEntry.menuID.ToString() != popupMenu.Key)
                    {
                        continue;
                    }

                    MenuEntry menuEntry = menuStripEntry.FindTool(p_Tool);
                    if (menuEntry != null && menuEntry.ClickHandler != null)
                    {
                        // A menu entry was clicked. Execute the command handler
                        IView view = this.ActiveMdiChild as IView;
                        bool selarction = false;
                        var temp = p_Tool as StateButtonTool;
                        if (temp != null)
                            selarction = temp.Checked;
                        menuEntry.ClickHandler.Invoke(view, menuEntry.EntryID, selarction);
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Shows or hides toolbars from the toolbar menu entries and stores their layout.
        /// </summary>
        /// <param name="p_Tool">Tool.</param>
        /// <returns>True when the tool was a toolbar visibility entry, false if otherwise.</returns>
        private bool ToggleToolbarVisibility(ToolBase p_Tool)
        {
            // p_Tool is dereferenced without a null check, so callers must pass a tool.
            if (p_Tool.Key == "ShowAllToolbars" || p_Tool.Key == "HideAllToolbars")
            {
                foreach (UltraToolbar toolbar in this.toolbarsManager.Toolbars)
                {
                    // The main menu bar is left out and keeps its visibility.
                    if (toolbar.Key == "MainMenubar")
                    {
                        continue;
                    }

                    toolbar.Visible = p_Tool.Key == "ShowAllToolbars";
                    // The layout is saved for each toolbar right after its visibility changes.
                    CyConfigCategory toolbarConfig = this.FindToolbarConfig(toolbar, true);
                    this.SaveToolbarLayout(toolbar, toolbarConfig, true);
                }

                return true;
            }

            // The remainder after the "ToolbarMenu" prefix is the toolbar key. For example,
            // "ToolbarMenuStandard" gives "Standard"; Replace removes every occurrence of the
            // prefix text, not only the leading one.
            if (p_Tool.Key.StartsWith("ToolbarMenu"))
            {
                StateButtonTool stateButton = p_Tool as StateButtonTool;

                if (stateButton == null)
                {
                    return false;
                }

                string toolbarKey = stateButton.Key.Replace("ToolbarMenu", "");
                UltraToolbar toolbar = null;

                // An unknown toolbar key makes the tool count as not handled.
                if (this.toolbarsManager.Toolbars.Exists(toolbarKey))
                {
                    toolbar = this.toolbarsManager.Toolbars[toolbarKey];
                }

                if (toolbar == null)
                {
                    return false;
                }

                // Visibility follows the button's Checked state after the click.
                toolbar.Visible = stateButton.Checked;
                CyConfigCategory toolbarConfig = this.FindToolbarConfig(toolbar, true);
                this.SaveToolbarLayout(toolbar, toolbarConfig, true);

                return true;
            }

            return false;
        }

        /// <summary>
        /// Executes the plug-in menu entry that belongs to the clicked tool.
        /// </summary>
        /// <param name="p_Tool">Tool.</param>
        /// <returns>True when a plug-in menu entry was executed, false if otherwise.</returns>
        private bool InvokePlugInMenuEntry(ToolBase p_Tool)
        {
            if (p_Tool == null)
            {
                return false;
            }

            string toolKey = p_Tool.Key;

            // Entries are found by key, so a tool without a key cannot match any of them.
            if (string.IsNullOrEmpty(toolKey))
            {
                return false;
            }

            PlugInMenuEntry plugInMenuEntry = null;
            // A tool with no owning menu must be in a ribbon group. Only groups on the Help tab
            // look up help entries; other groups leave the entry null and return false below.
            PopupMenuTool owningMenu = p_Tool.OwningMenu;

            if (owningMenu == null)
            {
                RibbonGroup owningRibbonGroup = p_Tool.OwningRibbonGroup;

                if (owningRibbonGroup == null)
                {
                    return false;
                }

                if (owningRibbonGroup.Tab.Key == ApplicationRibbonTabs.Help.ToString() && this.helpMenuEntries != null)
                {
                    plugInMenuEntry = this.helpMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                }
            }

            // Find the top level menu
            while (owningMenu != null && owningMenu.OwningMenu != null)
            {
                owningMenu = owningMenu.OwningMenu;
            }

            if (owningMenu == null && plugInMenuEntry == null)
            {
                return false;
            }

            // Dispatches by the top-level menu key to the matching entry collection; a null
            // collection returns false. An unknown key leaves the entry null, which returns false
            // further down.
            if (plugInMenuEntry == null)
            {
                if (owningMenu.Key == "OutputMenu")
                {
                    if (this.outputMenuEntries == null)
                        return false;
                    plugInMenuEntry = this.outputMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == "HelpMenu")
                {
                    if (this.helpMenuEntries == null)
                        return false;
                    plugInMenuEntry = this.helpMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == "PlugInHelp")
                {
                    // For "PlugInHelp" the tool key is used as a file path and started as a
                    // process. Any failure is swallowed, and the click counts as handled even when
                    // the file does not exist.
                    try
                    {
                        if (File.Exists(p_Tool.Key))
                        {
                            ProcessStartInfo startInfo = new ProcessStartInfo(p_Tool.Key);
                            Process.Start(startInfo);
                        }
                    }
                    catch
                    {
                        // The help file could not be opened.
                    }

                    return true;
                }
                else if (owningMenu.Key == "FileMenu")
                {
                    if (this.fileMenuEntries == null)
                        return false;
                    plugInMenuEntry = this.fileMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == "ToolsMenu")
                {
                    if (this.toolsMenuEntries == null)
                        return false;
                    plugInMenuEntry = this.toolsMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == "ViewMenu")
                {
                    if (this.viewMenuEntries == null)
                        return false;
                    plugInMenuEntry = this.viewMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                }
                else if (owningMenu.Key == "Settings" && !owningMenu.OwnerIsApplicationMenuArea)
                {
                    if (this.settingsMenuEntries == null)
                        return false;
                    plugInMenuEntry = this.settingsMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                }
                else if (owningMenu.OwnerIsApplicationMenuArea)
                {
                    if (this.fileMenuEntries != null)
                        plugInMenuEntry = this.fileMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                    if (plugInMenuEntry == null && this.viewMenuEntries != null)
                        plugInMenuEntry = this.viewMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                    if (plugInMenuEntry == null && this.settingsMenuEntries != null)
                        plugInMenuEntry = this.settingsMenuEntries.GetByKey(toolKey) as PlugInMenuEntry;
                    if (plugInMenuEntry == null)
                        return false;
                }
            }

            if (plugInMenuEntry == null || plugInMenuEntry.EventHandler == null)
            {
                return false;
            }

            // Exceptions from a plug-in handler are caught and reported, and the click still
            // counts as handled.
            try
            {
                plugInMenuEntry.EventHandler.Invoke(this.ActiveMdiChild as IView, plugInMenuEntry.Key);
            }
            catch (Exception ex)
            {
                // The name falls back to a localized "unknown" string when the entry has no
                // plug-in or the plug-in has no name.
                string plugInName = ResourceHelper.GetString("strUnknown");

                if (plugInMenuEntry.PlugIn != null && plugInMenuEntry.PlugIn.Name != null)
                {
                    plugInName = plugInMenuEntry.PlugIn.Name;
                }

                string title = ResourceHelper.GetString("strPlugInExceptionTitle");
                // The plug-in name, exception message and stack trace are passed as format
                // arguments in that order.
                string message = string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), plugInName, ex.Message, ex.StackTrace);

                MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                Logging.Log(this, message, LoggingType.Error);
            }

            return true;
        }

        private bool ApplyLanguageSelection(StateButtonTool p_ChangedStateButtonTool)
        {
            if (p_ChangedStateButtonTool == null)
                return false;
            // Only state buttons contained in the "Language" popup are handled; any other tool
            // returns false.
            PopupMenuTool languagePopupMenu = this.toolbarsManager.Tools["Language"] as PopupMenuTool;

            if (languagePopupMenu != null &&
                languagePopupMenu.Tools.Exists(p_ChangedStateButtonTool.Key))
            {
                // Save selected language to registry
                CultureInfo culture = new CultureInfo(p_ChangedStateButtonTool.Key);
                // The tool key is used as a culture name. The CultureInfo constructor throws for a
                // name it does not know, and the normalized culture.Name is what gets stored.
                RegistryAccess.SetStringRegistryValue("Language", culture.Name);

                // The popup's Tag holds the key of the currently selected language tool; that tool
                // is unchecked before the new one is checked.
                StateButtonTool toolToUpdate = languagePopupMenu.Tools[languagePopupMenu.Tag.ToString()] as StateButtonTool;

                if (toolToUpdate != null)
                {
                    // Unmark current language tool
                    toolToUpdate.Checked = false;
                }

                // Mark new language tool
                p_ChangedStateButtonTool.Checked = true;

                // Save new current language tool
                languagePopupMenu.Tag = p_ChangedStateButtonTool.Key;

                // The restart notice is shown only when the language really changed. Reselecting
                // the current language, or having no previous tool, shows nothing.
                if (toolToUpdate != null &&
                    p_ChangedStateButtonTool.Key != toolToUpdate.Key)
                {
                    MessageBox.Show(ResourceHelper.GetString("strRestartNeeded"),
                                    VersionResources.Caption,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information);
                }

                // Access ResourceHelper to change the language on the fly.
                Thread.CurrentThread.CurrentUICulture = new CultureInfo(p_ChangedStateButtonTool.Key);

                return true;
            }

            return false;
        }

        private bool ToggleViewVisibilityTemplate(ToolBase p_Tool)
        {
            Guid ToolGuid;

            // Tool keys that do not parse as a Guid are never templates; p_Tool must be non-null
            // because its Key is read first.
            if (!Guid.TryParse(p_Tool.Key, out ToolGuid))
            {
                return false;
            }

            // Only Guids registered as active template tools are forwarded; the settings class
            // handles the click itself.
            if (ViewVisibilityTemplateSettings.IsActiveTool(ToolGuid))
            {
                ViewVisibilityTemplateSettings.OnVisibilityItemClicked(p_Tool);

                return true;
            }

            return false;
        }

        private bool InvokeToolsDataClick(ToolBase p_ClickedTool, MouseButtons p_Button)
        {
            if (p_ClickedTool == null)
            {
                return false;
            }

            ToolsData toolData = null;
            // Find which entry has been clicked
            foreach (var toolmapped in this.toolDataByKey)
            {
                if (toolmapped.Key != null &&
                    toolmapped.Key == p_ClickedTool.Key)
                {
                    toolData = toolmapped.Value;
                    break;
                }
            }

            // The entry must also have a ToolID whose string form equals the clicked key,
            // otherwise the click is not handled here.
            if (toolData != null && p_ClickedTool.Key == toolData.ToolID.ToString())
            {
                IView selectedView = this.ActiveMdiChild as IView;

                //execute tools on signle left/right click.
                if (p_Button == MouseButtons.Left &&
                    toolData.ToolClickHandler != null)
                {
                    toolData.ToolClickHandler.Invoke(selectedView, Guid.Empty);
                }
                else if (p_Button == MouseButtons.Right &&
                         toolData.ToolRightClickHandler != null)
                {
                    toolData.ToolRightClickHandler.Invoke(selectedView, Guid.Empty);
                }

                return true;
            }

            return false;
        }
        #endregion
    }
}
