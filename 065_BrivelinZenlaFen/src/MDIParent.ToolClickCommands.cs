/*
 * Dispatches clicks on the ribbon and toolbar tools of the main MDI window to file, editing, view,
 * settings, section, measuring, guide, text and 3D actions. A hook first gets the chance to
 * consume the click. Otherwise the handler resolves the active child view and its document and
 * runs a local ExecuteTool switch keyed on the tool's Key. When that switch does not know the key,
 * further Handle methods are tried in a fixed order until one reports success. Parent tools record
 * their choice in currentHowKey, reveal their child tools through AllChildren and re-enter
 * ExecuteTool with the checked child's key. The boolTlbsMngrToolClicking flag is true for the
 * whole call.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using C1.Win.Bim;
using Brivelin.CyCore;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.FlaechenCheck;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.Guides;
using Brivelin.CyCore.IO;
using Brivelin.CyCore.Keyboard;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.Measurement;
using Brivelin.CyCore.Measuring;
using Brivelin.CyCore.Parameter;
using Brivelin.CyCore.ReconstructSection;
using Brivelin.CyCore.Sections;
using Brivelin.CyCore.Settings;
using Brivelin.CyCore.Tools;
using Brivelin.DalbeNia;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing.CustomHatches;
using Brivelin.CyGUI.Drawing.Editor;
using Brivelin.CyGUI.Frames;
using Brivelin.CyGUI.Menus;
using Brivelin.CyMath.Util;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Public;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.CyCore.Editing.AreaPanel;
using Brivelin.CyGUI.Menus.Print;
using System.Windows.Forms.VisualStyles;
using System.Linq;
using Brivelin.CyGUI.Base.Tabs;
using Brivelin.CyGUI.Base.Commands;
using Brivelin.CyCore.Text;
using Brivelin.CyCore.Editing.ObjectAlignment;
using Brivelin.CyCore.Editing.AssignProperties;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Editing.GroupingUngrouping;
using Brivelin.CyCore.Editing.MirrowMoveRotate;
using System.Threading.Tasks;
using System.Diagnostics.CodeAnalysis;

namespace Brivelin.ZenlaFen
{
    /// <summary>
    /// The MDI parent window.
    /// </summary>
    public partial class MDIParent : Form, IMDIParent
    {
        /// <summary>
        /// Entry point for a tool click, called with the clicked tool and the mouse button. Most
        /// actions run only on the left button. Many tools open a settings dialog or right-click
        /// handling on the right button. A click with any other button falls through both branches
        /// and does nothing for those keys, yet it still counts as handled. Exceptions raised by
        /// the hooks, the switch or the fallback handlers are caught inside this method, so a
        /// failing action ends the click without reaching the caller.
        /// </summary>
        [SuppressMessage("Style", "IDE1006:Benennungsstile", Justification = "<Ausstehend>")]
        private void MDIParent_ToolbarsManager_ToolClick(ToolBase tool, MouseButtons button)
        {
            // Set before anything else and cleared in the finally block. It therefore stays true
            // during every nested ExecuteTool call and every fallback handler, and it is false
            // again after an early return or a caught exception.
            boolTlbsMngrToolClicking = true;

            try
            {
                // The hook gets the first chance at the click. When it answers true, nothing below
                // runs, but the finally block still resets the click flag.
                if (MDIParent_ToolbarsManager_ToolClick_event_001(tool, button) == true)
                {
                    return; // das war es dann          
                }

                // view is null when there is no active MDI child or the active child does not
                // implement IView, and document is then null too. Cases that dereference either
                // value check for null first. Several measuring, guide and text cases pass view on
                // as it is, so their callee can receive null.
                IView view = ActiveMdiChild as IView;
                Document document = (view != null) ? view.Document : null;

                // The getter is called for every click the first hook did not consume, before any
                // tool action runs.
                object returnValue = MDIParent_ToolbarsManager_ToolClick_getter(tool, button);

                // Shows the ribbon tools with the given keys and remembers them as children
                void ShowChildTools(params String[] keys)
                {
                    // Walks the whole ribbon tool collection instead of looking each key up. Every
                    // tool whose key is in the list is made visible and added to AllChildren, and
                    // keys that match no tool are ignored. Add runs on every call with no check
                    // for an earlier entry, so repeated clicks on the same parent add the same
                    // children again.
                    foreach (ToolBase childTool in Ribbon.Tools)
                    {
                        // Array.IndexOf returns -1 for a key that is not in the list, so only
                        // listed keys pass. Matching uses string equality and is case-sensitive.
                        if (Array.IndexOf(keys, childTool.Key) >= 0)
                        {
                            childTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                            AllChildren.Add(childTool);
                        }
                    }
                }

                // Shows a single ribbon tool and remembers it as child
                void ShowChildTool(String key)
                {
                    // Looks the single key up directly. When the lookup yields null, the tool is
                    // neither shown nor remembered, and the caller still re-enters ExecuteTool
                    // with that key afterwards.
                    ToolBase childTool = Ribbon.Tools[key];
                    if (childTool != null)
                    {
                        childTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                        AllChildren.Add(childTool);
                    }
                }

                // Returns the key of the first checked child tool that has one of the given keys
                String GetCheckedChildKey(params String[] keys)
                {
                    // Scans AllChildren in insertion order and returns the first match, so when
                    // several listed tools are checked the one added earliest wins. Entries that
                    // are not StateButtonTool are skipped. Example: for keys BtnMeasuringHow1 and
                    // BtnMeasuringHow2 where only How2 is checked, the result is
                    // "BtnMeasuringHow2". If neither is checked, the result is null and the caller
                    // does not delegate.
                    foreach (Object child in AllChildren)
                    {
                        StateButtonTool stateTool = child as StateButtonTool;
                        if (stateTool != null && stateTool.Checked && Array.IndexOf(keys, stateTool.Key) >= 0)
                        {
                            return stateTool.Key;
                        }
                    }
                    return null;
                }

                // Gives the 3D view map of the active child. It returns null when that child is
                // not a View3D or its ViewMap is not a ViewMap3D, and each case that calls it
                // stops on null before touching the map.
                ViewMap3D GetActiveViewMap3D()
                {
                    View3D view3D = ActiveMdiChild as View3D;
                    return (view3D != null) ? view3D.ViewMap as ViewMap3D : null;
                }

                // When a button inside a menu is clicked, the menu takes over its icon
                void CopyImageToOwningMenu()
                {
                    // Only a tool that sits inside a menu with a known owner passes. The owning
                    // menu's small image then shows the mode chosen last, e.g. after BtnUseShading
                    // the menu carries the shading button's icon.
                    if (tool.OwnerIsMenu && tool.OwningMenu != null)
                    {
                        tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
                    }
                }

                // Runs the action for one key and returns true when the key belongs to this
                // switch, including keys listed on purpose with no action. It returns false only
                // through the default case. tool, button, view and document come from the
                // enclosing method. When a parent case re-enters with a child's key, the child
                // case still sees the originally clicked tool and button, and the parent returns
                // the child's result unchanged.
                Boolean ExecuteTool(String key)
                {
                    switch (key)
                    {
                        // #Region "File"

                        case "BtnNew":

                            // File commands act on the left button only. A right click on them
                            // still ends in the switch and is reported as handled, so the fallback
                            // handlers never see it.
                            if (button == MouseButtons.Left)
                            {
                                NewDocument();
                            }
                            break;

                        case "BtnOpen":

                            if (button == MouseButtons.Left)
                            {
                                OpenDocument();
                            }
                            break;

                        case "BtnSave":

                            if (button == MouseButtons.Left)
                            {
                                // Save and Save As share SaveDocument and differ only in its flag:
                                // false for BtnSave, true for BtnSaveAs.
                                SaveDocument(false);
                            }
                            break;

                        case "BtnSaveAs":

                            if (button == MouseButtons.Left)
                            {
                                SaveDocument(true);
                            }
                            break;

                        case "BtnSaveAll":

                            if (button == MouseButtons.Left)
                            {
                                // Saves every open document through the form's own method. No
                                // active view is required, unlike the print and edit commands
                                // below.
                                SaveAllDocuments();
                            }
                            break;

                        case "BtnClose":

                            if (button == MouseButtons.Left)
                            {
                                CloseDocument();
                            }
                            break;

                        case "BtnExit":

                            // Closes the main form for any mouse button, not just the left one.
                            Close();
                            break;

                        case "BtnOpenLRUFile1":
                            {
                                // The recent-files list keeps the file name as each item's Key. A
                                // tool that is not a ListTool, a missing selection, or a null or
                                // empty key ends the case without opening anything, and the click
                                // is still reported as handled.
                                ListTool listTool = tool as ListTool;
                                if (listTool == null)
                                {
                                    break;
                                }
                                ListToolItem selectedItem = listTool.SelectedItem;
                                if (selectedItem == null)
                                {
                                    break;
                                }
                                String fileName = selectedItem.Key;
                                if (fileName == null || fileName.Length <= 0)
                                {
                                    break;
                                }
                                // Opening goes through the application's document manager, not
                                // through OpenDocument of this form.
                                CyCore.Application.DocManager.OpenDocument(fileName);
                                break;
                            }

                        case "BtnLicense":

                            // Shown modally to this form for any mouse button.
                            new LicensingDialog().ShowDialog(this);
                            break;

                        case "BtnInformationDocument":

                            // Needs an active view. The dialog belongs to that view's document.
                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                view.Document.ShowDialog(this);
                            }
                            break;

                        case "BtnPrint":

                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                // Printing goes through the active view's view map, so a view
                                // without a view map prints nothing.
                                IViewMap viewMap = view.ViewMap;
                                if (viewMap != null)
                                {
                                    viewMap.Print();
                                }
                            }
                            break;

                        case "BtnPrintSetup":

                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                // The print dialog comes from the printManager field rather than
                                // from the view, yet an active view is still required before it
                                // opens.
                                if (printManager != null)
                                {
                                    printManager.ShowPrintDialog();
                                }
                            }
                            break;

                        // #End Region

                        // #Region "Edit"

                        case "BtnUndo":

                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                // Undo and redo use the undo manager of the active view's
                                // document, so they affect that document only.
                                view.Document.DocUndoManager.Undo();
                            }
                            break;

                        case "BtnRedo":

                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                view.Document.DocUndoManager.Redo();
                            }
                            break;

                        case "BtnCut":

                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                // Cut and copy work on the active document's selection. Paste also
                                // receives the active view.
                                view.Document.CutSelection();
                            }
                            break;

                        case "BtnCopy":

                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                view.Document.CopySelection();
                            }
                            break;

                        case "BtnPaste":

                            if (view == null)
                            {
                                break;
                            }
                            if (button == MouseButtons.Left)
                            {
                                view.Document.Paste(view);
                            }
                            break;

                        case "BtnDelete":
                            {
                                // A focused tool options window or dock pane gets the key itself
                                Boolean toolOptionsFocused = false;
                                // Stops at the first owned ToolOptionsWindow that contains the
                                // focus.
                                foreach (Form ownedForm in OwnedForms)
                                {
                                    if (ownedForm is ToolOptionsWindow && ownedForm.ContainsFocus)
                                    {
                                        toolOptionsFocused = true;
                                        break;
                                    }
                                }

                                Boolean dockPaneFocused = false;
                                // Only the first dock area of dockManager is inspected, and a null
                                // area skips the pane check.
                                DockAreaPane dockArea = dockManager.DockAreas[0];
                                if (dockArea != null)
                                {
                                    foreach (DockableControlPane pane in dockArea.Panes)
                                    {
                                        if (pane != null && pane.Control != null && pane.Control.ContainsFocus)
                                        {
                                            dockPaneFocused = true;
                                            break;
                                        }
                                    }
                                }

                                // Any of the three focus conditions, or a missing view, ends the
                                // case without deleting. In that situation Delete leaves the
                                // drawing alone while a CyBaseChild window is active. The click
                                // still returns true, so no fallback handler receives it either.
                                Boolean baseChildActive = ActiveMdiChild is CyBaseChild;
                                if (toolOptionsFocused || dockPaneFocused || baseChildActive || view == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    view.Document.DeleteSelectedObjects();
                                }
                                break;
                            }

                        case "BtnMoveSelectionLeft":

                            if (button == MouseButtons.Left && document != null)
                            {
                                // The second argument picks the direction: false for
                                // BtnMoveSelectionLeft, true for BtnMoveSelectionRight.
                                document.cmdMoveSelection(view, false);
                            }
                            break;

                        case "BtnMoveSelectionRight":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdMoveSelection(view, true);
                            }
                            break;

                        case "BtnMirrowSelectionXLine":

                            if (button == MouseButtons.Left && document != null)
                            {
                                // The axis is passed as the character 'x' or 'y', and the third
                                // argument is true for both Mirrow buttons.
                                document.cmdMirrowSelection(view, 'x', true);
                            }
                            break;

                        case "BtnMirrowSelectionYLine":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdMirrowSelection(view, 'y', true);
                            }
                            break;

                        case "BtnRotateSelectionClockwise":

                            if (button == MouseButtons.Left && document != null)
                            {
                                // Rotation in the view plane passes false for the clockwise button
                                // and true for the counterclockwise one.
                                document.cmdRotateSelectionInViewPlane(view, false);
                            }
                            break;

                        case "BtnRotateSelectionCounterclockwise":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdRotateSelectionInViewPlane(view, true);
                            }
                            break;

                        case "BtnRotateSelectionXAxis":

                            if (button == MouseButtons.Left && document != null)
                            {
                                // Axis rotations follow the same pattern with AxisType X, Y or Z.
                                // The plain button passes false and the Counterclock button passes
                                // true, each only on left click with a document present.
                                document.cmdRotateSelection(view, AxisType.X, false);
                            }
                            break;

                        case "BtnRotateSelectionXAxisCounterclock":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdRotateSelection(view, AxisType.X, true);
                            }
                            break;

                        case "BtnRotateSelectionYAxis":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdRotateSelection(view, AxisType.Y, false);
                            }
                            break;

                        case "BtnRotateSelectionYAxisCounterclock":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdRotateSelection(view, AxisType.Y, true);
                            }
                            break;

                        case "BtnRotateSelectionZAxis":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdRotateSelection(view, AxisType.Z, false);
                            }
                            break;

                        case "BtnRotateSelectionZAxisCounterclock":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.cmdRotateSelection(view, AxisType.Z, true);
                            }
                            break;

                        case "BtnFront":
                            {
                                if (button != MouseButtons.Left || document == null)
                                {
                                    break;
                                }
                                // Each selected object is taken out of the view manager, given the
                                // fixed priority 20 and inserted again, so it goes back in under
                                // the new value. Both calls force the absolute drawing group. An
                                // empty or null selection changes nothing. The loop runs over
                                // document.SelectedObjects as it is at the moment of the click.
                                BaseObjectCollList baseObjectCollList = document.SelectedObjects;
                                if (baseObjectCollList != null && baseObjectCollList.Count > 0)
                                {
                                    foreach (IBaseObject item in baseObjectCollList)
                                    {
                                        document.ViewManRemove(item as BaseObject, forceRemoveFromAbsoluteDrawingGroup: true);
                                        item.DrawingPriority = 20;
                                        document.ViewManInsert(item as BaseObject, forceInsertIntoAbsoluteDrawingGroup: true);
                                    }
                                }
                                break;
                            }

                        case "BtnBack":
                            {
                                if (button != MouseButtons.Left || document == null)
                                {
                                    break;
                                }
                                // Same remove, change and reinsert cycle as BtnFront, but with the
                                // fixed priority 0, whatever the objects' earlier values were.
                                BaseObjectCollList baseObjectCollList2 = document.SelectedObjects;
                                if (baseObjectCollList2 != null && baseObjectCollList2.Count > 0)
                                {
                                    foreach (IBaseObject item2 in baseObjectCollList2)
                                    {
                                        document.ViewManRemove(item2 as BaseObject, forceRemoveFromAbsoluteDrawingGroup: true);
                                        item2.DrawingPriority = 0;
                                        document.ViewManInsert(item2 as BaseObject, forceInsertIntoAbsoluteDrawingGroup: true);
                                    }
                                }
                                break;
                            }

                        case "BtnBackward":
                            {
                                if (button != MouseButtons.Left || document == null)
                                {
                                    break;
                                }
                                // Raises each object's priority by one from its own value instead
                                // of setting a common level. Example: objects at 3 and 7 end at 4
                                // and 8, so their order among each other is kept.
                                BaseObjectCollList baseObjectCollList4 = document.SelectedObjects;
                                if (baseObjectCollList4 != null && baseObjectCollList4.Count > 0)
                                {
                                    foreach (IBaseObject item4 in baseObjectCollList4)
                                    {
                                        document.ViewManRemove(item4 as BaseObject, forceRemoveFromAbsoluteDrawingGroup: true);
                                        Int32 returnValue2 = item4.DrawingPriority;
                                        item4.DrawingPriority = returnValue2 + 1;
                                        document.ViewManInsert(item4 as BaseObject, forceInsertIntoAbsoluteDrawingGroup: true);
                                    }
                                }
                                break;
                            }

                        case "BtnForward":
                            {
                                if (button != MouseButtons.Left || document == null)
                                {
                                    break;
                                }
                                // Lowers each priority by one from its own value: objects at 3 and
                                // 7 end at 2 and 6. No lower bound is applied, so 0 becomes -1.
                                BaseObjectCollList baseObjectCollList3 = document.SelectedObjects;
                                if (baseObjectCollList3 != null && baseObjectCollList3.Count > 0)
                                {
                                    foreach (IBaseObject item3 in baseObjectCollList3)
                                    {
                                        document.ViewManRemove(item3 as BaseObject, forceRemoveFromAbsoluteDrawingGroup: true);
                                        Int32 returnValue2 = item3.DrawingPriority;
                                        item3.DrawingPriority = returnValue2 - 1;
                                        document.ViewManInsert(item3 as BaseObject, forceInsertIntoAbsoluteDrawingGroup: true);
                                    }
                                }
                                break;
                            }

                        case "BtnDeleteSelection":
                            {
                                if (button != MouseButtons.Left || document == null)
                                {
                                    break;
                                }
                                // Unlike BtnDelete there is no focus check here. Deletion runs
                                // only when at least one object is selected.
                                BaseObjectCollList baseObjectCollList5 = document.SelectedObjects;
                                if (baseObjectCollList5 != null && baseObjectCollList5.Count > 0)
                                {
                                    document.DeleteSelectedObjects();
                                }
                                break;
                            }

                        case "BtnGroup":

                            if (button == MouseButtons.Left && document != null)
                            {
                                // Grouping and ungrouping work on the document's selection and
                                // also receive the active view, which may be null here because
                                // only document is checked.
                                document.GroupSelectedObjects(view);
                            }
                            break;

                        case "BtnUngroup":

                            if (button == MouseButtons.Left && document != null)
                            {
                                document.UngroupSelectedObjects(view);
                            }
                            break;

                        case "BtnProperties":

                            if (button == MouseButtons.Left && document != null)
                            {
                                // Only the first selected object is handed to the property
                                // assignment.
                                Brivelin.CyCore.Editing.AssignProperties.AssignProperties.AssignObjectProperties(document.SelectedObjects[0]);
                            }
                            break;

                        // #End Region

                        // #Region "View"

                        case "BtnStatusBar":
                            {
                                // The status bar follows the button's checked state instead of
                                // toggling itself, so the button and the bar stay in step.
                                StateButtonTool stateTool = tool as StateButtonTool;
                                if (stateTool == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    statusBar.Visible = stateTool.Checked;
                                }
                                break;
                            }

                        case "BtnToolTips":
                            {
                                StateButtonTool stateTool = tool as StateButtonTool;
                                if (stateTool == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Kept in the showToolTips field. Nothing is redrawn or
                                    // refreshed here.
                                    showToolTips = stateTool.Checked;
                                }
                                break;
                            }

                        case "BtnZoomRect":
                            {
                                if (button != MouseButtons.Left || view == null || document == null)
                                {
                                    break;
                                }
                                // A rectangle-zoom tool is built for the view's active foil with
                                // no caption and no cursor, then pushed onto the document's tool
                                // stack.
                                ToolRectZoom zoomTool = new ToolRectZoom(document, view.ActiveFoil, (String)null, (CyCore.Cursors.Cursor)null, Tool.ExclusiveMode.Undefined, 2, ToolRectangle.RectType.Normal);
                                document.ToolStack.Push(zoomTool, true);
                                break;
                            }

                        case "BtnZoomIn":
                            {
                                if (view == null)
                                {
                                    break;
                                }
                                // Zooming needs a view map that implements IViewMapGeo. A view
                                // without one ends the case for either button.
                                IViewMapGeo viewMapGeo151 = view.ViewMap as IViewMapGeo;
                                if (viewMapGeo151 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Zoom in, zoom out and zoom all call the same interface on
                                    // the active view's map. They run only on the left button
                                    // after both checks pass.
                                    viewMapGeo151.ZoomIn();
                                }
                                break;
                            }

                        case "BtnZoomOut":
                            {
                                if (view == null)
                                {
                                    break;
                                }
                                IViewMapGeo viewMapGeo152 = view.ViewMap as IViewMapGeo;
                                if (viewMapGeo152 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMapGeo152.ZoomOut();
                                }
                                break;
                            }

                        case "BtnZoomAll":
                            {
                                if (view == null)
                                {
                                    break;
                                }
                                IViewMapGeo viewMapGeo153 = view.ViewMap as IViewMapGeo;
                                if (viewMapGeo153 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMapGeo153.ZoomAll();
                                }
                                break;
                            }

                        case "BtnRedraw":

                            if (document == null)
                            {
                                break;
                            }
                            // Redraws every view of the document, passing the application's active
                            // view map. It runs for any mouse button.
                            document.UpdateAllViews(ViewUpdateReason.Redraw, CyCore.Application.ActiveViewMap);
                            break;

                        case "BtnNew2DView":

                            if (button == MouseButtons.Left)
                            {
                                // New 2D and 3D views open on the left button without a document
                                // check in this code.
                                OpenNew2DView();
                            }
                            break;

                        case "BtnNew3DView":

                            if (button == MouseButtons.Left)
                            {
                                OpenNew3DView();
                            }
                            break;

                        case "BtnPersSettings":

                            if (button == MouseButtons.Left)
                            {
                                _ = CyCore.Application.ActiveView;
                            }
                            break;

                        case "BtnInfoBar":
                            {
                                if (button != MouseButtons.Left)
                                {
                                    break;
                                }
                                // The info bar follows the tool's checked state, and only a left
                                // click on a StateButtonTool reaches that call.
                                StateButtonTool stateTool = tool as StateButtonTool;
                                if (stateTool == null)
                                {
                                    break;
                                }
                                ShowInfoBar(stateTool.Checked);
                                break;
                            }

                        // #End Region

                        // #Region "Settings"

                        case "BtnGeneralSettings":

                            if (button == MouseButtons.Left)
                            {
                                // General settings are applied after the dialog closes, whatever
                                // it returned. The visualisation settings dialog below has no such
                                // follow-up call.
                                CyCore.Application.Settings.ShowDialog(this, DialogCreateFlags.Parent | DialogCreateFlags.Mask);
                                ApplySettings();
                            }
                            break;

                        case "BtnVisuSettings":

                            if (button == MouseButtons.Left)
                            {
                                CyCore.Application.VisuSettings.ShowDialog(this, DialogCreateFlags.Parent | DialogCreateFlags.Mask);
                            }
                            break;

                        case "BtnCustomHatches":  // (The 'Own hatchings' entry in 'Settings#Visualization' menu) 

                            // Opens the custom hatch manager modally for any mouse button.
                            new CustomHatchManagerDlg().ShowDialog(this);
                            break;

                        case "BtnResetCaadOneColors":

                            // Resets the user configuration for any mouse button, with no
                            // confirmation step in this code.
                            GlobalConfig.ResetUserConfig();
                            break;

                        case "BtnSettingsMeasuring":
                        case "BtnSettingsMeasuringFont":
                        case "BtnSettingsMeasuringColor":

                            // All three keys go to one handler that receives the clicked key and
                            // true, for any mouse button.
                            MDIParent_BtnSettingsMeasuring_event_001(tool.Key, true);
                            break;

                        case "BtnSettingsDimMantisLineLength":
                        case "BtnSettingsDimMantisLineGap":
                        case "BtnSettingsMeasuringDimMantisLineLength":

                            // While dll_appSettingsMeasuringWasSetByMenu is true, these three keys
                            // do nothing. Otherwise the key is handed to
                            // MDIParent_BtnSettingsMeasuringFont_setFlagTrue before the measuring
                            // tools are refreshed.
                            if (dll_appSettingsMeasuringWasSetByMenu)
                            {
                                break;
                            }
                            MDIParent_BtnSettingsMeasuringFont_setFlagTrue(tool.Key);
                            RefreshMeasuringTools();
                            break;

                        case "BtnGrid":  // Left click toggles the grid, right click opens the grid settings
                            {
                                var settings = CyCore.Application.Settings;
                                if (button == MouseButtons.Left)
                                {
                                    // Left click flips Grid.Enabled and raises Changed on the grid
                                    // data, with the whole settings object as the sender. The
                                    // toolbar button is then set to the new value: enabled false
                                    // becomes true and the button shows checked.
                                    settings.Grid.Enabled = !settings.Grid.Enabled;
                                    ((CyDialogData)settings.Grid).InvokeEvent(DialogDataEventType.Changed, settings, null);

                                    StateButtonTool toggleToolBtn9 = ToolbarsManager.Tools["BtnGrid"] as StateButtonTool;
                                    if (toggleToolBtn9 != null)
                                    {
                                        toggleToolBtn9.Checked = settings.Grid.Enabled;
                                    }
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    // Right click opens the settings dialog with the extra
                                    // argument 1, then applies the settings whatever the dialog
                                    // returned.
                                    settings.ShowDialog(this, DialogCreateFlags.Parent | DialogCreateFlags.Mask, 1);
                                    ApplySettings();
                                }
                                break;
                            }

                        case "BtnSnap":  // Left click toggles snapping, right click opens the snap settings
                            {
                                var settings = CyCore.Application.Settings;
                                if (button == MouseButtons.Left)
                                {
                                    // Snap flips the same way, but no Changed event is raised for
                                    // it here. Only the toolbar button is synced to the new value.
                                    settings.Snap.Enabled = !settings.Snap.Enabled;

                                    StateButtonTool toggleToolBtn10 = ToolbarsManager.Tools["BtnSnap"] as StateButtonTool;
                                    if (toggleToolBtn10 != null)
                                    {
                                        toggleToolBtn10.Checked = settings.Snap.Enabled;
                                    }
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    // Same settings dialog as for the grid, opened with the extra
                                    // argument 3 instead of 1, and followed by ApplySettings in
                                    // the same way.
                                    settings.ShowDialog(this, DialogCreateFlags.Parent | DialogCreateFlags.Mask, 3);
                                    ApplySettings();
                                }
                                break;
                            }

                        case "BtnShowLineWidth":
                            {
                                if (button != MouseButtons.Left)
                                {
                                    break;
                                }
                                var settings = CyCore.Application.Settings;
                                // Flips ShowLineWidth and raises Changed with settings.Common as
                                // the sender, then makes the toolbar button match. Any button
                                // other than left ends the case before anything changes.
                                settings.Common.ShowLineWidth = !settings.Common.ShowLineWidth;
                                ((CyDialogData)settings.Common).InvokeEvent(DialogDataEventType.Changed, settings.Common, null);

                                StateButtonTool lineWidthTool = ToolbarsManager.Tools["BtnShowLineWidth"] as StateButtonTool;
                                if (lineWidthTool != null)
                                {
                                    lineWidthTool.Checked = settings.Common.ShowLineWidth;
                                }
                                break;
                            }

                        case "BtnHideGuides":  // User clicked 'Guides / Hide guides' menu item
                            {
                                if (button != MouseButtons.Left)
                                {
                                    break;
                                }
                                var settings = CyCore.Application.Settings;
                                // Checked is copied from ShowGuides after the flip, so
                                // BtnHideGuides shows checked when guides are shown. Example:
                                // ShowGuides true becomes false and the button becomes unchecked.
                                settings.Common.ShowGuides = !settings.Common.ShowGuides;
                                ((CyDialogData)settings.Common).InvokeEvent(DialogDataEventType.Changed, settings.Common, null);

                                StateButtonTool toggleToolBtn11 = ToolbarsManager.Tools["BtnHideGuides"] as StateButtonTool;
                                if (toggleToolBtn11 != null)
                                {
                                    toggleToolBtn11.Checked = settings.Common.ShowGuides;
                                }
                                break;
                            }

                        // #End Region

                        // #Region "Sections"

                        case "BtnSection":

                            if (button == MouseButtons.Left)
                            {
                                // Left click reveals BtnSectionHow1 and starts the
                                // straight-section tool only when that child tool is enabled. The
                                // ActiveMdiChild cast can yield null, which is passed on as it is.
                                ShowChildTools("BtnSectionHow1");
                                if (Ribbon.Tools["BtnSectionHow1"].SharedProps.Enabled)
                                {
                                    Sections.StartStraightSectionTool(ActiveMdiChild as IView);
                                }
                            }
                            else if (button == MouseButtons.Right)
                            {
                                // Right click on either section button opens the section dialog
                                // owned by this form.
                                Sections.ShowSectionDialog(this);
                            }
                            break;

                        case "BtnSectionHow1":

                            if (button == MouseButtons.Left)
                            {
                                // Clicking the child itself starts the straight-section tool
                                // without testing its enabled state.
                                Sections.StartStraightSectionTool(ActiveMdiChild as IView);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Sections.ShowSectionDialog(this);
                            }
                            break;

                        // #End Region

                        // #Region "Window"

                        case "BtnSwitchWindow":

                            if (button == MouseButtons.Left)
                            {
                                SwitchWindow();
                            }
                            break;

                        case "BtnArrangeIcons":

                            if (button == MouseButtons.Left)
                            {
                                // Window arrangement uses the standard MDI layouts of this form.
                                // BtnSplitHeight maps to TileHorizontal and BtnSplitWidth to
                                // TileVertical.
                                this.LayoutMdi(MdiLayout.ArrangeIcons);
                            }
                            break;

                        case "BtnCascade":

                            if (button == MouseButtons.Left)
                            {
                                this.LayoutMdi(MdiLayout.Cascade);
                            }
                            break;

                        case "BtnSplitHeight":

                            if (button == MouseButtons.Left)
                            {
                                this.LayoutMdi(MdiLayout.TileHorizontal);
                            }
                            break;

                        case "BtnSplitWidth":

                            if (button == MouseButtons.Left)
                            {
                                this.LayoutMdi(MdiLayout.TileVertical);
                            }
                            break;

                        // #End Region

                        // #Region "Help"

                        case "BtnContents":

                            if (button == MouseButtons.Left)
                            {
                                // All help topics are read from GlobalConfig.HelpFilePath, and
                                // only the navigator differs between the three help buttons.
                                Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.TableOfContents);
                            }
                            break;

                        case "BtnIndex":

                            if (button == MouseButtons.Left)
                            {
                                Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Index);
                            }
                            break;

                        case "BtnOnlineHelp":

                            if (button == MouseButtons.Left)
                            {
                                Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Find, "");
                            }
                            break;

                        case "BtnAbout":

                            if (button == MouseButtons.Left)
                            {
                                // The about data is shown with no dialog creation flags, unlike
                                // the settings dialogs, which pass Parent and Mask.
                                new AboutBoxData().ShowDialog(this, DialogCreateFlags.None);
                            }
                            break;

                        // #End Region

                        // #Region "Measuring"

                        case "BtnMeasure":

                            if (button == MouseButtons.Left)
                            {
                                // Measure tools are reset first, then BtnMeasureHowLevel2 is
                                // shown, enabled, remembered and checked. The cast expects that
                                // child to be a StateButtonTool. The search stops at the first
                                // matching tool, and measuring itself starts only when
                                // BtnMeasureHowLevel2 is clicked.
                                ResetMeasureTools();
                                foreach (ToolBase childTool in Ribbon.Tools)
                                {
                                    if (childTool.Key == "BtnMeasureHowLevel2")
                                    {
                                        childTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                        childTool.SharedProps.Enabled = true;
                                        AllChildren.Add(childTool);
                                        ((StateButtonTool)childTool).Checked = true;
                                        break;
                                    }
                                }
                            }
                            break;

                        case "BtnMeasureHowLevel2":

                            if (button == MouseButtons.Left)
                            {
                                StartMeasure();
                            }
                            break;

                        case "BtnMeasuring":

                            if (button == MouseButtons.Left)
                            {
                                // Left click shows both measuring how-tools and re-enters
                                // ExecuteTool with whichever is checked, still with the left
                                // button, so the checked child's click action runs at once. When
                                // neither is checked, the tools are only shown.
                                ShowChildTools("BtnMeasuringHow1", "BtnMeasuringHow2");
                                String checkedKey = GetCheckedChildKey("BtnMeasuringHow1", "BtnMeasuringHow2");
                                if (checkedKey != null)
                                {
                                    return ExecuteTool(checkedKey);
                                }
                            }
                            else if (button == MouseButtons.Right)
                            {
                                // A fresh Measuring object is created for every click, and view
                                // may be null here.
                                new Measuring().OnMeasuringRightClick(view);
                            }
                            break;

                        case "BtnMeasuringHow1":

                            if (button == MouseButtons.Left)
                            {
                                new Measuring().OnMeasuringHow1Click(view);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                // Left and right clicks on each measuring how-tool reach separate
                                // Measuring methods, each on its own new instance.
                                new Measuring().OnMeasuringHow1RightClick(view);
                            }
                            break;

                        case "BtnMeasuringHow2":

                            if (button == MouseButtons.Left)
                            {
                                new Measuring().OnMeasuringHow2Click(view);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                new Measuring().OnMeasuringHow2RightClick(view);
                            }
                            break;

                        case "BtnMeasureHow1":  // Popup with the measure types
                            {
                                // The popup forwards to the first checked entry among the five
                                // known measure types and returns that result. The button is not
                                // tested here, so the delegated case decides what left and right
                                // do. Checked entries with other keys are skipped. When none
                                // matches, the click is still reported as handled.
                                PopupMenuTool popUpMenuTool3 = tool as PopupMenuTool;
                                if (popUpMenuTool3 == null)
                                {
                                    break;
                                }
                                foreach (ToolBase item5 in popUpMenuTool3.Tools)
                                {
                                    StateButtonTool buttonTool10 = item5 as StateButtonTool;
                                    if (buttonTool10 == null || !buttonTool10.Checked)
                                    {
                                        continue;
                                    }
                                    switch (item5.Key)
                                    {
                                        case "BtnMeasureLinear":
                                        case "BtnMeasureAngular":
                                        case "BtnMeasure2PNoOrient":
                                        case "BtnMeasure2POrient":
                                        case "BtnMeasureAngularArea":
                                            return ExecuteTool(item5.Key);
                                    }
                                }
                                break;
                            }

                        case "BtnMeasureLinear":
                            {
                                if (button == MouseButtons.Left)
                                {
                                    // currentHowKey records the parent type before the how-tools
                                    // are shown, so the how-cases pass it to Measures. Example: a
                                    // left click with BtnMeasureLinearPerp2P checked sets
                                    // currentHowKey to BtnMeasureLinear, then calls
                                    // OnMeasureHow2Click with it. A right click leaves
                                    // currentHowKey untouched.
                                    currentHowKey = "BtnMeasureLinear";
                                    String[] howKeys = { "BtnMeasureLinear2P", "BtnMeasureLinearPerp2P", "BtnMeasureBaseline2P" };
                                    ShowChildTools(howKeys);
                                    String checkedKey = GetCheckedChildKey(howKeys);
                                    if (checkedKey != null)
                                    {
                                        return ExecuteTool(checkedKey);
                                    }
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    // Right click hands the parent key to the measure right-click
                                    // handling instead of delegating to a child.
                                    Measures.OnMeasureRightClick(view, "BtnMeasureLinear");
                                }
                                break;
                            }

                        case "BtnMeasureAngular":
                            {
                                if (button == MouseButtons.Left)
                                {
                                    // Angular measuring records its own parent key and offers
                                    // three how-tools, delegating to the checked one exactly as
                                    // the linear type does.
                                    currentHowKey = "BtnMeasureAngular";
                                    String[] howKeys = { "BtnMeasureAngular2P", "BtnMeasure3P", "BtnMeasureAngularArea2P" };
                                    ShowChildTools(howKeys);
                                    String checkedKey = GetCheckedChildKey(howKeys);
                                    if (checkedKey != null)
                                    {
                                        return ExecuteTool(checkedKey);
                                    }
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    Measures.OnMeasureRightClick(view, "BtnMeasureAngular");
                                }
                                break;
                            }

                        case "BtnMeasure2PNoOrient":

                            if (button == MouseButtons.Left)
                            {
                                // This type has a single how-tool, so a left click shows it and
                                // always delegates, without testing whether it is checked.
                                ShowChildTool("BtnMeasure2PNoOrientHow1");
                                return ExecuteTool("BtnMeasure2PNoOrientHow1");
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureRightClick(view, "BtnMeasure2PNoOrient");
                            }
                            break;

                        case "BtnMeasure2POrient":

                            if (button == MouseButtons.Left)
                            {
                                // The oriented variant works the same way with its own single
                                // how-tool.
                                ShowChildTool("BtnMeasure2POrientHow1");
                                return ExecuteTool("BtnMeasure2POrientHow1");
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureRightClick(view, "BtnMeasure2POrient");
                            }
                            break;

                        case "BtnMeasureAngularArea":
                            {
                                if (button == MouseButtons.Left)
                                {
                                    // The angular area type offers two how-tools and records its
                                    // own key before delegating.
                                    currentHowKey = "BtnMeasureAngularArea";
                                    String[] howKeys = { "BtnMeasureAngularAreaHow1", "BtnMeasureAngularAreaHow2" };
                                    ShowChildTools(howKeys);
                                    String checkedKey = GetCheckedChildKey(howKeys);
                                    if (checkedKey != null)
                                    {
                                        return ExecuteTool(checkedKey);
                                    }
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    Measures.OnMeasureRightClick(view, "BtnMeasureAngularArea");
                                }
                                break;
                            }

                        case "BtnMeasureLinear2P":

                            // When no parent type has been recorded yet, the linear type is
                            // assumed. Only the empty string triggers this default, and any other
                            // value is passed on unchanged. Example: with currentHowKey empty, a
                            // left click here calls OnMeasureHow1Click with BtnMeasureLinear.
                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureLinear";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow1RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasureLinearPerp2P":

                            // Second linear how-tool: same default, routed to the How2 handlers of
                            // Measures.
                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureLinear";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow2Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow2RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasureBaseline2P":

                            // Third linear how-tool: same default, routed to the How3 handlers.
                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureLinear";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow3Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow3RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasureAngular2P":

                            // Angular how-tools default to BtnMeasureAngular and map to How1, How2
                            // and How3 like the linear ones. The position of a how-tool, together
                            // with currentHowKey, therefore selects the Measures call.
                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureAngular";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow1RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasure3P":

                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureAngular";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow2Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow2RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasureAngularArea2P":

                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureAngular";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow3Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow3RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasure2PNoOrientHow1":

                            // Unlike the other how-tools, this one always overwrites currentHowKey
                            // before calling the How1 handlers. It stores a key ending in Line
                            // rather than the parent's key.
                            currentHowKey = "BtnMeasure2PNoOrientLine";
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow1RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasure2POrientHow1":

                            // The oriented variant overwrites currentHowKey in the same way with
                            // its own Line key.
                            currentHowKey = "BtnMeasure2POrientLine";
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow1RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasureAngularAreaHow1":

                            // Angular-area how-tools default to BtnMeasureAngularArea and map to
                            // the How1 and How2 handlers.
                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureAngularArea";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow1RightClick(view, currentHowKey);
                            }
                            break;

                        case "BtnMeasureAngularAreaHow2":

                            if (currentHowKey == String.Empty)
                            {
                                currentHowKey = "BtnMeasureAngularArea";
                            }
                            if (button == MouseButtons.Left)
                            {
                                Measures.OnMeasureHow2Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Measures.OnMeasureHow2RightClick(view, currentHowKey);
                            }
                            break;

                        // #End Region

                        // #Region "Guides"

                        case "BtnGuidesHow1":  // Popup with the guide types
                            {
                                // Left click forwards to the first checked guide type among the
                                // six known keys. Right click calls OnGuidesRightClick for every
                                // checked state button in the popup, because that branch does not
                                // return and the loop goes on.
                                PopupMenuTool popUpMenuTool8 = tool as PopupMenuTool;
                                if (popUpMenuTool8 == null)
                                {
                                    break;
                                }
                                foreach (ToolBase item10 in popUpMenuTool8.Tools)
                                {
                                    StateButtonTool buttonTool14 = item10 as StateButtonTool;
                                    if (buttonTool14 == null || !buttonTool14.Checked)
                                    {
                                        continue;
                                    }
                                    if (button == MouseButtons.Left)
                                    {
                                        switch (item10.Key)
                                        {
                                            case "BtnGuideStraight":
                                            case "BtnGuideLine":
                                            case "BtnGuideRect":
                                            case "BtnGuideCircle":
                                            case "BtnGuideEllipse":
                                            case "BtnGuide3D":
                                                return ExecuteTool(item10.Key);
                                        }
                                    }
                                    else if (button == MouseButtons.Right)
                                    {
                                        Guides.OnGuidesRightClick(view, item10.Key);
                                    }
                                }
                                break;
                            }

                        case "BtnGuideStraight":
                        case "BtnGuideLine":
                            {
                                // currentHowKey takes the key of the clicked tool for any button,
                                // before the eight how-tools are shown. The straight and line
                                // guides share the same how-tools, so the stored key is the only
                                // value that differs between them when a how-tool runs.
                                currentHowKey = tool.Key;
                                if (button == MouseButtons.Left)
                                {
                                    String[] howKeys = { "BtnGuideHow1", "BtnGuideHow2", "BtnGuideHow3", "BtnGuideHow4", "BtnGuideHow5", "BtnGuideHow6", "BtnGuideHow7", "BtnGuideHow8" };
                                    ShowChildTools(howKeys);
                                    String checkedKey = GetCheckedChildKey(howKeys);
                                    if (checkedKey != null)
                                    {
                                        return ExecuteTool(checkedKey);
                                    }
                                }
                                break;
                            }

                        case "BtnGuideHow1":

                            // Each guide how-tool passes currentHowKey to its own Guides method on
                            // left click. On right click it passes its own key plus currentHowKey
                            // to the shared OnGuidesHowRightClick. If no guide type was clicked
                            // yet, currentHowKey holds whatever was stored last.
                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow1", currentHowKey);
                            }
                            break;

                        case "BtnGuideHow2":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow2Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow2", currentHowKey);
                            }
                            break;

                        case "BtnGuideHow3":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow3Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow3", currentHowKey);
                            }
                            break;

                        case "BtnGuideHow4":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow4Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow4", currentHowKey);
                            }
                            break;

                        // How5 to How8 repeat the same pattern, each with its own click method and
                        // its own key for the right-click handler.
                        case "BtnGuideHow5":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow5Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow5", currentHowKey);
                            }
                            break;

                        case "BtnGuideHow6":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow6Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow6", currentHowKey);
                            }
                            break;

                        case "BtnGuideHow7":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow7Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow7", currentHowKey);
                            }
                            break;

                        case "BtnGuideHow8":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideHow8Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideHow8", currentHowKey);
                            }
                            break;

                        case "BtnGuideRect":

                            // The rectangle guide has one how-tool, so a left click reveals it and
                            // runs it without testing its checked state.
                            currentHowKey = tool.Key;
                            if (button == MouseButtons.Left)
                            {
                                ShowChildTool("BtnGuideRectHow1");
                                return ExecuteTool("BtnGuideRectHow1");
                            }
                            break;

                        case "BtnGuideRectHow1":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideRectHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideRectHow1", currentHowKey);
                            }
                            break;

                        case "BtnGuideCircle":
                            {
                                // The circle guide records its key and offers six how-tools. The
                                // checked one runs at once on left click.
                                currentHowKey = tool.Key;
                                if (button == MouseButtons.Left)
                                {
                                    String[] howKeys = { "BtnGuideCircleHow1", "BtnGuideCircleHow2", "BtnGuideCircleHow3", "BtnGuideCircleHow4", "BtnGuideCircleHow5", "BtnGuideCircleHow6" };
                                    ShowChildTools(howKeys);
                                    String checkedKey = GetCheckedChildKey(howKeys);
                                    if (checkedKey != null)
                                    {
                                        return ExecuteTool(checkedKey);
                                    }
                                }
                                break;
                            }

                        case "BtnGuideCircleHow1":

                            if (button == MouseButtons.Left)
                            {
                                // Circle how-tools follow the straight-guide pattern: their own
                                // Guides method on left click, the shared right-click handler with
                                // their key and currentHowKey otherwise.
                                Guides.OnGuideCircleHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideCircleHow1", currentHowKey);
                            }
                            break;

                        case "BtnGuideCircleHow2":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideCircleHow2Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideCircleHow2", currentHowKey);
                            }
                            break;

                        case "BtnGuideCircleHow3":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideCircleHow3Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideCircleHow3", currentHowKey);
                            }
                            break;

                        case "BtnGuideCircleHow4":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideCircleHow4Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideCircleHow4", currentHowKey);
                            }
                            break;

                        case "BtnGuideCircleHow5":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideCircleHow5Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideCircleHow5", currentHowKey);
                            }
                            break;

                        case "BtnGuideCircleHow6":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideCircleHow6Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideCircleHow6", currentHowKey);
                            }
                            break;

                        case "BtnGuideEllipse":
                            {
                                // The ellipse guide records its key and offers three how-tools,
                                // delegating to the checked one on left click.
                                currentHowKey = tool.Key;
                                if (button == MouseButtons.Left)
                                {
                                    String[] howKeys = { "BtnGuideEllipseHow1", "BtnGuideEllipseHow2", "BtnGuideEllipseHow3" };
                                    ShowChildTools(howKeys);
                                    String checkedKey = GetCheckedChildKey(howKeys);
                                    if (checkedKey != null)
                                    {
                                        return ExecuteTool(checkedKey);
                                    }
                                }
                                break;
                            }

                        case "BtnGuideEllipseHow1":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideEllipseHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideEllipseHow1", currentHowKey);
                            }
                            break;

                        case "BtnGuideEllipseHow2":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideEllipseHow2Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideEllipseHow2", currentHowKey);
                            }
                            break;

                        case "BtnGuideEllipseHow3":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideEllipseHow3Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideEllipseHow3", currentHowKey);
                            }
                            break;

                        case "BtnGuide3D":
                            {
                                // The 3D guide records its key and offers twelve how-tools. Only
                                // the checked one runs, and with none checked the tools are just
                                // shown.
                                currentHowKey = tool.Key;
                                if (button == MouseButtons.Left)
                                {
                                    String[] howKeys =
                                    {
                                        "BtnGuideGuide3DHow1", "BtnGuideGuide3DHow2", "BtnGuideGuide3DHow3", "BtnGuideGuide3DHow4",
                                        "BtnGuideGuide3DHow5", "BtnGuideGuide3DHow6", "BtnGuideGuide3DHow7", "BtnGuideGuide3DHow8",
                                        "BtnGuideGuide3DHow9", "BtnGuideGuide3DHow10", "BtnGuideGuide3DHow11", "BtnGuideGuide3DHow12"
                                    };
                                    ShowChildTools(howKeys);
                                    String checkedKey = GetCheckedChildKey(howKeys);
                                    if (checkedKey != null)
                                    {
                                        return ExecuteTool(checkedKey);
                                    }
                                }
                                break;
                            }

                        case "BtnGuideGuide3DHow1":

                            if (button == MouseButtons.Left)
                            {
                                // Each 3D guide how-tool calls its numbered Guides method with
                                // currentHowKey on left click, and the shared right-click handler
                                // with its own key on right click.
                                Guides.OnGuideGuide3DHow1Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow1", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow2":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow2Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow2", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow3":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow3Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow3", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow4":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow4Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow4", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow5":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow5Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow5", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow6":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow6Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow6", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow7":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow7Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow7", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow8":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow8Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow8", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow9":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow9Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow9", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow10":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow10Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow10", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow11":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow11Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow11", currentHowKey);
                            }
                            break;

                        case "BtnGuideGuide3DHow12":

                            if (button == MouseButtons.Left)
                            {
                                Guides.OnGuideGuide3DHow12Click(view, currentHowKey);
                            }
                            else if (button == MouseButtons.Right)
                            {
                                Guides.OnGuidesHowRightClick(view, "BtnGuideGuide3DHow12", currentHowKey);
                            }
                            break;

                        // #End Region

                        // #Region "Text"

                        case "BtnText":  // Popup with the text types
                            {
                                // Forwards to the checked entry only when it is BtnTextBox or
                                // BtnTextLabel, for any mouse button. The delegated cases act on
                                // the left button only, so a right click on the popup changes
                                // nothing while still counting as handled.
                                PopupMenuTool popUpMenuTool5 = tool as PopupMenuTool;
                                if (popUpMenuTool5 == null)
                                {
                                    break;
                                }
                                foreach (ToolBase item7 in popUpMenuTool5.Tools)
                                {
                                    StateButtonTool buttonTool12 = item7 as StateButtonTool;
                                    if (buttonTool12 != null && buttonTool12.Checked)
                                    {
                                        if (item7.Key == "BtnTextBox" || item7.Key == "BtnTextLabel")
                                        {
                                            return ExecuteTool(item7.Key);
                                        }
                                    }
                                }
                                break;
                            }

                        case "BtnTextBox":

                            if (button == MouseButtons.Left)
                            {
                                // Each text type has a single how-tool, which is shown and run
                                // directly.
                                ShowChildTool("BtnTextHow1");
                                return ExecuteTool("BtnTextHow1");
                            }
                            break;

                        case "BtnTextHow1":

                            if (button == MouseButtons.Left)
                            {
                                // TextTool receives the active view, which may be null here.
                                TextTool.OnTextHow1Click(view);
                            }
                            break;

                        case "BtnTextLabel":

                            if (button == MouseButtons.Left)
                            {
                                ShowChildTool("BtnTextLabelLine");
                                return ExecuteTool("BtnTextLabelLine");
                            }
                            break;

                        case "BtnTextLabelLine":

                            if (button == MouseButtons.Left)
                            {
                                // The label line tool is started the same way with the active
                                // view, which may also be null.
                                TextLabelTool.OnTextLabelHowLineClick(view);
                            }
                            break;

                        // #End Region

                        // #Region "Menu-New3D"

                        case "BtnUseWireframe":  // User clicked Toggle 3D Wireframe Mode
                            {
                                // Each display-mode case looks up the active 3D view map and stops
                                // when there is none. On left click it sets the mode and copies
                                // the clicked tool's icon to its menu, and a right click is
                                // accepted but changes nothing.
                                ViewMap3D viewMap152 = GetActiveViewMap3D();
                                if (viewMap152 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap152.DisplayMode = DisplayMode.Wireframe;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnUseShadingWithEdges":  // User clicked Toggle 3D Shading With Edges Mode
                            {
                                ViewMap3D viewMap150 = GetActiveViewMap3D();
                                if (viewMap150 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap150.DisplayMode = DisplayMode.ShadingWithEdges;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnUseFlatShading":
                            {
                                ViewMap3D viewMapFlat = GetActiveViewMap3D();
                                if (viewMapFlat == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMapFlat.DisplayMode = DisplayMode.FlatShading;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnUseHiddenLines":  // User clicked Toggle 3D Hidden Lines Mode
                            {
                                ViewMap3D viewMap151 = GetActiveViewMap3D();
                                if (viewMap151 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap151.DisplayMode = DisplayMode.HiddenLinesRemoved;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnUseShading":  // User clicked Toggle 3D Shading Mode
                            {
                                ViewMap3D viewMap = GetActiveViewMap3D();
                                if (viewMap == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap.DisplayMode = DisplayMode.Shading;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnToggleParallelPerspective":  // User clicked Toggle 3D Parallel Projection 
                            {
                                ViewMap3D viewMap153 = GetActiveViewMap3D();
                                if (viewMap153 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    StateButtonTool toggleToolBtn2 = tool as StateButtonTool;
                                    if (toggleToolBtn2 == null)
                                    {
                                        break;
                                    }
                                    // IsOrtho follows the button's checked state: checked gives
                                    // true, unchecked gives false.
                                    viewMap153.IsOrtho = toggleToolBtn2.Checked;
                                }
                                break;
                            }

                        case "BtnToggleLighting":  // Left click toggles the internal lights, right click opens the sun and moon settings
                            {
                                ViewMap3D viewMap154 = GetActiveViewMap3D();
                                if (viewMap154 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    StateButtonTool toggleToolBtn3 = tool as StateButtonTool;
                                    if (toggleToolBtn3 == null)
                                    {
                                        break;
                                    }
                                    // Left click switches the internal lights to the button's
                                    // checked state.
                                    viewMap154.InternalLightsOn = toggleToolBtn3.Checked;
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    // Right click edits the sun and moon data of the 3D view foil
                                    // and applies it to the view map only when the dialog returns
                                    // OK.
                                    BView3D viewFoil2 = viewMap154.ViewFoil as BView3D;
                                    if (viewFoil2 == null)
                                    {
                                        break;
                                    }
                                    SunAndMoonData sunAndMoonData = viewFoil2.SunAndMoonProps;
                                    if (sunAndMoonData != null && sunAndMoonData.ShowDialog() == DialogResult.OK)
                                    {
                                        sunAndMoonData.ApplyToViewMap(viewMap154);
                                    }
                                }
                                break;
                            }

                        case "BtnBackgroundColor":  // User clicked the 3D BackGround Color Mode button on submenu
                            {
                                ViewMap3D viewMap156 = GetActiveViewMap3D();
                                if (viewMap156 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Background cases mirror the display-mode cases:
                                    // BackgroundMode is set on left click and the icon is copied
                                    // to the owning menu.
                                    viewMap156.BackgroundMode = BackgroundMode.UniformColor;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnBackgroundGradient":  // User clicked the 3D BackGround Gradient on submenu
                            {
                                ViewMap3D viewMap157 = GetActiveViewMap3D();
                                if (viewMap157 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap157.BackgroundMode = BackgroundMode.Gradient;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnBackgroundBitmap":  // User clicked the 3D BackGround Bitmap on submenu
                            {
                                ViewMap3D viewMap159 = GetActiveViewMap3D();
                                if (viewMap159 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap159.BackgroundMode = BackgroundMode.Bitmap;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnBackgroundWorld":  // User clicked the 3D BackGround World Panorama on submenu
                            {
                                ViewMap3D viewMap160 = GetActiveViewMap3D();
                                if (viewMap160 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap160.BackgroundMode = BackgroundMode.WorldPanorama;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnBackgroundCylinder":  // User clicked the 3D BackGround Cylinder Panorama on submenu
                            {
                                ViewMap3D viewMap161 = GetActiveViewMap3D();
                                if (viewMap161 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap161.BackgroundMode = BackgroundMode.CylinderPanorama;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnBackgroundSphere":  // User clicked the 3D BackGround Spherical Panorama on submenu
                            {
                                ViewMap3D viewMap162 = GetActiveViewMap3D();
                                if (viewMap162 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    viewMap162.BackgroundMode = BackgroundMode.SphericalPanorama;
                                    CopyImageToOwningMenu();
                                }
                                break;
                            }

                        case "BtnSettings":  // Left click opens the popup, right click the 3D visualisation settings
                        case "BtnBackgroundDefaultSettings":
                            {
                                if (button == MouseButtons.Left)
                                {
                                    // Left click opens the tool's popup when the tool is a
                                    // PopupMenuTool. Otherwise nothing happens.
                                    PopupMenuTool popUpMenuTool = tool as PopupMenuTool;
                                    if (popUpMenuTool == null)
                                    {
                                        break;
                                    }
                                    popUpMenuTool.ShowPopup();
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    // Right click uses ActiveMdiChild directly instead of
                                    // GetActiveViewMap3D and edits the view foil's visualisation
                                    // settings, applying them only after OK.
                                    View3D doc163 = ActiveMdiChild as View3D;
                                    if (doc163 == null)
                                    {
                                        break;
                                    }
                                    BView3D viewFoil3 = doc163.ViewMap.ViewFoil as BView3D;
                                    if (viewFoil3 == null)
                                    {
                                        break;
                                    }
                                    ViewSettings visuProps = viewFoil3.VisuProps;
                                    if (visuProps != null && visuProps.ShowDialog() == DialogResult.OK)
                                    {
                                        visuProps.ApplyToViewMap(doc163.ViewMap as ViewMap3D);
                                    }
                                }
                                break;
                            }

                        case "BtnRaytrace":  // User clicked the 3D Raytrace button
                            {
                                ViewMap3D viewMap164 = GetActiveViewMap3D();
                                if (viewMap164 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Left click starts the raytrace on the current 3D view map.
                                    // Right click only shows the raytrace settings dialog, and its
                                    // result is not evaluated here.
                                    viewMap164.Raytrace();
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    BView3D viewFoil4 = viewMap164.ViewFoil as BView3D;
                                    if (viewFoil4 == null)
                                    {
                                        break;
                                    }
                                    RaytraceSettings raytraceProps = viewFoil4.RaytraceProps;
                                    if (raytraceProps == null)
                                    {
                                        break;
                                    }
                                    raytraceProps.ShowDialog();
                                }
                                break;
                            }

                        case "BtnWalkthrough":  // User clicked the 3D Walkthrough Button
                            {
                                ViewMap3D viewMap165 = GetActiveViewMap3D();
                                if (viewMap165 == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Walkthrough follows the raytrace pattern: start on left
                                    // click, settings dialog on right click.
                                    viewMap165.Walkthrough();
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    BView3D viewFoil5 = viewMap165.ViewFoil as BView3D;
                                    if (viewFoil5 == null)
                                    {
                                        break;
                                    }
                                    WalkthroughSettings walkthroughProps = viewFoil5.WalkthroughProps;
                                    if (walkthroughProps == null)
                                    {
                                        break;
                                    }
                                    walkthroughProps.ShowDialog();
                                }
                                break;
                            }

                        case "BtnBitmap": // User clicked the 2/3D Create Bitmap Tool (either 2D or 3D View must be Active)
                            {
                                // Check if we have a 3D View: if so, call the 3D Save Bitmap dialog
                                View3D doc167 = ActiveMdiChild as View3D;
                                // A 3D child takes the 3D path and leaves the case there, even
                                // when its view map is not a ViewMap3D. The 2D path runs only when
                                // the active child is not a View3D.
                                if (doc167 != null)
                                {
                                    ViewMap3D viewMap167 = doc167.ViewMap as ViewMap3D;
                                    if (viewMap167 == null)
                                    {
                                        break;
                                    }
                                    if (button == MouseButtons.Left)
                                    {
                                        // The render handler works on the document of the view
                                        // map's view and adds the BitmapPerspective flag to Parent
                                        // and Mask.
                                        RenderHandler renderHandler2 = new RenderHandler(viewMap167.View.Document);
                                        renderHandler2.ShowDialog(this, DialogCreateFlags.Parent | DialogCreateFlags.Mask | DialogCreateFlags.BitmapPerspective);
                                    }
                                    break;
                                }
                                // otherwise create a 2D bitmap via the 2D Save Bitmap dialog
                                View2D doc2D = ActiveMdiChild as View2D;
                                if (doc2D == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // The 2D path passes the View2D itself to SaveBitmapHandler,
                                    // with the same flags as the 3D path.
                                    SaveBitmapHandler saveBitmap = new SaveBitmapHandler(doc2D);
                                    saveBitmap.ShowDialog(this, DialogCreateFlags.Parent | DialogCreateFlags.Mask | DialogCreateFlags.BitmapPerspective);
                                }
                                break;
                            }

                        case "BtnExtractViewPoint":  // Left click extracts a view point, right click lists the view points
                            {
                                View3D viewPointView = ActiveMdiChild as View3D;
                                if (viewPointView == null)
                                {
                                    break;
                                }
                                ViewMap3D viewPointMap = viewPointView.ViewMap as ViewMap3D;
                                if (viewPointMap == null)
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Left click extracts the current view point. UpdateDocumentUI
                                    // runs only when its dialog returns OK, and a null view point
                                    // ends the case without a dialog.
                                    BViewPoint viewPoint = viewPointMap.ExtractViewPoint();
                                    if (viewPoint != null && viewPoint.ShowDialog(this) == DialogResult.OK)
                                    {
                                        UpdateDocumentUI();
                                    }
                                }
                                else if (button == MouseButtons.Right)
                                {
                                    // Right click lists the document's view points and refreshes
                                    // the document UI only after OK.
                                    ViewPointsHandler viewPointsHandler = new ViewPointsHandler(viewPointView.Document);
                                    if (viewPointsHandler.ShowDialog() == DialogResult.OK)
                                    {
                                        UpdateDocumentUI();
                                    }
                                }
                                break;
                            }

                        case "BtnViewPoints":

                            if (button == MouseButtons.Right)
                            {
                                // BtnViewPoints has no left-click action. Its right click
                                // re-enters ExecuteTool with BtnExtractViewPoint and the same
                                // right button, so it opens the view point list.
                                return ExecuteTool("BtnExtractViewPoint");
                            }
                            break;

                        case "BtnReplaceMaterial":
                            {
                                View3D materialView = ActiveMdiChild as View3D;
                                if (materialView == null || !(materialView.ViewMap is ViewMap3D))
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Both replace cases push a ToolReplaceMaterial for the active
                                    // foil onto the document's tool stack. They differ only in the
                                    // caption resource and the last flag, false here and true for
                                    // BtnReplaceMaterialAll.
                                    Tool replaceTool = new ToolReplaceMaterial(materialView.Document, materialView.ActiveFoil, ResourceHelper.GetString("ReplaceMaterial"), (CyCore.Cursors.Cursor)null, Tool.ExclusiveMode.Undefined, false);
                                    materialView.Document.ToolStack.Push(replaceTool, true);
                                }
                                break;
                            }

                        case "BtnReplaceMaterialAll":
                            {
                                View3D materialView = ActiveMdiChild as View3D;
                                if (materialView == null || !(materialView.ViewMap is ViewMap3D))
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    Tool replaceAllTool = new ToolReplaceMaterial(materialView.Document, materialView.ActiveFoil, ResourceHelper.GetString("ReplaceMaterialAll"), (CyCore.Cursors.Cursor)null, Tool.ExclusiveMode.Undefined, true);
                                    materialView.Document.ToolStack.Push(replaceAllTool, true);
                                }
                                break;
                            }

                        case "BtnEditMaterial":
                            {
                                View3D materialView = ActiveMdiChild as View3D;
                                if (materialView == null || !(materialView.ViewMap is ViewMap3D))
                                {
                                    break;
                                }
                                if (button == MouseButtons.Left)
                                {
                                    // Material editing uses ToolEditMaterial, created with its own
                                    // caption resource and pushed onto the stack in the same way.
                                    Tool editTool = new ToolEditMaterial(materialView.Document, materialView.ActiveFoil, ResourceHelper.GetString("EditMaterial"), (CyCore.Cursors.Cursor)null, Tool.ExclusiveMode.Undefined);
                                    materialView.Document.ToolStack.Push(editTool, true);
                                }
                                break;
                            }

                        case "BtnSetViewPoint":

                            if (button == MouseButtons.Left)
                            {
                                // Setting the point of view needs a graphic view and a document.
                                // The tool is pushed onto view.Document's stack, which is the same
                                // object as document.
                                if (view == null || !view.IsGraphicView || document == null)
                                {
                                    break;
                                }
                                Tool povTool = new ToolPOV(document, view.ActiveFoil, ResourceHelper.GetString("POV"), (CyCore.Cursors.Cursor)null, Tool.ExclusiveMode.Undefined);
                                view.Document.ToolStack.Push(povTool, true);
                            }
                            break;

                        // #End Region

                        // Buttons without an own action here
                        case "BtnApplication":
                        case "BtnFindFunction":
                        case "BtnToolboxStrip":
                        case "BtnToolboxPlanning":
                        case "BtnToolboxLines":
                        case "BtnLayers":
                        case "BtnDockMenu":
                        case "BtnDockMenuView":
                        case "BtnResetOrigin":
                        case "BtnGuides3D":
                        case "BtnSectionHow2":
                        case "BtnAddBezier3D":

                            // Listing these keys makes ExecuteTool report them as handled, so none
                            // of the fallback handlers after the switch receives them.
                            break;

                        default:

                            // Any other key returns false and moves on to the fallback chain.
                            return false;
                    }

                    // Every case that ends with break arrives here and reports the key as handled,
                    // whether or not an action actually ran.
                    return true;
                }

                // When the switch does not know the key, the fallback handlers are tried in this
                // fixed order. The first one that returns true ends the click at once, which also
                // skips the closing hook below.
                if (!ExecuteTool(tool.Key))
                {
                    if (HandleFileToolClick(tool, button))
                    {
                        return;
                    }
                    // The tool is passed as StateButtonTool, which is null for any other tool
                    // type.
                    if (HandleStateButtonToolClick(tool as StateButtonTool))
                    {
                        return;
                    }
                    if (HandleToolClick(tool))
                    {
                        return;
                    }
                    if (HandlePlugInToolClick(tool, button))
                    {
                        return;
                    }
                    if (HandleCatalogToolClick(tool))
                    {
                        return;
                    }
                    // Reached only when every earlier fallback handler returned false. Its result
                    // is not tested.
                    HandleOtherToolClick(tool, button);
                }

                // The closing hook runs after a key handled by ExecuteTool or after
                // HandleOtherToolClick. It does not run when an earlier fallback handler returned
                // true or the first hook consumed the click.
                object clickResult = MDIParent_ToolbarsManager_ToolClick_event_001_max(tool, button);
            }
            catch
            {
                ;
            }
            finally
            {
                // Cleared on every exit path: the early return after the first hook, the returns
                // after a fallback handler, the normal end and a caught exception.
                boolTlbsMngrToolClicking = false;
            }
        }
    }
}
