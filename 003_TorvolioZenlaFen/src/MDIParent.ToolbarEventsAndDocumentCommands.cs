/*
 * Toolbar, ribbon and menu events of the MDI parent form are handled here, together with thin
 * wrappers around the document manager's commands. OnToolClick is the main router: it handles a
 * few keys directly, replays entries of the quick-access recent menu, and otherwise updates
 * checked states inside a BeginToolbarUpdate/EndToolbarUpdate bracket before dispatching the click
 * with ToolClick events switched off. AddRecentTool keeps that recent menu, capped at ten entries,
 * with the newest entry first. ApplyRibbonVisibility switches between ribbon and classic toolbars
 * and raises isUpdatingToolbars meanwhile, which OnToolClick and OnToolbarModified check to ignore
 * the events this causes. SwitchViewPersistence stores each child's form properties by view GUID
 * before tabbed MDI is enabled and restores them after it is disabled.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO.Compression;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.PlugIn;
using Torvolio.DalbeNia;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using CyUtil = Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// Represents the MDI parent form of the TORVOLIO application.
	/// </summary>
	public partial class MDIParent : Form, IMDIParent
	{
        #region Event Handling Functions
        /// <summary>
        /// Moves or adds the given tool at the top of the quick-access "ToolStackMenu". Each entry
        /// carries a List&lt;string&gt; in SharedProps.Tag whose first item is the real tool's key,
        /// and only that first item is used to find duplicates or to replay the click. A tool
        /// already listed is moved to the front, a new one gets a fresh entry while fewer than ten
        /// exist, and otherwise the oldest entry is reused.
        /// </summary>
        private void AddRecentTool(ToolBase tool)
        {
            if (!recentMenuEnabled)
                return;

            PopupMenuTool menu = (PopupMenuTool)toolbarsManager.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"];

            // The caption is prefixed with the owning menu's or ribbon group's caption. For
            // example, tool "Line" in menu "Draw" gives "Draw - Line", a tool whose caption equals
            // its owner's stays "Line", and a tool with no owner stays "Line".
            string owningMenuCaption = string.Empty;
            if (tool.OwningMenu != null)
            {
                owningMenuCaption = tool.OwningMenu.SharedProps.Caption;
            }
            else if (tool.OwningRibbonGroup != null)
            {
                owningMenuCaption = tool.OwningRibbonGroup.Caption;
            }

            string caption = tool.SharedProps.Caption == owningMenuCaption ?
                             tool.SharedProps.Caption : ((owningMenuCaption != string.Empty) ? owningMenuCaption + " - " : string.Empty) + tool.SharedProps.Caption;

            // A tool with this one key is never added to the recent list.
            if (tool.Key == "be556621-0999-4459-87d1-b2b834912d68") return;

            // Check to see if this tool already exists in the recently used list
            List<string> keys = new List<string>();
            keys.Add(tool.Key);

            // lastClickedGuid is stored as a second key, but the duplicate check below and the
            // replay in OnToolClick read only the first.
            if (lastClickedGuid != string.Empty)
                keys.Add(lastClickedGuid);

            for (int iToolCnt = 0; iToolCnt < menu.Tools.Count; iToolCnt++)
            {
                ButtonTool _tool = (ButtonTool)menu.Tools[iToolCnt];
                List<string> sToolKeys = (List<string>)_tool.SharedProps.Tag;
                if (_tool.SharedProps.Tag != null && sToolKeys[0].ToString() == tool.Key)
                {
                    // Removing and reinserting at index 0 moves the existing entry to the front;
                    // its Tag keeps the keys from when it was made, and the return keeps the list
                    // free of a second entry for the same tool.
                    menu.Tools.Remove(_tool);
                    menu.Tools.InsertTool(0, _tool.Key);

                    return;
                }
            }

            // Ten entries is the cap; at ten the else branch reuses the last entry instead of
            // growing the list.
            if (menu.Tools.Count < 10)
            {
                ButtonTool newTool = new ButtonTool("Recent" + tool.Key);
                Infragistics.Win.Appearance newAppearance = new Infragistics.Win.Appearance();
                newAppearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
                newTool.SharedProps.AppearancesSmall.Appearance = newAppearance;
                newTool.SharedProps.Tag = keys;
                newTool.SharedProps.Caption = caption;

                // The root tool is added to the manager only when no tool with this key is
                // registered yet, so one root tool exists per key.
                if (!toolbarsManager.Tools.Exists(newTool.Key))
                    toolbarsManager.Tools.Add(newTool);

                menu.Tools.InsertTool(0, newTool.Key);
                toolbarsManager.Tools[newTool.Key].Tag = newTool.Tag;
            }
            else
            {
                // The oldest entry is relabelled with the new image, caption and keys and moved to
                // the top. Its own key stays "Recent" plus the key of the tool it was first made
                // for, so after reuse the entry's key no longer names the tool it runs; only the
                // Tag does.
                ButtonTool newTool = (ButtonTool)menu.Tools[menu.Tools.Count - 1];
                menu.Tools.Remove(newTool);
                newTool.SharedProps.Tag = keys;
                newTool.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
                newTool.SharedProps.Caption = caption;
                menu.Tools.InsertTool(0, newTool.Key);
            }
        }

        /// <summary>
        /// Routes every toolbar, menu and ribbon click. Help is requested first, a few keys are
        /// handled directly, recent-menu entries replay their stored tool, and all other tools
        /// update checked states by their owning toolbar before the click is dispatched.
        /// </summary>
        private void OnToolClick(object sender, ToolClickEventArgs e)
        {
            if (e.Tool == null) return;

            // This runs for every click with a tool, before any key is tested, including the
            // "Tools" key that returns just below.
            Torvolio.CyCore.Application.ShowHtmlHelp(e.Tool.Key, true);

            if (e.Tool.Key == ("Tools")) return;

            if (e.Tool.Key == "EditProperties")
            {
                if (Torvolio.CyCore.Application.ActiveDocument != null)
                    Torvolio.CyCore.Application.ActiveDocument.PropertiesDialog(Torvolio.CyCore.Application.ActiveView.ViewMap);
            }
            else if (e.Tool.Key == "UIRibbon")
            {
                // Both flags are tested so that Checked changes made by code during start-up or
                // inside ApplyRibbonVisibility do not switch the mode again.
                if (!isInitializing && !isUpdatingToolbars)
                {
                    // ribbonEnabled is turned on only when the button became checked while the
                    // ribbon was off; unchecking leaves it as it was, and ApplyRibbonVisibility
                    // then resets the button from ribbonEnabled.
                    if (((StateButtonTool)e.Tool).Checked && !ribbonEnabled)
                        ribbonEnabled = !ribbonEnabled;

                    ApplyRibbonVisibility(true);
                }
            }
            else if (e.Tool.Key == "UIToolBars")
            {
                if (!isInitializing && !isUpdatingToolbars)
                {
                    // The mirror case: a checked toolbars button turns the ribbon off, and any
                    // other state leaves ribbonEnabled unchanged.
                    if (((StateButtonTool)e.Tool).Checked && ribbonEnabled)
                        ribbonEnabled = !ribbonEnabled;

                    ApplyRibbonVisibility(true);
                }
            }
            else
            {
                // A click on a recent-menu entry looks up the real tool by the first stored key
                // and runs it with the left button, so the recent list itself is reordered by
                // whatever HandleToolClick2 does with that tool.
                if (e.Tool.OwningMenu == (ToolBase)toolbarsManager.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"])
                {
                    List<string> toolkeys = e.Tool.SharedProps.Tag as List<string>;

                    if (toolkeys != null && toolkeys.Count > 0)
                        HandleToolClick2(toolbarsManager.Tools[toolkeys[0].ToString()], MouseButtons.Left);
                }
                else
                {
                    // mousedownHandler is only set in the "How" case below; when it stays null the
                    // click goes to HandleToolClick2 instead.
                    ButtonDescriptor mousedownHandler = null;
                    bool bOldOnToolClickSender = true;

                    try
                    {
                        // BeginToolbarUpdate returns the previous state, which EndToolbarUpdate
                        // restores in the finally, so the bracket is closed even when an exception
                        // is logged.
                        bOldOnToolClickSender = BeginToolbarUpdate();

                        // Starting a section view aborts the active tool, unchecks every state
                        // button on mainToolbar2, hides the temporary tools and then checks the
                        // section view button itself.
                        if (e.Tool.Key == "NewSectionView")
                        {
                            AbortActiveTool();

                            foreach (ToolBase mainTool in mainToolbar2.Tools)
                            {
                                StateButtonTool mainStateTool = mainTool as StateButtonTool;
                                if (mainStateTool != null)
                                    mainStateTool.Checked = false;
                            }

                            HideTemporaryTools();

                            StateButtonTool sectionViewTool = e.Tool as StateButtonTool;
                            if (sectionViewTool != null)
                                sectionViewTool.Checked = true;
                        }
                        else if (e.Tool.Key != "SectionViewHow1" && e.Tool.Key != "SectionViewHow2")
                        {
                            StateButtonTool sectionViewTool = FindStateButtonTool(viewToolbar.Tools, "NewSectionView");
                            if (sectionViewTool != null && sectionViewTool.Checked)
                                sectionViewTool.Checked = false;
                        }

                        ToolBase tool = e.Tool;
                        UltraToolbar owningToolbar = tool.OwningToolbar;

                        // A tool inside a menu has no owning toolbar, so the chain of owning menus
                        // is walked up to the first menu not itself owned by a menu, and that
                        // menu's toolbar is used. For example, a tool in a submenu of a menu on
                        // the "PlugIn" toolbar resolves to "PlugIn".
                        if (owningToolbar == null && tool.OwnerIsMenu)
                        {
                            ToolBase ownerTool = tool;
                            do
                            {
                                ownerTool = ownerTool.OwningMenu;
                            }
                            while (ownerTool != null && ownerTool.OwnerIsMenu);

                            if (ownerTool != null)
                                owningToolbar = ownerTool.OwningToolbar;
                        }

                        if (owningToolbar != null)
                        {
                            switch (owningToolbar.Key)
                            {
                                // Clicks from these three toolbars change no checked state here.
                                case "MainMenu":
                                    break;
                                case "Standard":
                                    break;
                                case "Window":
                                    break;
                                case "What":
                                    // A "What" tool updates the checked state on its own toolbar
                                    // and on documentToolbar.
                                    SetCheckedTool(tool, owningToolbar, false);
                                    SetCheckedTool(tool, documentToolbar, false);
                                    break;
                                case "How":
                                    // A How tool that is not shown (run by its key while another tool's
                                    // How tools are shown), or a plain button that is no choice (the
                                    // selection's move, rotate, mirror and copy), leaves the choice among the
                                    // shown ones alone.
                                    if (tool is StateButtonTool && tool.InstanceProps.Visible == Infragistics.Win.DefaultableBoolean.True)
                                        SetCheckedTool(tool, owningToolbar, true);

                                    // The descriptor whose ButtonGuid matches the key is kept for
                                    // dispatch; the loop does not stop, so with several matches
                                    // the last one wins.
                                    foreach (object objButtonDescriptor in buttonDescriptors)
                                    {
                                        //
                                        // Because we know the GUID we simply compare it with the key of the 
                                        // fired event. GUID for ButtonTools == GUID for Button
                                        //
                                        ButtonDescriptor buttonDescriptor = objButtonDescriptor as ButtonDescriptor;
                                        if (buttonDescriptor != null && buttonDescriptor.ButtonGuid.ToString() == tool.Key)
                                            mousedownHandler = buttonDescriptor;
                                    }
                                    break;
                                case "PlugIn":
                                    SetCheckedTool(tool, owningToolbar, false);
                                    SetCheckedTool(tool, mainToolbar2, false);
                                    // The first view menu takes the clicked plug-in tool's image
                                    // and caption.
                                    firstViewMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
                                    firstViewMenu.SharedProps.Caption = tool.SharedProps.Caption;
                                    break;
                                case "Modification":
                                    SetCheckedTool(tool, owningToolbar, false);
                                    SetCheckedTool(tool, mainToolbar2, false);
                                    // Document tools are hidden only when the tool sits directly
                                    // in categoryMenu, not when it is reached from a toolbar
                                    // button.
                                    if (tool.OwnerIsMenu && tool.Owner == categoryMenu)
                                        HideDocumentTools();
                                    SetSelectionMode(false);
                                    break;
                            }
                        }
                        else
                        {
                            // A tool with no toolbar in a menu whose key starts with "Ribbon"
                            // becomes the only checked state button of that menu, so the menu
                            // behaves as one choice group.
                            PopupMenuTool owningMenu = tool.OwningMenu;
                            if (owningMenu != null && owningMenu.Key.StartsWith("Ribbon"))
                            {
                                foreach (ToolBase menuTool in owningMenu.Tools)
                                {
                                    StateButtonTool menuStateTool = menuTool as StateButtonTool;
                                    if (menuStateTool != null)
                                        menuStateTool.Checked = menuStateTool == tool;
                                }
                            }
                        }
                    }
                    catch (System.Exception ex)
                    {
                        CyUtil.Logging.Log(this, ex);
                    }
                    finally
                    {
                        EndToolbarUpdate(bOldOnToolClickSender);
                    }

                    // ToolClick events are switched off during dispatch so that changes the
                    // handler makes to tools raise no nested ToolClick, and the finally switches
                    // them back on even after a logged exception.
                    try
                    {
                        // Disable the event raising of the UltraToolbarsManager
                        toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);

                        // A registered descriptor's handler receives its ButtonGuid and a null
                        // second argument; any other tool goes through HandleToolClick2 as a left
                        // click.
                        if (mousedownHandler != null && mousedownHandler.ClickHandler != null)
                        {
                            // Call the event handler..
                            mousedownHandler.ClickHandler(mousedownHandler.ButtonGuid, null);
                        }
                        else
                        {
                            HandleToolClick2(e.Tool, MouseButtons.Left);
                        }
                    }
                    catch (System.Exception ex)
                    {
                        CyUtil.Logging.Log(this, ex);
                    }
                    finally
                    {
                        // Enable the event raising of the UltraToolbarsManager again
                        toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
                    }
                }
            }
        }

        /// <summary>
        /// Switches between ribbon and classic toolbars according to ribbonEnabled.
        /// isUpdatingToolbars stays set for the whole call so the toolbar changes made here are not
        /// saved by OnToolbarModified or treated as clicks by OnToolClick.
        /// </summary>
        private void ApplyRibbonVisibility(bool bImportFromSettings)
        {
            isUpdatingToolbars = true;

            // When the ribbon is wanted and already visible nothing is saved. For example, with
            // ribbonEnabled true and the ribbon hidden, the ribbon is shown and, if
            // bImportFromSettings is true, the classic layout is saved below before those toolbars
            // are hidden.
            if (ribbonEnabled && toolbarsManager.Ribbon.Visible)
                bImportFromSettings = false;
            else
                toolbarsManager.Ribbon.Visible = ribbonEnabled;

            toolbarsManager.HideToolbars = ribbonEnabled;
            // The main menu bar acts as main menu bar only in classic mode.
            toolbarsManager.Toolbars["MainMenubar"].IsMainMenuBar = !ribbonEnabled;

            CyConfigCategory configCategory = CyUtil.GlobalConfig.Categories[MDIParentPath, true];

            StateButtonTool rbt = toolbarsManager.Tools["UIRibbon"] as StateButtonTool;
            if (rbt != null)
                rbt.InitializeChecked(ribbonEnabled);

            rbt = toolbarsManager.Tools["UIToolbars"] as StateButtonTool;
            if (rbt != null)
                rbt.Checked = !ribbonEnabled;

            // In classic mode every toolbar with tools is shown first, then LoadToolbars restores
            // the stored layout on top of that.
            if (!ribbonEnabled)
            {
                foreach (UltraToolbar toolbar in toolbarsManager.Toolbars)
                {
                    if (toolbar.Tools.Count > 0)
                        toolbar.Visible = true;
                }

                LoadToolbars(configCategory);
            }
            else if (bImportFromSettings)
            {
                // Saving happens before the loop below hides the toolbars, so the stored layout
                // still shows which classic toolbars were visible.
                SaveToolbars(configCategory);
            }

            if (ribbonEnabled)
            {
                // MainMenubar lost IsMainMenuBar above when the ribbon is on, so this loop hides
                // it along with the other toolbars.
                foreach (UltraToolbar toolbar in toolbarsManager.Toolbars)
                {
                    if (!toolbar.IsMainMenuBar)
                        toolbar.Visible = false;
                }
            }
            else
            {
                foreach (UltraToolbar toolbar in toolbarsManager.Toolbars)
                {
                    // After loading, a visible toolbar with no tools is hidden again, and a hidden
                    // one is left hidden.
                    if (toolbar.Visible)
                        toolbar.Visible = toolbar.Tools.Count > 0;
                }
            }

            isUpdatingToolbars = false;
        }

        /// <summary>
        /// The toolbar list is offered only in classic mode. When a tool is active the dropdown is
        /// cancelled and the event is used as a right click instead, first through the checked
        /// category's right-click handler, if any, and then through HandleToolClick2.
        /// </summary>
        private void OnBeforeToolbarListDropdown(object sender, BeforeToolbarListDropdownEventArgs e)
        {
            UltraToolbarsManager uToolbarsManager = sender as UltraToolbarsManager;
            e.ShowToolbarMenuItems = !ribbonEnabled;
            e.ShowLockToolbarsMenuItem = !ribbonEnabled;

            if (uToolbarsManager == null || uToolbarsManager.ActiveTool == null)
                return;

            CategoryToolsData toolsData = null;

            bool bOldOnToolClickSender = true;

            try
            {
                bOldOnToolClickSender = BeginToolbarUpdate();

                // The cancel comes after the early return, so with no active tool the normal
                // dropdown still opens with the flags set above.
                e.Cancel = true;

                if (uToolbarsManager.ActiveTool.Key == "Tools")
                {
                    PopupMenuTool groupTool = uToolbarsManager.ActiveTool as PopupMenuTool;

                    if (groupTool != null)
                    {
                        foreach (ToolBase toolToolsMenu in groupTool.Tools)
                        {
                            StateButtonTool stateButtonTool = toolToolsMenu as StateButtonTool;

                            // The first checked state button whose key parses as a GUID and is
                            // found in categoriesById decides; a key that is not a GUID is logged
                            // and skipped.
                            if (stateButtonTool != null && stateButtonTool.Checked)
                            {
                                Guid categoryGuid;

                                try
                                {
                                    categoryGuid = new Guid(stateButtonTool.Key);
                                }
                                catch (System.Exception ex)
                                {
                                    CyUtil.Logging.Log(this, ex);

                                    continue;
                                }

                                CategoryToolsData categoryToolsData = categoriesById[categoryGuid] as CategoryToolsData;

                                if (categoryToolsData != null)
                                {
                                    if (categoryToolsData.CategoryToolRightClickHandler != null)
                                        toolsData = categoryToolsData;

                                    // The search stops at the first known category whether or not
                                    // it has a right-click handler, so a later category is never
                                    // used.
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                EndToolbarUpdate(bOldOnToolClickSender);
            }

            try
            {
                // Disable the event raising of the UltraToolbarsManager
                toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);

                if (toolsData != null)
                {
                    // The active MDI child is passed as IView, which is null when the child is not
                    // a view.
                    InvokeToolClick(toolsData.CategoryToolRightClickHandler, ActiveMdiChild as IView, Guid.Empty, toolsData, null);
                }

                // The right click is passed to HandleToolClick2 even when a category handler
                // already ran.
                HandleToolClick2(uToolbarsManager.ActiveTool, MouseButtons.Right);
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
            finally
            {
                // Enable the event raising of the UltraToolbarsManager again
                toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
            }
        }

        /// <summary>
        /// Applies the viewpoint picked in the view point combo to the active 3D view's map.
        /// </summary>
        private void UpdateViewPointCombo(object sender, ToolEventArgs e)
        {
            UltraToolbarsManager target = sender as UltraToolbarsManager;

            if (target != null)
            {
                if (target.ActiveTool != null)
                {
                    switch (target.ActiveTool.Key)
                    {
                        // View Point Menu
                        case "ViewPointCombo":

                            View3D view3D = ActiveMdiChild as View3D;

                            if (view3D != null)
                            {
                                ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;

                                if (viewMap3D != null)
                                {
                                    ValueList viewPointValues = viewPointCombo.ValueList;

                                    // The bounds check also skips the case SelectedIndex -1, where
                                    // nothing is selected.
                                    if (viewPointValues.SelectedIndex >= 0 && viewPointValues.SelectedIndex < viewPointValues.ValueListItems.Count)
                                    {
                                        BViewPoint viewPoint = viewPointValues.ValueListItems[viewPointValues.SelectedIndex].DataValue as BViewPoint;
                                        if (viewPoint != null)
                                            viewMap3D.SetViewpoint(viewPoint);

                                        // After each pick the selection is cleared and the combo
                                        // shows its tooltip text instead of the chosen viewpoint.
                                        viewPointCombo.SelectedItem = null;
                                        viewPointCombo.Text = viewPointCombo.SharedProps.ToolTipText;
                                    }
                                }
                            }

                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Keeps the toolbar menu's check buttons and the stored layout in step with user changes
        /// to classic toolbars; in ribbon mode and during ApplyRibbonVisibility nothing is done.
        /// </summary>
        private void OnToolbarModified(object sender, ToolbarModifiedEventArgs e)
        {
            if (ribbonEnabled || isUpdatingToolbars)
                return;

            StateButtonTool stateButtonTool = null;
            CyConfigCategory configCategory;

            try
            {
                // The menu button's key is "ToolbarMenu" plus the toolbar key; a lookup that fails
                // is logged and the button stays null, so only the layout is updated.
                if (e.Toolbar.Key != "MainMenubar")
                    stateButtonTool = toolbarsManager.Tools["ToolbarMenu" + e.Toolbar.Key] as StateButtonTool;
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }

            if (stateButtonTool != null) stateButtonTool.Checked = e.Toolbar.Visible;

            // When no config category is found for the toolbar, the change is not stored.
            configCategory = FindToolbarConfig(e.Toolbar, true);

            if (configCategory == null)
                return;

            switch (e.ToolbarChangeType)
            {
                case ToolbarChangeType.ToolbarChanged:
                    // A changed toolbar first gets its stored layout loaded and is then saved
                    // again; the other listed change types only save, and all remaining types are
                    // ignored.
                    LoadToolbarLayout(e.Toolbar, configCategory, true);
                    SaveToolbarLayout(e.Toolbar, configCategory, true);
                    break;
                case ToolbarChangeType.ToolVisibleInstanceChanged:  // The visibility of the toolbar is changed
                case ToolbarChangeType.ToolbarDocked:              // The toolbar is docked
                case ToolbarChangeType.ToolbarDockedStandalone:    // The toolbar is docked standalone
                case ToolbarChangeType.ToolbarFloating:            // The toolbar is floating
                case ToolbarChangeType.ToolVisibleInstanceReset:
                    SaveToolbarLayout(e.Toolbar, configCategory, false);
                    break;
            }
        }
        #endregion

        #region Menu Event Handling Functions
        /// <summary>
        /// Creates a document and then activates the document viewer; if creation throws, the
        /// viewer is not activated and the exception is logged.
        /// </summary>
        private void NewDocument()
        {
            try
            {
                Torvolio.CyCore.Application.DocManager.NewDocument();
                ActivateToolboxItem(documentViewer);
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void OpenDocument()
        {
            try
            {
                // Like the other document commands below, this passes the work to DocManager and
                // logs any exception instead of letting it leave the menu handler.
                Torvolio.CyCore.Application.DocManager.OpenDocument(this);
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void SaveDocument(bool bSaveAs)
        {
            try
            {
                Torvolio.CyCore.Application.DocManager.SaveDocument(this, bSaveAs);
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void SaveAllDocuments()
        {
            try
            {
                Torvolio.CyCore.Application.DocManager.SaveAllDocuments(this);
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void CloseDocument()
        {
            try
            {
                Torvolio.CyCore.Application.DocManager.CloseDocument(this);
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void New2DView()
        {
            try
            {
                // The three view commands below differ only in which DocManager method they call,
                // and each failure is logged.
                Torvolio.CyCore.Application.DocManager.New2DView();
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void New3DView()
        {
            try
            {
                Torvolio.CyCore.Application.DocManager.New3DView();
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void New3DFullscreenView()
        {
            try
            {
                Torvolio.CyCore.Application.DocManager.New3DFullscreenView();
            }
            catch (System.Exception ex)
            {
                CyUtil.Logging.Log(this, ex);
            }
        }

        private void ResetSectionState()
        {
            // Resetting section state consists only of aborting the active tool.
            AbortActiveTool();
        }

        /// <summary>
        /// Turns tabbed MDI on or off while keeping each child's form properties. Enabling records
        /// every MDIChild's FormProps by ViewGuid before the manager is enabled; disabling restores
        /// those records after it is disabled and then clears the store. In both directions each 3D
        /// view's world view is detached and attached to its window again after the switch, and any
        /// exception is shown in a message box, not logged.
        /// </summary>
        private void SwitchViewPersistence(bool bEnabled)
        {
            try
            {
                if (bEnabled)
                {
                    foreach (Form form in MdiChildren)
                    {
                        MDIChild mdiChild = form as MDIChild;
                        if (mdiChild != null)
                        {
                            // The properties are taken before tabbedMdiManager is enabled, so they
                            // are the ones from before the switch.
                            savedFormProps.Add(mdiChild.ViewGuid, mdiChild.FormProps.FormProps);
                        }
                    }

                    tabbedMdiManager.Enabled = bEnabled;

                    foreach (Form form in MdiChildren)
                    {
                        View3D view3D = form as View3D;
                        if (view3D != null)
                        {
                            ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
                            if (viewMap3D != null)
                            {
                                viewMap3D.DetachWorldViewFromHandle();
                                viewMap3D.AttachWorldViewToWindow();
                            }
                        }
                    }
                }
                else
                {
                    try
                    {
                        tabbedMdiManager.Enabled = bEnabled;

                        foreach (Form form in MdiChildren)
                        {
                            MDIChild mdiChild = form as MDIChild;
                            if (mdiChild != null)
                            {
                                ICyPersistFormProps persistFormProps = mdiChild.FormProps;
                                object formProps = savedFormProps[mdiChild.ViewGuid];
                                // A child with no stored entry keeps its current form properties.
                                if (formProps != null)
                                {
                                    persistFormProps.FormProps = (CyFormProps)formProps;
                                }
                            }

                            View3D view3D = form as View3D;
                            if (view3D != null)
                            {
                                ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
                                if (viewMap3D != null)
                                {
                                    viewMap3D.DetachWorldViewFromHandle();
                                    viewMap3D.AttachWorldViewToWindow();
                                }
                            }
                        }
                    }
                    finally
                    {
                        // The store is cleared in a finally, so the next enable starts from an
                        // empty store even if restoring failed.
                        savedFormProps.Clear();
                    }
                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }
        #endregion

        #region GUI

        private void OnToolEvent(object sender, ToolEventArgs e)
        {
        }
        #endregion
    }
}
