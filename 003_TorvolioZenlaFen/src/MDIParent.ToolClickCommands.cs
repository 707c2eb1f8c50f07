/*
 * Routes each toolbar, ribbon and menu click to a command, chosen by the tool's key and the mouse
 * button. A left click mostly runs the command; a right click, where handled, opens a settings
 * dialog or a variant's options. Family tools show their variant buttons inside a
 * BeginToolbarUpdate/EndToolbarUpdate bracket, add them to the shared hiddenTools list, then goto
 * the case of the checked variant. The field _GuideLineOrRange carries the chosen guide or
 * measurement family into the variant cases that start the tool. Unlisted keys pass through a
 * chain of handlers ending in HandleToolClick, and non-popup tools that leave by break are
 * recorded as recent tools.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Measuring;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Tools.MultiCopy;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinToolbars;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen
{
    /// <summary>
    /// Hauptfenster für alle MDI-Fenster
    /// </summary>
    public partial class MDIParent : Form, IMDIParent
    {
        /// <summary>
        /// Wenn ein Tool angeklickt wird
        /// </summary>
        private void HandleToolClick2(ToolBase tbase, MouseButtons buttons)
        {
            // toolbase is the same reference as tbase under a second name. The display, background
            // and orthographic cases near the end read OwnerIsMenu, OwningMenu and the checked
            // state through it, while the other cases use tbase directly. Both names stay valid
            // across every goto case, because a jump never reassigns either of them.
            ToolBase toolbase = tbase;
            // spView is null when no MDI child is open or when the active child is not an IView,
            // and document is then null too. Many cases test one of them before touching the view.
            // When such a test fails, the case reaches its break without any effect, and only the
            // AddRecentTool step after the switch runs.
            IView spView = ActiveMdiChild as IView;
            Document document = spView?.Document;
            // The guide tool whose family a Guide case stores: the clicked tool, or the checked child
            // when the Guides popup jumps to its case.
            ToolBase guideTool = tbase;
            // A C# string switch compares case-sensitively, so each label must match the tool's
            // Key exactly as the toolbar defines it. A key with no label goes to the default chain
            // at the end. Several cases reuse others through goto case, and tbase and buttons keep
            // their values across the jump. The target case therefore sees the original clicked
            // tool and the original button.
            switch (tbase.Key)
            {
                // Menu headers and the window list need no action of their own. Their break still
                // leads to the step after the switch, which records the tool as recent unless it
                // is a PopupMenuTool.
                case "MDIWindowList":
                case "FileMenu":
                    //Hier muss nichts gemacht werden.
                    break;
                // Only a left click creates a new document. The same rule, acting on the left
                // button and letting a right click fall through, holds for every file command
                // below.
                case "New":
                    if (buttons == MouseButtons.Left)
                        NewDocument();
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "Open":
                    if (buttons == MouseButtons.Left)
                        OpenDocument();
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                // Save and SaveAs share SaveDocument and differ only in the flag: false here, and
                // true in the SaveAs case below.
                case "Save":
                    if (buttons == MouseButtons.Left)
                        SaveDocument(false);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "Close":
                    if (buttons == MouseButtons.Left)
                        CloseDocument();
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "SaveAs":
                    if (buttons == MouseButtons.Left)
                        SaveDocument(true);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                // SaveAllDocuments covers all open documents itself, so this case needs no active
                // view, unlike the single-document save cases that act on the current child.
                case "SaveAll":
                    if (buttons == MouseButtons.Left)
                        SaveAllDocuments();
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "Licensing":
                    // The licensing dialog is shown modally with this window as owner, for either
                    // mouse button and with or without an active view. ShowDialog returns only
                    // once the user closes it, and AddRecentTool runs after that.
                    LicensingDialog rhinoPlugInDialog = new LicensingDialog
                    {
                    };
                    rhinoPlugInDialog.ShowDialog(this);
                    break;
                case "DocumentProperties":
                    // The properties dialog appears as the document explorer shows it: a new name
                    // goes to the views and the explorer's node.
                    if (spView != null)
                    {
                        // The edit goes to the active view's document through spView. The local
                        // document holds that same object, because it was read from spView at the
                        // start.
                        if (buttons == MouseButtons.Left)
                            documentViewer.EditDocumentProperties(spView.Document);
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "PrintPreview":
                    break;
                case "PrintSequence":
                    // Printing a sequence needs both a left click and an active view. Under a
                    // ViewMan3D view manager the user sees the msgNo3DPrinting message instead.
                    // The break inside that check leaves the whole switch, not just the if, so the
                    // print sequence is skipped while the AddRecentTool step still runs.
                    if (buttons == MouseButtons.Left && spView != null)
                    {
                        if (spView.ViewMap.ViewMan is ViewMan3D)
                        {
                            MessageBox.Show(ResourceHelper.GetString("msgNo3DPrinting"));
                            break;
                        }
                        // For any view whose manager is not ViewMan3D, the view map goes to
                        // AECManager.SetPrintSequence, and only when a map exists.
                        IViewMap viewMap = spView.ViewMap;
                        if (viewMap != null)
                            AECManager.SetPrintSequence(viewMap);
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                // Print follows PrintSequence. An active view is required, and a left click on a
                // 3D view only shows msgNo3DPrinting and breaks out of the switch. For other
                // views, the view map's own Print does the printing.
                case "Print":
                    if (spView != null)
                    {
                        if (buttons == MouseButtons.Left)
                        {
                            if (spView.ViewMap.ViewMan is ViewMan3D)
                            {
                                MessageBox.Show(ResourceHelper.GetString("msgNo3DPrinting"));
                                break;
                            }
                            IViewMap viewMap = spView.ViewMap;
                            if (viewMap != null)
                                viewMap.Print();
                        }
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "PrinterSetup":
                    if (spView != null)
                    {
                        // m_printDocument may be null. The null-conditional call then skips the
                        // printer dialog without any message, even though an active view was
                        // required to get this far.
                        if (buttons == MouseButtons.Left)
                            m_printDocument?.ShowPrintDialog();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "Exit":
                    // Close starts the normal form-closing sequence for this window. The method
                    // still goes on to its break and to the AddRecentTool step after the switch.
                    Close();
                    break;
                case "MRUFiles":
                    // The most-recently-used list opens a file only when an item is selected and
                    // that item's key is a non-empty string. The key is passed to DocManager as
                    // the document to open. Example: a selected item keyed with a file path opens
                    // that path, while no selection, a null key or an empty key leaves the pattern
                    // false and nothing opens.
                    if ((toolbase as ListTool)?.SelectedItem is { } selectedItem && selectedItem.Key is { } key && key.Length > 0)
                        Application.DocManager.OpenDocument(key);
                    break;
                case "EditMenu":
                    break;
                case "Undo":
                    // Undo and Redo go to the undo manager of the active view's document. They
                    // therefore act on whichever document the current MDI child shows, not on some
                    // other open document.
                    if (spView != null)
                    {
                        if (buttons == MouseButtons.Left)
                            spView.Document.DocUndoManager.Undo();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "Redo":
                    if (spView != null)
                    {
                        if (buttons == MouseButtons.Left)
                            spView.Document.DocUndoManager.Redo();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "Cut":
                    // The clipboard commands act on the active view's document. Paste passes false
                    // as its second argument, and the CopySelectionPoint case below pastes through
                    // the same method with true.
                    if (spView != null)
                    {
                        if (buttons == MouseButtons.Left)
                            spView.Document.CutSelection();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "Copy":
                    if (spView != null)
                    {
                        if (buttons == MouseButtons.Left)
                            spView.Document.CopySelection();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "Paste":
                    if (spView != null)
                    {
                        if (buttons == MouseButtons.Left)
                            spView.Document.Paste(spView, false);
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "Delete":
                    // Delete reaches the drawing only when keyboard focus lies in none of three
                    // places. This first flag looks at the forms this window owns. It is set by
                    // the first ToolOptionsWindow that contains focus, and the loop stops there.
                    bool hasToolOptionsWindowFocus = false;
                    foreach (Form ownedForm in OwnedForms)
                    {
                        if (ownedForm is ToolOptionsWindow && ownedForm.ContainsFocus)
                        {
                            hasToolOptionsWindowFocus = true;
                            break;
                        }
                    }
                    // The second flag scans each pane of the first dock area. A pane whose control
                    // contains focus, such as an edit field in a docked window, sets it and blocks
                    // the object delete. Null panes and panes without a control are passed over.
                    bool hasDockWindowControlFocus = false;
                    var dockableGroupPane = dockManager.DockAreas[0];
                    if (dockableGroupPane != null)
                    {
                        foreach (DockableControlPane ucp in dockableGroupPane.Panes)
                        {
                            if (ucp != null && ucp.Control != null && ucp.Control.ContainsFocus)
                            {
                                hasDockWindowControlFocus = true;
                                break;
                            }
                        }
                    }
                    // This third check tests only the type of the active MDI child, not where
                    // focus is. When that child is a CyBaseChild, the delete is skipped whatever
                    // control holds focus.
                    bool hasMDIChildFocus = ActiveMdiChild is CyBaseChild;
                    // Only when all three flags are false does a left click delete the selected
                    // objects of the active view's document. Example: typing Delete while a docked
                    // pane's field has focus sets the second flag, so the drawing selection stays
                    // untouched.
                    if (!hasToolOptionsWindowFocus && !hasDockWindowControlFocus && !hasMDIChildFocus)
                    {
                        if (spView != null)
                        {
                            if (buttons == MouseButtons.Left)
                                spView.Document.DeleteSelectedObjects();
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "ViewMenu":
                    break;
                case "StatusBar":
                    // The status bar takes on the button's Checked state as it stands when this
                    // handler runs. The value is copied here rather than toggled. A tool with this
                    // key that is not a StateButtonTool changes nothing.
                    if (tbase is StateButtonTool statusBarTool)
                    {
                        if (buttons == MouseButtons.Left)
                            statusBar.Visible = statusBarTool.Checked;
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "ToolTips":
                    // The tooltip mode field stores the button's Checked state in the same way.
                    // Code that reads m_ButtonToolTipsMode later sees the new value at once.
                    if (tbase is StateButtonTool stateButtonTool1)
                    {
                        if (buttons == MouseButtons.Left)
                            m_ButtonToolTipsMode = stateButtonTool1.Checked;
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "ZoomMenu":
                    break;
                case "ZoomRect":
                    // Rectangle zoom needs a left click, a view and a document. A ToolRectZoom for
                    // the view's active foil is pushed onto the document's tool stack, so the zoom
                    // happens later, as the user works in the view with that tool.
                    if (buttons == MouseButtons.Left && spView != null && document != null)
                    {
                        ToolRectZoom toolRectZoom = new ToolRectZoom(document, spView.ActiveFoil);
                        document.ToolStack.Push(toolRectZoom);
                    }
                    break;
                case "ZoomIn":
                    // The zoom commands need a view map that implements IViewMapGeo. Views whose
                    // map lacks that interface ignore the click, for either button.
                    if (spView != null && spView.ViewMap is IViewMapGeo viewMapGeo)
                    {
                        if (buttons == MouseButtons.Left)
                            viewMapGeo.ZoomIn();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "ZoomOut":
                    if (spView != null && spView.ViewMap is IViewMapGeo viewMapGeo1)
                    {
                        if (buttons == MouseButtons.Left)
                            viewMapGeo1.ZoomOut();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "ZoomAll":
                    // zentriert alles im aktivem Fenster
                    if (spView != null && spView.ViewMap is IViewMapGeo viewMapGeo2)
                    {
                        if (buttons == MouseButtons.Left)
                            viewMapGeo2.ZoomAll();
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "AllViewsShowAll":
                    // The active view only decides whether this case runs at all. The views
                    // iterated come from Application.ActiveDocument, which also overwrites the
                    // local document. Each view whose map implements IViewMapGeo zooms to show
                    // everything on a left click. A right click walks the same views without
                    // changing any of them.
                    if (spView != null)
                    {
                        document = Application.ActiveDocument;
                        foreach (IView viewTmp in document.Views)
                        {
                            if (viewTmp.ViewMap is IViewMapGeo viewMap)
                            {
                                if (buttons == MouseButtons.Left)
                                    viewMap.ZoomAll();
                                else if (buttons == MouseButtons.Right)
                                {
                                }
                            }
                        }
                    }
                    break;
                case "RefreshView":
                    {
                        // RefreshView reads Application.ActiveView instead of spView and ignores
                        // the mouse button. It asks the view map to redraw the entire view,
                        // passing null as the second argument. The braces give this case its own
                        // scope for the view variable.
                        var view = Application.ActiveView;
                        if (view != null && view.ViewMap != null)
                            view.ViewMap.UpdateView(ViewUpdateReason.EntireView, null);
                        break;
                    }
                case "Settings":
                    break;
                case "CommonSettings":
                    if (buttons == MouseButtons.Left)
                    {
                        // ShowCommon must be set before ShowDialog. The same settings object also
                        // serves AppSettings and the Grid and Snap right clicks, and its flag
                        // keeps whatever value the last caller set.
                        Application.Settings.ShowCommon = true;
                        Application.Settings.ShowDialog(this, DialogCreateFlags.HIDE_APPLY_BUTTON);
                        // SyncSnapToolStates runs after the modal dialog returns, so the snap
                        // toolbar buttons match any setting the user changed in the dialog.
                        SyncSnapToolStates();
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "AppSettings":
                    if (buttons == MouseButtons.Left)
                    {
                        // AppSettings reuses the same dialog with ShowCommon set to false, then
                        // syncs the snap toolbar buttons in the same way.
                        Application.Settings.ShowCommon = false;
                        Application.Settings.ShowDialog(this, DialogCreateFlags.HIDE_APPLY_BUTTON);
                        SyncSnapToolStates();
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "VisuSettings":
                    if (buttons == MouseButtons.Left)
                        Application.VisuSettings.ShowDialog(this, DialogCreateFlags.HIDE_APPLY_BUTTON);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "Customize":
                    break;
                case "Grid":
                    if (buttons == MouseButtons.Left)
                    {
                        // A left click flips the grid setting, then raises
                        // UpdateSelectedValuesFromUI on it with the whole settings object as
                        // sender, so listeners of that event learn of the change. The button's
                        // Checked state is then forced to the new value. Example: with the grid
                        // on, a click sets Enabled to false and unchecks the button.
                        Application.Settings.Grid.Enabled = !Application.Settings.Grid.Enabled;
                        Application.Settings.Grid.InvokeEvent(DialogDataEventType.UpdateSelectedValuesFromUI, Application.Settings, EventArgs.Empty);

                        // set checked state
                        var stateButtonTool = snapToolbar.Tools["Grid"] as StateButtonTool;

                        // The lookup uses an as-cast, so a Grid tool that is missing from the snap
                        // toolbar or is not a StateButtonTool leaves the button alone without an
                        // exception.
                        if (stateButtonTool != null)
                            stateButtonTool.Checked = Application.Settings.Grid.Enabled;
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        Application.Settings.ShowCommon = true;
                        // A right click opens the common settings on page index 1, which the
                        // trailing comment names as the grid page, then syncs the snap buttons
                        // with whatever the dialog changed.
                        Application.Settings.ShowDialog(this, DialogCreateFlags.HIDE_APPLY_BUTTON, 1); // click to grid page
                        SyncSnapToolStates();
                    }
                    break;
                case "Snap":
                    if (buttons == MouseButtons.Left)
                    {
                        // Snap flips its setting and mirrors the new value onto the button. Unlike
                        // Grid, it raises no UpdateSelectedValuesFromUI event here.
                        Application.Settings.Snap.Enabled = !Application.Settings.Snap.Enabled;

                        // set checked state
                        var stateButtonTool = snapToolbar.Tools["Snap"] as StateButtonTool;
                        if (stateButtonTool != null)
                            stateButtonTool.Checked = Application.Settings.Snap.Enabled;
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        Application.Settings.ShowCommon = true;
                        // Snap and SnapOnObjects both open page index 3 of the common settings on
                        // a right click, then sync the snap buttons the same way.
                        Application.Settings.ShowDialog(this, DialogCreateFlags.HIDE_APPLY_BUTTON, 3); // click to snap page
                        SyncSnapToolStates();
                    }
                    break;
                case "SnapOnObjects":
                    if (buttons == MouseButtons.Left)
                    {
                        // SnapOnObjects follows Snap step for step: flip the setting, mirror it
                        // onto its snap toolbar button, and raise no event.
                        Application.Settings.SnapOnObjects.Enabled = !Application.Settings.SnapOnObjects.Enabled;

                        // set checked state
                        var stateButtonTool = snapToolbar.Tools["SnapOnObjects"] as StateButtonTool;
                        if (stateButtonTool != null)
                            stateButtonTool.Checked = Application.Settings.SnapOnObjects.Enabled;
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        Application.Settings.ShowCommon = true;
                        Application.Settings.ShowDialog(this, DialogCreateFlags.HIDE_APPLY_BUTTON, 3); // click to snap page
                        SyncSnapToolStates();
                    }
                    break;
                case "ShowLineWidth":
                    if (buttons == MouseButtons.Left)
                    {
                        // The display options live on Settings.Common. The event is raised with
                        // Common itself as sender, where Grid passes the whole settings object
                        // instead.
                        Application.Settings.Common.ShowLineWidth = !Application.Settings.Common.ShowLineWidth;
                        Application.Settings.Common.InvokeEvent(DialogDataEventType.UpdateSelectedValuesFromUI, Application.Settings.Common, EventArgs.Empty);

                        // set checked state
                        var stateButtonTool = snapToolbar.Tools["ShowLineWidth"] as StateButtonTool;

                        if (stateButtonTool != null)
                            stateButtonTool.Checked = Application.Settings.Common.ShowLineWidth;
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "ShowGuides":
                    if (buttons == MouseButtons.Left)
                    {
                        // ShowGuides follows ShowLineWidth: it toggles the value, raises the event
                        // on Common, and mirrors the new value onto the snap toolbar button of the
                        // same key.
                        Application.Settings.Common.ShowGuides = !Application.Settings.Common.ShowGuides;
                        Application.Settings.Common.InvokeEvent(DialogDataEventType.UpdateSelectedValuesFromUI, Application.Settings.Common, EventArgs.Empty);

                        // set checked state
                        var stateButtonTool = snapToolbar.Tools["ShowGuides"] as StateButtonTool;
                        if (stateButtonTool != null)
                            stateButtonTool.Checked = Application.Settings.Common.ShowGuides;
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "WindowMenu":
                    break;
                case "New2DView":
                    // New2DView and New3DView open another view on a left click. Neither case
                    // checks for an active view here.
                    if (buttons == MouseButtons.Left)
                        New2DView();
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "New3DView":
                    if (buttons == MouseButtons.Left)
                        New3DView();
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "NewSectionView":
                    {
                        // A left click shows only SectionViewHow1 on the secondary toolbar, then
                        // starts the straight section tool if that button is enabled. A right
                        // click opens the section dialog. The braces scope updated and tool to
                        // this case, since other cases declare variables of the same names.
                        if (buttons == MouseButtons.Left)
                        {
                            // updated starts true, so if BeginToolbarUpdate throws, the finally
                            // block still calls EndToolbarUpdate(true). Exceptions in the block
                            // are logged with this window as source and are not rethrown, so the
                            // click goes on to the Enabled check.
                            bool updated = true;
                            try
                            {
                                updated = BeginToolbarUpdate();
                                // HideTemporaryTools is called before the section button is made
                                // visible and added to hiddenTools. Each family case below keeps
                                // this same order: begin update, hide, show, record, end update.
                                HideTemporaryTools();
                                foreach (var toolTmp in secondaryToolbar.Tools)
                                {
                                    if (toolTmp.Key == "SectionViewHow1")
                                    {
                                        toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                        hiddenTools.Add(toolTmp);
                                    }
                                }
                            }
                            catch (Exception exc)
                            {
                                Logging.Log(this, exc);
                            }
                            finally
                            {
                                EndToolbarUpdate(updated);
                            }
                            // The indexer lookup happens after the toolbar update has ended. The
                            // section tool starts on the active MDI child, cast with as, only when
                            // the button's shared Enabled flag is set.
                            var tool = secondaryToolbar.Tools["SectionViewHow1"];
                            if (tool.SharedProps.Enabled)
                            {
                                Sections.StartStraightSectionTool(ActiveMdiChild as IView);
                            }
                        }
                        else if (buttons == MouseButtons.Right)
                        {
                            Sections.ShowSectionDialog(this);
                        }
                        break;
                    }
                case "SectionViewHow1":
                    // Clicking the variant directly skips the toolbar work and starts the straight
                    // section tool at once, with no Enabled check. A right click opens the section
                    // dialog, as for NewSectionView.
                    if (buttons == MouseButtons.Left)
                    {
                        Sections.StartStraightSectionTool(ActiveMdiChild as IView);
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        Sections.ShowSectionDialog(this);
                    }
                    break;
                case "SectionViewHow2":
                    break;
                case "FullscreenWalkthrough":
                    if (buttons == MouseButtons.Left)
                    {
                        // The fullscreen walkthrough opens through New3DFullscreenView on a left
                        // click. This case needs no active view of its own.
                        New3DFullscreenView();
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "TabbedMDI":
                    if (buttons == MouseButtons.Left)
                    {
                        // The tabbed-MDI button's Checked state is passed to
                        // SwitchViewPersistence. A tool with this key that is not a
                        // StateButtonTool does nothing.
                        if (tbase is StateButtonTool button)
                            SwitchViewPersistence(button.Checked);
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                // LayoutMdi is the Windows Forms call that arranges the MDI child windows. The
                // four layout cases differ only in the MdiLayout value they pass.
                case "MDILayoutArrangeIcons":
                    // Arrange Icons (automatisch)
                    if (buttons == MouseButtons.Left)
                        LayoutMdi(MdiLayout.ArrangeIcons);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MDILayoutCascade":
                    // Arrange cascade
                    if (buttons == MouseButtons.Left)
                        LayoutMdi(MdiLayout.Cascade);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MDILayoutHorizontalTile":
                    // Arrange HorizontalTile
                    if (buttons == MouseButtons.Left)
                        LayoutMdi(MdiLayout.TileHorizontal);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MDILayoutVerticalTile":
                    // Arrange VerticalTile
                    if (buttons == MouseButtons.Left)
                        LayoutMdi(MdiLayout.TileVertical);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "HelpMenu":
                    break;
                case "HelpContent":
                    // The three help entries open the file at GlobalConfig.HelpFilePath through
                    // Windows Forms Help. They differ only in the HelpNavigator page: table of
                    // contents, index or search.
                    if (buttons == MouseButtons.Left)
                        Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.TableOfContents);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "HelpIndex":
                    if (buttons == MouseButtons.Left)
                        Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Index);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "HelpFind":
                    if (buttons == MouseButtons.Left)
                        Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Find, "");
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "TrainingVideos":
                    {
                        // The training videos address is started as a process for either mouse
                        // button. Any exception thrown while setting up or starting it is logged
                        // with a null source, and the click then ends normally through the break.
                        try
                        {
                            Process trainVideos = new Process();
                            trainVideos.StartInfo.FileName = VersionResources.TrainingVideosUrl;
                            trainVideos.Start();
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(null, exc);
                        }
                        break;
                    }
                case "HelpInfo":
                    // The about box is created fresh on each left click and shown modally with
                    // this window as owner.
                    if (buttons == MouseButtons.Left)
                        new AboutBoxData().ShowDialog(this);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "Tools":
                    break;
                case "Select":
                    // A left click first aborts the running tool. Inside the toolbar update it
                    // then shows SelectHow1, enables it, records it in hiddenTools and checks it.
                    // The loop stops at that first match, so later tools with the same key are not
                    // touched.
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            AbortActiveTool();
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var tmpTool in secondaryToolbar.Tools)
                            {
                                if (tmpTool.Key == "SelectHow1")
                                {
                                    tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    tmpTool.SharedProps.Enabled = true;
                                    hiddenTools.Add(tmpTool);
                                    ((StateButtonTool) tmpTool).Checked = true;
                                    break;
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "SelectHow1":
                    // Clicking the select variant resets the section state rather than starting
                    // any tool.
                    if (buttons == MouseButtons.Left)
                        ResetSectionState();
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RibbonMeasureMenu":   // Entfernung
                    // The ribbon measure menu acts only on a right click. It jumps into
                    // MeasuringDistance with buttons still Right, so
                    // Measuring.OnMeasuringRightClick runs for the active view. A left click does
                    // nothing in this case.
                    if (buttons == MouseButtons.Right)
                        goto case "MeasuringDistance";
                    break;
                case "Measuring":
                    // A left click shows the five measuring variants, then resumes the one that is
                    // checked. The scan walks hiddenTools and jumps to the first checked
                    // StateButtonTool whose key names one of the five. If none is checked, the
                    // case ends without starting a measuring tool.
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var toolTmp in secondaryToolbar.Tools)
                            {
                                if (toolTmp.Key == "MeasuringDistance" ||
                                    toolTmp.Key == "MeasuringLinePoint" ||
                                    toolTmp.Key == "MeasuringDistancePolygon" ||
                                    toolTmp.Key == "MeasuringAngle" ||
                                    toolTmp.Key == "MeasuringDistancePolygonText")
                                {
                                    toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(toolTmp);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        // A goto case out of this foreach is legal in C# and leaves the loop. The
                        // jump keeps buttons as Left, so the target case runs its left-click
                        // branch. Example: with MeasuringAngle checked, the jump lands in that
                        // case and OnMeasuringHow4Click runs.
                        foreach (var toolTmp in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (toolTmp is StateButtonTool state && state.Checked)
                            {
                                string toolKey = state.Key;
                                if(toolKey == "MeasuringDistance")
                                    goto case "MeasuringDistance";
                                if (toolKey == "MeasuringLinePoint")
                                    goto case "MeasuringLinePoint";
                                if (toolKey == "MeasuringDistancePolygon")
                                    goto case "MeasuringDistancePolygon";
                                if (toolKey == "MeasuringDistancePolygonText")
                                    goto case "MeasuringDistancePolygonText";
                                if (toolKey == "MeasuringAngle")
                                    goto case "MeasuringAngle";
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                        Measuring.OnMeasuringRightClick(spView);
                    // A right click on the Measuring tool goes straight to the shared right-click
                    // handler without any toolbar work.
                    break;
                // Keys map to handlers by variant, not by position: Distance uses How1, LinePoint
                // How2, DistancePolygon How3, DistancePolygonText How5 and Angle How4. All five
                // variants share the same right-click handler, which receives only the view.
                case "MeasuringDistance":
                    if (buttons == MouseButtons.Left)
                        Measuring.OnMeasuringHow1Click(spView);
                    else if (buttons == MouseButtons.Right)
                        Measuring.OnMeasuringRightClick(spView);
                    break;
                case "MeasuringLinePoint":
                    if (buttons == MouseButtons.Left)
                        Measuring.OnMeasuringHow2Click(spView);
                    else if (buttons == MouseButtons.Right)
                        Measuring.OnMeasuringRightClick(spView);
                    break;
                case "MeasuringDistancePolygon":
                    if (buttons == MouseButtons.Left)
                        Measuring.OnMeasuringHow3Click(spView);
                    else if (buttons == MouseButtons.Right)
                        Measuring.OnMeasuringRightClick(spView);
                    break;
                case "MeasuringDistancePolygonText":
                    if (buttons == MouseButtons.Left)
                        Measuring.OnMeasuringHow5Click(spView);
                    else if (buttons == MouseButtons.Right)
                        Measuring.OnMeasuringRightClick(spView);
                    break;
                case "MeasuringAngle":
                    if (buttons == MouseButtons.Left)
                        Measuring.OnMeasuringHow4Click(spView);
                    else if (buttons == MouseButtons.Right)
                        Measuring.OnMeasuringRightClick(spView);
                    break;
                case "GuideLine2D":
                    // A right click on GuideLine2D jumps into GuideLine with guideTool still set
                    // to this tool, so the stored family is "GuideLine2D". The right-click branch
                    // of GuideLine does nothing more after that. A left click does nothing in this
                    // case.
                    if (buttons == MouseButtons.Right)
                        goto case "GuideLine";
                    break;
                // The popup forwards to whichever child is checked. GuideRange shares the
                // GuideLine case. After the jump, tbase is still this popup; guideTool is the
                // child, so its family is stored.
                case "Guides":
                    // Only checked StateButtonTool children count. A left click jumps at the first
                    // child with a recognised key. A right click does not jump, so the loop goes
                    // on and each checked child triggers its own OnGuidesRightClick call with its
                    // key.
                    if (tbase is PopupMenuTool ppmtmp)
                    {
                        foreach (var tool in ppmtmp.Tools)
                        {
                            if (tool is StateButtonTool tmp && tmp.Checked)
                            {
                                if (buttons == MouseButtons.Left)
                                {
                                    if (tool.Key == "GuideLine")            // L
                                        { guideTool = tool; goto case "GuideLine"; }
                                    if (tool.Key == "GuideRange")           // H
                                        { guideTool = tool; goto case "GuideLine"; } // gleicher Code!
                                    if (tool.Key == "GuideRect")            // R
                                        { guideTool = tool; goto case "GuideRect"; }
                                    if (tool.Key == "GuideCircle")          // C
                                        { guideTool = tool; goto case "GuideCircle"; }
                                    if (tool.Key == "GuideEllipse")         // E
                                        { guideTool = tool; goto case "GuideEllipse"; }
                                    if (tool.Key == "GuideLine3D")          // LI
                                        { guideTool = tool; goto case "GuideLine3D"; }
                                }
                                else if (buttons == MouseButtons.Right)
                                    Guides.OnGuidesRightClick(spView, tool.Key);
                            }
                        }
                    }
                    break;
                case "GuideLine":
                case "GuideRange":
                    // This records which guide family was clicked. The GuideHowN cases read it
                    // back when they start a guide tool. A jump from Guides stores the checked
                    // child's key ("GuideRange" for a range), not "Guides".
                    _GuideLineOrRange = guideTool.Key;
                    // The family is stored for both buttons before this test. The left branch
                    // shows the eight GuideHow variants and resumes the checked one, as the
                    // Measuring case does. A right click only stores the family.
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var tmpTool in secondaryToolbar.Tools)
                            {
                                if (tmpTool.Key == "GuideHow1" ||
                                    tmpTool.Key == "GuideHow2" ||
                                    tmpTool.Key == "GuideHow3" ||
                                    tmpTool.Key == "GuideHow4" ||
                                    tmpTool.Key == "GuideHow5" ||
                                    tmpTool.Key == "GuideHow6" ||
                                    tmpTool.Key == "GuideHow7" ||
                                    tmpTool.Key == "GuideHow8")
                                {
                                    tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(tmpTool);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        // The resume jump keeps tbase as the clicked family tool or Guides popup.
                        // The GuideHow case then tests that tool's owning menu, not the variant's.
                        foreach (var tmptool in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (tmptool is StateButtonTool state && state.Checked)
                            {
                                string tmptoolKey = state.Key;
                                if (tmptoolKey == "GuideHow1")
                                    goto case "GuideHow1";
                                if (tmptoolKey == "GuideHow2")
                                    goto case "GuideHow2";
                                if (tmptoolKey == "GuideHow3")
                                    goto case "GuideHow3";
                                if (tmptoolKey == "GuideHow4")
                                    goto case "GuideHow4";
                                if (tmptoolKey == "GuideHow5")
                                    goto case "GuideHow5";
                                if (tmptoolKey == "GuideHow6")
                                    goto case "GuideHow6";
                                if (tmptoolKey == "GuideHow7")
                                    goto case "GuideHow7";
                                if (tmptoolKey == "GuideHow8")
                                    goto case "GuideHow8";
                               
                            }
                        }

                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "GuideHow1":
                    // A tool whose owning menu key starts with Ribbon takes its family from that
                    // key, with the word Ribbon removed wherever it occurs. Example: an owning
                    // menu key RibbonGuideRange gives GuideRange. Otherwise the family already
                    // held in _GuideLineOrRange is used unchanged, so a direct variant click
                    // reuses the last family chosen.
                    if (tbase.OwningMenu is { } mnu && mnu.Key is { } mnukey && mnukey.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnukey.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow1", _GuideLineOrRange);
                    break;
                // GuideHow2 through GuideHow8 repeat GuideHow1. Each calls its own left-click
                // handler and passes its own key to the shared right-click handler.
                case "GuideHow2":
                    if (tbase.OwningMenu is { } mnu1 && mnu1.Key is { } mnu1key && mnu1key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu1key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow2Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow2", _GuideLineOrRange);
                    break;
                case "GuideHow3":
                    if (tbase.OwningMenu is { } mnu2 && mnu2.Key is { } mnu2key && mnu2key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu2key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow3Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow3", _GuideLineOrRange);
                    break;
                case "GuideHow4":
                    if (tbase.OwningMenu is { } mnu3 && mnu3.Key is { } mnu3key && mnu3key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu3key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow4Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow4", _GuideLineOrRange);
                    break;
                case "GuideHow5":
                    if (tbase.OwningMenu is { } mnu4 && mnu4.Key is { } mnu4key && mnu4key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu4key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow5Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow5", _GuideLineOrRange);
                    break;
                case "GuideHow6":
                    if (tbase.OwningMenu is { } mnu5 && mnu5.Key is { } mnu5key && mnu5key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu5key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow6Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow6", _GuideLineOrRange);
                    break;
                case "GuideHow7":
                    if (tbase.OwningMenu is { } mnu6 && mnu6.Key is { } mnu6key && mnu6key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu6key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow7Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow7", _GuideLineOrRange);
                    break;
                case "GuideHow8":
                    if (tbase.OwningMenu is { } mnu7 && mnu7.Key is { } mnu7key && mnu7key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu7key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow8Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow8", _GuideLineOrRange);
                    break;
                case "MultiGuides":
                    // MultiGuides follows the GuideHow pattern, including the ribbon family rule.
                    // It calls the ninth handler and reports "GuideHow9" on a right click, not its
                    // own key.
                    if (tbase.OwningMenu is { } mnu8 && mnu8.Key is { } mnu8key && mnu8key.StartsWith("Ribbon"))
                        _GuideLineOrRange = mnu8key.Replace("Ribbon", string.Empty);
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideHow9Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideHow9", _GuideLineOrRange);
                    break;
                case "GuideRect":
                    // GuideRect has a single variant. A left click shows GuideRectHow1 when the
                    // toolbar holds it, then jumps there without looking at any Checked state.
                    _GuideLineOrRange = guideTool.Key;
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            // The pattern test skips the show-and-record step when the indexer
                            // yields null. The jump to GuideRectHow1 below happens either way.
                            if(secondaryToolbar.Tools["GuideRectHow1"] is {} tmpTool)
                            {
                                tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                hiddenTools.Add(tmpTool);
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        goto case "GuideRectHow1";
                    }
                    else if (buttons == MouseButtons.Right)
                    {

                    }
                    break;
                case "GuideRectHow1":
                    // The rectangle, circle, ellipse and 3D variants never read an owning menu.
                    // They use _GuideLineOrRange as their family case, or an earlier click, left
                    // it.
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideRectHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideRectHow1", _GuideLineOrRange);
                    break;
                case "GuideCircle":
                    // GuideCircle stores the family, shows its six variants and resumes the
                    // checked one. With no checked variant nothing starts. A right click only
                    // stores the family.
                    _GuideLineOrRange = guideTool.Key;
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var toolTmp in secondaryToolbar.Tools)
                            {
                                if (toolTmp.Key == "GuideCircleHow1" ||
                                    toolTmp.Key == "GuideCircleHow2" ||
                                    toolTmp.Key == "GuideCircleHow3" ||
                                    toolTmp.Key == "GuideCircleHow4" ||
                                    toolTmp.Key == "GuideCircleHow5" ||
                                    toolTmp.Key == "GuideCircleHow6")
                                {
                                    toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(toolTmp);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        foreach (var toolTmp in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (toolTmp is StateButtonTool state && state.Checked)
                            {
                                string tmptoolKey = state.Key;
                                if (tmptoolKey == "GuideCircleHow1")
                                    goto case "GuideCircleHow1";
                                if (tmptoolKey == "GuideCircleHow2")
                                    goto case "GuideCircleHow2";
                                if (tmptoolKey == "GuideCircleHow3")
                                    goto case "GuideCircleHow3";
                                if (tmptoolKey == "GuideCircleHow4")
                                    goto case "GuideCircleHow4";
                                if (tmptoolKey == "GuideCircleHow5")
                                    goto case "GuideCircleHow5";
                                if (tmptoolKey == "GuideCircleHow6")
                                    goto case "GuideCircleHow6";
                            }
                        }

                    }
                    else if (buttons == MouseButtons.Right)
                    {

                    }
                    break;
                case "GuideCircleHow1":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideCircleHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideCircleHow1", _GuideLineOrRange);
                    break;
                case "GuideCircleHow2":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideCircleHow2Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideCircleHow2", _GuideLineOrRange);
                    break;
                case "GuideCircleHow3":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideCircleHow3Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideCircleHow3", _GuideLineOrRange);
                    break;
                case "GuideCircleHow4":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideCircleHow4Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideCircleHow4", _GuideLineOrRange);
                    break;
                case "GuideCircleHow5":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideCircleHow5Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideCircleHow5", _GuideLineOrRange);
                    break;
                case "GuideCircleHow6":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideCircleHow6Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideCircleHow6", _GuideLineOrRange);
                    break;
                case "GuideEllipse":
                    // GuideEllipse follows GuideCircle with three variants, GuideEllipseHow1 to
                    // GuideEllipseHow3.
                    _GuideLineOrRange = guideTool.Key;
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var toolTmp in secondaryToolbar.Tools)
                            {
                                if (toolTmp.Key == "GuideEllipseHow1" ||
                                    toolTmp.Key == "GuideEllipseHow2" ||
                                    toolTmp.Key == "GuideEllipseHow3")
                                {
                                    toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(toolTmp);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        foreach (var toolTmp in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (toolTmp is StateButtonTool state && state.Checked)
                            {
                                string tmptoolKey = state.Key;
                                if (tmptoolKey == "GuideEllipseHow1")
                                    goto case "GuideEllipseHow1";
                                if (tmptoolKey == "GuideEllipseHow2")
                                    goto case "GuideEllipseHow2";
                                if (tmptoolKey == "GuideEllipseHow3")
                                    goto case "GuideEllipseHow3";
                            }
                        }

                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "GuideEllipseHow1":
                    // The ellipse variants call their own handlers and pass their own keys to the
                    // shared right-click handler, like the circle variants.
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideEllipseHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideEllipseHow1", _GuideLineOrRange);
                    break;
                case "GuideEllipseHow2":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideEllipseHow2Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideEllipseHow2", _GuideLineOrRange);
                    break;
                case "GuideEllipseHow3":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideEllipseHow3Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "GuideEllipseHow3", _GuideLineOrRange);
                    break;
                case "GuideLine3D":
                    // GuideLine3D follows the same pattern with twelve variants, Guide3DHow1 to
                    // Guide3DHow12, and resumes whichever of them is checked.
                    _GuideLineOrRange = guideTool.Key;
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var toolTmp in secondaryToolbar.Tools)
                            {
                                if (toolTmp.Key == "Guide3DHow1" ||
                                    toolTmp.Key == "Guide3DHow2" ||
                                    toolTmp.Key == "Guide3DHow3" ||
                                    toolTmp.Key == "Guide3DHow4" ||
                                    toolTmp.Key == "Guide3DHow5" ||
                                    toolTmp.Key == "Guide3DHow6" ||
                                    toolTmp.Key == "Guide3DHow7" ||
                                    toolTmp.Key == "Guide3DHow8" ||
                                    toolTmp.Key == "Guide3DHow9" ||
                                    toolTmp.Key == "Guide3DHow10" ||
                                    toolTmp.Key == "Guide3DHow11" ||
                                    toolTmp.Key == "Guide3DHow12")
                                {
                                    toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(toolTmp);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        foreach (var toolTmp in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (toolTmp is StateButtonTool state && state.Checked)
                            {
                                string tmptoolKey = state.Key;
                                if (tmptoolKey == "Guide3DHow1")
                                    goto case "Guide3DHow1";
                                if (tmptoolKey == "Guide3DHow2")
                                    goto case "Guide3DHow2";
                                if (tmptoolKey == "Guide3DHow3")
                                    goto case "Guide3DHow3";
                                if (tmptoolKey == "Guide3DHow4")
                                    goto case "Guide3DHow4";
                                if (tmptoolKey == "Guide3DHow5")
                                    goto case "Guide3DHow5";
                                if (tmptoolKey == "Guide3DHow6")
                                    goto case "Guide3DHow6";
                                if (tmptoolKey == "Guide3DHow7")
                                    goto case "Guide3DHow7";
                                if (tmptoolKey == "Guide3DHow8")
                                    goto case "Guide3DHow8";
                                if (tmptoolKey == "Guide3DHow9")
                                    goto case "Guide3DHow9";
                                if (tmptoolKey == "Guide3DHow10")
                                    goto case "Guide3DHow10";
                                if (tmptoolKey == "Guide3DHow11")
                                    goto case "Guide3DHow11";
                                if (tmptoolKey == "Guide3DHow12")
                                    goto case "Guide3DHow12";
                            }
                        }

                    }
                    else if (buttons == MouseButtons.Right)
                    {

                    }
                    break;
                case "Guide3DHow1":
                    // Each 3D variant calls its own OnGuideGuide3DHowNClick handler with the
                    // stored family, and passes its own key to the shared right-click handler.
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow1", _GuideLineOrRange);
                    break;
                case "Guide3DHow2":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow2Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow2", _GuideLineOrRange);
                    break;
                case "Guide3DHow3":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow3Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow3", _GuideLineOrRange);
                    break;
                case "Guide3DHow4":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow4Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow4", _GuideLineOrRange);
                    break;
                case "Guide3DHow5":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow5Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow5", _GuideLineOrRange);
                    break;
                case "Guide3DHow6":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow6Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow6", _GuideLineOrRange);
                    break;
                case "Guide3DHow7":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow7Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow7", _GuideLineOrRange);
                    break;
                case "Guide3DHow8":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow8Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow8", _GuideLineOrRange);
                    break;
                case "Guide3DHow9":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow9Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow9", _GuideLineOrRange);
                    break;
                case "Guide3DHow10":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow10Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow10", _GuideLineOrRange);
                    break;
                case "Guide3DHow11":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow11Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow11", _GuideLineOrRange);
                    break;
                case "Guide3DHow12":
                    if (buttons == MouseButtons.Left)
                        Guides.OnGuideGuide3DHow12Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Guides.OnGuidesHowRightClick(spView, "Guide3DHow12", _GuideLineOrRange);
                    break;
                case "RibbonMeasure":   // Messung
                    // A right click on the ribbon measure entry jumps into SingleMeasurement with
                    // buttons still Right, which calls OnMeasureRightClick for
                    // "SingleMeasurement". A left click does nothing in this case.
                    if (buttons == MouseButtons.Right)
                        goto case "SingleMeasurement";
                    break;
                case "Measurement":
                    // visualisiert auch die gewählte Messung (vom letzten Male)
                    if (tbase is PopupMenuTool tmpPPMTool)
                    {
                        // Unlike Guides, this popup tests no button before jumping, so both
                        // buttons reach the case of the first checked child. Example: a right
                        // click with MultiMeasurement checked runs OnMeasureRightClick(spView,
                        // "MultiMeasurement").
                        foreach (var tool in tmpPPMTool.Tools)
                        {
                            if (tool is not StateButtonTool state || !state.Checked)
                            {
                                continue;
                            }
                            string toolKey = state.Key;
                            if (toolKey.Equals("SingleMeasurement"))
                            {
                                goto case "SingleMeasurement";
                            }
                            else if (toolKey.Equals("MultiMeasurement"))
                            {
                                goto case "MultiMeasurement";
                            }
                            else if (toolKey.Equals("MeasurementHeight1"))
                            {
                                goto case "MeasurementHeight1";
                            }
                            else if (toolKey.Equals("MeasurementHeight2"))
                            {
                                goto case "MeasurementHeight2";
                            }
                            else if (toolKey.Equals("CumulativeMeasurement"))
                            {
                                goto case "CumulativeMeasurement";
                            }
                            else if (toolKey.Equals("AngleMeasurement"))
                            {
                                goto case "AngleMeasurement";
                            }
                        }
                    }
                    break;
                case "AngleMeasurement":
                    // AngleMeasurement shows its single variant and then jumps to
                    // AngleMeasurementHow1, which sets the family to "AngleMeasurement" before
                    // calling the shared handler.
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            if (secondaryToolbar.Tools["AngleMeasurementHow1"] is {} tmpTool)
                            {
                                tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                hiddenTools.Add(tmpTool);
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        goto case "AngleMeasurementHow1";
                    }
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureRightClick(spView, "AngleMeasurement");
                    break;
                case "SingleMeasurement":       // Einzelmessung
                    if (buttons == MouseButtons.Left)
                    {
                        // The family is set before the toolbar work. Each SingleMeasurementHow
                        // case sets the same value again, so a direct click on a variant does not
                        // depend on this assignment.
                        _GuideLineOrRange = "SingleMeasurement";
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var toolTmp in secondaryToolbar.Tools)
                            {
                                if (toolTmp.Key == "SingleMeasurementHow1" ||
                                    toolTmp.Key == "SingleMeasurementHow2" ||
                                    toolTmp.Key == "SingleMeasurementHow3" ||
                                    toolTmp.Key == "SingleMeasurementHow4" ||
                                    toolTmp.Key == "SingleMeasurementHow5")
                                {
                                    toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(toolTmp);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        // The resume scan covers the five single variants. How4 and How5 act only
                        // on a left click, so resuming them with a right click is not possible
                        // through these cases.
                        foreach (var toolTmp in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (toolTmp is StateButtonTool state && state.Checked)
                            {
                                string tmptoolKey = state.Key;
                                if (tmptoolKey == "SingleMeasurementHow1")
                                    goto case "SingleMeasurementHow1";
                                if (tmptoolKey == "SingleMeasurementHow2")
                                    goto case "SingleMeasurementHow2";
                                if (tmptoolKey == "SingleMeasurementHow3")
                                    goto case "SingleMeasurementHow3";
                                if (tmptoolKey == "SingleMeasurementHow4")
                                    goto case "SingleMeasurementHow4";
                                if (tmptoolKey == "SingleMeasurementHow5")
                                    goto case "SingleMeasurementHow5";
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureRightClick(spView, "SingleMeasurement");
                    break;
                case "MultiMeasurement":        // Serienmessung
                    if (buttons == MouseButtons.Left)
                    {
                        // MultiMeasurement shows five tools, but the resume scan jumps only to the
                        // three MultiMeasurementHow variants. FullMeasurement and
                        // FullMeasurementWall start from their own clicks.
                        _GuideLineOrRange = "MultiMeasurement";
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var toolTmp in secondaryToolbar.Tools)
                            {
                                if (toolTmp.Key == "FullMeasurement" ||
                                    toolTmp.Key == "FullMeasurementWall" ||
                                    toolTmp.Key == "MultiMeasurementHow1" ||
                                    toolTmp.Key == "MultiMeasurementHow2" ||
                                    toolTmp.Key == "MultiMeasurementHow3")
                                {
                                    toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(toolTmp);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        foreach (var toolTmp in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (toolTmp is StateButtonTool state && state.Checked)
                            {
                                string tmptoolKey = state.Key;
                                if (tmptoolKey == "MultiMeasurementHow1")
                                    goto case "MultiMeasurementHow1";
                                if (tmptoolKey == "MultiMeasurementHow2")
                                    goto case "MultiMeasurementHow2";
                                if (tmptoolKey == "MultiMeasurementHow3")
                                    goto case "MultiMeasurementHow3";
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureRightClick(spView, "MultiMeasurement");
                    break;
                case "MeasurementHeight1":
                    // Each height measurement has a single variant. The left click shows it and
                    // jumps to it, and the jump target sets the family string.
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            if(secondaryToolbar.Tools["MeasurementHeight1How1"] is {} tmpTool)
                            {
                                tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                hiddenTools.Add(tmpTool);
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        goto case "MeasurementHeight1How1";
                    }
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureRightClick(spView, "MeasurementHeight1");
                    break;
                case "MeasurementHeight2":       // Gesamthoehe
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            if(secondaryToolbar.Tools["MeasurementHeight2How1"] is {} tmpTool)
                            {
                                tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                hiddenTools.Add(tmpTool);
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        goto case "MeasurementHeight2How1";
                    }
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureRightClick(spView, "MeasurementHeight2");
                    break;
                case "CumulativeMeasurement":       // Kumulative Messungen
                    if (buttons == MouseButtons.Left)
                    {
                        // CumulativeMeasurement shows its two variants and resumes the checked
                        // one, after storing its family.
                        _GuideLineOrRange = "CumulativeMeasurement";
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            foreach (var toolTmp in secondaryToolbar.Tools)
                            {
                                if (toolTmp.Key == "CumulativeMeasurementHow1" ||
                                    toolTmp.Key == "CumulativeMeasurementHow2")
                                {
                                    toolTmp.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                    hiddenTools.Add(toolTmp);
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        foreach (var toolTmp in hiddenTools)
                        {
                            //set the last selected ribbon tool (from this time)
                            if (toolTmp is StateButtonTool state && state.Checked)
                            {
                                string tmptoolKey = state.Key;
                                if (tmptoolKey == "CumulativeMeasurementHow1")
                                    goto case "CumulativeMeasurementHow1";
                                if (tmptoolKey == "CumulativeMeasurementHow2")
                                    goto case "CumulativeMeasurementHow2";
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureRightClick(spView, "CumulativeMeasurement");
                    break;
                case "SingleMeasurementHow1":
                    // The single, multi, angle, height and cumulative variants share
                    // Measures.OnMeasureHowNClick, and the family string set by each case tells
                    // them apart. Example: SingleMeasurementHow2 and MultiMeasurementHow2 both
                    // call OnMeasureHow2Click, the first with "SingleMeasurement" and the second
                    // with "MultiMeasurement".
                    _GuideLineOrRange = "SingleMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow1RightClick(spView, _GuideLineOrRange);
                    break;
                case "SingleMeasurementHow2":
                    _GuideLineOrRange = "SingleMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow2Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow2RightClick(spView, _GuideLineOrRange);
                    break;
                case "SingleMeasurementHow3":
                    _GuideLineOrRange = "SingleMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow3Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow3RightClick(spView, _GuideLineOrRange);
                    break;
                case "SingleMeasurementHow4":
                    _GuideLineOrRange = "SingleMeasurement";
                    // SingleMeasurementHow4 and SingleMeasurementHow5 have no right-click branch,
                    // so a right click on them only sets the family.
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow4Click(spView, _GuideLineOrRange);
                    break;
                case "SingleMeasurementHow5":
                    _GuideLineOrRange = "SingleMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow5Click(spView, _GuideLineOrRange);
                    break;
                case "MultiMeasurementHow1":
                    _GuideLineOrRange = "MultiMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow1RightClick(spView, _GuideLineOrRange);
                    break;
                case "MultiMeasurementHow2":
                    _GuideLineOrRange = "MultiMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow2Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow2RightClick(spView, _GuideLineOrRange);
                    break;
                case "MultiMeasurementHow3":
                    _GuideLineOrRange = "MultiMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow3Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow3RightClick(spView, _GuideLineOrRange);
                    break;
                case "FullMeasurement":
                    // Both full measurements use the family "FullMeasurement". The left click goes
                    // to AECManager, whole or one wall, and the right click goes to Measures.
                    _GuideLineOrRange = "FullMeasurement";
                    if (buttons == MouseButtons.Left)
                        AECManager.OnFullMeasurementClick(spView);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnFullMeasurementRightClick(spView, _GuideLineOrRange);
                    break;
                case "FullMeasurementWall":
                    _GuideLineOrRange = "FullMeasurement";
                    if (buttons == MouseButtons.Left)
                        AECManager.OnFullMeasurementOneWallClick(spView);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnFullMeasurementRightClick(spView, _GuideLineOrRange);
                    break;
                case "AngleMeasurementHow1":
                    _GuideLineOrRange = "AngleMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow1RightClick(spView, _GuideLineOrRange);
                    break;
                case "MeasurementHeight2How1":
                    // The height family strings are "HeightMeasurement1" and "HeightMeasurement2",
                    // with the word order reversed from the case keys. The handlers receive these
                    // spellings.
                    _GuideLineOrRange = "HeightMeasurement2";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow1RightClick(spView, _GuideLineOrRange);
                    break;
                case "CumulativeMeasurementHow1":
                    _GuideLineOrRange = "CumulativeMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow1RightClick(spView, _GuideLineOrRange);
                    break;
                case "CumulativeMeasurementHow2":
                    _GuideLineOrRange = "CumulativeMeasurement";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow2Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow2RightClick(spView, _GuideLineOrRange);
                    break;
                case "MeasurementHeight1How1":
                    _GuideLineOrRange = "HeightMeasurement1";
                    if (buttons == MouseButtons.Left)
                        Measures.OnMeasureHow1Click(spView, _GuideLineOrRange);
                    else if (buttons == MouseButtons.Right)
                        Measures.OnMeasureHow1RightClick(spView, _GuideLineOrRange);
                    break;
                case "Text":
                    if (tbase is PopupMenuTool tmpPPMTool1)
                    {
                        // The Text popup jumps to the first checked child, TextTool or
                        // TextLabelTool, with the original button unchanged, like the Measurement
                        // popup.
                        foreach (var tool in tmpPPMTool1.Tools)
                        {
                            if (tool is not StateButtonTool state || !state.Checked)
                            {
                                continue;
                            }
                            string toolKey = state.Key;
                            if (toolKey.Equals("TextTool"))         //TZ
                            {
                                goto case "TextTool";
                            }
                            else if (toolKey.Equals("TextLabelTool"))   //BE
                            {
                                goto case "TextLabelTool";
                            }
                        }
                    }
                    break;
                case "TextTool":  //text / label
                    // TextTool shows TextHow1 and jumps into it. A right click opens the text
                    // options directly, without the toolbar work.
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            if(secondaryToolbar.Tools["TextHow1"] is { } tmpTool)
                            {
                                tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                hiddenTools.Add(tmpTool);
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        goto case "TextHow1";
                    }
                    else if (buttons == MouseButtons.Right)
                        TextTool.OnTextRightClick(spView);
                    break;
                case "TextHow1":   //text 
                    if (buttons == MouseButtons.Left)
                        TextTool.OnTextHow1Click(spView);
                    else if (buttons == MouseButtons.Right)
                        TextTool.OnTextRightClick(spView);
                    break;
                case "TextLabelTool": //label 
                    // TextLabelTool shows TextLabelHowLine and jumps into it. A right click opens
                    // the label options.
                    if (buttons == MouseButtons.Left)
                    {
                        bool updated = true;
                        try
                        {
                            updated = BeginToolbarUpdate();
                            HideTemporaryTools();
                            if(secondaryToolbar.Tools["TextLabelHowLine"] is {} tmpTool)
                            {
                                tmpTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                hiddenTools.Add(tmpTool);
                            }
                        }
                        catch (Exception exc)
                        {
                            Logging.Log(this, exc);
                        }
                        finally
                        {
                            EndToolbarUpdate(updated);
                        }
                        goto case "TextLabelHowLine";
                    }
                    else if (buttons == MouseButtons.Right)
                        TextLabelTool.OnTextLabelRightClick(spView);
                    break;
                case "TextLabelHowLine":
                    if (buttons == MouseButtons.Left)
                        TextLabelTool.OnTextLabelHowLineClick(spView);
                    else if (buttons == MouseButtons.Right)
                        TextLabelTool.OnTextLabelRightClick(spView);
                    break;
                case "AutoPosText": // Textbeschriftung
                    // Automatic text placement runs through AECManager. A right click opens the
                    // label options, the same ones TextLabelTool uses.
                    if (buttons == MouseButtons.Left)
                        AECManager.OnAutoPosTextClick(spView);
                    else if (buttons == MouseButtons.Right)
                        TextLabelTool.OnTextLabelRightClick(spView);
                    break;
                case "MoveSelection":   //Auswahl verschieben
                    // The move commands use the null-conditional call, so without a document
                    // nothing happens. The bool selects the variant: true for the move between two
                    // drawing points.
                    if (buttons == MouseButtons.Left)
                        document?.cmdMoveSelection(spView, false);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MoveSelectionPoint": //Auswahl verschieben zw. zwei Zeichnungspunkten
                    if (buttons == MouseButtons.Left)
                        document?.cmdMoveSelection(spView, true);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MirrorAxis":  //spiegeln an Spiegelachse
                    // MirrorSelection's flag chooses the mirror axis when true and the centre
                    // point when false, as the case keys show.
                    if (buttons == MouseButtons.Left)
                    {
                        document?.MirrorSelection(spView, true);
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MirrorAtCenter":  //spiegeln an Mittelpunkt
                    if (buttons == MouseButtons.Left)
                        document?.MirrorSelection(spView, false);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MirrorCopyAxis":  //spiegeln / kopieren an Spiegelachse
                    // Mirror-copy goes through AECManager with the same axis flag and a fourth
                    // argument of true. An explicit document check stands in for the
                    // null-conditional used above.
                    if (buttons == MouseButtons.Left)
                    {
                        if (document != null)
                            AECManager.MirrorSelection(document, spView, true, true);
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MirrorCopyCenter":    //spiegeln / kopieren an Mittelpunkt
                    if (buttons == MouseButtons.Left)
                    {
                        if (document != null)
                            AECManager.MirrorSelection(document, spView, false, true);
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionViewPlane":    //drehen in Zeichnungsebene     
                    // Rotation in the view plane takes only the two-point flag. The axis rotations
                    // also take the axis, giving six cases from X, Y and Z times centre or two
                    // points.
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelectionInViewPlane(spView, false);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionPointViewPlane":   // Drehen in Zeichnungsebene: zwei Punkte
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelectionInViewPlane(spView, true);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionXAxis":    // Drehen um x-Achse: Mittelpunkt
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelection(spView, Util.AxisType.AXIS_X, false);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionXPointAxis": // Drehen um x-Achse: zwei Punkte
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelection(spView, Util.AxisType.AXIS_X, true);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionYAxis":    // Drehen um y-Achse: Mittelpunkt
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelection(spView, Util.AxisType.AXIS_Y, false);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionYPointAxis": // Drehen um y-Achse: zwei Punkte
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelection(spView, Util.AxisType.AXIS_Y, true);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionZAxis":    // Drehen um z-Achse: Mittelpunkt
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelection(spView, Util.AxisType.AXIS_Z, false);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "RotateSelectionZPointAxis": // Drehen um z-Achse: zwei Punkte
                    if (buttons == MouseButtons.Left)
                        document?.cmdRotateSelection(spView, Util.AxisType.AXIS_Z, true);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "DrawingPriorityMax":
                    if (buttons == MouseButtons.Left)
                    {
                        // Each selected object is removed from the view manager before its
                        // priority changes and inserted again afterwards, so the view manager gets
                        // it back with the new value. Max sets 20 and Min sets 0.
                        if (document != null && document.SelectedObjects is { } selOb && selOb.Count > 0)
                        {
                            foreach (var tmp in selOb)
                            {
                                document.ViewManRemove(tmp as BaseObject);
                                tmp.DrawingPriority = 20;
                                document.ViewManInsert(tmp as BaseObject);
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "DrawingPriorityMin":
                    if (buttons == MouseButtons.Left)
                    {
                        if (document != null && document.SelectedObjects is { } selOb && selOb.Count > 0)
                        {
                            foreach (var tmp in selOb)
                            {
                                document.ViewManRemove(tmp as BaseObject);
                                tmp.DrawingPriority = 0;
                                document.ViewManInsert(tmp as BaseObject);
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "DrawingPriorityUp":
                    if (buttons == MouseButtons.Left)
                    {
                        // Up and Down step the priority by one. Nothing here clamps the result, so
                        // Up on an object at 20 gives 21 and Down on one at 0 gives -1.
                        if (document != null && document.SelectedObjects is { } selOb && selOb.Count > 0)
                        {
                            foreach (var tmp in selOb)
                            {
                                document.ViewManRemove(tmp as BaseObject);
                                tmp.DrawingPriority += 1;
                                document.ViewManInsert(tmp as BaseObject);
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "DrawingPriorityDown":
                    if (buttons == MouseButtons.Left)
                    {
                        if (document != null && document.SelectedObjects is { } selOb && selOb.Count > 0)
                        {
                            foreach (var tmp in selOb)
                            {
                                document.ViewManRemove(tmp as BaseObject);
                                tmp.DrawingPriority -= 1;
                                document.ViewManInsert(tmp as BaseObject);
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "GroupObjects":
                    if (buttons == MouseButtons.Left)
                        document?.GroupSelectedObjects(spView);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "UngroupObjects":
                    if (buttons == MouseButtons.Left)
                        document?.UngroupSelectedObjects(spView);
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "MultiCopySelection":
                    if (buttons == MouseButtons.Left)
                    {
                        if (document != null)
                        {
                            var bOb = document.SelectedObjects[0];
                            // A null first selected object ends the whole method with return,
                            // which also skips the AddRecentTool step.
                            if (bOb is null)
                                return;
                            // The multi-copy tool for the view's active foil is pushed with false
                            // as the second Push argument, unlike the other tool pushes in this
                            // method.
                            Tool mT = new ToolMultiCopy(document, spView.ActiveFoil);
                            document.ToolStack.Push(mT, false);
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "CopySelectionPoint":
                    if (buttons == MouseButtons.Left)
                    {
                        if (document != null)
                        {
                            // Copy followed by Paste with true duplicates the selection through
                            // the clipboard. The plain Paste case uses the same Paste call with
                            // false.
                            document.CopySelection();
                            document.Paste(spView, true);
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "AssignProperties":
                    if (buttons == MouseButtons.Left)
                    {
                        // The first selected object is passed to AssignObjectProperties when a
                        // document exists.
                        if (document != null)
                            AssignProperties.AssignObjectProperties(document.SelectedObjects[0]!);
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "DispWire":            // Display-Funktionen
                    // Display modes apply only when the active child is a View3D whose map is a
                    // ViewMap3D. If the tool sits in a menu, that menu's small image is set to the
                    // tool's image, so the menu button shows the mode chosen last.
                    if (ActiveMdiChild is View3D view3DTmp)
                    {
                        if (view3DTmp.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.DisplayMode = DisplayMode.DISPLAY_WIREFRAME;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "DispInklined":        // Display-Funktionen
                    // The other display cases repeat DispWire and differ only in the DisplayMode
                    // value.
                    if (ActiveMdiChild is View3D view3DTmp1)
                    {
                        if (view3DTmp1.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.DisplayMode = DisplayMode.DISPLAY_SHADEDWIREFRAME;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "DispFullFeatured":    // Display-Funktionen
                    if (ActiveMdiChild is View3D view3DTmp2)
                    {
                        if (view3DTmp2.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.DisplayMode = DisplayMode.DISPLAY_FULLFEATURED;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "DispGTex":            // Display-Funktionen
                    if (ActiveMdiChild is View3D view3DTmp3)
                    {
                        if (view3DTmp3.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.DisplayMode = DisplayMode.DISPLAY_GOURAUD;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "DispHiddenLine":      // Display-Funktionen
                    if (ActiveMdiChild is View3D view3DTmp4)
                    {
                        if (view3DTmp4.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.DisplayMode = DisplayMode.DISPLAY_HIDDENLINE;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "ViewOrtho":           // Display-Funktionen
                    if (ActiveMdiChild is View3D view3DTmp5)
                    {
                        if (view3DTmp5.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                // Orthographic projection follows the button's Checked state. A
                                // tool with this key that is not a StateButtonTool changes
                                // nothing.
                                if (toolbase is StateButtonTool button)
                                {
                                    viewMap3D.IsOrtho = button.Checked;
                                }
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "InternalLights":      // Display-Funktionen
                    if (ActiveMdiChild is View3D view3DTmp6)
                    {
                        if (view3DTmp6.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                // A left click copies Checked onto the internal lights. A right
                                // click opens the sun and moon dialog of the view's BView3D foil
                                // and applies it to the map only on OK.
                                if (toolbase is StateButtonTool button)
                                {
                                    viewMap3D.InternalLightsOn = button.Checked;
                                }
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                                if (viewMap3D.ViewFoil is BView3D bView3D)
                                {
                                    SunAndMoonData data = bView3D.SunAndMoonProps;
                                    if (data != null)
                                    {
                                        if (data.ShowDialog() == DialogResult.OK)
                                            data.ApplyToViewMap(viewMap3D);
                                    }
                                }
                            }
                        }
                    }
                    break;
                case "BackPic":             // Hintergrund
                    if (ActiveMdiChild is View3D view3DTmp7)
                    {
                        if (view3DTmp7.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                // The background modes work like the display modes: set the mode,
                                // then copy the tool's image onto its owning menu.
                                viewMap3D.BackgroundMode = BackgroundMode.BACKGROUND_STANDARD;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "BackPicTile":         // Hintergrund
                    if (ActiveMdiChild is View3D view3DTmp8)
                    {
                        if (view3DTmp8.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.BackgroundMode = BackgroundMode.BACKGROUND_TILE;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "BackPicCenter":       // Hintergrund
                    if (ActiveMdiChild is View3D view3DTmp9)
                    {
                        if (view3DTmp9.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.BackgroundMode = BackgroundMode.BACKGROUND_IMAGE;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "BackPicEnvironment":  // Hintergrund
                    if (ActiveMdiChild is View3D view3DTmp10)
                    {
                        if (view3DTmp10.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.BackgroundMode = BackgroundMode.BACKGROUND_ENVIRONMENT;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "BackColor":           // Hintergrund
                    if (ActiveMdiChild is View3D view3DTmp11)
                    {
                        if (view3DTmp11.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.BackgroundMode = BackgroundMode.BACKGROUND_COLOR;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "BackGradient":        // Hintergrund
                    if (ActiveMdiChild is View3D view3DTmp12)
                    {
                        if (view3DTmp12.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.BackgroundMode = BackgroundMode.BACKGROUND_GRADIENT;
                                if (toolbase.OwnerIsMenu && toolbase.OwningMenu != null)
                                    toolbase.OwningMenu!.SharedProps.AppearancesSmall.Appearance.Image =
                                        toolbase.SharedProps.AppearancesSmall.Appearance.Image;
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "DisplayMode":         // Renderer-Anzeige-Modus 
                    // A left click opens the popup explicitly. A right click edits the foil's
                    // visualisation properties and applies them to the 3D map on OK.
                    // BackgroundMode below does the same with the same VisuProps dialog.
                    if (buttons == MouseButtons.Left)
                    {
                        if (toolbase is PopupMenuTool menuTool)
                            menuTool.ShowPopup();
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        if (ActiveMdiChild is View3D view3D)
                        {
                            if (view3D.ViewMap.ViewFoil is BView3D bView3D)
                            {
                                var data = bView3D.VisuProps;
                                if (data != null && data.ShowDialog() == DialogResult.OK)
                                    data.ApplyToViewMap(view3D.ViewMap as ViewMap3D);
                            }
                        }
                    }
                    break;
                case "BackgroundMode":      // Hintergrund
                    if (buttons == MouseButtons.Left)
                    {
                        if (toolbase is PopupMenuTool menuTool)
                            menuTool.ShowPopup();
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        if (ActiveMdiChild is View3D view3D)
                        {
                            if (view3D.ViewMap.ViewFoil is BView3D bView3D)
                            {
                                var data = bView3D.VisuProps;
                                if (data != null && data.ShowDialog() == DialogResult.OK)
                                    data.ApplyToViewMap(view3D.ViewMap as ViewMap3D);
                            }
                        }
                    }
                    break;
                case "ViewPointCombo":      // Einstellungen 3D-Visualisierung
                    // A right click on the viewpoint combo jumps into RemoveViewPoint, which
                    // ignores the button. A left click does nothing in this case.
                    if (buttons == MouseButtons.Right)
                        goto case "RemoveViewPoint";
                    break;
                case "AddViewPoint":        // Einstellungen 3D-Visualisierung
                    // AddViewPoint runs for either button. It extracts a viewpoint from the 3D
                    // map, shows that viewpoint's dialog, and refreshes the document UI only on
                    // OK.
                    if (ActiveMdiChild is View3D view3DTmp13)
                    {
                        if (view3DTmp13.ViewMap is ViewMap3D viewMap3D)
                        {
                            var vP = viewMap3D.ExtractViewPoint();
                            if (vP != null)
                                if (vP.ShowDialog(this) == DialogResult.OK)
                                    UpdateDocumentUI();
                        }
                    }
                    break;
                case "RemoveViewPoint":     // Einstellungen 3D-Visualisierung
                    // The ViewMap3D test only gates this case. The handler works on the view's
                    // document, and UpdateDocumentUI follows an OK.
                    if (ActiveMdiChild is View3D view3DTmp14)
                    {
                        if (view3DTmp14.ViewMap is ViewMap3D viewMap3D)
                        {
                            ViewPointsHandler cVPH = new ViewPointsHandler(view3DTmp14.Document);
                            if (cVPH.ShowDialog() == DialogResult.OK)
                                UpdateDocumentUI();
                        }
                    }
                    break;
                case "SetPointOfView":      // 3D-Sichten - Tools
                    if (buttons == MouseButtons.Left)
                    {
                        // A point-of-view tool is pushed only for a graphic view with a document.
                        // It is non-exclusive and labelled with the strPlacingPOV resource string.
                        if (spView != null && spView.IsGraphicView)
                        {
                            if (document != null)
                            {
                                Tool tmpTool =
                                    new ToolPOV(document, spView.ActiveFoil,
                                        ResourceHelper.GetString("strPlacingPOV"),
                                        null,
                                        Tool.ExclusiveMode.NO_EXCLUSIVE);
                                spView.Document.ToolStack.Push(tmpTool);
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                    }
                    break;
                case "Raytrace":            // Rendering - Tools
                    // A left click raytraces the 3D map. A right click shows the foil's raytrace
                    // settings, with no apply step in this case.
                    if (ActiveMdiChild is View3D view3DTmp15)
                    {
                        if (view3DTmp15.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.Raytrace();
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                                if (viewMap3D.ViewFoil is BView3D bView3D)
                                {
                                    RaytraceSettings data = bView3D.RaytraceProps;
                                    data?.ShowDialog();
                                }
                            }
                        }
                    }
                    break;
                case "RaytraceSection":     // Rendering - Tools         
                    if (buttons == MouseButtons.Left)
                    {
                        // A left click pushes a rectangle render tool when the active view is a
                        // View3D. A right click jumps into Raytrace, which opens the same raytrace
                        // settings.
                        if (spView != null && document != null && spView is View3D)
                        {
                            ToolRectRender tToolRR =
                                new ToolRectRender(document, spView.ActiveFoil);
                            document.ToolStack.Push(tToolRR);
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        goto case "Raytrace";
                    }
                    break;
                case "WalkthroughMode":     // Rendering - Tools
                    // Walkthrough mirrors Raytrace: a left click starts it, and a right click
                    // shows the foil's walkthrough settings.
                    if (ActiveMdiChild is View3D view3DTmp16)
                    {
                        if (view3DTmp16.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                viewMap3D.Walkthrough();
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                                if (viewMap3D.ViewFoil is BView3D bView3D)
                                {
                                    WalkthroughSettings data = bView3D.WalkthroughProps;
                                    data?.ShowDialog();
                                }
                            }
                        }
                    }
                    break;
                case "SavePicture":         // Rendering - Tools
                    // The picture export depends on the view type. A 3D view opens a render dialog
                    // for its document, and a 2D view opens a bitmap-save dialog for the view.
                    // Both pass the same creation flags value.
                    if (ActiveMdiChild is View3D view3DTmp17)
                    {
                        if (view3DTmp17.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                RenderHandler cRendHand = new RenderHandler(viewMap3D.View.Document);
                                cRendHand.ShowDialog(this, (DialogCreateFlags)630);
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    else if (ActiveMdiChild is View2D view2DTmp)
                    {
                        if (buttons == MouseButtons.Left)
                        {
                            SaveBitmapHandler cSaveHand = new SaveBitmapHandler(view2DTmp);
                            cSaveHand.ShowDialog(this, (DialogCreateFlags)630);
                        }
                        else if (buttons == MouseButtons.Right)
                        {
                        }
                    }
                    break;
                case "Adjust3DTopView":     // Fassade        
                    // Both facade cases call AdjustBuildingView, with true for the top view and
                    // false for the side view.
                    if (buttons == MouseButtons.Left)
                    {
                        if (ActiveMdiChild is View3D view3DTmp18)
                        {
                            if (view3DTmp18.ViewMap is ViewMap3D viewMap3D)
                            {
                                AECManager.AdjustBuildingView(true, viewMap3D);
                            }
                        }
                    }
                    break;
                case "AdjustSideView3D":        // Fassade
                    if (buttons == MouseButtons.Left)
                    {
                        if (ActiveMdiChild is View3D view3DTmp19)
                        {
                            if (view3DTmp19.ViewMap is ViewMap3D viewMap3D)
                            {
                                AECManager.AdjustBuildingView(false, viewMap3D);
                            }
                        }
                    }
                    break;
                case "ShadowSim":           // Sonnenlauf / Schattensimulation          
                    if (buttons == MouseButtons.Left)
                    {
                        if (spView != null && document != null && spView is View3D)
                        {
                            // The shadow simulation tool is built first and pushed only if it
                            // reports valid data; otherwise it is dropped. A right click jumps to
                            // InternalLights, which opens the sun and moon dialog for a 3D child.
                            ShadowSimTool shadowSim = new ShadowSimTool(document, spView, spView.ActiveFoil);
                            if (shadowSim.HasValidData == true)
                            {
                                document.ToolStack.Push(shadowSim);
                            }
                        }
                    }
                    else if (buttons == MouseButtons.Right)
                    {
                        goto case "InternalLights";
                    }
                    break;
                case "ReplaceMaterial":     // Rendering - Tools
                    // Replace material and replace texture both push ToolReplaceMaterial onto the
                    // 3D view's document. They differ in the final bool, false here and true for
                    // texture, and in the resource label.
                    if (ActiveMdiChild is View3D view3DTmp20)
                    {
                        if (view3DTmp20.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                Tool tmpTool = new ToolReplaceMaterial(view3DTmp20.Document,
                                    view3DTmp20.ActiveFoil, Torvolio.CyCore.ResourceHelper.GetString("strReplaceMaterial"),
                                    null, Tool.ExclusiveMode.NO_EXCLUSIVE, false);
                                view3DTmp20.Document.ToolStack.Push(tmpTool);
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "ReplaceTexture":      // Rendering - Tools
                    if (ActiveMdiChild is View3D view3DTmp21)
                    {
                        if (view3DTmp21.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                Tool tmpTool = new ToolReplaceMaterial(view3DTmp21.Document,
                                    view3DTmp21.ActiveFoil, ResourceHelper.GetString("strReplaceTexture"),
                                    null, Tool.ExclusiveMode.NO_EXCLUSIVE, true);
                                view3DTmp21.Document.ToolStack.Push(tmpTool);
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                case "EditMaterial":        // Rendering - Tools
                    // EditMaterial pushes a non-exclusive ToolEditMaterial onto the 3D view's
                    // document.
                    if (ActiveMdiChild is View3D view3DTmp22)
                    {
                        if (view3DTmp22.ViewMap is ViewMap3D viewMap3D)
                        {
                            if (buttons == MouseButtons.Left)
                            {
                                Tool tmpTool = new ToolEditMaterial(view3DTmp22.Document,
                                    view3DTmp22.ActiveFoil, ResourceHelper.GetString("strEditMaterial"),
                                    null, Tool.ExclusiveMode.NO_EXCLUSIVE);
                                view3DTmp22.Document.ToolStack.Push(tmpTool);
                            }
                            else if (buttons == MouseButtons.Right)
                            {
                            }
                        }
                    }
                    break;
                default:
                    // Unlisted keys try each handler in order. The first handler that returns true
                    // ends the method and skips AddRecentTool, so the order decides which handler
                    // wins a key that more than one would claim. ApplyLanguageSelection receives
                    // null for tools that are not a StateButtonTool.
                    if (ToggleViewVisibilityTemplate(tbase))
                        return;
                    if (InvokeToolsDataClick(tbase, buttons))
                        return;
                    if (ApplyLanguageSelection(tbase as StateButtonTool))
                        return;
                    if (InvokePlugInMenuEntry(tbase))
                        return;
                    if (ProcessToolClick(tbase, buttons))
                        return;
                    if (InvokeMenuTool(tbase))
                        return;
                    if (ToggleToolbarVisibility(tbase))
                        return;
                    // The ToolStackMenu itself returns here. A right click on an item owned by the
                    // ToolStackMenu or GuideLine2D popups also returns, before HandleToolClick is
                    // reached.
                    if (tbase.Key == "ToolStackMenu")
                        return;
                    if (tbase.OwnerIsMenu && tbase.Owner is PopupMenuTool ownerMenu && (ownerMenu.Key == "ToolStackMenu" || ownerMenu.Key == "GuideLine2D"))
                    {
                        if (buttons == MouseButtons.Right)  //Kontextmenue im ToolStackMenu unterdrücken
                            return;
                    }
                    // lastClickedGuid is cleared before HandleToolClick takes the click with its
                    // own rules. The break that follows leads on to the AddRecentTool step.
                    lastClickedGuid = String.Empty;
                    HandleToolClick(tbase, buttons);
                    break;
            }
            // Every path that leaves the switch by break reaches this step. PopupMenuTool clicks
            // are kept out of the recent tools, and any return above skips the step entirely.
            if (!(tbase is PopupMenuTool))
                AddRecentTool(tbase);
        }
    }
}
