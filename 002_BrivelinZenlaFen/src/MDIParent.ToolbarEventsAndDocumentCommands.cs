/*
 * Handles the events raised by the form's toolbars and ribbon, and wraps the document commands. It
 * keeps a recent-tool stack of at most ten entries in the quick access toolbar. It switches the UI
 * between ribbon and toolbars, syncs toolbar menu checks and config when toolbars change, and
 * moves child form properties into and out of cr around a 3D window mode. The click and
 * right-click handlers work in two phases. First they update checked states and pick a handler
 * between fu() and fu(state). Then they dispatch with ToolClick events disabled on
 * fn.EventManager, re-enabled in a finally. SetRibbonMode sets dr for its whole run, and the
 * handlers that test dr ignore the events its changes raise.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;

// Brivelin Engineering Libraries
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.PlugInControl;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

// 3rd Party Libraries
using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinToolbars;

namespace Brivelin.ZenlaFen
{
    public partial class MDIParent : System.Windows.Forms.Form, IMDIParent
    {
        /// <summary>
        /// Puts a tool on top of the recently used tool stack
        /// </summary>
        private void AddToolToStack(ToolBase tool)
        {
            // Nothing is recorded unless dm is true, so with dm false the stack menu is never
            // changed here.
            if (!dm)
                return;

            // The stack lives in the quick access toolbar under the key "ToolStackMenu"; the cast
            // assumes that tool is a PopupMenuTool and that every entry in it is a ButtonTool.
            PopupMenuTool stackMenu = (PopupMenuTool)fn.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"];
            // The owner caption comes from the owning menu first, then the ribbon group; with
            // neither it stays empty and the entry shows the bare tool caption.
            string ownerCaption = string.Empty;
            if (tool.OwningMenu != null)
                ownerCaption = tool.OwningMenu.SharedProps.Caption;
            else if (tool.OwningRibbonGroup != null)
                ownerCaption = tool.OwningRibbonGroup.Caption;

            // Example: owner "File" and tool "Open" give "File - Open"; a tool whose caption
            // equals its owner's, or that has no owner, keeps just its own caption.
            string caption = tool.SharedProps.Caption == ownerCaption
                ? tool.SharedProps.Caption
                : (ownerCaption != string.Empty ? ownerCaption + " - " : string.Empty) + tool.SharedProps.Caption;

            // A tool with this exact key is never put on the stack.
            if (tool.Key == "be556621-0999-4459-87d1-b2b834912d68")
                return;

            // The entry's tag holds the source tool key at index 0, which the click handler later
            // uses to find and replay the tool; du is appended only when it is non-empty.
            List<string> tag = new List<string>();
            tag.Add(tool.Key);
            if (du != string.Empty)
                tag.Add(du);

            // When the tool is already on the stack, its entry is moved to the top unchanged and
            // no new entry is made, so duplicates never appear.
            for (int i = 0; i < stackMenu.Tools.Count; i++)
            {
                ButtonTool entry = (ButtonTool)stackMenu.Tools[i];
                List<string> entryTag = (List<string>)entry.SharedProps.Tag;
                if (entry.SharedProps.Tag != null && entryTag[0].ToString() == tool.Key)
                {
                    stackMenu.Tools.Remove(entry);
                    stackMenu.Tools.InsertTool(0, entry.Key);
                    return;
                }
            }

            // Below ten entries a new button keyed "Recent" plus the tool key is created, copying
            // the source tool's small image and the built caption.
            if (stackMenu.Tools.Count < 10)
            {
                ButtonTool newTool = new ButtonTool("Recent" + tool.Key);
                Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
                appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
                newTool.SharedProps.AppearancesSmall.Appearance = appearance;
                newTool.SharedProps.Tag = tag;
                newTool.SharedProps.Caption = caption;
                // The button is registered in fn.Tools only if that key is not there yet;
                // InsertTool then places whatever instance is registered under the key.
                if (!fn.Tools.Exists(newTool.Key))
                    fn.Tools.Add(newTool);
                stackMenu.Tools.InsertTool(0, newTool.Key);
                fn.Tools[newTool.Key].Tag = newTool.Tag;
                return;
            }

            // With ten entries the bottom, oldest entry is recycled: its tag, image and caption
            // are overwritten and it moves to the top. Example: clicking an eleventh distinct tool
            // replaces the entry that was clicked longest ago.
            ButtonTool lastTool = (ButtonTool)stackMenu.Tools[stackMenu.Tools.Count - 1];
            stackMenu.Tools.Remove(lastTool);
            lastTool.SharedProps.Tag = tag;
            lastTool.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
            lastTool.SharedProps.Caption = caption;
            stackMenu.Tools.InsertTool(0, lastTool.Key);
        }

        /// <summary>
        /// Tool clicked
        /// </summary>
        private void UltraToolbarsManagerToolClick(object sender, ToolClickEventArgs args)
        {
            // A few keys are handled directly and return before the two-phase handling below.
            if (args.Tool == null)
                return;
            if (args.Tool.Key == "Tools")
                return;
            if (args.Tool.Key == "EditProperties")
            {
                // The properties dialog opens only when a document is active and receives the
                // active view's map.
                if (CyCore.Application.ActiveDocument != null)
                    CyCore.Application.ActiveDocument.PropertiesDialog(CyCore.Application.ActiveView.ViewMap);
                return;
            }
            if (args.Tool.Key == "UIRibbon")
            {
                // Ignored while dk or dr is set; dr is set by SetRibbonMode itself, so a click
                // raised during a mode switch cannot start another switch.
                if (!dk && !dr)
                {
                    // dt flips to true only when the button ends up checked and dt was false, so
                    // clicking an already active mode leaves dt unchanged before the layout is
                    // applied.
                    if (((StateButtonTool)args.Tool).Checked && !dt)
                        dt = !dt;
                    SetRibbonMode(true);
                }
                return;
            }
            if (args.Tool.Key == "UIToolBars")
            {
                if (!dk && !dr)
                {
                    // Mirror of the ribbon case: dt flips to false only when this button is
                    // checked and dt was true.
                    if (((StateButtonTool)args.Tool).Checked && dt)
                        dt = !dt;
                    SetRibbonMode(true);
                }
                return;
            }
            // Entries of the recent-tool stack replay the original tool found by the key stored in
            // tag[0], as a left click, and skip the rest of this handler.
            if (args.Tool.OwningMenu == fn.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"])
            {
                List<string> tag = args.Tool.SharedProps.Tag as List<string>;
                if (tag != null && tag.Count > 0)
                    ja(fn.Tools[tag[0].ToString()], MouseButtons.Left);
                return;
            }

            // The first phase only updates states and may pick a button descriptor; the matching
            // action runs in the second phase.
            ButtonDescriptor descriptor = null;
            bool state = true;
            try
            {
                try
                {
                    // The value from fu() is passed back to fu(state) in the finally, so that
                    // pairing holds even when this block throws.
                    state = fu();
                    if (args.Tool.Key == "NewSectionView")
                    {
                        // Choosing NewSectionView calls e(), clears every state tool in ee, calls
                        // E(), and then checks only the clicked tool.
                        e();
                        foreach (ToolBase tool in ee.Tools)
                        {
                            StateButtonTool stateTool = tool as StateButtonTool;
                            if (stateTool != null)
                                stateTool.Checked = false;
                        }
                        E();
                        StateButtonTool clickedStateTool = args.Tool as StateButtonTool;
                        if (clickedStateTool != null)
                            clickedStateTool.Checked = true;
                    }
                    else if (args.Tool.Key != "SectionViewHow1" && args.Tool.Key != "SectionViewHow2")
                    {
                        // Any other tool, except the two SectionViewHow keys, unchecks
                        // NewSectionView.
                        StateButtonTool sectionTool = fs(ec.Tools, "NewSectionView");
                        if (sectionTool != null && sectionTool.Checked)
                            sectionTool.Checked = false;
                    }

                    ToolBase clickedTool = args.Tool;
                    UltraToolbar toolbar = clickedTool.OwningToolbar;
                    // A tool inside a menu has no toolbar of its own, so the loop climbs owning
                    // menus until one is not inside a menu and takes that menu's toolbar. A tool
                    // on a top-level menu of the "How" toolbar is treated like a button on that
                    // toolbar.
                    if (toolbar == null && clickedTool.OwnerIsMenu)
                    {
                        ToolBase owner = clickedTool;
                        do
                        {
                            owner = owner.OwningMenu;
                        } while (owner != null && owner.OwnerIsMenu);
                        if (owner != null)
                            toolbar = owner.OwningToolbar;
                    }

                    if (toolbar != null)
                    {
                        switch (toolbar.Key)
                        {
                            case "What":
                                fs(clickedTool, toolbar, false);
                                fs(clickedTool, eh, false);
                                break;
                            // For "How" the descriptor is the entry in cq whose ButtonGuid string
                            // equals the tool key. Guid.ToString gives the lowercase hyphenated
                            // form, so keys must match it exactly. The loop does not stop, so the
                            // last match wins.
                            case "How":
                                fs(clickedTool, toolbar, true);
                                foreach (object item in cq)
                                {
                                    ButtonDescriptor buttonDescriptor = item as ButtonDescriptor;
                                    if (buttonDescriptor != null && buttonDescriptor.ButtonGuid.ToString() == clickedTool.Key)
                                        descriptor = buttonDescriptor;
                                }
                                break;
                            case "PlugIn":
                                fs(clickedTool, toolbar, false);
                                fs(clickedTool, ee, false);
                                // The PlugIn case also copies the clicked tool's image and caption
                                // onto ek.
                                ek.SharedProps.AppearancesSmall.Appearance.Image = clickedTool.SharedProps.AppearancesSmall.Appearance.Image;
                                ek.SharedProps.Caption = clickedTool.SharedProps.Caption;
                                break;
                            case "Modification":
                                fs(clickedTool, toolbar, false);
                                fs(clickedTool, ee, false);
                                // f() runs only for tools directly inside el; every Modification
                                // click then calls SetSelectionMode(false).
                                if (clickedTool.OwnerIsMenu && clickedTool.Owner == el)
                                    f();
                                SetSelectionMode(false);
                                break;
                        }
                    }
                    else
                    {
                        PopupMenuTool owningMenu = clickedTool.OwningMenu;
                        // Tools outside any toolbar in a menu whose key starts with "Ribbon" act
                        // as a radio group: only the clicked state tool stays checked.
                        if (owningMenu != null && owningMenu.Key.StartsWith("Ribbon"))
                        {
                            foreach (ToolBase tool in owningMenu.Tools)
                            {
                                StateButtonTool stateTool = tool as StateButtonTool;
                                if (stateTool != null)
                                    stateTool.Checked = ReferenceEquals(stateTool, clickedTool);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Errors in the first phase are logged and not rethrown, so the second phase
                    // still runs.
                    Logging.Log(this, ex);
                }
            }
            finally
            {
                fu(state);
            }

            try
            {
                try
                {
                    // ToolClick events are switched off while the action runs, so any click the
                    // action raises on fn is not delivered back here; the finally turns them on
                    // again even after the early return or an exception.
                    fn.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);
                    // A descriptor with a click handler takes precedence, and ja is then not
                    // called for this tool.
                    if (descriptor != null && descriptor.ClickHandler != null)
                    {
                        descriptor.ClickHandler.Invoke(descriptor.ButtonGuid, null);
                        return;
                    }
                    ja(args.Tool, MouseButtons.Left);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
            }
            finally
            {
                fn.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
            }
        }

        /// <summary>
        /// Switches between ribbon and toolbars
        /// </summary>
        private void SetRibbonMode(bool applyLayout)
        {
            // dr stays true for the whole switch, so the ToolbarModified events fired by the
            // visibility changes below return early instead of being saved.
            dr = true;
            // When dt is true and the ribbon is already showing, no layout is applied; otherwise
            // the ribbon's visibility simply follows dt.
            if (dt && fn.Ribbon.Visible)
                applyLayout = false;
            else
                fn.Ribbon.Visible = dt;

            fn.HideToolbars = dt;
            // MainMenubar is the main menu bar only in toolbars mode.
            fn.Toolbars["MainMenubar"].IsMainMenuBar = !dt;

            CyConfigCategory configCategory = GlobalConfig.Categories[MDIParentPath, true];
            // Both mode buttons are synced to dt; the casts make a tool of another type count as
            // absent.
            StateButtonTool stateTool = fn.Tools["UIRibbon"] as StateButtonTool;
            if (stateTool != null)
                stateTool.InitializeChecked(dt);
            stateTool = fn.Tools["UIToolbars"] as StateButtonTool;
            if (stateTool != null)
                stateTool.Checked = !dt;

            // In toolbars mode every toolbar that has tools is shown before fs(configCategory)
            // runs; in ribbon mode fu(configCategory) runs only when applyLayout is still true.
            if (!dt)
            {
                foreach (UltraToolbar toolbar in fn.Toolbars)
                {
                    if (toolbar.Tools.Count > 0)
                        toolbar.Visible = true;
                }
                fs(configCategory);
            }
            else if (applyLayout)
            {
                fu(configCategory);
            }

            if (dt)
            {
                // In ribbon mode every toolbar not flagged as main menu bar is hidden, and
                // MainMenubar lost that flag above.
                foreach (UltraToolbar toolbar in fn.Toolbars)
                {
                    if (!toolbar.IsMainMenuBar)
                        toolbar.Visible = false;
                }
            }
            else
            {
                // In toolbars mode a visible toolbar stays visible only if it has at least one
                // tool, so empty toolbars are hidden.
                foreach (UltraToolbar toolbar in fn.Toolbars)
                {
                    if (toolbar.Visible)
                        toolbar.Visible = toolbar.Tools.Count > 0;
                }
            }
            dr = false;
        }

        /// <summary>
        /// Tool event
        /// </summary>
        private void UltraToolbarsManagerToolEvent(object sender, ToolEventArgs e)
        {
        }

        /// <summary>
        /// Right click on toolbar area
        /// </summary>
        private void UltraToolbarsManagerBeforeToolbarListDropdown(object sender, BeforeToolbarListDropdownEventArgs e)
        {
            UltraToolbarsManager manager = sender as UltraToolbarsManager;
            // Toolbar menu items and the lock item are hidden while dt is true.
            e.ShowToolbarMenuItems = !dt;
            e.ShowLockToolbarsMenuItem = !dt;
            // The dropdown is cancelled only when the manager has an active tool; otherwise it
            // shows normally.
            if (manager == null || manager.ActiveTool == null)
                return;

            CategoryToolsData categoryTools = null;
            bool state = true;
            try
            {
                state = fu();
                e.Cancel = true;
                // For the "Tools" menu the first checked state tool whose key parses as a Guid
                // selects the category data in cs.
                if (manager.ActiveTool.Key == "Tools")
                {
                    PopupMenuTool toolsMenu = manager.ActiveTool as PopupMenuTool;
                    if (toolsMenu != null)
                    {
                        foreach (ToolBase tool in toolsMenu.Tools)
                        {
                            StateButtonTool stateTool = tool as StateButtonTool;
                            if (stateTool != null && stateTool.Checked)
                            {
                                Guid categoryGuid;
                                try
                                {
                                    categoryGuid = new Guid(stateTool.Key);
                                }
                                catch (Exception ex)
                                {
                                    // A key that is not a valid Guid is logged and that tool is
                                    // skipped.
                                    Logging.Log(this, ex);
                                    continue;
                                }
                                CategoryToolsData data = cs[categoryGuid] as CategoryToolsData;
                                if (data != null)
                                {
                                    // The search stops at the first category found in cs, so a
                                    // category without a right-click handler leaves categoryTools
                                    // null.
                                    if (data.CategoryToolRightClickHandler != null)
                                        categoryTools = data;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                fu(state);
            }

            try
            {
                try
                {
                    // As in the click handler, ToolClick events stay off while the handler and ja
                    // run, and the finally turns them back on.
                    fn.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);
                    if (categoryTools != null)
                        fs(categoryTools.CategoryToolRightClickHandler, ActiveMdiChild as IView, Guid.Empty, categoryTools, null);
                    ja(manager.ActiveTool, MouseButtons.Right);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
            }
            finally
            {
                fn.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
            }
        }

        /// <summary>
        /// Tool value changed
        /// </summary>
        private void UltraToolbarsManagerToolValueChanged(object sender, ToolEventArgs e)
        {
            UltraToolbarsManager manager = sender as UltraToolbarsManager;
            if (manager == null || manager.ActiveTool == null)
                return;
            // Only the "ViewPointCombo" tool is handled, and only when the active child is a
            // View3D whose view map is a ViewMap3D.
            if (manager.ActiveTool.Key != "ViewPointCombo")
                return;

            View3D view3D = ActiveMdiChild as View3D;
            if (view3D == null)
                return;
            ViewMap3D viewMap3d = view3D.ViewMap as ViewMap3D;
            if (viewMap3d == null)
                return;

            ValueList valueList = eq.ValueList;
            // The selected index is range-checked before it is read, so a cleared selection of -1
            // does nothing.
            if (valueList.SelectedIndex >= 0 && valueList.SelectedIndex < valueList.ValueListItems.Count)
            {
                BViewPoint viewPoint = valueList.ValueListItems[valueList.SelectedIndex].DataValue as BViewPoint;
                if (viewPoint != null)
                    viewMap3d.SetViewpoint(viewPoint);
                // After each pick the combo is cleared and shows its tooltip text instead of the
                // chosen viewpoint.
                eq.SelectedItem = null;
                eq.Text = eq.SharedProps.ToolTipText;
            }
        }

        /// <summary>
        /// Toolbars modified
        /// </summary>
        private void UlraToolbarsManagerToolbarModified(object sender, ToolbarModifiedEventArgs e)
        {
            // Toolbar changes are not tracked while dt is set or while SetRibbonMode is running.
            if (dt || dr)
                return;

            StateButtonTool tool = null;
            try
            {
                // Each toolbar except MainMenubar may have a state tool keyed "ToolbarMenu" plus
                // its key. When that key is not registered, the lookup error is logged and the
                // menu check is skipped.
                if (e.Toolbar.Key != "MainMenubar")
                    tool = fn.Tools["ToolbarMenu" + e.Toolbar.Key] as StateButtonTool;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            if (tool != null)
                tool.Checked = e.Toolbar.Visible;

            // No config category means nothing is stored for this toolbar.
            CyConfigCategory configCategory = fs(e.Toolbar, true);
            if (configCategory == null)
                return;

            switch (e.ToolbarChangeType)
            {
                // A new toolbar gets fs(..., true) and then fu(..., true); position, visibility,
                // tool and drop-shadow changes only call fu(..., false), and other change types
                // are ignored.
                case ToolbarChangeType.Created:
                    fs(e.Toolbar, configCategory, true);
                    fu(e.Toolbar, configCategory, true);
                    break;
                case ToolbarChangeType.PositionChanged:
                case ToolbarChangeType.VisibilityChanged:
                case ToolbarChangeType.ToolCreated:
                case ToolbarChangeType.ToolDeleted:
                case ToolbarChangeType.ShowDropShadowsChanged:
                    fu(e.Toolbar, configCategory, false);
                    break;
            }
        }

        /// <summary>
        /// Close document
        /// </summary>
        private void CloseDocument()
        {
            try
            {
                // Each document command below passes the call to CyCore.Application.DocManager,
                // logs any exception and does not rethrow it.
                CyCore.Application.DocManager.CloseDocument(this);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Creates a new document
        /// </summary>
        private void NewDocument()
        {
            try
            {
                CyCore.Application.DocManager.NewDocument();

                // Activate document viewer in toolbox
                ActivateToolboxItem(ev);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Opens a document
        /// </summary>
        private void OpenDocument()
        {
            try
            {
                CyCore.Application.DocManager.OpenDocument(this);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Saves the active view
        /// </summary>
        private void SaveDocument(bool ivSaveAs)
        {
            try
            {
                // ivSaveAs is passed straight to the document manager.
                CyCore.Application.DocManager.SaveDocument(this, ivSaveAs);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Save all documents
        /// </summary>
        private void SaveAllDocuments()
        {
            try
            {
                CyCore.Application.DocManager.SaveAllDocuments(this);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Creates a new 2D view
        /// </summary>
        private void New2DView()
        {
            try
            {
                CyCore.Application.DocManager.New2DView();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Creates a new 3D view
        /// </summary>
        private void New3DView()
        {
            try
            {
                CyCore.Application.DocManager.New3DView();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Creates a new 3D fullscreen view
        /// </summary>
        private void New3DFullscreenView()
        {
            try
            {
                CyCore.Application.DocManager.New3DFullscreenView();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// New Sectionview
        /// </summary>
        private void mbNewSectionView()
        {
            e();
        }


        /// <summary>
        /// Activate V3D window
        /// </summary>
        /// <param name="ivActive">Active3DWindow</param>
        private void ActivateV3DWindow(bool ivActive)
        {
            try
            {
                // Turning the mode on first stores each MDI child's FormProps.FormProps in cr
                // under its ViewGuid, then sets es.Enabled.
                if (ivActive)
                {
                    foreach (Form childForm in MdiChildren)
                    {
                        if (childForm is MDIChild mdiChild)
                            cr.Add(mdiChild.ViewGuid, mdiChild.FormProps.FormProps);
                    }
                    es.Enabled = ivActive;
                    foreach (Form childForm in MdiChildren)
                    {
                        if (childForm is View3D view3d)
                        {
                            ViewMap3D viewMap3d = view3d.ViewMap as ViewMap3D;
                            if (viewMap3d != null)
                            {
                                // Every 3D view's world view is detached from its handle and
                                // attached to its window again after the change, in both
                                // directions.
                                viewMap3d.DetachWorldViewFromHandle();
                                viewMap3d.AttachWorldViewToWindow();
                            }
                        }
                    }
                }
                else
                {
                    try
                    {
                        // Turning the mode off sets es.Enabled first, then restores each child's
                        // stored properties; children with no stored entry keep their current
                        // ones.
                        es.Enabled = ivActive;
                        foreach (Form childForm in MdiChildren)
                        {
                            if (childForm is MDIChild mdiChild)
                            {
                                ICyPersistFormProps formProps = mdiChild.FormProps;
                                object obj = cr[mdiChild.ViewGuid];
                                if (obj != null)
                                    formProps.FormProps = (CyFormProps)obj;
                            }
                            if (childForm is View3D view3D)
                            {
                                ViewMap3D viewMap3d = view3D.ViewMap as ViewMap3D;
                                if (viewMap3d != null)
                                {
                                    viewMap3d.DetachWorldViewFromHandle();
                                    viewMap3d.AttachWorldViewToWindow();
                                }
                            }
                        }
                    }
                    finally
                    {
                        // cr is cleared even if restoring throws, so the next activation starts
                        // with no stored entries.
                        cr.Clear();
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors here are shown to the user in a message box rather than logged.
                MessageBox.Show(ex.Message);
            }
        }
    }
}
