/*
 * Click dispatch for the main MDI window's Infragistics toolbars, menus and ribbon. Each private
 * handler takes the clicked ToolBase and uses its key and its chain of owners (toolbar, popup menu
 * or ribbon group) to decide whether the click is its own. It then calls the registered delegate,
 * changes toolbar visibility, switches the UI language or opens a file. A return of true means the
 * click was consumed, and false leaves it for other handling. The handlers share the form's lookup
 * state: the category map, the per-menu plug-in entry collections, the ribbon group data, the menu
 * registrations and the tools-by-key table.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.ViewVisibilityTemplates;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Win32;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;

using File = System.IO.File;

// ReSharper disable CheckNamespace
namespace Torvolio.ZenlaFen
// ReSharper restore CheckNamespace
{
	/// <summary>
	/// Provides main window for the CyOX
	/// </summary>    
	public partial class MDIParent : Form, IMDIParent
	{
		#region ToolbarEvents

		#region StandardToolbars

		/// <summary>
		/// Event handler that is called when the user clicks on a tool item
		/// </summary>
		/// <param name="e">given ToolBase of the tool wich is clicked</param>
		/// <param name="m">MouseButtons from the click event to determine if left or right click was used</param>
		/// <returns>true if tool is a standard tool, false if it's not a standard tool and can be processed</returns>
        private bool HandleToolClick(ToolBase e, MouseButtons m)
        {
            if (e == null)
                return false;

            // Exactly one of these ends up set when the click belongs to a category tool: the
            // toolbar for toolbar and menu tools, or the ribbon group for ribbon tools.
            UltraToolbar mainCatalogToolbar = null;
            RibbonGroup catalogGroup = null;
            IView view = ActiveMdiChild as IView;

            // For a menu item, the loop climbs from popup to popup until it reaches the top tool
            // whose owner is not a menu. That tool's owner decides whether the item sits on a
            // toolbar or in a ribbon group.
            if (e.OwnerIsToolbar)
                mainCatalogToolbar = e.Owner as UltraToolbar;
            else if (e.OwnerIsMenu)
            {
                ToolBase tempTool = e;
                while (tempTool != null && tempTool.Owner != null && tempTool.OwnerIsMenu)
                    tempTool = tempTool.Owner as ToolBase;

                if (tempTool != null)
                {
                    mainCatalogToolbar = tempTool.Owner as UltraToolbar;
                    if (mainCatalogToolbar == null)
                        catalogGroup = tempTool.Owner as RibbonGroup;
                }
            }
            else if (e.OwnerIsRibbonGroup)
            {
                // A tool owned by a ribbon group does not report OwnerIsMenu, so this loop does
                // not advance and the group is taken directly from e.Owner.
                ToolBase tempTool = e;
                while (tempTool != null && tempTool.Owner != null && tempTool.OwnerIsMenu)
                    tempTool = tempTool.Owner as ToolBase;

                if (tempTool != null)
                {
                    catalogGroup = tempTool.Owner as RibbonGroup;                    
                }

            }
            else
                return false;

            // Processing goes on only for tools under the "Modification" toolbar or under any
            // ribbon group. Clicks from every other toolbar are left to other handlers.
            if (catalogGroup == null && mainCatalogToolbar == null ||
                mainCatalogToolbar != null && mainCatalogToolbar.Key != "Modification")
                return false;

			// A click on the "ModificationCategories" popup itself, which only opens its dropdown,
			// is consumed without further action.
			if (catalogGroup == null && e.Key == "ModificationCategories")
			{
			    return true;
			}

			// An item picked inside the category popup selects a category. The popup's image and
			// caption are copied from the item, and every tool registered for that category is
			// made visible on the modification toolbar.
			if (e.OwnerIsMenu && ((e.Owner as ToolBase).Key == "ModificationCategories"))
			{
				this.categoryMenuTool.SharedProps.AppearancesSmall.Appearance.Image = e.SharedProps.AppearancesSmall.Appearance.Image;
				this.categoryMenuTool.SharedProps.Caption = e.SharedProps.Caption;

				ToolDataCollection toolHandler = null;

				// categoryToolMap is searched by tool key rather than by reference, so a different
				// ToolBase instance with the same key still matches.
				foreach (KeyValuePair<ToolBase, ToolDataCollection> h in this.categoryToolMap)
				{
					if (h.Key.Key == e.Key)
					{
						toolHandler = h.Value;
						break;
					}
				}

                if (toolHandler != null)
                {
                    // Tools are looked up on modificationToolbar by key. Keys that are missing
                    // there give null and are skipped. Tools outside the category are not hidden
                    // here.
                    foreach (KeyValuePair<ToolBase, ToolsData> kv in toolHandler)
                    {                        
                        ToolBase tempTool = this.modificationToolbar.Tools[kv.Key.Key];

                        if (tempTool != null)
                            tempTool.InstanceProps.Visible = DefaultableBoolean.True;
                    }
                }

                return true;
			}

			// The active category is found so that the clicked tool's ToolsData can be looked up
			// in that category's collection.
			ToolBase checkedTool = null;

			if (mainCatalogToolbar != null)
			{
			    // For a toolbar click, the category is the first StateButtonTool that is checked
			    // in the category popup.
			    foreach (ToolBase t in this.categoryMenuTool.Tools)
			    {
			        StateButtonTool sbt = t as StateButtonTool;

			        if (sbt != null)
			        {
			            if (sbt.Checked)
			            {
			                checkedTool = sbt;
			                break;
			            }
			        }
			    }
			}
			else
			{
				// A menu owner maps to a category by dropping "Menu" from its key. For example, an
				// owner key "EditMenu" matches category key "Edit".
				ToolBase tempTool = e.Owner as ToolBase;
				if (tempTool != null)
				{
					foreach (ToolBase t in this.categoryMenuTool.Tools)
					{
						if (tempTool.Key.Replace("Menu", "") == t.Key)
						{
						    StateButtonTool sbt = t as StateButtonTool;

						    if (sbt != null)
						    {
						        checkedTool = sbt;
						        break;
						    }
						}
					}
				}
				else
				{
				    // A tool owned directly by a ribbon group is matched only for group
				    // "EditWizards". That group maps to the category whose key equals the
				    // localized "strEditingToolbar" string. Any other group returns false.
				    RibbonGroup group = e.Owner as RibbonGroup;
				    
                    foreach (ToolBase t in this.categoryMenuTool.Tools)
				    {
				        if (group.Key == "EditWizards" && t.Key == Torvolio.CyCore.ResourceHelper.GetString("strEditingToolbar"))
				        {
				            StateButtonTool sbt = t as StateButtonTool;

				            if (sbt != null)
				            {
				                checkedTool = sbt;
				                break;
				            }                            
				        }				        
				    }

					if (checkedTool == null)
						return false;
				}
			}

			// A click with no active category, or whose category has no registered tools, is still
			// consumed and returns true.
			if (checkedTool == null)
                return true;

			ToolDataCollection ct = null;
			foreach (KeyValuePair<ToolBase, ToolDataCollection> h in this.categoryToolMap)
			{
				if (h.Key.Key == checkedTool.Key)
				{
					ct = h.Value;
					break;
				}
			}

			if (ct == null)
                return true;

			ToolsData currentTool = null;
			// The GUID passed to the click handlers is always Guid.Empty, because nothing in this
			// method assigns it.
			Guid currentGuid = Guid.Empty;

			foreach (KeyValuePair<ToolBase, ToolsData> kv in ct)
			{
				if (kv.Key.Key == e.Key)
				{
					currentTool = kv.Value;
					break;
				}
			}

			if (currentTool != null)
			{

			    // A left click runs the click handler. A right click runs the right-click handler,
			    // or opens the category tool edit form when no right-click handler is registered.
			    // Other buttons do nothing.
			    if (m == MouseButtons.Left)
			    {
			        if (currentTool.ToolClickHandler != null)
			        {
			            InvokeToolClickHandler(currentTool.ToolClickHandler, view, currentGuid, null, currentTool);
			        }
			    }
			    else if (m == MouseButtons.Right)
			    {
			        if (currentTool.ToolRightClickHandler != null)
			        {
			            InvokeToolClickHandler(currentTool.ToolRightClickHandler, view, currentGuid, null, currentTool);
			        }
                    else 
                        this.OnShowCategoryToolEditForm(currentTool,null);
			    }                

				// State buttons in a ribbon group are reset to unchecked after the click, so they
				// act like plain push buttons.
				if (e.OwnerIsRibbonGroup && e is StateButtonTool)
				{
					//ignore ribbongroup Button State
					((StateButtonTool)e).InitializeChecked(false);
				}
			}
			
			// This point returns false even after a handler ran, so the click remains available to
			// other handling.
			return false;
		}        

        /// <summary>
        /// Event handler that is called when the left mouse button is used on a tool item
        /// </summary>
        /// <param name="e">given ToolBase of the tool wich is clicked</param>
        /// <returns>true if tool is a standard tool, false if it's not a standard tool and can be processed</returns>
        private bool HandleMenuToolClick(ToolBase e)
        {
            if (e == null)
                return false;

            UltraToolbar mainCatalogToolbar = null;

            if (e.OwnerIsToolbar)
            {
                mainCatalogToolbar = e.Owner as UltraToolbar;

                // Tools placed directly on the main menu bar, which are the top-level menu
                // headers, are consumed without action.
                if (mainCatalogToolbar == this.mainMenuToolbar)
                    return true;
            }
            else if (e.OwnerIsRibbonGroup)
            {
                // Ribbon tools are searched in each RibbonGroupData in turn. A MenuEntry with a
                // click handler is tried before a plug-in menu entry, and the first match wins.
                foreach (RibbonGroupData rgd in this.ribbonGroupData)
                {
                    MenuEntry me = rgd.FindMenuEntry(e.Key);

                    if (me != null)
                    {
                        if (me.ClickHandler != null)
                        {
                            IView view = ActiveMdiChild as IView;

                            // Only state buttons report a checked state. Any other tool passes
                            // false.
                            bool state = false;
                            StateButtonTool sbt = e as StateButtonTool;
                            if (sbt != null)
                                state = sbt.Checked;

                            me.ClickHandler(view, me.EntryID, state);
                            return true;
                        }
                    }

                    PlugInMenuEntry plugME = rgd.FindPlugInMenuEntry(e.Key);

                    if (plugME != null)
                    {
                        if (plugME.EventHandler != null)
                        {
                            IView view = ActiveMdiChild as IView;

                            plugME.EventHandler(view, plugME.Key);
                            return true;
                        }
                    }
                }
            }
            else if (e.OwnerIsMenu || e.OwnerIsRibbonGroup)
            {
                // For menu items, the loop climbs to the top popup. Only popups whose owner is the
                // main menu bar are handled, and the top popup's key must equal a registered
                // MenuNode's menuID as a string.
                ToolBase tempTool = e;

                while (tempTool != null && tempTool.Owner != null && tempTool.OwnerIsMenu)
                    tempTool = tempTool.Owner as ToolBase;

                // When the climb ends on a null tool, mainCatalogToolbar stays null and is
                // compared with mainMenuToolbar as it is.
                if (tempTool != null)
                    mainCatalogToolbar = tempTool.Owner as UltraToolbar;

                if (mainCatalogToolbar != this.mainMenuToolbar)
                    return false;

                PopupMenuTool pmt = tempTool as PopupMenuTool;

                if (pmt == null)
                    return false;

                // Nodes are scanned in registration order. A node whose FindTool gives no entry,
                // or gives an entry without a handler, is skipped so that a later node with the
                // same menuID can still handle the click.
                foreach (MenuNode ct in this.menuRegistrations)
                {
                    if (ct == null || ct.menuID.ToString() != pmt.Key)
                        continue;

                    MenuEntry me = ct.FindTool(e);
                    if (me == null || me.ClickHandler == null)
                        continue;

                    IView view = ActiveMdiChild as IView;

                    bool state = false;
                    StateButtonTool sbt = e as StateButtonTool;
                    if (sbt != null)
                        state = sbt.Checked;

                    me.ClickHandler(view, me.EntryID, state);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Event handler for all ShowToolbar Menus and 'Show/Hide All Toolbars ' tools
        /// </summary>
        /// <param name="e">given ToolBase of the tool wich is clicked</param>
        /// <returns>true if tool and key are found, false if it's not a standard tool and can be processed</returns>
		private bool HandleToolbarVisibility(ToolBase e)
		{
			// "ShowAllToolbars" and "HideAllToolbars" set every toolbar except "MainMenubar"
			// visible or hidden. Each new state is written back to that toolbar's configuration
			// category.
			if (e.Key == "ShowAllToolbars" || e.Key == "HideAllToolbars")
			{
				foreach (UltraToolbar toolbar in this.ToolbarsManager.Toolbars)
				{
					if (toolbar.Key == "MainMenubar")
						continue;

					toolbar.Visible = e.Key == "ShowAllToolbars";
					CyConfigCategory cat = this.GetCategoryFromUltraToolbar(toolbar, true);

					this.WriteVisibleProperties(toolbar, cat, true);
				}
			}

			else if (e.Key.StartsWith("ToolbarMenu"))
			{
				if (!(e is StateButtonTool))
					return false;

				// The toolbar key is the tool key with the prefix removed. For example,
				// "ToolbarMenuModification" gives "Modification". A key with no matching toolbar
				// returns false.
				string toolbarKey = e.Key.Replace("ToolbarMenu", "");
				UltraToolbar toolbar = null;

				if (this.ToolbarsManager.Toolbars.Exists(toolbarKey))
					toolbar = this.ToolbarsManager.Toolbars[toolbarKey];

				if (toolbar == null)
					return false;

				// The state button's checked state, already toggled by the click, becomes the
				// toolbar's visibility and is then persisted.
				toolbar.Visible = ((StateButtonTool)e).Checked;

				CyConfigCategory configCategory = this.GetCategoryFromUltraToolbar(toolbar, true);
				this.WriteVisibleProperties(toolbar, configCategory, true);
			}

			else
				return false;

			return true;
		}

        /// <summary>
        /// Menu event handler for all Menus except ToolbarMenu
        /// </summary>
        /// <param name="e">given ToolBase of the tool wich is clicked</param>
        /// <returns>true if tool and key are found, false if it's not a menu tool and can be processed</returns>
        private bool HandlePlugInMenuClick(ToolBase e)
        {
            if (e == null)
                return false;

            string key = e.Key;
            if (string.IsNullOrEmpty(key))
                return false;

            PlugInMenuEntry me = null;
			// Entries are resolved through the root popup menu of the clicked item. Items with no
			// menu must sit in a ribbon group, and only groups on the AddIns tab are looked up, in
			// helpMenuEntries.
			PopupMenuTool parentMenu = e.OwningMenu;
			if (parentMenu == null)
			{
				RibbonGroup group = e.OwningRibbonGroup;

				if (group == null)
				{
					return false;
				}

                if (group.Tab.Key == ApplicationRibbonTabs.AddIns.ToString())
                {
                    if (this.helpMenuEntries != null)
                        me = this.helpMenuEntries.GetByKey(key) as PlugInMenuEntry;
                }
			}

			//receive root popupMenu as parentMenu
            for (; parentMenu != null && parentMenu.OwningMenu != null; parentMenu = parentMenu.OwningMenu) { }

            // parentMenu is non-null past this point whenever me is still null, so the key
            // comparisons below are reached only with a root menu.
            if (parentMenu == null && me == null)
                return false;

            if (me == null)
            {
                // The root popup's key selects which entry collection is searched. A root key not
                // listed here leaves me null and returns false.
                if (parentMenu.Key == "OutputMenu")
                {
                    if (this.outputMenuEntries == null)
                        return false;

                    me = this.outputMenuEntries.GetByKey(key) as PlugInMenuEntry;
                }
                else if (parentMenu.Key == "HelpMenu")
                {
                    if (this.helpMenuEntries == null)
                        return false;

                    me = this.helpMenuEntries.GetByKey(key) as PlugInMenuEntry;
                }
                else if (parentMenu.Key == "PlugInHelp")
                {
                    // Under "PlugInHelp" the tool key is a file path, which the shell opens when
                    // the file exists. Any failure is ignored, and the click counts as handled
                    // either way.
                    try
                    {
                        if (File.Exists(e.Key))
                        {                            
                            ProcessStartInfo info = new ProcessStartInfo(e.Key);
                            Process.Start(info);
                        }                        
                    }
                    catch { }
                    return true;
                }
                else if (parentMenu.Key == "FileMenu")
                {
                    if (this.fileMenuEntries == null)
                        return false;

                    me = this.fileMenuEntries.GetByKey(key) as PlugInMenuEntry;

                }
                else if (parentMenu.Key == "ViewMenu")
                {
                    if (this.viewMenuEntries == null)
                        return false;

                    me = this.viewMenuEntries.GetByKey(key) as PlugInMenuEntry;

                }
                else if (parentMenu.Key == "Settings" && 
                    !parentMenu.OwnerIsApplicationMenuArea)
                {
                    if (this.settingsMenuEntries == null)
                        return false;

                    me = this.settingsMenuEntries.GetByKey(key) as PlugInMenuEntry;
                }
                else if (parentMenu.OwnerIsApplicationMenuArea)
                {
                    // Items in the application menu area are searched in the file, view and
                    // settings collections in that order. A "Settings" popup in that area is
                    // handled here, not by the branch above.
                    if (this.fileMenuEntries != null)
                        me = this.fileMenuEntries.GetByKey(key) as PlugInMenuEntry;

                    if (me == null && this.viewMenuEntries != null)
                        me = this.viewMenuEntries.GetByKey(key) as PlugInMenuEntry;

                    if (me == null && this.settingsMenuEntries != null)
                        me = this.settingsMenuEntries.GetByKey(key) as PlugInMenuEntry;

                    if (me == null)
                        return false;
                }
            }

            // An exception thrown by a plug-in handler is shown to the user and logged as an
            // error. It does not propagate, and the click still counts as handled.
            if (me != null && me.EventHandler != null)
            {
                try
                {
                    me.EventHandler(this.ActiveMdiChild as IView, me.Key);
                }
                catch (Exception exp)
                {
                    // The plug-in's name is used when it is known, otherwise the localized
                    // "strUnknown" text. The message format takes the name, the exception message
                    // and the stack trace in that order.
                    string name = ResourceHelper.GetString("strUnknown");

                    if (me.PlugIn != null && me.PlugIn.Name != null)
                    {
                        name = me.PlugIn.Name;
                    }

                    string caption = ResourceHelper.GetString("strPlugInExceptionTitle");
                    string msg = string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), name,
                        exp.Message, exp.StackTrace);

                    MessageBox.Show(msg, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);

                    Logging.Log(this, msg, LoggingType.Error);
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Event handler for the language switcher quicktool
        /// </summary>
        /// <param name="e">given ToolBase of the tool wich is clicked</param>
        /// <returns>true if tool and key are found, false if it's not a standard tool and can be processed</returns>
		private bool HandleLanguageSelection(StateButtonTool e)
		{
			if (e != null)
			{
				// The language popup's Tag holds the key of the language currently selected, and
				// each item's key is a culture name.
				PopupMenuTool parentMenu = this.ToolbarsManager.Tools["Language"] as PopupMenuTool;
				
				if (parentMenu != null)
				{
					if (parentMenu.Tools.Exists(e.Key))
					{
						// A key that is not a known culture name makes the CultureInfo constructor
						// throw.
						CultureInfo ci = new CultureInfo(e.Key);

						RegistryAccess.SetStringRegistryValue("Language", ci.Name);

                        // The previously selected item is found through Tag and unchecked before
                        // the new one is checked. Tag must hold a value here, because ToString is
                        // called on it.
                        StateButtonTool stb = parentMenu.Tools[parentMenu.Tag.ToString()] as StateButtonTool;
                        if (stb != null)
							stb.Checked = false;

						e.Checked = true;
                        parentMenu.Tag = e.Key;
                        // The restart notice appears only when a previous selection existed and
                        // differs from the new key. Choosing the current language again stores it
                        // without a message.
                        if (stb != null && e.Key != stb.Key)
							MessageBox.Show(ResourceHelper.GetString("strRestartNeeded"), VersionResources.Caption, 
                                MessageBoxButtons.OK, MessageBoxIcon.Information);

                        // The new UI culture applies only to the current thread, to resources
                        // looked up after this point.
                        Thread.CurrentThread.CurrentUICulture = new CultureInfo(e.Key);

						return true;
					}
				}
			}			

			return false;
		}

        /// <summary>
        /// Event handler that is used for the VisibilityTemplates
        /// </summary>
        /// <param name="e">given ToolBase of the tool wich is clicked</param>
        /// <returns>true if tool and key are found, false if it's not a standard QuickAccessTool and can be processed</returns>
		private bool HandleViewVisibilityItem(ToolBase e)
		{
			Guid viewTemplateGuid;

			// Only tools whose key parses as a GUID are view visibility template tools. The click
			// is handed on only when the template's tool is active.
			if (!Guid.TryParse(e.Key, out viewTemplateGuid))
				return false;

			if (ViewVisibilityTemplateSettings.IsActiveTool(viewTemplateGuid))
			{
				ViewVisibilityTemplateSettings.OnVisibilityItemClicked(e);
				return true;
			}

			return false;
		}        

        /// <summary>
        /// Event handler that is called when the user clicks on a plugin tool item
        /// </summary>
        /// <param name="e">given ToolBase of the tool which is clicked</param>
        /// <param name="m">MouseButtons from the click event to determine if left or right click was used</param>
        /// <returns>true if tool is a plugin tool, false if it's not a plugin tool and can be processed</returns>
        private bool HandleRegisteredToolClick(ToolBase e, MouseButtons m)
        {
            if (e == null)
                return false;

            ToolsData currentTool = null;
            // The table is scanned linearly, and the first entry whose key equals the tool key is
            // used.
            foreach (KeyValuePair<string, ToolsData> kv in this.toolsDataByKey)
            {
                if (kv.Key != null && kv.Key == e.Key)
                {
                    currentTool = kv.Value;
                    break;
                }                    
            }

            // The tool key must also equal the entry's ToolID as a string. An entry stored under a
            // different key is not dispatched.
            if (currentTool != null && e.Key == currentTool.ToolID.ToString())
            {
                IView view = ActiveMdiChild as IView;

                // Handlers receive Guid.Empty. A button without a matching handler, such as the
                // middle button, still consumes the click and returns true.
                if (m == MouseButtons.Left && currentTool.ToolClickHandler != null)
                {
                    currentTool.ToolClickHandler(view, Guid.Empty);
                }
                else if (m == MouseButtons.Right && currentTool.ToolRightClickHandler != null)
                {
                    currentTool.ToolRightClickHandler(view, Guid.Empty);
                }

                return true;
            }
            return false;
        }
		#endregion
		#endregion
	}
}
