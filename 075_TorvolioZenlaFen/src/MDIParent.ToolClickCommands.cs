/*
 * Routes each toolbar, menu and ribbon click of the main MDI window to its command, chosen by the
 * clicked tool's Key and the mouse button, and acts on the active view and its document. File,
 * edit, view, settings, help and 3D display keys call the matching handler, document method or
 * view map directly. Tool families such as sections, measuring, guides, measurements and text
 * first switch the drawing ribbon tab through SaveRibbonStateToCollection, DisableRibbonTab and
 * SetRibbonState. They then start the first checked option found in prevRibbonState. The field
 * currrentKeyToUse carries the chosen family key from a family click to its option clicks, which
 * may arrive in a later call. Keys without a case go through a chain of Handle methods and then
 * ResultText, and most paths end by updating the ribbon state for the clicked tool.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Tools.MultiCopy;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Editing;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Measuring;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.Snapping;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Application = Torvolio.CyCore.Application;


namespace Torvolio.ZenlaFen
{
    /// <summary>
    /// This class is the frame window for the Core Application.
    /// </summary>
    public partial class MDIParent : Form, IMDIParent
    {
        /// <summary>This method handles the toolclick event</summary>
        private void DispatchToolClick(ToolBase t, MouseButtons m)
        {
            // Every tool click arrives here as the clicked tool and the mouse button. In most
            // cases a left click runs the command and a right click opens its options. A
            // right-click branch left empty means that button does nothing except the ribbon
            // update at the end. The variables a and d are read once, before the switch.
            IView a = ActiveMdiChild as IView;
            // Because d is taken from a, a non-null d implies a non-null a, so cases that test
            // only d can still pass a to their calls. d is also null when the active child is not
            // an IView, or when its view returns no Document.
            Document d = a != null ? a.Document : null;
            // Each case label is compared exactly with t.Key, so a key's spelling and letter case
            // must match the tool definitions. A goto case jump between labels keeps t and m as
            // they are, except where the Guides popup reassigns t before jumping.
            switch (t.Key)
            {
                // Menu containers only open their item lists, so a click on them has no command.
                // It reaches only the ribbon update after the switch, which is skipped if the tool
                // is a popup menu.
                case "MDIWindowList":
                case "FileMenu":
                    break;
                // The file commands are not gated on a or d, so New and Open are dispatched even
                // when no document is open.
                case "New":
                    // Only the left button calls the handler, and no argument is passed, so the
                    // handler works out on its own what the new file is.
                    if (m == MouseButtons.Left) this.NewFileHandler();
                    else if (m == MouseButtons.Right) { }
                    break;
                // Open follows the same pattern as New: a left click calls OpenFileHandler and a
                // right click falls into an empty branch.
                case "Open":
                    if (m == MouseButtons.Left) this.OpenFileHandler();
                    else if (m == MouseButtons.Right) { }
                    break;
                // Save and SaveAs share SaveFileHandler. The flag is false for Save and true for
                // SaveAs, and it is the only difference between the two calls.
                case "Save":
                    if (m == MouseButtons.Left) this.SaveFileHandler(false);
                    else if (m == MouseButtons.Right) { }
                    break;
                // Close goes through CloseFileHandler rather than closing the MDI child directly,
                // and it is dispatched without checking for an active view.
                case "Close":
                    if (m == MouseButtons.Left) this.CloseFileHandler();
                    else if (m == MouseButtons.Right) { }
                    break;
                // SaveAs uses the same handler as Save, with true as its only argument.
                case "SaveAs":
                    if (m == MouseButtons.Left) this.SaveFileHandler(true);
                    else if (m == MouseButtons.Right) { }
                    break;
                // SaveAll has its own handler with no arguments, separate from SaveFileHandler,
                // and it needs no active view in this method.
                case "SaveAll":
                    if (m == MouseButtons.Left) this.SaveAllFilesHandler();
                    else if (m == MouseButtons.Right) { }
                    break;
                // Licensing has no command of its own here, so a click on it only reaches the
                // ribbon update after the switch.
                case "Licensing":
                    break;
                case "DocumentProperties":
                    // a.Document is the same object that is held in d. The active view test is the
                    // only gate before the button check.
                    if (a != null)
                    {
                        if (m == MouseButtons.Left)
                        {
                            // Document properties are shown with the main window as owner, and
                            // only when a view is active.
                            a.Document.ShowDialog(this);
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // PrintPreview has no action in this method. Like Licensing, it only reaches the
                // ribbon update.
                case "PrintPreview":
                    break;
                // Unlike Print, PrintSequence tests the left button and the active view in one
                // condition. A left click with no active view therefore matches neither branch and
                // does nothing.
                case "PrintSequence":
                    if (m == MouseButtons.Left && a != null)
                    {
                        // A 3D view cannot be printed or sequenced for printing, so only a message
                        // is shown.
                        if (a.ViewMap.ViewMan is ViewMan3D)
                        {
                            // The message text comes from the resource entry msgNo3DPrinting, and
                            // no print or sequence call follows in this branch.
                            MessageBox.Show(ResourceHelper.GetString("msgNo3DPrinting"));
                        }
                        else
                        {
                            // The ViewMap is read again after the 3D test, and AECManager receives
                            // it as the map whose print sequence is set.
                            IViewMap vm = a.ViewMap;
                            // The print sequence is set only when the view has a ViewMap.
                            if (vm != null) AECManager.SetPrintSequence(vm);
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // Print follows the same order as PrintSequence: first the 3D test, then the null
                // check on the ViewMap, then the action, which here is vm.Print.
                case "Print":
                    if (a != null)
                    {
                        // Only a left click prints. A right click with an active view reaches the
                        // empty branch.
                        if (m == MouseButtons.Left)
                        {
                            if (a.ViewMap.ViewMan is ViewMan3D)
                            {
                                MessageBox.Show(ResourceHelper.GetString("msgNo3DPrinting"));
                            }
                            else
                            {
                                IViewMap vm = a.ViewMap;
                                // Printing is left to the ViewMap itself, and this method passes
                                // it no printer or page settings.
                                if (vm != null) vm.Print();
                            }
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // PrinterSetup requires an active view even though the dialog it opens belongs to
                // the form's printThreads object and not to the view.
                case "PrinterSetup":
                    if (a != null)
                    {
                        // Only a left click opens the dialog. With no printThreads object the
                        // click does nothing.
                        if (m == MouseButtons.Left)
                        {
                            // The printer dialog opens only when printThreads exists. The active
                            // view only gates the call.
                            if (printThreads != null) printThreads.ShowPrintDialog();
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // Close lets the form's closing handlers run, and those handlers can cancel it.
                // After Close returns, the code still leaves the switch and runs the ribbon
                // update.
                case "Exit":
                    // Exit has no mouse-button check, so any button closes the main window.
                    this.Close();
                    break;
                case "MRUFiles":
                    // The recent-files list arrives as a ListTool, and its SelectedItem is the
                    // entry that was clicked. Any other tool type under this key is ignored,
                    // whatever the button.
                    if (t is ListTool)
                    {
                        ListTool f = t as ListTool;
                        if (f != null)
                        {
                            // Only a ListTool with a selected item is handled. The item's Key is
                            // what OpenDocument receives, and a null or empty key is ignored.
                            ListToolItem item = f.SelectedItem;
                            // With no selected item, for example when the list is empty, the case
                            // ends without opening anything.
                            if (item != null)
                            {
                                string key = item.Key;
                                if (key != null && key.Length > 0)
                                {
                                    // The document is opened through the application's DocManager,
                                    // so this call depends neither on the active view nor on a and
                                    // d.
                                    Application.DocManager.OpenDocument(key);
                                }
                            }
                        }
                    }
                    break;
                case "EditMenu":
                    // Ignore, it's a menu
                    break;
                // Undo needs an active view only to reach its document. With no active view the
                // click does nothing for either button.
                case "Undo":
                    if (a != null)
                    {
                        if (m == MouseButtons.Left)
                        {
                            // Undo and Redo act on the active view's document through its
                            // DocUndoManager.
                            a.Document.DocUndoManager.Undo();
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // Redo mirrors Undo and uses the same DocUndoManager of the active view's
                // document.
                case "Redo":
                    if (a != null)
                    {
                        if (m == MouseButtons.Left)
                        {
                            a.Document.DocUndoManager.Redo();
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // Cut is dispatched only on a left click with an active view. The right-click
                // branch is empty.
                case "Cut":
                    if (a != null)
                    {
                        if (m == MouseButtons.Left)
                        {
                            // Cut, Copy and Paste need an active view and act on its document's
                            // selection.
                            a.Document.CutSelection();
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // Copy uses the same CopySelection call that CopySelectionPoint further down makes
                // just before its own paste.
                case "Copy":
                    if (a != null)
                    {
                        if (m == MouseButtons.Left)
                        {
                            // The copy works on the selection of the active view's document, the
                            // same document held in d.
                            a.Document.CopySelection();
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // Paste passes the active view as its first argument, so it depends on a as well
                // as on its document.
                case "Paste":
                    if (a != null)
                    {
                        if (m == MouseButtons.Left)
                        {
                            // The plain Paste command passes false and null, which differs from
                            // CopySelectionPoint below.
                            a.Document.Paste(a, false, null);
                        }
                        else if (m == MouseButtons.Right) { }
                    }
                    break;
                // The braces give the Delete locals their own scope inside the switch.
                case "Delete":
                    {
                        // foundSelected is set only by the owned-form scan below, whatever its
                        // name suggests.
                        bool foundSelected = false;
                        // Delete is suppressed in three situations. The first is when any owned
                        // ToolOptionsWindow contains the focus.
                        Form[] forms = OwnedForms;
                        // The loop stops at the first owned ToolOptionsWindow whose ContainsFocus
                        // is true. Owned forms of other types are skipped even when they hold the
                        // focus.
                        for (int i = 0; i < forms.Length; i++)
                        {
                            Form form = forms[i];
                            if (form is ToolOptionsWindow && form.ContainsFocus)
                            {
                                // One focused options window is enough, so the scan breaks at
                                // once.
                                foundSelected = true; break;
                            }
                        }
                        // paneFound is set only by the dock-pane scan that follows.
                        bool paneFound = false;
                        // Only the panes of the first dock area are checked. A focused control in
                        // any of them also suppresses object deletion.
                        DockAreaPane r = this.mDockManager.DockAreas[0];
                        // If the first dock area is null, the pane scan is skipped and paneFound
                        // stays false.
                        if (r != null)
                        {
                            foreach (DockableControlPane p in r.Panes)
                            {
                                // Panes without a control are skipped. ContainsFocus is true when
                                // the control itself or any of its child controls has the focus.
                                if (p != null && p.Control != null && p.Control.ContainsFocus)
                                {
                                    paneFound = true; break;
                                }
                            }
                        }
                        // An active MDI child of type CyBaseChild suppresses deletion as well,
                        // whatever has the focus.
                        bool foundTextbox = ActiveMdiChild is CyBaseChild;
                        // The empty block means Delete does nothing while any of the three
                        // conditions holds. Selected objects are deleted only on a left click with
                        // none of them true and an active view present.
                        if (foundSelected || paneFound || foundTextbox)
                        { }
                        else
                            if (a != null)
                        {
                            // Inside the else branch only the left button deletes. A right click
                            // with none of the three conditions true still does nothing.
                            if (m == MouseButtons.Left)
                            {
                                // Deletion acts on the document of the active view, which is the
                                // document held in d.
                                a.Document.DeleteSelectedObjects();
                            }
                            else if (m == MouseButtons.Right) { }
                        }
                        break;
                    }
                case "ViewMenu":
                    // Ignore, it's a menu
                    break;
                // The braces give btn its own scope, since the ToolTips case declares a variable
                // with the same name.
                case "StatusBar":
                    {
                        // If a tool under this key is not a StateButtonTool, btn is null and the
                        // click does nothing for either button.
                        StateButtonTool btn = t as StateButtonTool;
                        if (btn != null)
                        {
                            // The status bar is not toggled here. It is set from btn.Checked, so
                            // it always ends in the state the button shows.
                            if (m == MouseButtons.Left)
                            {
                                // The status bar follows the button's Checked value as it stands
                                // when the click is dispatched. ToolTips and TabbedMDI work the
                                // same way.
                                this.StatusBar.Visible = btn.Checked;
                            }
                            else if (m == MouseButtons.Right) { }
                        }
                        break;
                    }
                // ToolTips follows the same pattern as StatusBar, with its own block-scoped btn.
                case "ToolTips":
                    {
                        StateButtonTool btn = t as StateButtonTool;
                        if (btn != null)
                        {
                            if (m == MouseButtons.Left)
                            {
                                // UseToolTips is a property of this form. It is set from the
                                // button's Checked value, not flipped.
                                this.UseToolTips = btn.Checked;
                            }
                            else if (m == MouseButtons.Right) { }
                        }
                        break;
                    }
                case "ZoomMenu":
                    // Ignore, it's a menu
                    break;
                // ZoomRect tests the button first and then the view, the reverse order of most
                // cases. The outcome is the same.
                case "ZoomRect":
                    if (m == MouseButtons.Left)
                    {
                        // With no active view, or with a view that has no document, a left click
                        // does nothing.
                        if (a != null && d != null)
                        {
                            // The rectangle zoom needs both an active view and its document. The
                            // tool is built on the view's active foil.
                            ToolRectZoom tool = new ToolRectZoom(d, a.ActiveFoil);
                            // The zoom is not applied here. It is started as a tool pushed onto
                            // the document's ToolStack, the same stack used by the render,
                            // point-of-view and material tools further down.
                            d.ToolStack.Push(tool, true);
                        }
                    }
                    break;
                // ZoomIn, ZoomOut and ZoomAll act only on the active view. AllViewsShowAll is the
                // one zoom command that walks every view of the document.
                case "ZoomIn":
                    if (a != null)
                    {
                        // Zoom commands act only on views whose ViewMap is an IViewMapGeo. Other
                        // views ignore them.
                        IViewMapGeo vmg = a.ViewMap as IViewMapGeo;
                        if (vmg != null)
                        {
                            if (m == MouseButtons.Left)
                            {
                                // The amount of each zoom step is not set here. ZoomIn takes no
                                // argument and leaves the step to the ViewMap.
                                vmg.ZoomIn();
                            }
                            else if (m == MouseButtons.Right) { }
                        }
                    }
                    break;
                // ZoomOut repeats the ZoomIn pattern with the opposite call on the same
                // IViewMapGeo.
                case "ZoomOut":
                    if (a != null)
                    {
                        IViewMapGeo vmg = a.ViewMap as IViewMapGeo;
                        if (vmg != null)
                        {
                            if (m == MouseButtons.Left)
                            {
                                // As with ZoomIn, a view whose ViewMap is not an IViewMapGeo
                                // leaves vmg null and the click does nothing.
                                vmg.ZoomOut();
                            }
                            else if (m == MouseButtons.Right) { }
                        }
                    }
                    break;
                // ZoomAll applies only to the active view's map. AllViewsShowAll below makes the
                // same call for every view.
                case "ZoomAll":
                    if (a != null)
                    {
                        IViewMapGeo vmg = a.ViewMap as IViewMapGeo;
                        if (vmg != null)
                        {
                            if (m == MouseButtons.Left)
                            {
                                vmg.ZoomAll();
                            }
                            else if (m == MouseButtons.Right) { }
                        }
                    }
                    break;
                case "AllViewsShowAll":
                    if (a != null)
                    {
                        // This case replaces d with Application.ActiveDocument. The check on a
                        // only requires some view to be active. Every view of that document whose
                        // ViewMap is an IViewMapGeo is zoomed to show all; other views are
                        // skipped.
                        d = Application.ActiveDocument;
                        // The views are walked through the explicit enumerator of d.Views, using
                        // MoveNext and Current.
                        IIViewEnumerator iview = d.Views.GetEnumerator();
                        while (iview.MoveNext())
                        {
                            IView view = iview.Current;
                            // Each view's ViewMap is cast on its own, so 2D and 3D views of one
                            // document can be handled differently in the same loop.
                            IViewMapGeo vmg = view.ViewMap as IViewMapGeo;
                            if (vmg != null)
                            {
                                // The button is tested inside the loop, so a right click still
                                // walks every view but zooms none of them.
                                if (m == MouseButtons.Left)
                                {
                                    vmg.ZoomAll();
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                // The braces give ai its own scope within the switch.
                case "RefreshView":
                    {
                        // RefreshView uses Application.ActiveView rather than the active MDI
                        // child. It has no mouse-button check, so any button refreshes.
                        IView ai =  Application.ActiveView;
                        // A null active view, or one without a ViewMap, makes the click do
                        // nothing.
                        if (ai != null && ai.ViewMap != null)
                            ai.ViewMap.UpdateView(ViewUpdateReason.doRefreshView, null);
                        break;
                    }
                case "Settings":
                    // Ignore, it's a menu
                    break;
                // CommonSettings opens the dialog without the extra argument that the right-click
                // branches of Grid, Snap and SnapOnObjects pass.
                case "CommonSettings":
                    if (m == MouseButtons.Left)
                    {
                        // ShowCommon is set before every ShowDialog because one Settings object
                        // serves both the common and the application dialog. The value left by the
                        // previous call would otherwise carry over.
                        Application.Settings.ShowCommon = true;
                        // NoActionSensitiveButtons is passed to every settings and visualisation
                        // dialog opened in this method.
                        Application.Settings.ShowDialog(this, DialogCreateFlags.NoActionSensitiveButtons);
                        // The settings toolbar is synced after the modal dialog closes so its
                        // buttons reflect whatever was changed in the dialog.
                        SyncSettingsToolbar();
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // AppSettings opens the same Settings object as CommonSettings, with ShowCommon
                // set to false.
                case "AppSettings":
                    if (m == MouseButtons.Left)
                    {
                        Application.Settings.ShowCommon = false;
                        // The dialog is modal with this form as owner, so SyncSettingsToolbar runs
                        // only after it has closed.
                        Application.Settings.ShowDialog(this, DialogCreateFlags.NoActionSensitiveButtons);
                        // As in CommonSettings, the settings toolbar is synced after the dialog,
                        // whether or not anything was changed.
                        SyncSettingsToolbar();
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // VisuSettings has no right-click action, and its dialog is opened only on a left
                // click.
                case "VisuSettings":
                    if (m == MouseButtons.Left)
                    {
                        // The visualisation settings have their own dialog object. No toolbar sync
                        // follows it.
                        Application.VisuSettings.ShowDialog(this, DialogCreateFlags.NoActionSensitiveButtons);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "Customize":
                    // Ignore, it's a menu
                    break;
                case "Grid":
                    {
                        // The braces scope the button variable. A left click toggles the setting,
                        // and a right click opens the dialog without toggling it.
                        if (m == MouseButtons.Left)
                        {
                            // The grid setting is toggled and then announced through a doModified
                            // event. The toolbar button is then set from the setting, not the
                            // reverse, so button and setting end up in step.
                            Application.Settings.Grid.Enabled = !Application.Settings.Grid.Enabled;
                            // The sender passed to InvokeEvent here is the whole Settings object,
                            // while ShowLineWidth and ShowGuides pass Settings.Common. For
                            // example, with Grid.Enabled false, a left click sets it to true,
                            // raises doModified and then checks the Grid button.
                            Application.Settings.Grid.InvokeEvent(DialogDataEventType.doModified, Application.Settings, null);
                            // The button is found by key in SnapToolbar. If that key is missing or
                            // is not a StateButtonTool, the setting still changes and only the
                            // button is left as it was.
                            StateButtonTool gridStateTool = SnapToolbar.Tools["Grid"] as StateButtonTool;
                            if (gridStateTool != null) gridStateTool.Checked = Application.Settings.Grid.Enabled;
                        }
                        else if (m == MouseButtons.Right)
                        {
                            Application.Settings.ShowCommon = true;
                            // A right click opens the common settings dialog with 1 as the extra
                            // argument. Snap and SnapOnObjects pass 3.
                            Application.Settings.ShowDialog(this, DialogCreateFlags.NoActionSensitiveButtons, 1);
                            // As with CommonSettings, the toolbar sync runs after the modal dialog
                            // closes, so a change to Grid made in the dialog reaches the button.
                            SyncSettingsToolbar();
                        }
                        break;
                    }
                // Snap toggles Application.Settings.Snap.Enabled. Its right click opens the common
                // settings dialog.
                case "Snap":
                    {
                        if (m == MouseButtons.Left)
                        {
                            // Snap is toggled without raising an event here. The button's Checked
                            // value is set from the new setting afterwards.
                            Application.Settings.Snap.Enabled = !Application.Settings.Snap.Enabled;
                            // The Snap button is looked up by the key "Snap" in SnapToolbar. A
                            // missing key leaves the button unchanged while the setting has
                            // already flipped.
                            StateButtonTool snapStateTool = SnapToolbar.Tools["Snap"] as StateButtonTool;
                            // For example, with Snap enabled, a left click disables it and then
                            // unchecks the Snap button.
                            if (snapStateTool != null) snapStateTool.Checked = Application.Settings.Snap.Enabled;
                        }
                        else if (m == MouseButtons.Right)
                        {
                            Application.Settings.ShowCommon = true;
                            Application.Settings.ShowDialog(this, DialogCreateFlags.NoActionSensitiveButtons, 3);
                            SyncSettingsToolbar();
                        }
                        break;
                    }
                // SnapOnObjects works on its own setting,
                // Application.Settings.SnapOnObjects.Enabled, which is separate from Snap.
                case "SnapOnObjects":
                    {
                        if (m == MouseButtons.Left)
                        {
                            // The new value is the negation of the current one, so each left click
                            // flips it once.
                            Application.Settings.SnapOnObjects.Enabled = !Application.Settings.SnapOnObjects.Enabled;
                            // SnapOnObjects is toggled like Snap, with no event, and its right
                            // click opens the same page as Snap.
                            StateButtonTool soStateTool = SnapToolbar.Tools["SnapOnObjects"] as StateButtonTool;
                            if (soStateTool != null) soStateTool.Checked = Application.Settings.SnapOnObjects.Enabled;
                        }
                        else if (m == MouseButtons.Right)
                        {
                            Application.Settings.ShowCommon = true;
                            Application.Settings.ShowDialog(this, DialogCreateFlags.NoActionSensitiveButtons, 3);
                            SyncSettingsToolbar();
                        }
                        break;
                    }
                // ShowLineWidth has an empty right-click branch, so no settings dialog is opened
                // for it here.
                case "ShowLineWidth":
                    {
                        if (m == MouseButtons.Left)
                        {
                            // The line-width flag is toggled on Common, and the event is raised
                            // with Common as the sender. ShowGuides below follows the same steps
                            // and also reads its button from SnapToolbar.
                            Application.Settings.Common.ShowLineWidth = !Application.Settings.Common.ShowLineWidth;
                            // The doModified event follows the change of Common.ShowLineWidth, so
                            // anything listening sees the new value.
                            Application.Settings.Common.InvokeEvent(DialogDataEventType.doModified, Application.Settings.Common, null);
                            StateButtonTool slwStateTool = SnapToolbar.Tools["ShowLineWidth"] as StateButtonTool;
                            // The ShowLineWidth button is set from the setting after the event,
                            // the same order as Grid.
                            if (slwStateTool != null) slwStateTool.Checked = Application.Settings.Common.ShowLineWidth;
                        }
                        else if (m == MouseButtons.Right)
                        {
                        }
                        break;
                    }
                // ShowGuides toggles Common.ShowGuides and raises the same doModified event as
                // ShowLineWidth.
                case "ShowGuides":
                    {
                        if (m == MouseButtons.Left)
                        {
                             Application.Settings.Common.ShowGuides = !Application.Settings.Common.ShowGuides;
                            Application.Settings.Common.InvokeEvent(DialogDataEventType.doModified, Application.Settings.Common, null);
                            // The variable name is shared with the ShowLineWidth case, but the
                            // lookup key here is "ShowGuides".
                            StateButtonTool slwStateTool = SnapToolbar.Tools["ShowGuides"] as StateButtonTool;
                            if (slwStateTool != null) slwStateTool.Checked = Application.Settings.Common.ShowGuides;
                        }
                        else if (m == MouseButtons.Right)
                        {
                        }
                        break;
                    }
                case "WindowMenu":
                    // Ignore, it's a menu
                    break;
                // The view handlers take no arguments from this method.
                case "New2DView":
                    // New 2D and 3D views are created by their own handlers without using a or d.
                    if (m == MouseButtons.Left)
                    {
                        this.New2DViewHandler();
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // New3DView is the 3D counterpart of New2DView and likewise reacts only to the
                // left button.
                case "New3DView":
                    if (m == MouseButtons.Left)
                    {
                        this.New3DViewHandler();
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // NewSectionView is the only family case here that starts its tool through the
                // Sections helper after checking the tool's enabled state.
                case "NewSectionView":
                    if (m == MouseButtons.Left)
                    {
                        // isDirty starts as true so that, if SaveRibbonStateToCollection throws,
                        // the finally block still calls SetRibbonState with true. Every
                        // ribbon-switching case below uses the same sequence. It saves the state,
                        // calls DisableRibbonTab, makes the matching "How" tools visible, adds
                        // them to prevRibbonState and applies the state in finally. Exceptions are
                        // logged and swallowed, so the click carries on after the finally.
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            // DisableRibbonTab runs only after SaveRibbonStateToCollection has
                            // returned. If the save throws, DisableRibbonTab is not called and the
                            // catch logs the exception.
                            DisableRibbonTab();
                            // The loop checks every tool of ribbonTabDrawing and has no break, so
                            // every tool with this key is handled.
                            foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                            {
                                if (upFolder.Key == "SectionViewHow1")
                                {
                                    // Only SectionViewHow1 is made visible here, and it is added
                                    // to prevRibbonState for the later restore.
                                    upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                    prevRibbonState.Add(upFolder);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // Logging.Log receives this form as the source along with the
                            // exception. Nothing is rethrown.
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            // SetRibbonState sits in finally so the state is applied even when the
                            // switch above failed partway. Moving it into the try would leave the
                            // ribbon tab disabled after an exception.
                            SetRibbonState(isDirty);
                        }
                        // The section tool starts only when SectionViewHow1 is enabled once
                        // SetRibbonState has run. The enabled check must therefore come after the
                        // finally block, not inside the try.
                        ToolBase TeilReal = ribbonTabDrawing.Tools["SectionViewHow1"];
                        // SharedProps.Enabled is read from the tool only after SetRibbonState has
                        // run, so a section tool disabled by the ribbon state is not started.
                        if (TeilReal.SharedProps.Enabled)
                        {
                            // The active child is passed as an IView. This is null when the child
                            // is not a view.
                            Sections.StartStraightSectionTool(this.ActiveMdiChild as IView);
                        }
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // A right click opens the section dialog, both here and on
                        // SectionViewHow1.
                        Sections.ShowSectionDialog(this);
                    }
                    break;
                // A direct click on SectionViewHow1 skips both the ribbon switch and the enabled
                // check of NewSectionView.
                case "SectionViewHow1":
                    if (m == MouseButtons.Left)
                    {
                        // The active child is passed as an IView. The result is null when the
                        // child is not a view, as in NewSectionView.
                        Sections.StartStraightSectionTool(this.ActiveMdiChild as IView);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The section dialog is owned by this form, the same as on a right click
                        // on NewSectionView.
                        Sections.ShowSectionDialog(this);
                    }
                    break;
                case "SectionViewHow2":
                    // SectionViewHow2 has no action of its own apart from the ribbon update.
                    break;
               
                // FullscreenWalkthrough reacts only to the left button, and its handler takes no
                // arguments.
                case "FullscreenWalkthrough":
                    if (m == MouseButtons.Left)
                    {
                        // Full-screen walkthrough is left to its own handler and does not use a or
                        // d.
                        FullScreenWalkthroughHandler();
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // TabbedMDI, like StatusBar, follows the button's Checked value and does not flip
                // the current mode itself.
                case "TabbedMDI":
                    if (m == MouseButtons.Left)
                    {
                        // A tool under this key that is not a StateButtonTool leaves bt null, and
                        // the MDI mode stays as it is.
                        StateButtonTool bt = t as StateButtonTool;
                        if (bt != null)
                            this.SetTabbedMdi(bt.Checked);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "MDILayoutArrangeIcons":
                    if (m == MouseButtons.Left)
                    {
                        // The four layout commands map directly onto the Windows Forms MdiLayout
                        // values.
                        LayoutMdi(MdiLayout.ArrangeIcons);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // ArrangeIcons arranges only minimized child windows. Cascade and the two tile
                // modes rearrange the open child windows within the MDI client.
                case "MDILayoutCascade":
                    if (m == MouseButtons.Left)
                    {
                        LayoutMdi(MdiLayout.Cascade);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // TileHorizontal and TileVertical are the two tile layouts. Each runs only on a
                // left click.
                case "MDILayoutHorizontalTile":
                    if (m == MouseButtons.Left)
                    {
                        LayoutMdi(MdiLayout.TileHorizontal);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "MDILayoutVerticalTile":
                    if (m == MouseButtons.Left)
                    {
                        LayoutMdi(MdiLayout.TileVertical);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "HelpMenu":
                    // Ignore, it's a menu
                    break;
                // The help commands pass this form as the parent of the help window.
                case "HelpContent":
                    if (m == MouseButtons.Left)
                    {
                        // All three help commands open the same help file from
                        // GlobalConfig.HelpFilePath, each with a different HelpNavigator.
                        Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.TableOfContents);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // HelpNavigator.Index opens the index of the same help file that HelpContent opens
                // at its table of contents.
                case "HelpIndex":
                    if (m == MouseButtons.Left)
                    {
                        Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Index);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "HelpFind":
                    if (m == MouseButtons.Left)
                    {
                        // The Find page is opened with an extra empty string parameter.
                        Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Find, "");
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // The try block covers creating the process as well as starting it.
                case "TrainingVideos":
                    try
                    {
                        // The training-video address goes to Process.Start as a file name, so the
                        // shell opens it with the handler registered for it. There is no
                        // mouse-button check, and failures are only logged.
                        System.Diagnostics.Process videoUrl = new System.Diagnostics.Process();
                        // The file name is taken from VersionResources.TrainingVideosUrl and is
                        // not checked here.
                        videoUrl.StartInfo.FileName = VersionResources.TrainingVideosUrl;
                        // Any exception from Start is caught and logged with null as the source,
                        // unlike the ribbon cases, which pass this form.
                        videoUrl.Start();
                    }
                    catch (Exception ext) { Logging.Log(null, ext); }
                    break;
                // HelpInfo reacts only to the left button.
                case "HelpInfo":
                    if (m == MouseButtons.Left)
                    {
                        // A new AboutBoxData is built on each click and shown modally with this
                        // form as owner.
                        AboutBoxData abd = new AboutBoxData();
                        // The about box is shown without a cancel button.
                        abd.ShowDialog(this, DialogCreateFlags.NoCancelButton);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "Tools":
                    // Ignore, it's a menu
                    break;
                // Select reacts only to a left click. Its right-click branch is empty.
                case "Select":
                    if (m == MouseButtons.Left)
                    {
                        // As in the other ribbon switches, isDirty keeps true if anything in the
                        // try throws before the save returns.
                        bool isDirty = true;
                        try
                        {
                            // Select is the only family that stops the active tool before the
                            // ribbon state is saved.
                            DisableActiveTool();
                            // The save comes after DisableActiveTool. If that call throws, the
                            // rest of the try is skipped and SetRibbonState still receives true.
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            // Only the first tool with the key SelectHow1 is changed, because of
                            // the break below.
                            foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                            {
                                if (upFolder.Key == "SelectHow1")
                                {
                                    upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                    // Unlike the other families, Select also enables SelectHow1
                                    // and forces it checked. The cast throws if SelectHow1 is not
                                    // a StateButtonTool, and the catch below logs that. The break
                                    // stops at the first match.
                                    upFolder.SharedProps.Enabled = true;
                                    prevRibbonState.Add(upFolder);
                                    ((StateButtonTool)upFolder).Checked = true;
                                    break;
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            // SetRibbonState runs in finally here as well, so the ribbon state is
                            // applied even when the cast to StateButtonTool fails.
                            SetRibbonState(isDirty);
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // A direct click on SelectHow1 needs no ribbon switch. Only the left button acts.
                case "SelectHow1":
                    if (m == MouseButtons.Left)
                    {
                        // SelectHow1 starts the rectangle selection in the MDI client.
                        MdiClientSelectRectClicked();
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // RibbonMeasureMenu has no action of its own for the left button.
                case "RibbonMeasureMenu":
                    // A left click on RibbonMeasureMenu does nothing. A right click is forwarded
                    // with m unchanged to the options of MeasuringDistance.
                    if (m == MouseButtons.Right) goto case "MeasuringDistance";
                    break;
                // The braces give the measuring locals their own scope, since several later cases
                // reuse the names isDirty and tool.
                case "Measuring":
                    {
                        if (m == MouseButtons.Left)
                        {
                            bool isDirty = true;
                            try
                            {
                                // The measuring family uses the same save, disable and show
                                // sequence as NewSectionView.
                                isDirty = SaveRibbonStateToCollection();
                                DisableRibbonTab();
                                foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                                {
                                    // Exactly these five measuring tools are shown for the
                                    // Measuring family. A new measuring mode needs adding both
                                    // here and to the jump list below.
                                    if (upFolder.Key == "MeasuringDistance" || upFolder.Key == "MeasuringLinePoint" ||
                                        upFolder.Key == "MeasuringDistancePolygon" || upFolder.Key == "MeasuringAngle" || upFolder.Key == "MeasuringDistancePolygonText")
                                    {
                                        // Each matching tool is made visible and added to
                                        // prevRibbonState, and the loop has no break, so all five
                                        // are processed.
                                        upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                        prevRibbonState.Add(upFolder);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                            finally
                            {
                                // isDirty is whatever SaveRibbonStateToCollection returned, or
                                // true if it threw.
                                SetRibbonState(isDirty);
                            }
                            // This loop runs after SetRibbonState. It picks the sub-tool to start
                            // from the Checked state of the tools held in prevRibbonState. The
                            // first checked measuring tool in the collection's order wins, and
                            // goto case leaves the loop at once. If none is checked, no measuring
                            // tool starts.
                            foreach (object o in prevRibbonState)
                            {
                                // Entries of prevRibbonState that are not StateButtonTools are
                                // skipped, and unchecked ones are passed over.
                                StateButtonTool tool = o as StateButtonTool;
                                if (tool != null)
                                {
                                    if (tool.Checked)
                                    {
                                        // The key tests run in a fixed order for each entry, but
                                        // the order of entries in prevRibbonState decides which
                                        // checked tool is reached first.
                                        if (tool.Key == "MeasuringDistance")
                                        {
                                            // goto case keeps m as it is, which is Left on this
                                            // path, so the target case runs its left-click branch.
                                            goto case "MeasuringDistance";
                                        }
                                        if (tool.Key == "MeasuringLinePoint")
                                        {
                                            goto case "MeasuringLinePoint";
                                        }
                                        if (tool.Key == "MeasuringDistancePolygon")
                                        {
                                            goto case "MeasuringDistancePolygon";
                                        }
                                        if (tool.Key == "MeasuringDistancePolygonText")
                                        {
                                            goto case "MeasuringDistancePolygonText";
                                        }
                                        if (tool.Key == "MeasuringAngle")
                                        {
                                            goto case "MeasuringAngle";
                                        }
                                    }
                                }
                            }
                        }
                        else if (m == MouseButtons.Right)
                        {
                            // A right click on the family opens the shared measuring options. All
                            // five measuring tools use the same handler for the right click.
                            Measuring.OnMeasuringRightClick(a);
                        }
                    }
                    break;
                // MeasuringDistance starts distance measuring through
                // Measuring.OnMeasuringHow1Click, whether it is clicked directly or reached from
                // the Measuring family.
                case "MeasuringDistance":
                    if (m == MouseButtons.Left)
                    {
                        // The tool key and the handler number differ: MeasuringDistancePolygonText
                        // calls How5, and MeasuringAngle calls How4.
                        Measuring.OnMeasuringHow1Click(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The right-click call receives only the active view and no key for the
                        // measuring option.
                        Measuring.OnMeasuringRightClick(a);
                    }
                    break;
                // MeasuringLinePoint calls the How2 handler.
                case "MeasuringLinePoint":
                    if (m == MouseButtons.Left)
                    {
                        Measuring.OnMeasuringHow2Click(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measuring.OnMeasuringRightClick(a);
                    }
                    break;
                // MeasuringDistancePolygon calls the How3 handler. Its right click goes to the
                // same shared options as the others.
                case "MeasuringDistancePolygon":
                    if (m == MouseButtons.Left)
                    {
                        Measuring.OnMeasuringHow3Click(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measuring.OnMeasuringRightClick(a);
                    }
                    break;
                // MeasuringDistancePolygonText is reached from the Measuring family only when it
                // is the first checked measuring tool in prevRibbonState.
                case "MeasuringDistancePolygonText":
                    if (m == MouseButtons.Left)
                    {
                        Measuring.OnMeasuringHow5Click(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measuring.OnMeasuringRightClick(a);
                    }
                    break;
                // MeasuringAngle is the last key tested in the Measuring jump list.
                case "MeasuringAngle":
                    if (m == MouseButtons.Left)
                    {
                        Measuring.OnMeasuringHow4Click(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measuring.OnMeasuringRightClick(a);
                    }
                    break;
                // The jump keeps t, so the GuideLine case stores "GuideLine2D" in currrentKeyToUse
                // before it reaches its empty right-click branch.
                case "GuideLine2D":
                    // A left click on GuideLine2D does nothing. A right click is forwarded to the
                    // GuideLine case, where the right-click branch is empty.
                    if (m == MouseButtons.Right) goto case "GuideLine";
                    break;
                // The braces give pm its own scope, since the Measurement and Text cases declare a
                // variable with the same name.
                case "Guides":
                    {
                        // Only a PopupMenuTool under this key is handled. The popup's own Tools
                        // are the state buttons that the loop scans.
                        PopupMenuTool pm = t as PopupMenuTool;
                        if (pm != null)
                        {
                            // Only the checked state buttons in the popup are acted on. On a left
                            // click, the first checked child jumps to its family case, and
                            // GuideRange is routed to the GuideLine case. On a right click there
                            // is no jump, so OnGuidesRightClick is called once for every checked
                            // child.
                            foreach (ToolBase tb in pm.Tools)
                            {
                                StateButtonTool sbt = tb as StateButtonTool;
                                // Children that are not state buttons, or that are unchecked, are
                                // passed over for both buttons.
                                if (sbt != null && sbt.Checked)
                                {
                                    if (m == MouseButtons.Left)
                                    {
                                        // t is set to the child before each jump, so the target
                                        // case stores the child's key. For example, a checked
                                        // GuideRange child reaches the GuideLine case and stores
                                        // "GuideRange". The ribbon update after the switch then
                                        // receives the child instead of the popup.
                                        if (tb.Key == "GuideLine") { t = tb; goto case "GuideLine"; }
                                        if (tb.Key == "GuideRange") { t = tb; goto case "GuideLine"; }
                                        if (tb.Key == "GuideRect") { t = tb; goto case "GuideRect"; }
                                        if (tb.Key == "GuideCircle") { t = tb; goto case "GuideCircle"; }
                                        if (tb.Key == "GuideEllipse") { t = tb; goto case "GuideEllipse"; }
                                        if (tb.Key == "GuideLine3D") { t = tb; goto case "GuideLine3D"; }
                                    }
                                    else if (m == MouseButtons.Right) { Guides.OnGuidesRightClick(a, tb.Key); }
                                }
                            }
                        }
                        // When no checked child leads to a jump, t is still the popup, so the
                        // ribbon update after the switch is skipped.
                        break;
                    }
                // Both keys share one case, and t.Key tells them apart only through the value
                // stored in currrentKeyToUse.
                case "GuideLine":
                case "GuideRange":
                    {
                        // currrentKeyToUse is a field, not a local, because the GuideHow cases are
                        // often reached by a separate later click. They need the family key left
                        // here by the last GuideLine or GuideRange click.
                        this.currrentKeyToUse = t.Key;
                        // The family key is stored before this button test, so even a right click,
                        // whose branch is empty, overwrites currrentKeyToUse.
                        if (m == MouseButtons.Left)
                        {
                            bool isDirty = true;
                            try
                            {
                                // The guide-line family uses the same save, disable and show
                                // sequence as the other ribbon switches.
                                isDirty = SaveRibbonStateToCollection();
                                DisableRibbonTab();
                                foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                                {
                                    // Exactly GuideHow1 to GuideHow8 are shown for both GuideLine
                                    // and GuideRange. MultiGuides is not in this list.
                                    if (upFolder.Key == "GuideHow1" || upFolder.Key == "GuideHow2" || upFolder.Key == "GuideHow3" ||
                                        upFolder.Key == "GuideHow4" || upFolder.Key == "GuideHow5" || upFolder.Key == "GuideHow6" ||
                                        upFolder.Key == "GuideHow7" || upFolder.Key == "GuideHow8")
                                    {
                                        // Each GuideHow tool that is found is made visible and
                                        // added to prevRibbonState for the later restore and for
                                        // the jump loop below.
                                        upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                        prevRibbonState.Add(upFolder);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                            finally
                            {
                                SetRibbonState(isDirty);
                            }
                            // As in the measuring case, the first checked GuideHow tool in
                            // prevRibbonState decides which guide tool starts. currrentKeyToUse
                            // has already been set from t.Key, so the target case receives that
                            // key.
                            foreach (object o in prevRibbonState)
                            {
                                // Entries that are not StateButtonTools, or that are unchecked,
                                // are skipped, as in the measuring loop.
                                StateButtonTool tool = o as StateButtonTool;
                                if (tool != null)
                                {
                                    if (tool.Checked)
                                    {
                                        // The GuideHow options are tested in numeric order for
                                        // each entry, but the entry order of prevRibbonState
                                        // decides which checked tool is reached first.
                                        if (tool.Key == "GuideHow1") goto case "GuideHow1";
                                        if (tool.Key == "GuideHow2") goto case "GuideHow2";
                                        if (tool.Key == "GuideHow3") goto case "GuideHow3";
                                        if (tool.Key == "GuideHow4") goto case "GuideHow4";
                                        if (tool.Key == "GuideHow5") goto case "GuideHow5";
                                        if (tool.Key == "GuideHow6") goto case "GuideHow6";
                                        if (tool.Key == "GuideHow7") goto case "GuideHow7";
                                        if (tool.Key == "GuideHow8") goto case "GuideHow8";
                                    }
                                }
                            }
                        }
                        else if (m == MouseButtons.Right) { }
                        break;
                    }
                case "GuideHow1":
                    // A GuideHow tool clicked inside a ribbon menu takes its family key from the
                    // owning menu. For example, an owning menu key of "RibbonGuideLine" gives
                    // "GuideLine". Replace removes every occurrence of "Ribbon", not just the
                    // leading one. Outside a ribbon menu, the key from the last family click stays
                    // in use.
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    // The left-click handler and the right-click options both receive
                    // currrentKeyToUse as the family.
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The right-click call names the option as a string, here "GuideHow1", and
                        // passes the family key as a separate argument.
                        Guides.OnGuidesHowRightClick(a, "GuideHow1", this.currrentKeyToUse);
                    }
                    break;
                // GuideHow2 repeats the GuideHow1 pattern with its own handler, OnGuideHow2Click,
                // and the option name "GuideHow2".
                case "GuideHow2":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow2Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideHow2", this.currrentKeyToUse);
                    }
                    break;
                // GuideHow3 reads the owning menu in the same way before using the family key.
                case "GuideHow3":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow3Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideHow3", this.currrentKeyToUse);
                    }
                    break;
                // GuideHow4 follows the same steps, with OnGuideHow4Click for the left click.
                case "GuideHow4":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow4Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideHow4", this.currrentKeyToUse);
                    }
                    break;
                // GuideHow5 follows the same steps, with OnGuideHow5Click for the left click.
                case "GuideHow5":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow5Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideHow5", this.currrentKeyToUse);
                    }
                    break;
                // GuideHow6 follows the same steps, with OnGuideHow6Click for the left click.
                case "GuideHow6":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow6Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideHow6", this.currrentKeyToUse);
                    }
                    break;
                // GuideHow7 follows the same steps, with OnGuideHow7Click for the left click.
                case "GuideHow7":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow7Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideHow7", this.currrentKeyToUse);
                    }
                    break;
                // GuideHow8 is the last option that the GuideLine family shows and jumps to.
                case "GuideHow8":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideHow8Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideHow8", this.currrentKeyToUse);
                    }
                    break;
                // MultiGuides reads the owning menu like the GuideHow cases, so inside a ribbon
                // menu it also takes the family key from that menu.
                case "MultiGuides":
                    if (t.OwningMenu != null && t.OwningMenu.Key.StartsWith("Ribbon"))
                        this.currrentKeyToUse = t.OwningMenu.Key.Replace("Ribbon", string.Empty);
                    if (m == MouseButtons.Left)
                    {
                        // The left click reaches OnGuideHow9Click, the number after GuideHow8,
                        // even though the tool key is MultiGuides.
                        Guides.OnGuideHow9Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // MultiGuides passes "GuideHow9" as the key for the right-click options,
                        // even though the tool key differs. A renamed key here has to match what
                        // OnGuidesHowRightClick expects.
                        Guides.OnGuidesHowRightClick(a, "GuideHow9", this.currrentKeyToUse);
                    }
                    break;
                case "GuideRect":
                    {
                        // Each guide family stores its own key first so that the How case it jumps
                        // to, or a later direct click, passes that family to Guides.
                        this.currrentKeyToUse = t.Key;
                        // Only a left click switches the ribbon and starts the rectangle guide. A
                        // right click stores the key and does nothing else.
                        if (m == MouseButtons.Left)
                        {
                            bool isDirty = true;
                            try
                            {
                                // The rectangle family uses the same save, disable and show
                                // sequence, but it shows a single tool.
                                isDirty = SaveRibbonStateToCollection();
                                DisableRibbonTab();
                                // Only one option exists for this family, so it is looked up by
                                // key instead of searched for. If the key is missing, nothing is
                                // added to prevRibbonState.
                                ToolBase tool = ribbonTabDrawing.Tools["GuideRectHow1"];
                                // A tool that is found is made visible and recorded in
                                // prevRibbonState, the same as in the multi-option families.
                                if (tool != null)
                                {
                                    tool.InstanceProps.Visible = DefaultableBoolean.True;
                                    prevRibbonState.Add(tool);
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                            finally
                            {
                                // isDirty is passed on as the save returned it, or as true if the
                                // save threw.
                                SetRibbonState(isDirty);
                            }
                            // This jump is unconditional and comes after the finally.
                            // GuideRectHow1 therefore starts even when the ribbon tool was not
                            // found or the switch threw. The same holds for the other
                            // single-option cases (AngleMeasurement, MeasurementHeight1/2,
                            // TextTool, TextLabelTool).
                            goto case "GuideRectHow1";
                        }
                        else if (m == MouseButtons.Right) { }
                        break;
                    }
                // GuideRectHow1 does not read its owning menu. A direct click therefore uses
                // whatever family key the last guide family click left in currrentKeyToUse.
                case "GuideRectHow1":
                    if (m == MouseButtons.Left)
                    {
                        // The rectangle guide starts in the active view with the stored family
                        // key.
                        Guides.OnGuideRectHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideRectHow1", this.currrentKeyToUse);
                    }
                    break;
                // GuideCircle stores its family key, switches the ribbon to its six options and
                // starts the first checked one.
                case "GuideCircle":
                    {
                        // t.Key is "GuideCircle" whether the case was clicked directly or reached
                        // from the Guides popup, because the popup sets t to its GuideCircle child
                        // before jumping.
                        this.currrentKeyToUse = t.Key;
                        if (m == MouseButtons.Left)
                        {
                            bool isDirty = true;
                            try
                            {
                                // The circle family uses the same save, disable and show sequence
                                // as the other guide families.
                                isDirty = SaveRibbonStateToCollection();
                                DisableRibbonTab();
                                foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                                {
                                    // GuideCircle shows six options and GuideEllipse three. The
                                    // jump lists below must cover the same keys.
                                    if (upFolder.Key == "GuideCircleHow1" || upFolder.Key == "GuideCircleHow2" || upFolder.Key == "GuideCircleHow3" ||
                                        upFolder.Key == "GuideCircleHow4" || upFolder.Key == "GuideCircleHow5" || upFolder.Key == "GuideCircleHow6")
                                    {
                                        upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                        prevRibbonState.Add(upFolder);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                            finally
                            {
                                SetRibbonState(isDirty);
                            }
                            // If several GuideCircleHow tools are checked, only the first one
                            // found in prevRibbonState starts.
                            foreach (object o in prevRibbonState)
                            {
                                StateButtonTool tool = o as StateButtonTool;
                                if (tool != null)
                                {
                                    if (tool.Checked)
                                    {
                                        if (tool.Key == "GuideCircleHow1") goto case "GuideCircleHow1";
                                        if (tool.Key == "GuideCircleHow2") goto case "GuideCircleHow2";
                                        if (tool.Key == "GuideCircleHow3") goto case "GuideCircleHow3";
                                        if (tool.Key == "GuideCircleHow4") goto case "GuideCircleHow4";
                                        if (tool.Key == "GuideCircleHow5") goto case "GuideCircleHow5";
                                        if (tool.Key == "GuideCircleHow6") goto case "GuideCircleHow6";
                                    }
                                }
                            }
                        }
                        else if (m == MouseButtons.Right) { }
                        break;
                    }
                case "GuideCircleHow1":
                    if (m == MouseButtons.Left)
                    {
                        // Each circle, ellipse and 3D guide option passes the family key stored by
                        // its family case. These How cases do not read the owning menu, unlike
                        // GuideHow1 to GuideHow8.
                        Guides.OnGuideCircleHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideCircleHow1", this.currrentKeyToUse);
                    }
                    break;
                // GuideCircleHow2 to GuideCircleHow6 each call the Guides handler with their own
                // number and pass their option name to the shared right-click call.
                case "GuideCircleHow2":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideCircleHow2Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideCircleHow2", this.currrentKeyToUse);
                    }
                    break;
                case "GuideCircleHow3":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideCircleHow3Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideCircleHow3", this.currrentKeyToUse);
                    }
                    break;
                case "GuideCircleHow4":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideCircleHow4Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideCircleHow4", this.currrentKeyToUse);
                    }
                    break;
                case "GuideCircleHow5":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideCircleHow5Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideCircleHow5", this.currrentKeyToUse);
                    }
                    break;
                case "GuideCircleHow6":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideCircleHow6Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideCircleHow6", this.currrentKeyToUse);
                    }
                    break;
                // GuideEllipse stores "GuideEllipse" as the family key and shows three options.
                case "GuideEllipse":
                    {
                        // The key is stored before the button test, so a right click on this
                        // family also replaces the previous family key.
                        this.currrentKeyToUse = t.Key;
                        if (m == MouseButtons.Left)
                        {
                            bool isDirty = true;
                            try
                            {
                                isDirty = SaveRibbonStateToCollection();
                                DisableRibbonTab();
                                foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                                {
                                    if (upFolder.Key == "GuideEllipseHow1" || upFolder.Key == "GuideEllipseHow2" || upFolder.Key == "GuideEllipseHow3")
                                    {
                                        upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                        prevRibbonState.Add(upFolder);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                            finally
                            {
                                SetRibbonState(isDirty);
                            }
                            // The first checked GuideEllipseHow tool in prevRibbonState starts. If
                            // none is checked, nothing starts after the switch.
                            foreach (object o in prevRibbonState)
                            {
                                StateButtonTool tool = o as StateButtonTool;
                                if (tool != null)
                                {
                                    if (tool.Checked)
                                    {
                                        if (tool.Key == "GuideEllipseHow1") goto case "GuideEllipseHow1";
                                        if (tool.Key == "GuideEllipseHow2") goto case "GuideEllipseHow2";
                                        if (tool.Key == "GuideEllipseHow3") goto case "GuideEllipseHow3";
                                    }
                                }
                            }
                        }
                        else if (m == MouseButtons.Right) { }
                        break;
                    }
                // The ellipse options pass the stored family key to their handlers and use the
                // shared right-click call with their own option name.
                case "GuideEllipseHow1":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideEllipseHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideEllipseHow1", this.currrentKeyToUse);
                    }
                    break;
                case "GuideEllipseHow2":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideEllipseHow2Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideEllipseHow2", this.currrentKeyToUse);
                    }
                    break;
                case "GuideEllipseHow3":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideEllipseHow3Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "GuideEllipseHow3", this.currrentKeyToUse);
                    }
                    break;
                // GuideLine3D stores "GuideLine3D" as the family key and shows twelve options.
                case "GuideLine3D":
                    {
                        // As with the other guide families, this assignment runs for both buttons.
                        this.currrentKeyToUse = t.Key;
                        if (m == MouseButtons.Left)
                        {
                            bool isDirty = true;
                            try
                            {
                                isDirty = SaveRibbonStateToCollection();
                                DisableRibbonTab();
                                foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                                {
                                    // The 3D guide family shows Guide3DHow1 to Guide3DHow12. Each
                                    // one maps one-to-one onto the Guides handler with the same
                                    // number.
                                    if (upFolder.Key == "Guide3DHow1" || upFolder.Key == "Guide3DHow2" || upFolder.Key == "Guide3DHow3" ||
                                        upFolder.Key == "Guide3DHow4" || upFolder.Key == "Guide3DHow5" || upFolder.Key == "Guide3DHow6" ||
                                        upFolder.Key == "Guide3DHow7" || upFolder.Key == "Guide3DHow8" || upFolder.Key == "Guide3DHow9" ||
                                        upFolder.Key == "Guide3DHow10" || upFolder.Key == "Guide3DHow11" || upFolder.Key == "Guide3DHow12")
                                    {
                                        upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                        prevRibbonState.Add(upFolder);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                            finally
                            {
                                SetRibbonState(isDirty);
                            }
                            // The twelve 3D options are tested in numeric order for each entry,
                            // but the first checked entry in prevRibbonState wins.
                            foreach (object o in prevRibbonState)
                            {
                                StateButtonTool tool = o as StateButtonTool;
                                if (tool != null)
                                {
                                    if (tool.Checked)
                                    {
                                        if (tool.Key == "Guide3DHow1") goto case "Guide3DHow1";
                                        if (tool.Key == "Guide3DHow2") goto case "Guide3DHow2";
                                        if (tool.Key == "Guide3DHow3") goto case "Guide3DHow3";
                                        if (tool.Key == "Guide3DHow4") goto case "Guide3DHow4";
                                        if (tool.Key == "Guide3DHow5") goto case "Guide3DHow5";
                                        if (tool.Key == "Guide3DHow6") goto case "Guide3DHow6";
                                        if (tool.Key == "Guide3DHow7") goto case "Guide3DHow7";
                                        if (tool.Key == "Guide3DHow8") goto case "Guide3DHow8";
                                        if (tool.Key == "Guide3DHow9") goto case "Guide3DHow9";
                                        if (tool.Key == "Guide3DHow10") goto case "Guide3DHow10";
                                        if (tool.Key == "Guide3DHow11") goto case "Guide3DHow11";
                                        if (tool.Key == "Guide3DHow12") goto case "Guide3DHow12";
                                    }
                                }
                            }
                        }
                        else if (m == MouseButtons.Right) { }
                        break;
                    }
                // The Guides handlers for the 3D options are named OnGuideGuide3DHow1Click to
                // OnGuideGuide3DHow12Click, and each 3D case calls the one with its own number.
                case "Guide3DHow1":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow1", this.currrentKeyToUse);
                    }
                    break;
                // Guide3DHow2 to Guide3DHow12 repeat the Guide3DHow1 pattern with their own
                // handler and option name.
                case "Guide3DHow2":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow2Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow2", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow3":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow3Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow3", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow4":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow4Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow4", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow5":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow5Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow5", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow6":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow6Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow6", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow7":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow7Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow7", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow8":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow8Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow8", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow9":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow9Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow9", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow10":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow10Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow10", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow11":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow11Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow11", this.currrentKeyToUse);
                    }
                    break;
                case "Guide3DHow12":
                    if (m == MouseButtons.Left)
                    {
                        Guides.OnGuideGuide3DHow12Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Guides.OnGuidesHowRightClick(a, "Guide3DHow12", this.currrentKeyToUse);
                    }
                    break;
                // RibbonMeasure has no left-click action of its own.
                case "RibbonMeasure":
                    // A left click on RibbonMeasure does nothing. A right click is forwarded with
                    // m unchanged to SingleMeasurement's options.
                    if (m == MouseButtons.Right) goto case "SingleMeasurement";
                    break;
                // Unlike the Guides popup, this loop does not reassign t, so the target case still
                // sees the popup tool. The measurement cases do not read t.Key, and the ribbon
                // update after the switch is skipped because t remains a PopupMenuTool.
                case "Measurement":
                    {
                        PopupMenuTool pm = t as PopupMenuTool;
                        if (pm != null)
                        {
                            // There is no mouse-button check here. The first checked child jumps
                            // with m unchanged, so a right click on the popup reaches the child
                            // case's right-click branch.
                            foreach (ToolBase tb in pm.Tools)
                            {
                                StateButtonTool sbt = tb as StateButtonTool;
                                // Children that are not state buttons, or that are unchecked, are
                                // passed over.
                                if (sbt != null && sbt.Checked)
                                {
                                    // The keys are tested in a fixed order for each child, but the
                                    // child order in pm.Tools decides which checked one is reached
                                    // first.
                                    if (tb.Key == "SingleMeasurement") goto case "SingleMeasurement";
                                    if (tb.Key == "MultiMeasurement") goto case "MultiMeasurement";
                                    if (tb.Key == "MeasurementHeight1") goto case "MeasurementHeight1";
                                    if (tb.Key == "MeasurementHeight2") goto case "MeasurementHeight2";
                                    if (tb.Key == "CumulativeMeasurement") goto case "CumulativeMeasurement";
                                    if (tb.Key == "AngleMeasurement") goto case "AngleMeasurement";
                                }
                            }
                        }
                        break;
                    }
                // AngleMeasurement stores no family key before its jump. AngleMeasurementHow1
                // stores "AngleMeasurement" itself.
                case "AngleMeasurement":
                    if (m == MouseButtons.Left)
                    {
                        bool isDirty = true;
                        try
                        {
                            // The angle family uses the same save, disable and show sequence as
                            // the guide families.
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            ToolBase tool = ribbonTabDrawing.Tools["AngleMeasurementHow1"];
                            if (tool != null)
                            {
                                tool.InstanceProps.Visible = DefaultableBoolean.True;
                                prevRibbonState.Add(tool);
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        // AngleMeasurement has a single option and always jumps to it after the
                        // ribbon switch.
                        goto case "AngleMeasurementHow1";
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The right click passes the family key "AngleMeasurement" to
                        // OnMeasureRightClick.
                        Measures.OnMeasureRightClick(a, "AngleMeasurement");
                    }
                    break;
                // SingleMeasurement handles the left click through the ribbon switch and a jump,
                // and the right click through the shared measure options.
                case "SingleMeasurement":
                    if (m == MouseButtons.Left)
                    {
                        // currrentKeyToUse is set before the ribbon switch so the jump below into
                        // a SingleMeasurementHow case sees the right family key. Those cases set
                        // the same key again for direct clicks.
                        this.currrentKeyToUse = "SingleMeasurement";
                        // As elsewhere, isDirty starts as true so that a failing save still leads
                        // to SetRibbonState(true).
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                            {
                                // Exactly these five options are shown for single measurement.
                                // Only How1 to How5 appear in the jump list below.
                                if (upFolder.Key == "SingleMeasurementHow1" || upFolder.Key == "SingleMeasurementHow2" || upFolder.Key == "SingleMeasurementHow3" ||
                                    upFolder.Key == "SingleMeasurementHow4" || upFolder.Key == "SingleMeasurementHow5")
                                {
                                    upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                    prevRibbonState.Add(upFolder);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        // The first checked SingleMeasurementHow tool in prevRibbonState starts.
                        // If none is checked, the click ends after the ribbon switch.
                        foreach (object o in prevRibbonState)
                        {
                            StateButtonTool tool = o as StateButtonTool;
                            if (tool != null)
                            {
                                if (tool.Checked)
                                {
                                    if (tool.Key == "SingleMeasurementHow1") goto case "SingleMeasurementHow1";
                                    if (tool.Key == "SingleMeasurementHow2") goto case "SingleMeasurementHow2";
                                    if (tool.Key == "SingleMeasurementHow3") goto case "SingleMeasurementHow3";
                                    if (tool.Key == "SingleMeasurementHow4") goto case "SingleMeasurementHow4";
                                    if (tool.Key == "SingleMeasurementHow5") goto case "SingleMeasurementHow5";
                                }
                            }
                        }
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The family right click passes "SingleMeasurement" as the key, without
                        // touching currrentKeyToUse.
                        Measures.OnMeasureRightClick(a, "SingleMeasurement");
                    }
                    break;
                // MultiMeasurement stores its family key only on a left click. A right click
                // leaves currrentKeyToUse as it was.
                case "MultiMeasurement":
                    if (m == MouseButtons.Left)
                    {
                        // The key is stored before the ribbon switch, so the MultiMeasurementHow
                        // case reached by the jump sees it.
                        this.currrentKeyToUse = "MultiMeasurement";
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                            {
                                // The full-measurement tools are shown with the multi-measurement
                                // family, but the jump list below only covers MultiMeasurementHow1
                                // to MultiMeasurementHow3. A checked full-measurement tool
                                // therefore starts nothing here.
                                if (upFolder.Key == "FullMeasurement" || upFolder.Key == "FullMeasurementWall" ||
                                    upFolder.Key == "MultiMeasurementHow1" || upFolder.Key == "MultiMeasurementHow2" ||
                                    upFolder.Key == "MultiMeasurementHow3")
                                {
                                    upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                    prevRibbonState.Add(upFolder);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        // The jump list covers only the three MultiMeasurementHow keys, so a
                        // checked full-measurement tool found first is passed over and the loop
                        // goes on.
                        foreach (object o in prevRibbonState)
                        {
                            StateButtonTool tool = o as StateButtonTool;
                            if (tool != null)
                            {
                                if (tool.Checked)
                                {
                                    if (tool.Key == "MultiMeasurementHow1") goto case "MultiMeasurementHow1";
                                    if (tool.Key == "MultiMeasurementHow2") goto case "MultiMeasurementHow2";
                                    if (tool.Key == "MultiMeasurementHow3") goto case "MultiMeasurementHow3";
                                }
                            }
                        }
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The family right click passes "MultiMeasurement" to OnMeasureRightClick.
                        Measures.OnMeasureRightClick(a, "MultiMeasurement");
                    }
                    break;
                // Its right click passes "MeasurementHeight1" to OnMeasureRightClick, while
                // MeasurementHeight1How1 passes "HeightMeasurement1" to the How handlers. The two
                // strings differ.
                case "MeasurementHeight1":
                    if (m == MouseButtons.Left)
                    {
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            // The single height option is looked up by key, as in GuideRect, and
                            // is recorded only if it is found.
                            ToolBase tool = ribbonTabDrawing.Tools["MeasurementHeight1How1"];
                            if (tool != null)
                            {
                                tool.InstanceProps.Visible = DefaultableBoolean.True;
                                prevRibbonState.Add(tool);
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        // Both height measurements have a single option each and always jump to
                        // it.
                        goto case "MeasurementHeight1How1";
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureRightClick(a, "MeasurementHeight1");
                    }
                    break;
                // MeasurementHeight2 mirrors MeasurementHeight1 with its own option and the
                // right-click key "MeasurementHeight2".
                case "MeasurementHeight2":
                    if (m == MouseButtons.Left)
                    {
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            ToolBase tool = ribbonTabDrawing.Tools["MeasurementHeight2How1"];
                            if (tool != null)
                            {
                                tool.InstanceProps.Visible = DefaultableBoolean.True;
                                prevRibbonState.Add(tool);
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        goto case "MeasurementHeight2How1";
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureRightClick(a, "MeasurementHeight2");
                    }
                    break;
                // CumulativeMeasurement stores its family key on a left click before switching the
                // ribbon to its two options.
                case "CumulativeMeasurement":
                    if (m == MouseButtons.Left)
                    {
                        this.currrentKeyToUse = "CumulativeMeasurement";
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            foreach (ToolBase upFolder in ribbonTabDrawing.Tools)
                            {
                                // Cumulative measurement has two options. Both pass
                                // "CumulativeMeasurement" to Measures.
                                if (upFolder.Key == "CumulativeMeasurementHow1" || upFolder.Key == "CumulativeMeasurementHow2")
                                {
                                    upFolder.InstanceProps.Visible = DefaultableBoolean.True;
                                    prevRibbonState.Add(upFolder);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        // Of the two cumulative options, the first checked one found in
                        // prevRibbonState starts.
                        foreach (object o in prevRibbonState)
                        {
                            StateButtonTool tool = o as StateButtonTool;
                            if (tool != null)
                            {
                                if (tool.Checked)
                                {
                                    if (tool.Key == "CumulativeMeasurementHow1") goto case "CumulativeMeasurementHow1";
                                    if (tool.Key == "CumulativeMeasurementHow2") goto case "CumulativeMeasurementHow2";
                                }
                            }
                        }
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The family right click passes "CumulativeMeasurement" to
                        // OnMeasureRightClick.
                        Measures.OnMeasureRightClick(a, "CumulativeMeasurement");
                    }
                    break;
                case "SingleMeasurementHow1":
                    // Each How case sets its own family key because it can be clicked directly,
                    // without passing through the family case first. The same applies to the
                    // Multi, Cumulative, Angle and Height How cases.
                    this.currrentKeyToUse = "SingleMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        // One OnMeasureHow1Click serves several families, and the key decides
                        // which. For example, SingleMeasurementHow1 passes "SingleMeasurement" and
                        // CumulativeMeasurementHow1 passes "CumulativeMeasurement" to the same
                        // call.
                        Measures.OnMeasureHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // A right click on an option goes to OnMeasureHow1RightClick with the
                        // family key. A right click on the family goes to OnMeasureRightClick
                        // instead.
                        Measures.OnMeasureHow1RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // SingleMeasurementHow2 uses the How2 pair of Measures handlers with the same
                // family key.
                case "SingleMeasurementHow2":
                    this.currrentKeyToUse = "SingleMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow2Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow2RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // SingleMeasurementHow3 uses the How3 pair of Measures handlers with the same
                // family key.
                case "SingleMeasurementHow3":
                    this.currrentKeyToUse = "SingleMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow3Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow3RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // The family key is stored even on a right click, although no handler follows it.
                case "SingleMeasurementHow4":
                    this.currrentKeyToUse = "SingleMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow4Click(a, this.currrentKeyToUse);
                    }
                    break;
                // SingleMeasurementHow4 and SingleMeasurementHow5 have no right-click branch, so a
                // right click on them only leads to the ribbon update.
                case "SingleMeasurementHow5":
                    this.currrentKeyToUse = "SingleMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow5Click(a, this.currrentKeyToUse);
                    }
                    break;
                // The multi-measurement options call the same Measures handlers as the single ones
                // and differ only in the key "MultiMeasurement".
                case "MultiMeasurementHow1":
                    this.currrentKeyToUse = "MultiMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow1RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                case "MultiMeasurementHow2":
                    this.currrentKeyToUse = "MultiMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow2Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow2RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                case "MultiMeasurementHow3":
                    this.currrentKeyToUse = "MultiMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow3Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow3RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                case "FullMeasurement":
                    // Both full-measurement tools share the key "FullMeasurement" for the
                    // right-click options. Only the left-click action differs between the whole
                    // measurement and the one-wall measurement.
                    this.currrentKeyToUse = "FullMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        // The left click goes to AECManager rather than Measures. Only the
                        // right-click options use currrentKeyToUse.
                        AECManager.OnFullMeasurementClick(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The full-measurement options have a right-click handler of their own,
                        // OnFullMeasurementRightClick, rather than the numbered How handlers.
                        Measures.OnFullMeasurementRightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // FullMeasurementWall stores "FullMeasurement" rather than its own tool key.
                case "FullMeasurementWall":
                    this.currrentKeyToUse = "FullMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        AECManager.OnFullMeasurementOneWallClick(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnFullMeasurementRightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // AngleMeasurementHow1 reuses OnMeasureHow1Click and its right-click pair with the
                // key "AngleMeasurement".
                case "AngleMeasurementHow1":
                    this.currrentKeyToUse = "AngleMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow1RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                case "MeasurementHeight2How1":
                    // The key passed on is "HeightMeasurement2", which is not the tool key
                    // "MeasurementHeight2". MeasurementHeight1How1 passes "HeightMeasurement1" in
                    // the same way. Any change must keep these strings in step with what Measures
                    // expects.
                    this.currrentKeyToUse = "HeightMeasurement2";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow1RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // Both cumulative options store "CumulativeMeasurement", and each calls the
                // Measures handler with its own number.
                case "CumulativeMeasurementHow1":
                    this.currrentKeyToUse = "CumulativeMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow1RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                case "CumulativeMeasurementHow2":
                    this.currrentKeyToUse = "CumulativeMeasurement";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow2Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow2RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // The key stored here is "HeightMeasurement1", the counterpart of
                // "HeightMeasurement2" used by MeasurementHeight2How1.
                case "MeasurementHeight1How1":
                    this.currrentKeyToUse = "HeightMeasurement1";
                    if (m == MouseButtons.Left)
                    {
                        Measures.OnMeasureHow1Click(a, this.currrentKeyToUse);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        Measures.OnMeasureHow1RightClick(a, this.currrentKeyToUse);
                    }
                    break;
                // The braces give pm its own scope, separate from the other popup cases.
                case "Text":
                    {
                        PopupMenuTool pm = t as PopupMenuTool;
                        if (pm != null)
                        {
                            // Children that are not state buttons are skipped. The first checked
                            // one jumps with m unchanged, so either button is forwarded to the
                            // text tool case.
                            foreach (ToolBase tb in pm.Tools)
                            {
                                StateButtonTool sbt = tb as StateButtonTool;
                                if (sbt == null) continue;
                                if (sbt.Checked)
                                {
                                    // TextTool is tested before TextLabelTool for each child, but
                                    // the child order in pm.Tools decides which checked one is
                                    // reached first.
                                    if (tb.Key == "TextTool") goto case "TextTool";
                                    if (tb.Key == "TextLabelTool") goto case "TextLabelTool";
                                }
                            }
                        }
                        break;
                    }
                // The text cases neither set nor read currrentKeyToUse. Their handlers receive
                // only the active view.
                case "TextTool":
                    if (m == MouseButtons.Left)
                    {
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            // The single text option is looked up by key and is recorded in
                            // prevRibbonState only if it is found.
                            ToolBase tool = ribbonTabDrawing.Tools["TextHow1"];
                            if (tool != null)
                            {
                                tool.InstanceProps.Visible = DefaultableBoolean.True;
                                prevRibbonState.Add(tool);
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        // TextTool always jumps to TextHow1 after the ribbon switch.
                        goto case "TextHow1";
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // TextTool and TextHow1 share the same right-click handler.
                        TextTool.OnTextRightClick(a);
                    }
                    break;
                case "TextHow1":
                    if (m == MouseButtons.Left)
                    {
                        // A left click on TextHow1 starts text placement in the active view.
                        TextTool.OnTextHow1Click(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        TextTool.OnTextRightClick(a);
                    }
                    break;
                // TextLabelTool follows the same pattern as TextTool, with TextLabelHowLine as its
                // single option.
                case "TextLabelTool":
                    if (m == MouseButtons.Left)
                    {
                        bool isDirty = true;
                        try
                        {
                            isDirty = SaveRibbonStateToCollection();
                            DisableRibbonTab();
                            // The text-label option is looked up by key, and nothing is recorded
                            // if it is missing.
                            ToolBase tool = ribbonTabDrawing.Tools["TextLabelHowLine"];
                            if (tool != null)
                            {
                                tool.InstanceProps.Visible = DefaultableBoolean.True;
                                prevRibbonState.Add(tool);
                            }
                        }
                        catch (Exception ex)
                        {
                            Logging.Log(this, ex);
                        }
                        finally
                        {
                            SetRibbonState(isDirty);
                        }
                        // The text label always starts with its line option after the ribbon
                        // switch.
                        goto case "TextLabelHowLine";
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The family right click opens the text-label options, the same call that
                        // TextLabelHowLine and AutoPosText use.
                        TextLabelTool.OnTextLabelRightClick(a);
                    }
                    break;
                case "TextLabelHowLine":
                    if (m == MouseButtons.Left)
                    {
                        // A left click on TextLabelHowLine starts the line-based text label.
                        TextLabelTool.OnTextLabelHowLineClick(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        TextLabelTool.OnTextLabelRightClick(a);
                    }
                    break;
                case "AutoPosText":
                    if (m == MouseButtons.Left)
                    {
                        // AutoPosText places text through AECManager, but on a right click it
                        // reuses the text-label options.
                        AECManager.OnAutoPosTextClick(a);
                    }
                    else if (m == MouseButtons.Right)
                    {
                        TextLabelTool.OnTextLabelRightClick(a);
                    }
                    break;
                // The selection transforms require only d. Because d is non-null only when a is,
                // the view argument is set whenever the call runs.
                case "MoveSelection":
                    if (m == MouseButtons.Left)
                    {
                        // MoveSelection and MoveSelectionPoint differ only in the flag passed.
                        // Both require the active document.
                        if (d != null) d.MoveSelection(a, false);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "MoveSelectionPoint":
                    if (m == MouseButtons.Left)
                    {
                        // The flag is true for the Point variant and false for plain
                        // MoveSelection.
                        if (d != null) d.MoveSelection(a, true);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "MirrorAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null)
                        {
                            // The two mirror commands pass true or false as the first flag and
                            // false as the second. The copy variants below go through AECManager
                            // with true as the last argument.
                            d.MirrorSelection(a, true, false);
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // MirrorAtCenter passes false as the first flag, where MirrorAxis passes true, and
                // false for the copy flag.
                case "MirrorAtCenter":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.MirrorSelection(a, false, false);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // The copy variants pass d to AECManager explicitly rather than calling a method
                // on the document.
                case "MirrorCopyAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) AECManager.MirrorSelection(d, a, true, true);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // MirrorCopyCenter passes false as the first flag, the same choice as
                // MirrorAtCenter, with true as the copy flag.
                case "MirrorCopyCenter":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) AECManager.MirrorSelection(d, a, false, true);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "RotateSelectionViewPlane":
                    if (m == MouseButtons.Left)
                    {
                        // Rotation in the view plane and about a fixed axis each come as a pair.
                        // The final flag is false for the plain command and true for the Point
                        // variant.
                        if (d != null) d.RotateSelectionInViewPlane(a, false);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "RotateSelectionPointViewPlane":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.RotateSelectionInViewPlane(a, true);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // The axis rotations pass AxisType.atXAxis, atYAxis or atZAxis, with false for the
                // plain key and true for the Point key, as in the view-plane pair.
                case "RotateSelectionXAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.RotateSelection(a, AxisType.atXAxis, false);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "RotateSelectionXPointAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.RotateSelection(a, AxisType.atXAxis, true);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // The Y-axis pair differs from the X-axis pair only in the AxisType passed.
                case "RotateSelectionYAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.RotateSelection(a, AxisType.atYAxis, false);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "RotateSelectionYPointAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.RotateSelection(a, AxisType.atYAxis, true);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // The Z-axis pair completes the set of three fixed axes.
                case "RotateSelectionZAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.RotateSelection(a, AxisType.atZAxis, false);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "RotateSelectionZPointAxis":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.RotateSelection(a, AxisType.atZAxis, true);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // The four priority commands act only on a left click and only on the current
                // selection of d.
                case "DrawingPriorityMax":
                    if (m == MouseButtons.Left)
                    {
                    // All four priority cases do nothing without a document, or when the selection
                    // is null or empty.
                    if (d != null)
                        {
                            // The selection list is read once, before the loop.
                            BaseObjectCollList b = d.SelectedObjects;
                            if (b != null && b.Count > 0)
                            {
                                // The selection is walked in list order, and each object is
                                // removed, changed and reinserted before the next one is touched.
                                foreach (IBaseObject o in b)
                                {
                                    // Each object is taken out of the view manager before its
                                    // DrawingPriority changes and put back afterwards. Reinsertion
                                    // then sees the new value. Setting the priority while the
                                    // object is still inserted would skip that step.
                                    d.ViewManRemove(o as Torvolio.CyCore.BaseObject, true);
                                    // Max sets the fixed value 20 and Min sets 0, whatever the
                                    // current value. Up and Down instead step the current value by
                                    // one, so a priority of 5 becomes 6 or 4.
                                    o.DrawingPriority = 20;
                                    // Reinsertion passes true, the same flag as the removal before
                                    // it.
                                    d.ViewManInsert(o as Torvolio.CyCore.BaseObject, true);
                                }
                            }
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // DrawingPriorityMin uses the same remove, set and insert order as Max.
                case "DrawingPriorityMin":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null)
                        {
                            BaseObjectCollList b = d.SelectedObjects;
                            if (b != null && b.Count > 0)
                            {
                                foreach (IBaseObject o in b)
                                {
                                    d.ViewManRemove(o as Torvolio.CyCore.BaseObject, true);
                                    // For example, an object at priority 7 ends at 0 after Min and
                                    // at 20 after Max.
                                    o.DrawingPriority = 0;
                                    d.ViewManInsert(o as Torvolio.CyCore.BaseObject, true);
                                }
                            }
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // Up and Down change the value relative to the current one rather than setting a
                // fixed value.
                case "DrawingPriorityUp":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null)
                        {
                            BaseObjectCollList b = d.SelectedObjects;
                            if (b != null && b.Count > 0)
                            {
                                foreach (IBaseObject o in b)
                                {
                                    d.ViewManRemove(o as Torvolio.CyCore.BaseObject, true);
                                    // For example, an object at priority 5 is at 6 after one Up
                                    // click and at 7 after a second.
                                    o.DrawingPriority ++;
                                    d.ViewManInsert(o as Torvolio.CyCore.BaseObject, true);
                                }
                            }
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "DrawingPriorityDown":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null)
                        {
                            BaseObjectCollList b = d.SelectedObjects;
                            if (b != null && b.Count > 0)
                            {
                                foreach (IBaseObject o in b)
                                {
                                    d.ViewManRemove(o as Torvolio.CyCore.BaseObject, true);
                                    // Down lowers the value by one for each selected object on
                                    // each click.
                                    o.DrawingPriority --;
                                    d.ViewManInsert(o as Torvolio.CyCore.BaseObject, true);
                                }
                            }
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "GroupObjects":
                    if (m == MouseButtons.Left)
                    {
                        // Grouping and ungrouping act on the document's selection in the active
                        // view.
                        if (d != null) d.GroupSelectedObjects(a);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                // Ungrouping passes the active view, the same as grouping.
                case "UngroupObjects":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null) d.UngroupSelectedObjects(a);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "MultiCopySelection":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null)
                        {
                            // Only the first selected object is checked before the tool is built.
                            // The tool receives the document and the view's active foil.
                            IBaseObject ibo = d.SelectedObjects[0];
                            // This return leaves the whole method, so UpdateRibbonState at the end
                            // is not reached when the first selected object is null.
                            if (ibo == null) return;
                            // ToolMultiCopy is built on the active view's foil, so the copies are
                            // placed in the view that received the click.
                            ToolMultiCopy tool =
                                new ToolMultiCopy(d, a.ActiveFoil);
                            // The multi-copy tool is pushed with false, whereas the zoom, render
                            // and point-of-view tools are pushed with true.
                            d.ToolStack.Push(tool, false);
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "CopySelectionPoint":
                    if (m == MouseButtons.Left)
                    {
                        if (d != null)
                        {
                            // The selection is copied and then pasted at once with the flag true.
                            // The plain Paste command passes false with the same view and null.
                            d.CopySelection();
                            // The paste passes the active view and null, and true as the flag in
                            // the middle.
                            d.Paste(a, true, null);
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "AssignProperties":
                    if (m == MouseButtons.Left)
                    {
                        // Properties are assigned from the first selected object only.
                        if (d != null) AssignProperties.AssignObjectProperties(d.SelectedObjects[0]);
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "DispWire":
                    {
                        // The 3D display commands act only when the active child is a View3D whose
                        // ViewMap is a ViewMap3D. In any other view they do nothing.
                        View3D v3d = ActiveMdiChild as View3D;
                        // The 3D cases read ActiveMdiChild as View3D rather than using a, because
                        // they need the View3D type and its ViewMap3D.
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // DispWire sets DisplayMode.dmWired.
                                    vm3d.DisplayMode = DisplayMode.dmWired;
                                    // OwnerIsMenu is true when the tool was clicked inside a menu.
                                    // Only then is the menu image changed, and a toolbar button
                                    // leaves the images alone.
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        // When the mode was picked from a menu, the menu's small
                                        // image is replaced with this tool's image. The drop-down
                                        // then shows the mode now in use. Every display and
                                        // background mode below does the same.
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                // DispInklined sets dmColoredShadedNoGrids, and DispHiddenLine sets
                // dmShadedNoGrids. Key names and enum names do not match word for word.
                case "DispInklined":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    vm3d.DisplayMode = DisplayMode.dmColoredShadedNoGrids;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                // DispFullFeatured sets dmFullFeatured and copies its image to the owning menu in
                // the same way.
                case "DispFullFeatured":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    vm3d.DisplayMode = DisplayMode.dmFullFeatured;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                // DispGTex sets dmFlatTexture.
                case "DispGTex":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    vm3d.DisplayMode = DisplayMode.dmFlatTexture;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "DispHiddenLine":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    vm3d.DisplayMode = DisplayMode.dmShadedNoGrids;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "ViewOrtho":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // A tool under this key that is not a StateButtonTool leaves
                                    // the projection unchanged.
                                    StateButtonTool bt = t as StateButtonTool;
                                    if (bt != null)
                                    {
                                        // Ortho projection follows the button's Checked value as
                                        // read at dispatch time.
                                        vm3d.IsOrtho = bt.Checked;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                // The right click here is also reached from ShadowSim, which jumps to this case
                // with m unchanged.
                case "InternalLights":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    StateButtonTool bt = t as StateButtonTool;
                                    if (bt != null)
                                    {
                                        // The internal lights follow the button's Checked value.
                                        vm3d.InternalLightsOn = bt.Checked;
                                    }
                                }
                                else if (m == MouseButtons.Right)
                                {
                                    // The right click opens SunAndMoonProps of the view's BView3D
                                    // foil and applies them to vm3d only when the dialog returns
                                    // OK.
                                    BView3D v = vm3d.ViewFoil as BView3D;
                                    if (v != null)
                                    {
                                        SunAndMoonData sp = v.SunAndMoonProps;
                                        if (sp != null)
                                            if (sp.ShowDialog() == DialogResult.OK) sp.ApplyToViewMap(vm3d);
                                    }
                                }
                            }
                        }
                    }
                    break;
                case "BackPic":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // The background cases differ only in the BackgroundMode value
                                    // they set.
                                    vm3d.BackgroundMode = BackgroundMode.bgImage;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                // BackPicTile sets bgTile, BackPicCenter bgCenter, BackPicEnvironment
                // bgEnvironment, BackColor bgMono and BackGradient bgGradient.
                case "BackPicTile":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // As with BackPic, the owning menu takes this tool's small
                                    // image when the click came from a menu.
                                    vm3d.BackgroundMode = BackgroundMode.bgTile;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "BackPicCenter":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    vm3d.BackgroundMode = BackgroundMode.bgCenter;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "BackPicEnvironment":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    vm3d.BackgroundMode = BackgroundMode.bgEnvironment;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "BackColor":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // BackColor sets the single-colour background mode, bgMono.
                                    vm3d.BackgroundMode = BackgroundMode.bgMono;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "BackGradient":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // BackGradient sets bgGradient and updates the menu image like
                                    // the other background modes.
                                    vm3d.BackgroundMode = BackgroundMode.bgGradient;
                                    if (t.OwnerIsMenu && t.OwningMenu != null)
                                    {
                                        t.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = t.SharedProps.AppearancesSmall.Appearance.Image;
                                    }
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "DisplayMode":
                    if (m == MouseButtons.Left)
                    {
                        PopupMenuTool pm = t as PopupMenuTool;
                        // A left click on DisplayMode or BackgroundMode opens its popup. These
                        // keys belong to popup tools, so UpdateRibbonState at the end is skipped
                        // for them.
                        if (pm != null) pm.ShowPopup();
                    }
                    else if (m == MouseButtons.Right)
                    {
                        // The right click needs only a View3D child, and the settings come from
                        // VisuProps of its BView3D foil.
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            BView3D bv = v3d.ViewMap.ViewFoil as BView3D;
                            if (bv != null)
                            {
                                ViewSettings vs = bv.VisuProps;
                                // The view settings dialog is shared by DisplayMode and
                                // BackgroundMode, and its values are applied to the ViewMap3D only
                                // on OK.
                                if (vs != null && vs.ShowDialog() == DialogResult.OK) vs.ApplyToViewMap(v3d.ViewMap as ViewMap3D);
                            }
                        }
                    }
                    break;
                // BackgroundMode repeats DisplayMode: the left click opens its popup and the right
                // click opens the same view settings dialog.
                case "BackgroundMode":
                    if (m == MouseButtons.Left)
                    {
                        PopupMenuTool pm = t as PopupMenuTool;
                        if (pm != null) pm.ShowPopup();
                    }
                    else if (m == MouseButtons.Right)
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            BView3D bv = v3d.ViewMap.ViewFoil as BView3D;
                            if (bv != null)
                            {
                                ViewSettings vs = bv.VisuProps;
                                if (vs != null && vs.ShowDialog() == DialogResult.OK) vs.ApplyToViewMap(v3d.ViewMap as ViewMap3D);
                            }
                        }
                    }
                    break;
                case "ViewPointCombo":
                    // A left click on the combo does nothing. A right click opens the view point
                    // list through RemoveViewPoint.
                    if (m == MouseButtons.Right) goto case "RemoveViewPoint";
                    break;
                // The braces give the view-point locals their own scope.
                case "AddViewPoint":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                // Adding a view point has no mouse-button check. The view point
                                // taken from the current view is kept, and the document UI
                                // refreshed, only when its dialog returns OK.
                                BViewPoint b = vm3d.ExtractViewPoint();
                                // ExtractViewPoint builds a view point from the 3D map. A null
                                // result ends the case without a dialog.
                                if (b != null)
                                {
                                    if (b.ShowDialog(this) == DialogResult.OK) UpdateDocumentUI();
                                }
                            }
                        }
                    }
                    break;
                // This case opens the ViewPointsHandler list dialog for the view's document. It
                // removes nothing itself.
                case "RemoveViewPoint":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                ViewPointsHandler dlg = new ViewPointsHandler(v3d.Document);
                                // The view point list is opened for the view's document, and the
                                // document UI is refreshed only on OK. Like AddViewPoint, this
                                // runs for any mouse button.
                                if (dlg.ShowDialog() == DialogResult.OK) UpdateDocumentUI();
                            }
                        }
                        // The break sits inside the braces, which ends the case just the same.
                        break;
                    }
                case "SetPointOfView":
                    if (m == MouseButtons.Left)
                    {
                        // The point-of-view tool needs a graphic view, whether 2D or 3D.
                        if (a != null && a.IsGraphicView && d != null)
                        {
                            // The tool title comes from the resource entry strPlacingPOV. The tool
                            // is built with Tool.ExclusiveMode.emReta, as are the material tools
                            // below.
                            Tool tool = new ToolPOV(d, a.ActiveFoil, ResourceHelper.GetString("strPlacingPOV"), null, Tool.ExclusiveMode.emReta);
                            // a.Document is the object held in d, so the tool is pushed onto the
                            // same ToolStack that ZoomRect uses.
                            a.Document.ToolStack.Push(tool, true);
                        }
                    }
                    else if (m == MouseButtons.Right) { }
                    break;
                case "Raytrace":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // The left click starts raytracing on the current 3D map with
                                    // no settings passed from here.
                                    vm3d.Raytrace();
                                }
                                else if (m == MouseButtons.Right)
                                {
                                    BView3D v = vm3d.ViewFoil as BView3D;
                                    if (v != null)
                                    {
                                        RaytraceSettings rp = v.RaytraceProps;
                                        // Right-clicking Raytrace opens the raytrace settings of
                                        // the view's BView3D foil. RaytraceSection reaches the
                                        // same branch.
                                        if (rp != null) rp.ShowDialog();
                                    }
                                }
                            }
                        }
                    }
                    break;
                case "RaytraceSection":
                    if (m == MouseButtons.Left)
                    {
                        // Rendering a section works only in a View3D. The right click is forwarded
                        // with m unchanged, so it opens the raytrace settings.
                        if (a != null && d != null && a is View3D)
                        {
                            // ToolRectRender receives the document and the active foil of the 3D
                            // view, the same arguments as ToolRectZoom.
                            ToolRectRender tool = new ToolRectRender(d, a.ActiveFoil);
                            d.ToolStack.Push(tool, true);
                        }
                    }
                    else if (m == MouseButtons.Right)
                    {
                        goto case "Raytrace";
                    }
                    break;
                case "WalkthroughMode":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // A left click starts the walkthrough in the current 3D view.
                                    // A right click opens the walkthrough settings instead.
                                    vm3d.Walkthrough();
                                }
                                else if (m == MouseButtons.Right)
                                {
                                    BView3D v = vm3d.ViewFoil as BView3D;
                                    if (v != null)
                                    {
                                        WalkthroughSettings wp = v.WalkthroughProps;
                                        // The walkthrough settings dialog is shown without
                                        // checking its result or applying it to vm3d here.
                                        if (wp != null) wp.ShowDialog();
                                    }
                                }
                            }
                        }
                    }
                    break;
                case "SavePicture":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        // When the child is a View3D whose ViewMap is not a ViewMap3D, the else
                        // branch is not reached, so nothing is saved.
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // A 3D view saves a rendered picture of its document, while a
                                    // 2D view saves a bitmap of the view itself. Other child types
                                    // do nothing.
                                    RenderHandler r = new RenderHandler(vm3d.View.Document);
                                    // The render dialog is created with the load, password and
                                    // permission flags, the same as the bitmap dialog below.
                                    r.ShowDialog(this, DialogCreateFlags.DoLoad | DialogCreateFlags.DoPassword | DialogCreateFlags.DoPermission);
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                        else
                        {
                            View2D v2d = ActiveMdiChild as View2D;
                            if (v2d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // SaveBitmapHandler is built from the 2D view itself, while
                                    // RenderHandler receives the document of the 3D view.
                                    SaveBitmapHandler r = new SaveBitmapHandler(v2d);
                                    r.ShowDialog(this, DialogCreateFlags.DoLoad | DialogCreateFlags.DoPassword | DialogCreateFlags.DoPermission);
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "Adjust3DTopView":
                    if (m == MouseButtons.Left)
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                // The top view and the side view use the same AECManager call,
                                // which differs only in the first flag.
                                AECManager.AdjustBuildingView(true, vm3d);
                            }
                        }
                    }
                    break;
                case "AdjustSideView3D":
                    if (m == MouseButtons.Left)
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                // The side view passes false where the top view passes true.
                                AECManager.AdjustBuildingView(false, vm3d);
                            }
                        }
                    }
                    break;
                case "ShadowSim":
                    if (m == MouseButtons.Left)
                    {
                        // a is View3D tests the same object as ActiveMdiChild, since a was taken
                        // from it.
                        if (a != null && d != null && a is View3D)
                        {
                            // ShadowSimTool receives both the view and its active foil, unlike
                            // ToolRectRender, which receives only the foil.
                            ShadowSimTool tool = new ShadowSimTool(d, a, a.ActiveFoil);
                            // The shadow simulation tool is pushed only when it reports valid
                            // data. A right click is forwarded with m unchanged to the lights
                            // settings of InternalLights.
                            if (tool.HasValidData) d.ToolStack.Push(tool, true);
                        }
                    }
                    else if (m == MouseButtons.Right)
                    {
                        goto case "InternalLights";
                    }
                    break;
                case "ReplaceMaterial":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // ReplaceMaterial and ReplaceTexture build the same tool
                                    // class. Only the title and the last flag differ: false for
                                    // material, true for texture.
                                    Tool tool = new ToolReplaceMaterial(v3d.Document, v3d.ActiveFoil, ResourceHelper.GetString("strReplaceMaterial"),
                                        null, Tool.ExclusiveMode.emReta, false);
                                    // v3d.Document is the document also held in d, because a and
                                    // v3d refer to the same child.
                                    v3d.Document.ToolStack.Push(tool, true);
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "ReplaceTexture":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // The texture variant differs from ReplaceMaterial only in the
                                    // resource title strReplaceTexture and in true as the last
                                    // argument.
                                    Tool tool = new ToolReplaceMaterial(v3d.Document, v3d.ActiveFoil, ResourceHelper.GetString("strReplaceTexture"),
                                        null, Tool.ExclusiveMode.emReta, true);
                                    v3d.Document.ToolStack.Push(tool, true);
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                case "EditMaterial":
                    {
                        View3D v3d = ActiveMdiChild as View3D;
                        if (v3d != null)
                        {
                            ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                            if (vm3d != null)
                            {
                                if (m == MouseButtons.Left)
                                {
                                    // Editing a material acts on the document of the active
                                    // View3D.
                                    Tool tool = new ToolEditMaterial(v3d.Document, v3d.ActiveFoil, ResourceHelper.GetString("strEditMaterial"),
                                        null, Tool.ExclusiveMode.emReta);
                                    // The edit tool is pushed with true, the same as the replace
                                    // tools.
                                    v3d.Document.ToolStack.Push(tool, true);
                                }
                                else if (m == MouseButtons.Right) { }
                            }
                        }
                    }
                    break;
                default:
                    // The handlers are tried in this order, and the first one that returns true
                    // ends the method. Moving a handler earlier lets it take keys that a later one
                    // would otherwise handle.
                    if (HandleViewVisibilityItem(t)) return;
                    // HandleRegisteredToolClick is the first handler in the chain to receive the
                    // mouse button.
                    if (HandleRegisteredToolClick(t, m)) return;
                    // t as StateButtonTool gives null for any other tool type, and that null is
                    // passed on to HandleLanguageSelection.
                    if (HandleLanguageSelection(t as StateButtonTool)) return;
                    // Plug-in menu clicks are tried only after view visibility, registered tools
                    // and language selection have declined the tool.
                    if (HandlePlugInMenuClick(t)) return;
                    // HandleToolClick receives both t and m, like HandleRegisteredToolClick.
                    if (HandleToolClick(t, m)) return;
                    if (HandleMenuToolClick(t)) return;
                    // Toolbar visibility is the last handler tried before the ToolStackMenu
                    // checks.
                    if (HandleToolbarVisibility(t)) return;
                    // A click on the ToolStackMenu tool itself returns here for every button,
                    // before the right-click test below.
                    if (t.Key == "ToolStackMenu") return;
                    // A right click on the ToolStackMenu tool itself, or on items of the
                    // ToolStackMenu or GuideLine2D menus, is swallowed here before ResultText
                    // runs.
                    if (t.OwnerIsMenu && (t.OwningMenu.Key == "ToolStackMenu" || t.OwningMenu.Key == "GuideLine2D") && m == MouseButtons.Right) return;
                    // actResult is cleared before ResultText so that no text left from an earlier
                    // click carries over.
                    actResult = string.Empty;
                    // ResultText receives t and m and runs only when no handler above returned
                    // true and no return below it was taken.
                    ResultText(t, m);
                    // After ResultText the switch ends, and the ribbon update runs unless t is a
                    // popup menu tool.
                    break;
            }

            // This runs on every path that ends with break, including the ignored menu keys. It is
            // skipped for popup menu tools and for every path that leaves by return: the default
            // chain and the early exit in MultiCopySelection.
            if (!(t is PopupMenuTool)) UpdateRibbonState(t);
        }
    }
}
