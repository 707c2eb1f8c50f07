/*
 * Provides the MDIParent form's services for toolbars, the plug-in menu bar, document views, the
 * undo and redo list boxes, and application start-up. The toolbar and menu-bar methods find tools
 * by the string form of a Guid and change the toolbar manager's collections. When they do, they
 * also add or remove the matching entries in bm and bl. CreateView and RecreateView build a 2D or
 * 3D child window according to the ViewMan subtype, set foils on its view map and register it with
 * the Document. The list boxes dj and dn keep the newest text at index 0, and their toolbar
 * buttons are enabled only while they hold items. Plug-in tool events are packed into
 * MDIParentToolEventHandlerArgs and fired through the application, and InitializeApplication
 * registers file loaders, writers and document event handlers.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;

using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinTabbedMdi;

using Brivelin.CyAEC;
using Brivelin.CyCatalog;
using Brivelin.CyCore;
using Brivelin.CyCore.Commands;
using Brivelin.CyCore.Data;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Export;
using Brivelin.CyCore.Serialization;
using Brivelin.CyCore.Hull;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Views;
using Brivelin.DalbeNia.Forms;
using Brivelin.DalbeNia.Panes;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.CyMath.LinearAlgebra.Matrix;
using Brivelin.CyMath.LinearAlgebra.Vector;
using Brivelin.CyMath.Numerics.Roots;
using Brivelin.CyMath.Primitive;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.IO.Storage;
using Brivelin.CyVisu.Base;

namespace Brivelin.ZenlaFen {
    // =======================================================================
    //  class MDIParent
    // =======================================================================
    public partial class MDIParent : Form, IMDIParent {
        #region properties ......................................................................

        /// <summary>
        /// Get-only auto-property: it can be assigned only in a constructor or property initializer
        /// of MDIParent, so it cannot change after construction.
        /// </summary>
        internal bool IsInitialized { get; }

        #endregion
        #region toolbar tools ...................................................................

        // -----------------------------------------------------------------------------------------
        public void ToolbarRemoveTool(ApplicationToolbars toolBar, Guid toolGuid) {
            // Records whether this call started the toolbar manager's batch update, so the finally
            // block ends only an update it began and leaves a caller's outer update open.
            bool beganUpdate = false;
            // The Guid check sits outside the try, so this exception reaches the caller instead of
            // being logged and swallowed by the catch below.
            if (toolGuid == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8111));
            }
            try {
                // Every return inside the try still passes through the finally block below, so
                // EndUpdate runs on each exit path when this method began the update.
                if (!MainToolbarsManager.IsUpdating) {
                    MainToolbarsManager.BeginUpdate();
                    beganUpdate = true;
                }
                // Tools are keyed by the Guid's default string form, so the lookup succeeds only
                // if the tool was added under this same string.
                string toolKey = toolGuid.ToString();
                UltraToolbar toolbar = null;
                // An ApplicationToolbars value outside these three cases leaves toolbar null, and
                // the method returns without changing anything.
                switch (toolBar) {
                    case ApplicationToolbars.Standard:
                        toolbar = MainToolbarsManager.Toolbars[A.TX.L(8039)];
                        break;
                    case ApplicationToolbars.View:
                        toolbar = MainToolbarsManager.Toolbars[A.TX.L(8056)];
                        break;
                    case ApplicationToolbars.PlugIn:
                        toolbar = MainToolbarsManager.Toolbars[A.TX.L(8069)];
                        break;
                }
                // A missing toolbar or tool is not an error: the method returns, and the finally
                // block still ends the update.
                if (toolbar == null) {
                    return;
                }
                ToolBase tool = toolbar.Tools[toolKey];
                if (tool == null) {
                    return;
                }
                // The tool is taken out of the toolbar first and then out of the manager's own
                // Tools collection, so neither keeps it under this key.
                toolbar.Tools.Remove(tool);
                MainToolbarsManager.Tools.Remove(tool);
                // Drops the bm entry whose key equals the tool key and whose ToolsData.ToolID
                // string also matches; entries with a null key or a null value are skipped.
                foreach (KeyValuePair<string, ToolsData> entry in bm) {
                    if (entry.Key == null || entry.Key != tool.Key) {
                        continue;
                    }
                    ToolsData toolsData = entry.Value;
                    if (toolsData != null && toolsData.ToolID.ToString() == tool.Key) {
                        // The loop stops right after Remove, so enumeration does not go on over
                        // the collection it has just changed.
                        bm.Remove(entry);
                        break;
                    }
                }
            } catch (Exception exc) {
                // Failures inside the try are logged and swallowed, so the caller gets no
                // exception for them.
                Logging.Log(this, A.TX.L(8158), exc, LoggingType.Error);
            } finally {
                if (beganUpdate && MainToolbarsManager.IsUpdating) {
                    MainToolbarsManager.EndUpdate();
                }
            }
        }

        // -----------------------------------------------------------------------------------------
        public void ToolbarEnableTool(ApplicationToolbars toolBar, Guid toolGuid, bool enable) {
            // Same begin/end update pattern as ToolbarRemoveTool: the update is ended in finally
            // only if this call began it.
            bool beganUpdate = false;
            if (toolGuid == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8111));
            }
            try {
                if (!MainToolbarsManager.IsUpdating) {
                    MainToolbarsManager.BeginUpdate();
                    beganUpdate = true;
                }
                string toolKey = toolGuid.ToString();
                UltraToolbar toolbar = null;
                switch (toolBar) {
                    case ApplicationToolbars.Standard:
                        toolbar = MainToolbarsManager.Toolbars[A.TX.L(8039)];
                        break;
                    case ApplicationToolbars.View:
                        toolbar = MainToolbarsManager.Toolbars[A.TX.L(8056)];
                        break;
                    case ApplicationToolbars.PlugIn:
                        toolbar = MainToolbarsManager.Toolbars[A.TX.L(8069)];
                        break;
                }
                if (toolbar == null) {
                    return;
                }
                ToolBase tool = toolbar.Tools[toolKey];
                if (tool != null) {
                    // SharedProps applies the flag to the tool itself, so every placement of it
                    // follows. An unknown key is ignored.
                    tool.SharedProps.Enabled = enable;
                }
            } catch (Exception exc) {
                Logging.Log(this, A.TX.L(8193), exc, LoggingType.Error);
            } finally {
                if (beganUpdate && MainToolbarsManager.IsUpdating) {
                    MainToolbarsManager.EndUpdate();
                }
            }
        }

        #endregion
        #region plug-in menubar .................................................................

        // -----------------------------------------------------------------------------------------
        public void PlugInMenubarAddMenu(Guid menuID, string menuText, Image menuImage) {
            // Guid.Empty is refused before any lookup, because each menu tool is keyed by the
            // string form of its ID.
            if (menuID == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8228), A.TX.L(8287));
            }
            if (string.IsNullOrEmpty(menuText)) {
                throw new BaseArgumentException(A.TX.L(8300), A.TX.L(8341));
            }
            // Adding an ID that is already in bl does nothing: the existing menu keeps its text
            // and image.
            foreach (HX menu in bl) {
                if (menu.ff == menuID) {
                    return;
                }
            }

            PopupMenuTool menuTool = new PopupMenuTool(menuID.ToString());
            menuTool.DropDownArrowStyle = DropDownArrowStyle.None;
            Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
            menuTool.SharedProps.AppearancesSmall.Appearance = appearance;
            menuTool.SharedProps.Caption = menuText;
            menuTool.SharedProps.CustomizerCaption = menuText;
            // With an image the menu shows image and text; a null image gives a text-only menu.
            if (menuImage != null) {
                appearance.Image = menuImage;
                menuTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
            } else {
                menuTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
            }
            // The tool goes into the manager's Tools before cn.Tools.AddTool. AddTool is given
            // only the key, so it needs a tool with that key to exist in the manager already.
            MainToolbarsManager.Tools.Add(menuTool);
            cn.Tools.AddTool(menuTool.Key);
            // bl is the list the other menu-bar methods search. A menu not recorded here cannot
            // later get entries, be removed or have entries enabled through them.
            bl.Add(new HX(menuID, menuText, menuTool));
        }

        // -----------------------------------------------------------------------------------------
        public void PlugInMenubarRemoveMenu(Guid menuID) {
            if (menuID == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8228), A.TX.L(8287));
            }
            // Matches the stored tool's key against the ID string rather than comparing Guids. For
            // a menu made by PlugInMenubarAddMenu the two agree, because its tool was created with
            // menuID.ToString().
            string menuKey = menuID.ToString();
            foreach (HX menu in bl) {
                if (menuKey == menu.fh.Key) {
                    cn.Tools.Remove(menu.fh);
                    MainToolbarsManager.Tools.Remove(menu.fh);
                    // Returning right after bl.Remove ends the foreach before it steps on the
                    // changed list. An unknown ID changes nothing.
                    bl.Remove(menu);
                    return;
                }
            }
        }

        // -----------------------------------------------------------------------------------------
        public void PlugInMenubarAddMenuEntries(Guid menuID, ImageList entryImages, MenuEntryList menuEntryList) {
            if (menuID == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8228), A.TX.L(8287));
            }
            if (entryImages == null) {
                throw new BaseArgumentNullException(A.TX.L(8358));
            }
            if (menuEntryList == null) {
                throw new BaseArgumentNullException(A.TX.L(8381));
            }
            // Finds the target menu in bl by Guid. If there is none, or its tool is not a
            // PopupMenuTool, nothing is added and no error is raised.
            HX targetMenu = null;
            foreach (HX menu in bl) {
                if (menuID == menu.ff) {
                    targetMenu = menu;
                    break;
                }
            }
            if (targetMenu == null) {
                return;
            }
            PopupMenuTool popupMenu = targetMenu.fh as PopupMenuTool;
            if (popupMenu == null) {
                return;
            }
            // L is called with the entry, the image list and targetMenu.fi. A null return skips
            // that entry, and the remaining entries are still added.
            foreach (MenuEntry menuEntry in menuEntryList) {
                ToolBase entryTool = L(menuEntry, entryImages, targetMenu.fi);
                if (entryTool == null) {
                    continue;
                }
                // AddTool places an instance by key, and IsFirstInGroup is then set on that
                // instance through popupMenu.Tools. Grouping belongs to the placement within this
                // menu, not to the shared tool.
                popupMenu.Tools.AddTool(entryTool.Key);
                ToolBase instanceTool = popupMenu.Tools[entryTool.Key];
                if (instanceTool != null && instanceTool.InstanceProps != null) {
                    instanceTool.InstanceProps.IsFirstInGroup = menuEntry.FirstInGroup;
                }
            }
        }

        // -----------------------------------------------------------------------------------------
        public void PlugInMenubarRemoveEntry(Guid menuID, Guid menuEntryID) {
            if (menuID == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8228), A.TX.L(8287));
            }
            if (menuEntryID == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8228), A.TX.L(8408));
            }
            string menuKey = menuID.ToString();
            // Menus are matched by tool key and entries by the string form of menuEntryID. Both
            // loops stop at the first match.
            foreach (HX menu in bl) {
                if (menuKey != menu.fh.Key) {
                    continue;
                }
                string entryKey = menuEntryID.ToString();
                foreach (KeyValuePair<ToolBase, MenuEntry> entry in menu.fi) {
                    ToolBase entryTool = entry.Key;
                    if (entryTool.Key == entryKey) {
                        // The entry is detached from its owning popup, when the owner is one,
                        // before the manager's tool is removed.
                        PopupMenuTool owner = entryTool.Owner as PopupMenuTool;
                        if (owner != null) {
                            owner.Tools.Remove(entryTool);
                        }
                        MainToolbarsManager.Tools.Remove(entryTool);
                        // Returns right after changing menu.fi so that neither loop continues. An
                        // unmatched menu or entry leaves everything as it is.
                        menu.fi.Remove(entry);
                        return;
                    }
                }
            }
        }

        // -----------------------------------------------------------------------------------------
        public void PlugInMenubarEnableEntry(Guid menuID, Guid menuEntryID, bool enable) {
            if (menuID == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8228), A.TX.L(8287));
            }
            if (menuEntryID == Guid.Empty) {
                throw new BaseArgumentException(A.TX.L(8228), A.TX.L(8408));
            }
            string menuKey = menuID.ToString();
            foreach (HX menu in bl) {
                if (menuKey != menu.fh.Key) {
                    continue;
                }
                string entryKey = menuEntryID.ToString();
                foreach (KeyValuePair<ToolBase, MenuEntry> entry in menu.fi) {
                    ToolBase entryTool = entry.Key;
                    if (entryTool.Key == entryKey) {
                        // Enabled is set through SharedProps, so it affects the tool wherever it
                        // is placed. The first matching entry is the only one changed.
                        entryTool.SharedProps.Enabled = enable;
                        return;
                    }
                }
            }
        }

        #endregion
        #region views ...........................................................................

        // -----------------------------------------------------------------------------------------
        public void ActivateToolboxItemDocViewer() {
            try {
                // Only the exception message is logged, and the error is not passed on to the
                // caller.
                ActivateToolboxItem(bs);
            } catch (Exception exc) {
                Logging.Log(this, A.TX.L(8431), exc.Message, LoggingType.Error);
            }
        }

        // -----------------------------------------------------------------------------------------
        public IView CreateView(Document document, ViewMan viewMan, BFoil activeFoil, bool fullscreen) {
            // Any null argument gives null, with nothing created or registered.
            if (document == null || viewMan == null || activeFoil == null) {
                return null;
            }
            MDIChild view = null;
            BView viewFoil = null;

            // The ViewMan subtype picks the window: ViewMan2D gives View2D, and ViewMan3D gives
            // View3D or View3DFullscreen. Any other subtype leaves view null.
            ViewMan2D viewMan2D = viewMan as ViewMan2D;
            if (viewMan2D != null) {
                view = new View2D(this, document, viewMan2D);
                BasePropertiesCollList propertiesList = new BasePropertiesCollList(null, 1);
                // The constructor flag tells the properties whether this is a section view; it is
                // true when viewMan2D is a ViewManSection.
                View2DProperties viewProperties = new View2DProperties(viewMan2D is ViewManSection);
                viewProperties.ObjectName = view.GetViewTitle();
                viewProperties.Scale = viewMan2D.Scale;
                // Three bits of RepresentationFlags map to three options: 1 to exact 3D objects, 2
                // to contour 3D objects and 4 to section hidden line. For example, flags 5 (1+4)
                // set Exact3DObjects and SectionHiddenLine true and Contour3DObjects false.
                viewProperties.Exact3DObjects = ((int)viewMan2D.RepresentationFlags & 1) == 1;
                viewProperties.Contour3DObjects = ((int)viewMan2D.RepresentationFlags & 2) == 2;
                viewProperties.SectionHiddenLine = ((int)viewMan2D.RepresentationFlags & 4) == 4;
                ViewManSection viewManSection = viewMan2D as ViewManSection;
                if (viewManSection != null) {
                    viewProperties.SectionView = true;
                    viewProperties.ClipLineProps = viewManSection.ClipLineProps;
                    viewProperties.ClipFillProps = viewManSection.ClipDefaultFillProps;
                }
                propertiesList.Add(viewProperties);
                viewFoil = new BView2D(view, document, view.ViewName, new WorkingPlane(activeFoil.WorkingPlane), propertiesList);
            }

            ViewMan3D viewMan3D = viewMan as ViewMan3D;
            if (viewMan3D != null) {
                if (fullscreen) {
                    view = new View3DFullscreen(this, document, viewMan3D);
                } else {
                    view = new View3D(this, document, viewMan3D);
                }
                BasePropertiesCollList propertiesList = new BasePropertiesCollList(null, 3);
                View3DProperties viewProperties = new View3DProperties();
                viewProperties.ObjectName = view.GetViewTitle();
                propertiesList.Add(viewProperties);
                // Besides its own View3DProperties, a 3D view's properties list holds the
                // application-wide view, snap, sun-and-moon, raytrace and walkthrough settings
                // objects.
                propertiesList.Add(Brivelin.CyCore.Application.VisuSettings.View);
                propertiesList.Add(Brivelin.CyCore.Application.VisuSettings.Snap3d);
                propertiesList.Add(Brivelin.CyCore.Application.VisuSettings.SunAndMoon);
                propertiesList.Add(Brivelin.CyCore.Application.VisuSettings.Raytrace);
                propertiesList.Add(Brivelin.CyCore.Application.VisuSettings.Walkthrough);
                viewFoil = new BView3D(view, document, view.ViewName, new WorkingPlane(activeFoil.WorkingPlane), propertiesList);
            }

            // A ViewMan that is neither 2D nor 3D returns null here, before the document is
            // touched.
            if (view == null) {
                return null;
            }
            // Both foils are set on the view map, InsertAllObjects is called on viewMan, and then
            // the document receives the view manager, the view and the view foil.
            view.ViewMap.ActiveFoil = activeFoil;
            view.ViewMap.ViewFoil = viewFoil;
            viewMan.InsertAllObjects();
            document.AddViewMan(viewMan);
            document.Views.Add(view);
            document.AddFoil(viewFoil, true);

            if (fullscreen) {
                // The new view has not been shown yet, so ActiveMdiChild is still the previously
                // active child. Its viewpoint, background, colours, display mode, lighting and
                // projection are copied to the fullscreen view.
                View3D activeView3D = ActiveMdiChild as View3D;
                if (activeView3D != null) {
                    ViewMap3D sourceMap = activeView3D.ViewMap as ViewMap3D;
                    ViewMap3D targetMap = view.ViewMap as ViewMap3D;
                    if (sourceMap != null && targetMap != null) {
                        BViewPoint viewPoint = sourceMap.ExtractViewPoint();
                        targetMap.SetViewpoint(viewPoint);
                        targetMap.Renderer.BackgroundColor = sourceMap.Renderer.BackgroundColor;
                        targetMap.Renderer.BackgroundImage = sourceMap.Renderer.BackgroundImage;
                        targetMap.Renderer.BackgroundMode = sourceMap.Renderer.BackgroundMode;
                        targetMap.Renderer.TopColor = sourceMap.Renderer.TopColor;
                        targetMap.Renderer.HighColor = sourceMap.Renderer.HighColor;
                        targetMap.Renderer.LowColor = sourceMap.Renderer.LowColor;
                        targetMap.Renderer.BottomColor = sourceMap.Renderer.BottomColor;
                        targetMap.Renderer.DisplayMode = sourceMap.Renderer.DisplayMode;
                        targetMap.InternalLightsOn = sourceMap.InternalLightsOn;
                        targetMap.IsOrtho = sourceMap.IsOrtho;
                    }
                }
                // The fullscreen window covers the whole screen that holds this form's client
                // area, with the primary screen as the fallback.
                Screen screen = Screen.FromRectangle(RectangleToScreen(ClientRectangle));
                if (screen == null) {
                    screen = Screen.PrimaryScreen;
                }
                Rectangle bounds = screen.Bounds;
                view.Location = new Point(bounds.Left, bounds.Top);
                view.Size = new Size(bounds.Width, bounds.Height);
                // ShowDialog is modal and returns only after the fullscreen view closes, so
                // CreateView returns later in that case. A normal view is shown modelessly and
                // returned at once.
                view.ShowDialog();
            } else {
                view.Show();
            }
            return view;
        }

        // -----------------------------------------------------------------------------------------
        public IView RecreateView(Document document, ViewMan viewMan, Guid viewGuid, CyFormProps formProps, Guid activeFoilGuid, BView viewFoil) {
            // Unlike CreateView, the caller supplies an existing view foil, and the view is
            // rebuilt with its saved Guid and form properties.
            if (document == null || viewMan == null || viewFoil == null) {
                return null;
            }
            MDIChild view = null;
            ViewMan2D viewMan2D = viewMan as ViewMan2D;
            if (viewMan2D != null) {
                view = new View2D(this, document, viewMan2D, viewGuid, formProps);
            }
            ViewMan3D viewMan3D = viewMan as ViewMan3D;
            if (viewMan3D != null) {
                view = new View3D(this, document, viewMan3D, viewGuid, formProps);
            }
            // Any ViewMan other than 2D or 3D gives null.
            if (view == null) {
                return null;
            }

            // The active foil is looked up by Guid. If it is not found, the first selectable BFoil
            // in the document group's object list is used, and if there is none, ActiveFoil is set
            // to null.
            BFoil activeFoil = document.FindBaseObjectByGuid(activeFoilGuid) as BFoil;
            if (activeFoil == null) {
                foreach (object baseObject in document.DocumentGroup.BaseObjectList) {
                    BFoil foil = baseObject as BFoil;
                    if (foil != null && foil.IsSelectable) {
                        activeFoil = foil;
                        break;
                    }
                }
            }
            view.ViewMap.ActiveFoil = activeFoil;
            view.ViewMap.ViewFoil = viewFoil;
            // Only document.Views receives the view; unlike CreateView, this method does not call
            // InsertAllObjects, AddViewMan or AddFoil.
            document.Views.Add(view);
            // Without saved form properties the view is shown; with saved properties it is shown
            // only when Visible is true.
            if (formProps == null || formProps.Visible) {
                view.Show();
            }
            return view;
        }

        // -----------------------------------------------------------------------------------------
        public void CloseView(IView view) {
            // Compares the view by reference against every MDI child and closes each match. A view
            // that is not an MDI child of this form is ignored.
            foreach (Form child in MdiChildren) {
                if (ReferenceEquals(child, view)) {
                    child.Close();
                }
            }
        }

        // -----------------------------------------------------------------------------------------
        public void AddCustomView(CyBaseChild childView) {
            // Each item in az is cast to CyBaseChild. A view already in az is made visible and
            // brought to the front rather than added twice.
            foreach (object item in az) {
                CyBaseChild customView = (CyBaseChild)item;
                if (customView == childView) {
                    customView.Visible = true;
                    customView.BringToFront();
                    return;
                }
            }
            // A new view is recorded in az before it is shown.
            az.Add(childView);
            childView.Show();
        }

        // -----------------------------------------------------------------------------------------
        public void RemoveCustomView(CyBaseChild childView) {
            // Only a view found in az is closed; any other view is left open.
            foreach (object item in az) {
                CyBaseChild customView = (CyBaseChild)item;
                if (customView == childView) {
                    customView.Close();
                    return;
                }
            }
        }

        #endregion
        #region undo / redo .....................................................................

        // -----------------------------------------------------------------------------------------
        public void AddToUndoListBox(string undoText) {
            // The newest text goes to index 0, so the top of the list is the most recent step. A
            // null text adds nothing but still enables the Undo button.
            if (undoText != null) {
                dj.Items.Insert(0, undoText);
            }
            EnableUndoButton(true);
        }

        // -----------------------------------------------------------------------------------------
        public void AddToRedoListBox(string redoText) {
            // Same rule as the undo list: newest first, and a null text still enables the Redo
            // button.
            if (redoText != null) {
                dn.Items.Insert(0, redoText);
            }
            EnableRedoButton(true);
        }

        // -----------------------------------------------------------------------------------------
        public void RemoveFromUndoListBox(int index) {
            // A negative index skips removal, but the count check still runs, so the button is
            // disabled whenever the list ends up empty. An index at or beyond Count makes RemoveAt
            // throw.
            if (index >= 0) {
                dj.Items.RemoveAt(index);
            }
            if (dj.Items.Count == 0) {
                EnableUndoButton(false);
            }
        }

        // -----------------------------------------------------------------------------------------
        public void RemoveFromRedoListBox(int index) {
            // Same rule as RemoveFromUndoListBox, applied to dn and the Redo button.
            if (index >= 0) {
                dn.Items.RemoveAt(index);
            }
            if (dn.Items.Count == 0) {
                EnableRedoButton(false);
            }
        }

        // -----------------------------------------------------------------------------------------
        public void ClearUndoListBox() {
            // The list is empty after Clear, so the Undo button is always disabled here.
            dj.Items.Clear();
            EnableUndoButton(false);
        }

        // -----------------------------------------------------------------------------------------
        public void ClearRedoListBox() {
            dn.Items.Clear();
            EnableRedoButton(false);
        }

        // -----------------------------------------------------------------------------------------
        public void EnableUndoButton(bool enabled) {
            // Called by the add, remove and clear methods above, so the Undo button's state
            // follows whether dj holds items.
            MainToolbarsManager.Tools[A.TX.L(8444)].SharedProps.Enabled = enabled;
        }

        // -----------------------------------------------------------------------------------------
        public void EnableRedoButton(bool enabled) {
            // Called by the redo add, remove and clear methods, so the Redo button's state follows
            // whether dn holds items.
            MainToolbarsManager.Tools[A.TX.L(8453)].SharedProps.Enabled = enabled;
        }

        #endregion
        #region plug-in tool events .............................................................

        // -----------------------------------------------------------------------------------------
        private object OnPlugInToolMouseDown(ToolBase tool, MouseButtons button) {
            try {
                // Wraps the tool and button in args typed MouseDown and fires them through the
                // application. It returns whatever resultObject holds afterwards, and any
                // exception from the firing is swallowed and gives null.
                MDIParentToolEventHandlerArgs args = new MDIParentToolEventHandlerArgs(tool, button, eMDIParentToolEventHandlerTyp.MouseDown);
                Brivelin.CyCore.Application.FireMDIParentTool(args);
                return args.resultObject;
            } catch {
                return null;
            }
        }

        // -----------------------------------------------------------------------------------------
        private object OnPlugInToolMouseUp(ToolBase tool, MouseButtons button) {
            try {
                // Same pattern as the MouseDown handler, with the MouseUp event type.
                MDIParentToolEventHandlerArgs args = new MDIParentToolEventHandlerArgs(tool, button, eMDIParentToolEventHandlerTyp.MouseUp);
                Brivelin.CyCore.Application.FireMDIParentTool(args);
                return args.resultObject;
            } catch {
                return null;
            }
        }

        // -----------------------------------------------------------------------------------------
        private object OnPlugInToolMouseClick(ToolBase tool, MouseButtons button) {
            try {
                // Same pattern as the MouseDown handler, with the MouseClick event type.
                MDIParentToolEventHandlerArgs args = new MDIParentToolEventHandlerArgs(tool, button, eMDIParentToolEventHandlerTyp.MouseClick);
                Brivelin.CyCore.Application.FireMDIParentTool(args);
                return args.resultObject;
            } catch {
                return null;
            }
        }

        // -----------------------------------------------------------------------------------------
        private object OnPlugInToolClick(ToolBase tool) {
            try {
                // ToolClick carries MouseButtons.None because no mouse button is passed in;
                // otherwise it follows the same pattern as the mouse handlers.
                MDIParentToolEventHandlerArgs args = new MDIParentToolEventHandlerArgs(tool, MouseButtons.None, eMDIParentToolEventHandlerTyp.ToolClick);
                Brivelin.CyCore.Application.FireMDIParentTool(args);
                return args.resultObject;
            } catch {
                return null;
            }
        }

        #endregion
        #region initialization ..................................................................

        // -----------------------------------------------------------------------------------------
        private void InitializeApplication() {
            // The application's MDIParent reference is set first, before any loader, writer or AEC
            // initialization runs.
            Brivelin.CyCore.Application.MDIParent = this;

            // Loaders and writers are added per CyFileType: documents get both, symbols and report
            // templates get a loader, and reports get a writer built with a new ReportData.
            IORegister documentRegister = IOManager.IORegistry[CyFileType.Document];
            documentRegister.Loaders.Add(new DocumentLoader());
            documentRegister.Writers.Add(new DocumentWriter());
            IOManager.IORegistry[CyFileType.Symbol].Loaders.Add(new SymbolLoader());
            IOManager.IORegistry[CyFileType.Report].Writers.Add(new ReportWriter(new ReportData()));
            IOManager.IORegistry[CyFileType.ReportTemplate].Loaders.Add(new ReportTemplateLoader());

            AECManager.Initialize();

            // L and F are subscribed with +=, so each call to this method adds another
            // subscription to DocumentLoaded and DocumentWritten.
            Brivelin.CyCore.Application.DocManager.DocumentLoaded += new DocumentEventHandler(L);
            Brivelin.CyCore.Application.DocManager.DocumentWritten += new DocumentEventHandler(F);
        }

        #endregion
    }
}
