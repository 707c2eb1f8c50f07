using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Tools.MultiCopy;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Files;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Resources;


namespace Torvolio.CyCore
{
    /// <summary>
    /// Summary description for Base View.
    /// </summary>
    public abstract class ViewMapGeo : IViewMapGeo, IViewMap
    {
        #region Constants

        // the current zoomfactor
        protected const double zoomFactor = 1.4;

        // the pan step
        protected const int panStep = 10;        

        // the drag threshold
        protected const double dragThreshold = 3d;

        /// <summary>
        /// The menu ID an edit tool's click handler gets when it is started from a view's context
        /// menu (the selected object is the one to edit).
        /// </summary>
        public static readonly Guid EditToolContextMenuID = new Guid("5d0c2a4e-8b7f-4c61-9a53-1e2f6b8d4c07");

        /// <summary>
        /// The menu ID a tool's click handler gets when it is started by its key in
        /// <see cref="RegisteredShortcuts"/>.
        /// </summary>
        public static readonly Guid RegisteredShortcutMenuID = new Guid("a3e81f60-2c4d-4b9e-8f17-6d5b0c9e2a31");

        /// <summary>
        /// Keys that start a tool in a view while no tool runs.
        /// </summary>
        public static readonly Dictionary<System.Windows.Forms.Keys, Torvolio.CyCore.PlugIn.ToolsData> RegisteredShortcuts =
            new Dictionary<System.Windows.Forms.Keys, Torvolio.CyCore.PlugIn.ToolsData>();

        #endregion

        #region Constructors

        /// <summary>
        ///創建 ViewMapGeo
        /// </summary>
        /// <param name="view">所要連結的 View。</param>
        /// <param name="viewMan">所要連結的 View Manager。</param>
        public ViewMapGeo(IView view, ViewManGeo viewMan)
        {
            // initialize view
            this.view = view;
            // viewForm is null when the view is not a Form. Drop insertion and focusing then need
            // it, so it must be a Form for those.
            this.viewForm = this.view as Form;

            // initialize view manager
            this.viewMan = viewMan;
            // The map registers itself with the view manager on construction and is removed only
            // in OnClosed.
            this.viewMan.Add(this);

            cursorCleared = true;
            currentMousePos = new Point(0, 0);
            lastPointDrawn = new Vector3(0, 0, 0);
        }

        #endregion

        #region Abstract Methods

        /// <summary>
        /// This method initializes the view map.
        /// This includes setting the world scale and other administration information.
        /// </summary>
        /// <param name="wcMin"></param>
        /// <param name="wcMax"></param>
        public abstract void InitViewMap(Vector3 wcMin, Vector3 wcMax);

        /// <summary>
        /// Gets the world coordinates correspondend with the display position in the window.
        /// </summary>
        /// <param name="pix_point">the display position</param>
        /// <returns>the world coordinates</returns>
        public abstract Vector3 DCtoWC(Point pixPoint);

        /// <summary>
        /// Gets the display position in the window relative to the corresponding world coordinate.
        /// </summary>
        /// <param name="world_point">the world coordinates</param>
        /// <returns>the display position</returns>
        public abstract Point WCtoDC(Vector3 worldPoint);

        /// <summary>
        /// Calculates and sets the <see cref="CurrentViewRay"/> property for the 
        /// specified screen x and screen y coordinates
        /// </summary>
        /// <param name="pixPoint"></param>
        public abstract Ray GetViewRay(Point pixPoint);

        public abstract Ray GetViewRay(Vector3 worldPoint);

        /// <summary>
        /// This method is called when the proportion of the view should be adjusted in response to changes
        /// in zoom and pan.
        /// </summary>
        public abstract void UpdateView(ViewUpdateReason reason, IViewMap viewMap);

        /// <summary>
        /// This method is called when the proportion of the view should be adjusted in response to changes
        /// in zoom and pan.
        /// </summary>
        public abstract void UpdateView(ViewUpdateReason reason, IViewMap viewMap, System.Drawing.Graphics graphics);

        /// <summary>
        /// This method handles the repainting of the view of this view map.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public abstract void OnPaint(object sender, PaintEventArgs e);

        /// <summary>
        /// Called when the associated view size has been changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public abstract void OnSizeChanged(object sender, EventArgs e);

        /// <summary>
        /// Seek planes, baseobjects and baseobject edges at the given point
        /// and return the point. After successful execution the returned 
        /// snap info contains the base object and/or the unsnapped ray.
        /// </summary>
        /// <param name="wcPoint"></param>
        /// <returns></returns>
        public abstract bool Snap(Vector3 point, SnapInfo snapInfo);

        /// <summary>
        /// Selects all objects located at the passed point.
        /// <returns>
        /// True, if one or more objects selected otherwise false
        /// </returns>
        /// </summary>
        /// <param name="point">2d position in the view</param>
        /// <param name="selectedObjects"></param>
        public abstract bool SelectByPoint(Vector3 point, SelectionList selectedObjects);

        public abstract IMaterial MaterialUnderCursor(Point point, ref Transform3D texTrans);

        /// <summary>
        /// Gets a custom defined bitmap fot the view.
        /// </summary>
        /// <param name="width"></param>
        /// <param name="height"></param>
        /// <returns></returns>
        public abstract Image GetImage(int width, int height);

        /// <summary>
        /// Called if the zoom factor should be changed.
        /// </summary>
        /// <param name="factor"></param>
        /// <param name="immediateUpdate"></param>
        public abstract void ZoomFactor(double factor, bool immediateUpdate);

        /// <summary>
        /// Sets the zoom of the current view in a way that all
        /// visible objects are shown.
        /// </summary>
        public abstract void ShowAll();

        /// <summary>
        /// Called from PanLeft or PanRight as soon as "panX" is calculated.
        /// </summary>
        /// <param name="panStep"></param>
        /// <param name="immediateUpdate"></param>
        public abstract void PanStepX(int panStep, bool immediateUpdate);

        /// <summary>
        /// Called from PanUp or PanDown as soon as "panY" is calculated.
        /// </summary>
        /// <param name="panStep"></param>
        /// <param name="immediateUpdate"></param>
        public abstract void PanStepY(int panStep, bool immediateUpdate);

        #endregion

        #region Variables and properties

        public virtual void Print()
        {
        }

        protected Point currentMousePos;

        protected IView view;
        protected ViewManGeo viewMan;

        // the last processed position (cross position)
        protected Vector3 lastPointDrawn;

        // the active foil
        protected BFoil activeFoil;

        /// <summary>
        /// <b>True</b> if the cursor is not defined, otherwise <b>false</b>
        /// </summary>
        protected bool cursorCleared;

        // information about the current snap and ray
        protected SnapInfo cursorSnapInfo;

        // the containing form
        protected Form viewForm;

        // view that displays the view map (in case of 2D views it is a BView)
        protected BView viewFoil;

        protected bool dragStarting;
        protected Point mousePos;

        // the drag informations of the objects showing their drag points
        protected Dictionary<Guid, DragInformationList> objDragInfos = new Dictionary<Guid, DragInformationList>();

        #endregion

        #region OnMouse methods

        /// <summary>
        /// Called when the mouse enters the view.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnMouseEnter(Object sender, EventArgs e)
        {
            this.ToolStack.OnMouseEnter(sender, e, this);
        }

        /// <summary>
        /// Called when the mouse leaves the view.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnMouseLeave(Object sender, EventArgs e)
        {
            this.ToolStack.OnMouseLeave(sender, e, this);
        }
        
        /// <summary>
        /// Called, when the mouse is moved.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnMouseMove(object sender, MouseEventArgs e)
        {
            var ToolStack = this.ToolStack;

            // Input is ignored while the view manager is disabled. The mouse position is then not
            // updated either, so the keyboard zooms at the cursor use the last accepted position.
            if (viewMan != null && !viewMan.ViewManagerEnabled)
                return;

            // Drag point feedback is updated before the tool handles the move. currentMousePos is
            // updated only afterwards, so during OnMouseMove the tools still see the previous
            // position in it.
            ShowSelectedDragPoint(sender, e);

            ToolStack.OnMouseMove(sender, e, this);

            currentMousePos.X = e.X;
            currentMousePos.Y = e.Y;  
        }

        protected virtual void ShowSelectedDragPoint(Object sender, MouseEventArgs e)
        {
        }

        public virtual void RefreshDragInfoMouseDown(Object sender, MouseEventArgs e)
        {
        }

        /// <summary>
        /// Called when the user presses the left mouse button.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnMouseDown(Object sender, MouseEventArgs e)
        {            
            var ToolStack = this.ToolStack;

            if (viewMan != null)
            {
                if (!viewMan.ViewManagerEnabled)
                    return;
            }

            // With no active tool, the left button starts a multi-select tool and the middle
            // button a rectangle-select tool with panning. Both are pushed before OnMouseDown is
            // forwarded, so the new tool gets this same click.
            if (ToolStack.IsEmpty)
            {
                if (e.Button == MouseButtons.Left || e.Button == MouseButtons.Middle)
                {
                    if (e.Button == MouseButtons.Left)
                        ToolStack.Push(new ToolSelect(view.Document, ToolSelect.BehaviourFlags.MultiSelect), true);
                    else if (e.Button == MouseButtons.Middle)
                        ToolStack.Push(new ToolSelect(view.Document, ToolSelect.BehaviourFlags.RectSelect | ToolSelect.BehaviourFlags.PanMode), true);
                }
            }

			// Forwarded for every button, including right clicks on an empty tool stack.
			ToolStack.OnMouseDown(sender, e, this);
        }

        /// <summary>
        /// Called when the mouse button is released.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <param name="contextMenu"></param>
        public virtual void OnMouseUp(Object sender, MouseEventArgs e, ContextMenu contextMenu)
        {
            if (viewMan != null)
            {
                if (!viewMan.ViewManagerEnabled)
                    return;
            }

            // Only the right button builds a menu. The caller owns contextMenu and shows it; items
            // are appended after any entries it already holds.
            if (e.Button == MouseButtons.Right)
            {
                if (contextMenu != null)
                {
                    ICustomTaskProvider provider = viewFoil as ICustomTaskProvider;
                    if (provider != null)
                    {
                        CustomTaskList customTasks = new CustomTaskList();

                        // get the menu entries provided by the affected object
                        if (provider.AddCustomTasks(customTasks))
                        {
                            // retrieve the enumerator
                            foreach (CustomTask tmpCT in customTasks)
                                contextMenu.MenuItems.Add(new MenuItem(tmpCT.Text, tmpCT.OnClick, tmpCT.Shortcut));

                            // add a separator
                            contextMenu.MenuItems.Add("-");
                        }
                    }

                    Menu.MenuItemCollection menuItemCollection = contextMenu.MenuItems;
                    // With a selection, the view entries go into a "selected objects" submenu;
                    // otherwise they sit at the top level.
                    if (view.Document.SelectedObjects.Count > 0)
                    {
                        MenuItem menuSelected = new MenuItem(ResourceHelper.GetString("textSelectedObjects"));
                        contextMenu.MenuItems.Add(menuSelected);
                        menuItemCollection = menuSelected.MenuItems;
                    }
                    MenuItem viewItem = new MenuItem(ResourceHelper.GetString("textVisibility"), new EventHandler(OnCmdViewVisibilities), Shortcut.None);
                    int menuview1Index /*View*/= menuItemCollection.Add(viewItem);
                    viewItem = new MenuItem(ResourceHelper.GetString("textProperties"), new EventHandler(OnCmdViewProperties), Shortcut.None);
                    int menuview2Index = menuItemCollection.Add(viewItem);
                    viewItem = new MenuItem(ResourceHelper.GetString("textDelete"), new EventHandler(OnCmdViewDeleteObjects), Shortcut.None);
                    int menuview3Index = menuItemCollection.Add(viewItem);
                }
            }
        }

        /// <summary>
        /// Called when the user wheels the mouse.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnMouseWheel(object sender, MouseEventArgs e)
        {            
            ToolStack ToolStack = this.ToolStack;

            // A tool that captures the wheel gets it, unless Alt is held. Alt hands the wheel back
            // to the view zoom and pan below.
            if (ToolStack.IsEmpty == false)
            {
                if (ToolStack.Peek().IsProcessingMouseWheel)
                {
                    if ((Control.ModifierKeys & Keys.Alt) == 0)
                    {
                        ToolStack.OnMouseWheel(sender, e, this);
                        return;
                    }
                }
            }

            // Ctrl+Shift zooms around the point under the cursor, Ctrl alone zooms around the
            // view, Shift pans horizontally, and no modifier pans vertically. A positive Delta
            // (wheel away from the user) zooms in, pans left or pans up.
            if ((Control.ModifierKeys & Keys.Control) != 0)
            {
                if ((Control.ModifierKeys & Keys.Shift) != 0)
                {
                    var p = new Point(e.X, e.Y);
                    Vector3 pp = DCtoWC(p);
                    if (e.Delta > 0)
                        ZoomInAtCursorPos(pp);
                    else
                        ZoomOutAtCursorPos(pp);
                }
                else if (e.Delta > 0)
                    ZoomIn();
                else
                    ZoomOut();
            }
            else if ((Control.ModifierKeys & Keys.Shift) != 0)
            {
                if (e.Delta > 0)
                    PanLeft();
                else
                    PanRight();
            }
            else
            {
                if (e.Delta > 0)
                    PanUp();
                else
                    PanDown();
            }
        }

        public virtual void OnDoubleClick(Object sender, EventArgs e)
        {            
            ToolStack ToolStack = this.ToolStack;
            ToolStack.OnDoubleClick(sender, e, this);
        }

        #endregion

        #region OnKey Methods

        /// <summary>
        /// Called when processing keyboard input.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnKeyDown(object sender, KeyEventArgs e)
        {           
            ToolStack ToolStack = this.ToolStack;

            System.Windows.Forms.Keys keyData = e.KeyCode;

            switch (keyData)
            {
                case System.Windows.Forms.Keys.Home:
                    ZoomAll();
                    break;
                case System.Windows.Forms.Keys.Left:
                    PanLeft();
                    break;
                case System.Windows.Forms.Keys.Right:
                    PanRight();
                    break;
                case System.Windows.Forms.Keys.Up:
                    PanUp();
                    break;
                case System.Windows.Forms.Keys.Down:
                    PanDown();
                    break;
                // Escape goes to the active tool when there is one; otherwise it clears the
                // selection.
                case System.Windows.Forms.Keys.Escape:
                {
                    if (!ToolStack.IsEmpty)
                        ToolStack.OnKeyDown(sender, e, this);
                    else 
                        view.Document.SelectObjects(null, true);
                }
                break;
                case System.Windows.Forms.Keys.Add:
                case System.Windows.Forms.Keys.Oemplus:
                    ZoomIn();
                    break;
                case System.Windows.Forms.Keys.Subtract:
                case System.Windows.Forms.Keys.OemMinus:
                    ZoomOut();
                    break;
                // Numpad * and / zoom around the last mouse position seen by OnMouseMove,
                // converted to world coordinates.
                case System.Windows.Forms.Keys.Multiply:
                {
                    Vector3 p = DCtoWC(currentMousePos);
                    ZoomInAtCursorPos(p);
                    break;
                }
                case System.Windows.Forms.Keys.Divide:
                {
                    Vector3 p = DCtoWC(currentMousePos);
                    ZoomOutAtCursorPos(p);
                    break;
                }
                case System.Windows.Forms.Keys.NumPad0:
                    ZoomAll();
                    break;
                case System.Windows.Forms.Keys.NumPad4:
                    PanLeft();
                    break;
                case System.Windows.Forms.Keys.NumPad6:
                    PanRight();
                    break;
                case System.Windows.Forms.Keys.NumPad8:
                    PanUp();
                    break;
                case System.Windows.Forms.Keys.NumPad2:
                    PanDown();
                    break;
                // Keys that the view does not handle go to the tool stack, even when it is empty.
                default:
                {
                    Torvolio.CyCore.PlugIn.ToolsData shortcutTool;
                    if (ToolStack.IsEmpty && e.Modifiers == Keys.None && RegisteredShortcuts.TryGetValue(keyData, out shortcutTool) && shortcutTool.ToolClickHandler != null)
                        shortcutTool.ToolClickHandler(view, RegisteredShortcutMenuID);
                    else
                        ToolStack.OnKeyDown(sender, e, this);
                }
                break;
            }        
        }

        /// <summary>
        /// Called when the key goes up.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnKeyUp(object sender, KeyEventArgs e)
        {            
            ToolStack ToolStack = this.ToolStack;
            ToolStack.OnKeyUp(sender, e, this);
        }

        /// <summary>
        /// Handles the arrow keys to pan the view.
        /// Returns true if the key has been processed.
        /// </summary>
        /// <param name="keyData"></param>
        /// <returns></returns>
        public virtual bool ProcessDialogKey(Keys keyData)
        {            
            switch (keyData)
            {
                case System.Windows.Forms.Keys.Left:
                    PanLeft();
                    return true;
                case System.Windows.Forms.Keys.Right:
                    PanRight();
                    return true;
                case System.Windows.Forms.Keys.Up:
                    PanUp();
                    return true;
                case System.Windows.Forms.Keys.Down:
                    PanDown();
                    return true;
            }

            return false;
        }

        #endregion

        #region Further OnMouse methods for "IViewMapGeo"

        public virtual void OnDragDrop(Object sender, DragEventArgs e)
        {            
            var ToolStack = this.ToolStack;

            // The file name and type come from OnDragEnter, because the drop event itself is not
            // read. A drop without a resolved type is ignored.
            if (string.IsNullOrEmpty(lastDragFileName) || lastDragFileType == CyFileType.None)
                return;

            StartInsertionTool(lastDragFileName, lastDragFileType, e.KeyState);
        }

        public virtual void OnDragEnter(object sender, DragEventArgs e)
        {		
            string fileName = ViewMapGeo.GetDragDropFileName(e.Data);
            if (IsDropableFile(fileName))
                e.Effect = DragDropEffects.Copy;
            else
                e.Effect = DragDropEffects.None;
			
            // we always need the filename if we drop an object 
            if (string.IsNullOrEmpty(fileName))
            {
                lastDragFileName = null;
                lastDragFileType = CyFileType.None;
                return;
            }

            // always abort a inreactive placement tool first before start analyzing the files again
            // otherwise the previous found information is destroyed by another analysation
            var ToolStack = this.ToolStack;
            // A placement tool already active for a different file is aborted before the new file
            // is analysed, so its state is not mixed with the new one. The same file (compared
            // ignoring case) keeps its tool.
            if (!ToolStack.IsEmpty)
            {
                Type toolType = ToolStack.Peek().GetType();
                if (ToolPlaceObject.SpecializedToolTypes.ContainsValue(toolType))
                {
                    if (string.Compare(fileName, lastDragFileName, true) != 0)
                    {
                        Tool tool = ToolStack.Pop(Tool.Result.Abort);
                    }
                }
            }

            lastDragFileName = fileName;
            // The file type is resolved once on enter and reused on drop.
            lastDragFileType = IOManager.GetTypeOfFile(fileName);
        }

        public virtual void OnDragLeave(Object sender, EventArgs e)
        {
        }

        public virtual void OnDragOver(Object sender, DragEventArgs e)
        {
        }

        public virtual void OnDragGiveFeedback(Object sender, GiveFeedbackEventArgs e)
        {
        }

        public virtual void OnQueryContinueDrag(Object sender, QueryContinueDragEventArgs e)
        {            
        }

        #endregion

        #region Other Event Handlers

        public virtual void OnFormTimer(Object sender, EventArgs e)
        {
        }

        /// <summary>
        /// This method (is to be) implemented to provide a GDI+ based view.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnPrintPage(Object sender, PrintPageEventArgs e)
        {
            // cancel this print view (no default render procedure defined)
            e.Cancel = true;
        }

        #endregion

        #region Miscellaneous stuff

        // flags need to be cleard when mouse-up gets invalid in Drag&Drop process 
        protected string lastDragFileName;

        // we also need the resolved filetype
        protected CyFileType lastDragFileType;

        #endregion

        #region Timer handling methods

        public virtual void RotateViewLeft(Object sender, int elapsedTime)
        {          
        }
        public virtual void RotateViewRight(Object sender, int elapsedTime)
        {           
        }

        public virtual void RotateViewUp(Object sender, int elapsedTime)
        {            
        }
        public virtual void RotateViewDown(Object sender, int elapsedTime)
        {           
        }

        public virtual void MoveViewLeft(Object sender, int elapsedTime)
        {          
        }
        public virtual void MoveViewRight(Object sender, int elapsedTime)
        {          
        }

        public virtual void MoveViewUp(Object sender, int elapsedTime)
        {           
        }
        public virtual void MoveViewDown(Object sender, int elapsedTime)
        {           
        }

        public virtual void MoveViewForward(Object sender, int elapsedTime)
        {          
        }
        public virtual void MoveViewBack(Object sender, int elapsedTime)
        {          
        }

        /// <summary>
        /// Adds the entries for the selected objects to the context menu.
        /// </summary>
        /// <param name="contextMenu"></param>
        protected void CompleteContextMenu(ContextMenu contextMenu)
        {
            // The document is asked twice: once with init before the entries are built, and once
            // with createItem, which collects extra tasks appended at the end.
            CompleteContextMenuEventArgs ccme = new CompleteContextMenuEventArgs(CompleteContextMenuEventArgs.ContextMenuType.init);
            view.Document.CallCompleteContextMenu(ccme);

            // Separator first, then the entries for a single object or for several. A single
            // selection that is not a BaseObject returns early, so the createItem entries below
            // are skipped as well.
            if (view.Document.SelectedObjects.Count > 0)
            {
                MenuItem menuSelected = contextMenu.MenuItems.Add("-");

                if (view.Document.SelectedObjects.Count == 1)
                {
                    BaseObject obj = view.Document.SelectedObjects[0] as BaseObject;
                    if (obj == null)
                        return;

                    contextMenu.MenuItems.Add(ResourceHelper.GetString("textNumericalScaling"), new EventHandler(OnCmdNumericalScaling));

                    if (obj.IsMutableBy(Modifications.Copy))
                        contextMenu.MenuItems.Add(ResourceHelper.GetString("textCopy"), new EventHandler(OnCmdCopyObject));


                    if (obj is IItemTextProvider)
                        contextMenu.MenuItems.Add(ResourceHelper.GetString("textTextDialog"), new EventHandler(OnCmdEditText));


                    contextMenu.MenuItems.Add("-");

                    // The registered edit tools for this kind of object.
                    foreach (Torvolio.CyCore.PlugIn.EditToolsData editTool in Application.EditToolsDataList)
                    {
                        if (editTool.ToolClickHandler == null || !editTool.IsOfferedFor(obj, this))
                            continue;
                        Torvolio.CyCore.PlugIn.EditToolsData clicked = editTool;
                        contextMenu.MenuItems.Add(editTool.ToolName, (s, args) => clicked.ToolClickHandler(view, EditToolContextMenuID));
                    }

                    ICustomTaskProvider taskProvider = obj as ICustomTaskProvider;
                    if (taskProvider != null)
                    {
                        CustomTaskList customTaskList = new CustomTaskList();

                        // get the menu entries provided by the affected object
                        if (taskProvider.AddCustomTasks(customTaskList))
                        {
                            // retrieve the enumerator
                            foreach (CustomTask tmpCT in customTaskList)
                                contextMenu.MenuItems.Add(new MenuItem(tmpCT.Text, tmpCT.OnClick, tmpCT.Shortcut));
                        }
                    }

                    if (AddingAdditionalTasks != null)
                    {
                        ContextMenuStrip additionalTasks = new ContextMenuStrip();
                        AddingAdditionalTasks(obj, additionalTasks);
                        foreach (ToolStripItem task in additionalTasks.Items)
                        {
                            ToolStripItem clickedTask = task;
                            contextMenu.MenuItems.Add(task.Text, (s, args) => clickedTask.PerformClick());
                        }
                    }

                    // An object may replace the default Properties entry with its own text and
                    // handler.
                    IDefaultTaskCustomizer autoTaskClickHandler = obj as IDefaultTaskCustomizer;
                    MenuItem defaultTaskMenuEntry;
                    if (autoTaskClickHandler != null)
                    {
                        defaultTaskMenuEntry = new MenuItem(autoTaskClickHandler.DefaultTaskMenuEntryText, new EventHandler(autoTaskClickHandler.OnDefaultTask), Shortcut.None);
                    }
                    else
                    {
                        // standard process
                        defaultTaskMenuEntry = new MenuItem(ResourceHelper.GetString("textProperties"), new EventHandler(OnCmdProperties), Shortcut.None);
                    }

                    int defTaskIndex = contextMenu.MenuItems.Add(defaultTaskMenuEntry);
                }
                else
                {
                    MenuItem propsItem = new MenuItem(ResourceHelper.GetString("textProperties"), new EventHandler(OnCmdProperties), Shortcut.None);
                    int propIndex = contextMenu.MenuItems.Add(propsItem);
                }                
            }

            ccme = new CompleteContextMenuEventArgs(CompleteContextMenuEventArgs.ContextMenuType.createItem);
            view.Document.CallCompleteContextMenu(ccme);

            if (ccme.CustomTaskList.Count > 0)
            {
                contextMenu.MenuItems.Add("-");

                // retrieve the enumerator
                foreach (CustomTask tmpCT in ccme.CustomTaskList)
                    contextMenu.MenuItems.Add(new MenuItem(tmpCT.Text, tmpCT.OnClick, tmpCT.Shortcut));
            }
        }

        #endregion

        #region Drag points

        /// <summary>
        /// Shows the drag points of the passed object.
        /// </summary>
        /// <param name="obj"></param>
        public virtual void ShowDragPoints(BaseObject obj)
        {
            try
            {
                if (obj == null)
                    return;

                DragPointList dragPoints = obj.GetDragPoints(DragPoint.eType.change_coordinates);
                if (dragPoints == null || dragPoints.Count < 1)
                    return;

                // An object that already shows drag points keeps its existing entry, so calling
                // this again does not refresh a changed point set. Only change_coordinates points
                // are shown.
                if (!objDragInfos.ContainsKey(obj.ObjectGuid))
                {
                    DragInformation dragInfo = new DragInformation(DragPoint.eType.change_coordinates) { Points = dragPoints };
                    objDragInfos.Add(obj.ObjectGuid, new DragInformationList() { dragInfo });
                }
            }
            catch (Exception ex)
            {
                // Errors are logged with their stack trace and never reach the caller.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Hides the drag points of the passed object.
        /// </summary>
        /// <param name="obj"></param>
        public virtual void HideDragPoints(BaseObject obj)
        {
            try
            {
                if (obj == null)
                    return;

                if (objDragInfos.ContainsKey(obj.ObjectGuid))
                    objDragInfos.Remove(obj.ObjectGuid);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        public virtual void DragPointsUpdateView()
        {
        }

        #endregion

        #region Cleanup

        /// <summary>
        /// Called when the associated view is closing.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnClosing(Object sender, CancelEventArgs e)
        {            
        }

        /// <summary>
        /// Called when the associated view has been closed successfully.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnClosed(object sender, EventArgs e)
        {            
            // The tools are told before disposal, and the map leaves the view manager last.
            var ToolStack = this.ToolStack;
            ToolStack.NotifyViewClosed(this);

            IDisposable disposable = this as IDisposable;
            if (disposable != null)
                disposable.Dispose();

            viewMan.Remove(this);
        }

        #endregion

        #region General methods for "View"

        /// <summary>
        /// Called when the visible property should be changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnVisibleChanged(object sender, EventArgs e)
        {
            // The view manager is frozen while the form is hidden and unfrozen when it is shown
            // again. The new visibility is stored in the view's form properties.
            Form f = sender as Form;
            if (f == null)
                return;

            if (viewMan != null)
            {
                if (f.Visible)
                    viewMan.UnFreeze();
                else
                    viewMan.Freeze();
            }

            if (view != null)
                view.FormProps.FormProps.Visible = f.Visible;
        }

        /// <summary>
        /// Called when the user activates the associated view.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnActivated(Object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Called when the user deactivates the associated view.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public virtual void OnDeactivated(Object sender, EventArgs e)
        {
        }
        #endregion

        #region Properties

        /// <summary>
        /// Returns the currently used <see cref="ToolStack"/>.
        /// </summary>
        public virtual ToolStack ToolStack
        {
            // If reaching the document throws, a message box is shown and null is returned.
            // Callers then fail on the first member they use.
            get
            {
                try
                {
                    return this.View.Document.ToolStack;
                }
                catch (Exception ex)
                {
                    DialogResult result = MessageBox.Show(ex.Message);

                    return null;
                }
            }
        }

        /// <summary>
        /// Returns the connected view.
        /// </summary>
        public virtual IView View
        {
            get { return view; }
        }

        /// <summary>
        /// Returns the associated viewform.
        /// </summary>
        public virtual Form ViewForm
        {
            get { return viewForm; }
        }

        /// <summary>
        /// Provides the associated view manager.
        /// </summary>
        public virtual ViewMan ViewMan
        {
            get { return viewMan; }
        }

        public BView ViewFoil
        {
            get
            {
                return viewFoil;
            }
            set
            {
                if (value != viewFoil)
                {
                    viewFoil = value;
                }
            }
        }

        /// <summary>
        /// Get/Set the currently active foil.
        /// </summary>
        public virtual BFoil ActiveFoil
        {
            get
            {
                return activeFoil;
            }
            // Foil activation is reported only when the foil actually changes, or when no foil was
            // set before. The field is assigned even when no document manager is available.
            set
            {
                var docman = Application.DocManager as DocumentManager;
                if (docman != null)
                {
                    if (activeFoil == null)
                    {
                        docman.OnActiveFoilChanged(new FoilEventArgs(value));
                    }
                    else if (!activeFoil.Equals(value))
                    {
                        docman.OnActiveFoilChanged(new FoilEventArgs(value));
                    }
                }

                bool changed = activeFoil == null || !activeFoil.Equals(value);
                activeFoil = value;
                // The views' listeners read the new foil from the view, so they hear of it last.
                if (changed && docman != null)
                {
                    docman.OnActiveViewFoilChanged(new ViewEventArgs(this.view));
                }
            }
        }

        /// <summary>
        /// True when the view draws on its own foil only: no other foil can be made current in it.
        /// </summary>
        public bool StaticFoil { get; set; }

        /// <summary>
        /// Raised after the user changed which foils the view shows (the visibility dialog).
        /// </summary>
        public event EventHandler VisibleFoilsChanged;         

        /// <summary>
        /// Raised while the context menu of one selected object is built: the handlers add their
        /// tasks for the object (sender) to the strip; they are appended to the menu as entries.
        /// </summary>
        public event Action<BaseObject, ContextMenuStrip> AddingAdditionalTasks;

        #endregion

        #region Methods

        /// <summary>
        /// Called to validate if a view map may process (view or edit items from) a specific foil.
        /// Returns true if yes and false if not.
        /// </summary>
        /// <param name="startViewMap"></param>
        /// <param name="tool"></param>
        /// <returns></returns>
        public virtual bool IsValid(IViewMapGeo startViewMap, Tool tool)
        {
            return true;
        }

        public virtual void ZoomIn()
        {
            // Each zoom step scales by 1.4; zooming out uses 1/1.4 ≈ 0.714, so one step in and one
            // out return to the start.
            this.ZoomFactor(zoomFactor, true);
        }

        public virtual void ZoomOut()
        {
            this.ZoomFactor(1 / zoomFactor, true);
        }

        public virtual void ZoomAll()
        {
            this.ShowAll();
        }

        public virtual bool SelectByRect(BBox2 selectionRect, SelectionList selectedObjects)
        {
            return false;
        }

        public virtual BaseObjectCollList ObjectsUnderCursor(Point point, ObjectDetectionArgs args)
        {
            return null;
        }

        public virtual BaseObjectCollList ObjectsUnderCursor(Vector3 point, ObjectDetectionArgs args)
        {
            return null;
        }

        public virtual IBaseObject ObjectUnderCursor(Point point, ObjectDetectionArgs args)
        {
            return null;
        }

        public virtual IBaseObject ObjectUnderCursor(Vector3 point, ObjectDetectionArgs args)
        {
            return null;
        }

        public virtual DragInformationList DragpointUnderCursor(Point point, BaseObjectCollList selectedObjects, ObjectDetectionArgs args)
        {
            return null;
        }

        /// <summary>
        /// The cursor follows the kind of the first drag entry: Hand to move a point, SizeAll to
        /// insert, Default otherwise. It is set only on a change, to avoid needless cursor updates.
        /// </summary>
        protected virtual void SetDragpointCursor(DragInformationList infoList)
        {
            if (ViewForm != null)
            {
                Cursor cursorNew = ViewForm.Cursor;
                if (infoList == null || infoList.Count < 1)
                    cursorNew = System.Windows.Forms.Cursors.Default;
                else
                {
                    switch (infoList[0].DragType)
                    {
                        case DragPoint.eType.change_coordinates:
                            cursorNew = System.Windows.Forms.Cursors.Hand;
                            break;
                        case DragPoint.eType.insert:
                            cursorNew = System.Windows.Forms.Cursors.SizeAll;
                            break;
                        default:
                            cursorNew = System.Windows.Forms.Cursors.Default;
                            break;
                    }
                }
                if (cursorNew != ViewForm.Cursor)
                    ViewForm.Cursor = cursorNew;
            }
        }

        /// <summary>
        /// Clears the selection flag on every drag point of every object shown, but leaves the
        /// entries themselves in place.
        /// </summary>
        public void DragpointsDeselect()
        {
            foreach (var ik in objDragInfos)
                foreach (var i in ik.Value)
                    foreach (var p in i.Points)
                        p.IsSelected = false;
        }
        /// <summary>
        /// Drag state for one object: the drag kind, its points, and which point or edge is picked.
        /// SelectedIndex is -1 while nothing is picked.
        /// </summary>
        public class DragInformation
        {
            public DragInformation(DragPoint.eType type)
            {
                DragType = type;
                Points = new DragPointList();
                SelectedIndex = -1;
                SelectedBaseObject = null;
            }

            /// <summary>
            /// get or set the dragpointtype.
            /// </summary>
            public DragPoint.eType DragType { get; private set; }

            /// <summary>
            /// The list of dragpoints.
            /// </summary>
            public DragPointList Points { get; set; }

            public int SelectedIndex { get; set; }
            public BaseObject SelectedBaseObject { get; set; }

            /// <summary>
            /// Deep copy: each drag point is copied through the DragPoint copy constructor and the
            /// reference plane matrices are copied by value. SelectedBaseObject is shared, not
            /// copied.
            /// </summary>
            public void CopyFrom(ViewMapGeo.DragInformation s)
            {
                DragType = s.DragType;
                SelectedIndex = s.SelectedIndex;
                SelectedBaseObject = s.SelectedBaseObject;
                Points.Clear();
                Points.IsClosedPoly = s.Points.IsClosedPoly;
                foreach (var st in s.Points)
                {
                    Points.Add(new DragPoint(st));
                }
                Points.ReferenceplaneMatrix.CopyValuesFrom(s.Points.ReferenceplaneMatrix);
                Points.ReferenceplaneMatrixInvers.CopyValuesFrom(s.Points.ReferenceplaneMatrixInvers);
            }

            /// <summary>
            /// Returns object rather than DragInformation, so callers cast the result, as
            /// DragInformationList.Clone does.
            /// </summary>
            public object Clone()
            {
                ViewMapGeo.DragInformation result = new DragInformation(DragType);
                result.CopyFrom(this);
                return result;
            }

            /// <summary>
            /// Builds the polygon that would result from dragging to setras, without changing the
            /// drag points. If polyOld is null, it is rebuilt from the LinkPoint1 of every drag
            /// point. Returns false and leaves result null when DragType matches no case, or when
            /// an edge drag has a degenerate edge.
            /// </summary>
            internal bool GetPolyFromDragInformation(Poly3 polyOld, Vector3 setras, ref Poly3 result)
            {
                result = null;
                if (polyOld == null)
                {
                    polyOld = new Poly3();
                    foreach (var p in Points)
                    {
                        polyOld.Points.Add(p.LinkPoint1);
                    }
                }
                // The target is copied so that the projection below never alters the caller's
                // vector.
                Vector3 p1 = new Vector3(setras);
                // When a reference plane is set, the target is projected onto it: mapped to plane
                // UV through the inverse matrix, then back with w = 0, so any offset off the plane
                // is dropped.
                if (Points.ReferenceplaneMatrix != null)
                {
                    Vector2 uv1 = Points.ReferenceplaneMatrixInvers.MultPointUV(p1);
                    p1 = Points.ReferenceplaneMatrix.MultPoint(uv1.x, uv1.y, 0);
                }

                switch (DragType)
                {
                    // Moves only the vertex at SelectedIndex. SelectedIndex must be a valid index
                    // into polyOld, because the -1 set by the constructor would throw here. A
                    // vertex dragged onto a neighbour collapses with it through RemoveDuplicates.
                    case DragPoint.eType.change_coordinates:
                        result = new Poly3(polyOld);
                        result.Points[SelectedIndex].CopyValuesFrom(p1);
                        result.RemoveDuplicates();
                        break;
                    // Rebuilds the polygon from the drag points and inserts the new point right
                    // after point SelectedIndex. Example: with 3 points and SelectedIndex 1, the
                    // order is P0, P1, new, P2.
                    case DragPoint.eType.insert:
                        {
                            result = new Poly3();
                            int count = Points.Count;
                            for (int i = 0; i < count; i++)
                            {
                                result.Points.Add(new Vector3(Points[i].LinkPoint1));
                                if (SelectedIndex == i)
                                    result.Points.Add(new Vector3(p1));
                            }
                            // An open polyline has one more vertex than it has segments, so the
                            // end of the last segment (LinkPoint2) is appended. Points must not be
                            // empty here, or count - 1 is out of range.
                            if (!Points.IsClosedPoly)
                                result.Points.Add(new Vector3(Points[count - 1].LinkPoint2));
                            break;
                        }
                    // Moves the edge that starts at SelectedIndex along its 2D normal in the XY
                    // plane. Both end vertices are shifted by the same offset, so the edge keeps
                    // its direction.
                    case DragPoint.eType.change_edge_coordinates:
                        {
                            int count = Points.Count;
                            int selIndex1 = SelectedIndex;
                            // The modulo wraps the second vertex back to 0 for the closing edge.
                            // Example: with count 4 and selIndex1 3, selIndex2 is 0.
                            int selIndex2 = (selIndex1 + 1) % count;
                            var dir = Points[selIndex1].LinkPoint2 - Points[selIndex1].LinkPoint1;
                            // Edges shorter than 0.0001 have no usable direction, so the normal
                            // cannot be normalised. The case is skipped and result stays null.
                            if (dir.Length > 0.0001)
                            {
                                // Rotating (x, y) by 90° to (-y, x) and dividing by the length
                                // gives the unit normal in the XY plane. The z part of the edge is
                                // ignored.
                                var n = new Vector3(-dir.y, dir.x, 0) * (1 / dir.Length);
                                Line3 mline = new Line3(Points[selIndex1].LinkPoint1, Points[selIndex1].LinkPoint1 + n);
                                Vector3 onmline = new Vector3(p1);
                                // The target is projected onto the normal line through the edge
                                // start, so only the part of the drag that is perpendicular to the
                                // edge moves it. A slide along the edge has no effect.
                                var diff = Line3.PerpendicularPoint(mline.p1, mline.p2, onmline) - Points[selIndex1].LinkPoint1;
                                result = new Poly3(polyOld);
                                result.Points[selIndex1].Translate(diff);
                                result.Points[selIndex2].Translate(diff);
                                if (!Points.IsClosedPoly)
                                    result.Points.Add(new Vector3(Points[count - 1].LinkPoint2));
                            }
                            break;
                        }
                }

                return result != null;
            }
        }

        /// <summary>
        /// a list of dragpointstructures
        /// </summary>
        public class DragInformationList : List<DragInformation>
        {
            public DragInformationList()
            {
            }

            public object Clone()
            {
                var r = new DragInformationList();
                foreach (var i in this)
                {
                    r.Add(i.Clone() as DragInformation);
                }
                return r;
            }
        }
        #endregion

        #region Additional Methods

        /// <summary>
        /// Returns all objects in the view that intersect the specified
        /// line and are of the specified type.
        /// </summary>
        /// <param name="line">A line defined in the view's coordinate system.</param>
        /// <param name="filterType">objects of this type will be searched</param>
        /// <returns></returns>
        public virtual BaseObjectCollList ObjectsIntersectedByLine(Line3 line, System.Type filterType)
        {
            return null;
        }

        /// <summary>
        /// Checks the file type and decides whether the file may be loaded and inserted inside the current viewmap.
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public virtual bool IsDropableFile(String fileName)
        {
            // always abort if the file does not exist
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName))
                return false;

            if (IOManager.IORegistry[CyFileType.SceneNode].IsSupportedFileType(fileName) ||
                IOManager.IORegistry[CyFileType.Texture].IsSupportedFileType(fileName) ||
                IOManager.IORegistry[CyFileType.Material].IsSupportedFileType(fileName) ||
                IOManager.IORegistry[CyFileType.Image].IsSupportedFileType(fileName))
                return true;

            foreach (IFileTypeCategory tmpCategory in IOManager.IOCategories)
                if (tmpCategory.IORegister.IsSupportedFileType(fileName))
                    return true;

            return false;
        }

        /// <summary>
        /// Starts insertion of any given loaded file into the current viewmap.
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="fileType"></param>
        /// <param name="keyState"></param>
        public virtual void StartInsertionTool(String fileName, CyFileType fileType, int keyState)
        {
            var ToolStack = this.ToolStack;

            // Textures and materials are not placed as objects. They replace the material under
            // the cursor on a construction element, and are ignored when nothing suitable is hit.
            if (fileType == CyFileType.Texture || fileType == CyFileType.Material)
            {
                // Cursor.Position is in screen coordinates. It is converted to the view form's
                // client area to match ObjectUnderCursor.
                Point p = viewForm.PointToClient(Cursor.Position);

                ObjectDetectionArgs args = new ObjectDetectionArgs();
                args.IncludeTypes.Add(typeof(BConstructionalElement));

                BaseObject hitObj = ObjectUnderCursor(p, args) as BaseObject;
                if (hitObj != null)
                {
                    Transform3D tmpTransform = null;
                    IMaterial mat = MaterialUnderCursor(p, ref tmpTransform);
                    if (mat == null)
                        return;

                    if (fileType == CyFileType.Material)
                    {
                        IMaterial newMat = SceneManager.LoadMaterial(fileName);
                        if (newMat != null)
                        {
                            hitObj.Document.ReplaceMaterialOnBaseObject(hitObj, mat, newMat, args.HitPosition, null, null, true);
                            // The loaded material is disposed right after the replacement; only
                            // the texture branch keeps what it loaded.
                            SceneManager.DisposeMaterial(newMat);
                        }
                    }
                    else if (fileType == CyFileType.Texture)
                    {
                        ITexture tex = SceneManager.LoadTexture(fileName);
                        if (tex != null)
                        {
                            // Bit 8 of the drag key state is the Ctrl key. The flag passed here is
                            // true only when Ctrl is not held.
                            hitObj.Document.ReplaceTextureOnBaseObject(hitObj, mat, tex, args.HitPosition, !((keyState & 8) == 8), null, null, true);
                        }
                    }
                }
            }
            else
            {
                bool noSuccess = false;
                try
                {
                    Type toolType = typeof(ToolPlaceObject);

                    // could be a MeshData file that contains information about the object type
                    ISceneNode tmpNode = null;

                    if (fileType == CyFileType.SceneNode)
                    {
                        tmpNode = SceneManager.LoadSceneNode(fileName);
                        if (tmpNode == null)
                            throw new BaseInvalidOperationException(String.Format(Strings.errorLoadingFile, fileName));

                        // An info chunk in a scene node picks a specialised placement tool by
                        // object type. Other types map to the unspecified category, and the
                        // indexer must then hold an entry for it.
                        foreach (FileChunk chunk in tmpNode.NonVisualChunks)
                        {
                            if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
                            {
                                CygFileInfo cyInfo = CygFile.DecodeInfoChunk(chunk);
                                if (cyInfo != null)
                                {
                                    IFileTypeCategory tmpCategory = FileTypeCategory.Unspecified;
                                    switch (cyInfo.ObjectType)
                                    {
                                        case CygObjectType.Column:
                                            tmpCategory = IOManager.IOCategories[CategoryScope.Column];
                                            break;
                                        case CygObjectType.Wall:
                                            tmpCategory = IOManager.IOCategories[CategoryScope.Wall];
                                            break;
                                        case CygObjectType.Plane:
                                            tmpCategory = IOManager.IOCategories[CategoryScope.Plane];
                                            break;
                                    }

                                    toolType = ToolPlaceObject.SpecializedToolTypes[tmpCategory];
                                }
                            }
                        }
                    }
                    else if (fileType == CyFileType.MeshData)
                    {
                        // retrieve proper ToolPlaceObject type
                        foreach (IFileTypeCategory tmpCategory in IOManager.IOCategories)
                            if (tmpCategory.FileType == CyFileType.MeshData)
                            {
                                if (ToolPlaceObject.SpecializedToolTypes.ContainsKey(tmpCategory))
                                {
                                    toolType = ToolPlaceObject.SpecializedToolTypes[tmpCategory];
                                    break;
                                }
                            }
                    }

                    // abort present insertion tool(s) if available
                    if (!ToolStack.IsEmpty)
                    {
                        Type testToolType = ToolStack.Peek().GetType();
                        if (ToolPlaceObject.SpecializedToolTypes.ContainsValue(testToolType))
                        {
                            Tool tool = ToolStack.Pop(Tool.Result.Abort);
                        }
                    }

                    // Holding Ctrl forces the generic placement of a raw mesh, even when a
                    // specialised tool was found.
                    if (toolType == typeof(ToolPlaceObject) || (Control.ModifierKeys & Keys.Control) != 0)
                    {
                        BMeshObject tmpMesh = new BMeshObject(View.Document, tmpNode, fileName);
                        noSuccess = (tmpMesh == null);
                        Tool insTool = new ToolPlaceObject(tmpMesh, view.Document, view.ActiveFoil, ResourceHelper.GetString("nameToolPlaceObject"), Tool.ExclusiveMode.Exclusive);
                        this.ToolStack.Push(insTool, true);
                    }
                    else
                    {
                        // Specialised tool types must have a constructor taking (document, foil).
                        // Tools implementing IFileBasedTool are then given the file name.
                        Tool tmpTool = Activator.CreateInstance(toolType, new object[] { view.Document, view.ActiveFoil }) as Tool;

                        IFileBasedTool tmpFileTool = tmpTool as IFileBasedTool;
                        noSuccess = ((tmpTool == null) && (tmpFileTool == null));

                        if (tmpFileTool != null)
                            tmpFileTool.Initialize(fileName);

                        if (tmpTool != null)
                            this.ToolStack.Push(tmpTool, true);
                    }

                    // Always delete internal insertion/reinsertion mesh nodes for saving resources!
                    if (tmpNode != null)
                        SceneManager.DisposeSceneNode(tmpNode);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, "StartInsertionTool", ex.Message, LoggingType.Error);
                }

                if (noSuccess)
                    return;
            }

            // for dnd always update this specific view and activate window for mouse input
            viewMan.UpdateAllViews(ViewUpdateReason.InvalidateView, this);
            viewForm.Focus();
        }

        #endregion

        #region Added Methods

        // states the current cursor state
        public virtual bool IsCursorCleared
        {
            get { return cursorCleared; }
            set { cursorCleared = value; }
        }

        public virtual Vector3 LastPointDrawn
        {
            get { return lastPointDrawn; }
            set { lastPointDrawn = value; }
        }

        public virtual SnapInfo CursorSnapInfo
        {
            get { return cursorSnapInfo; }
            set { cursorSnapInfo = value; }
        }

        /// <summary>
        /// Reads and writes go to the active foil, so an active foil must be set. Setting null is
        /// ignored.
        /// </summary>
        public virtual WorkingPlane WorkingPlane
        {
            get
            {
                return activeFoil.WorkingPlane;
            }
            set
            {
                if (value != null)
                    activeFoil.WorkingPlane = value;
            }
        }

        #region For Measurements

        /// <summary>
        /// Check whether the specified point lies on a control point
        /// of the base object and return it's index; -1 if none
        /// </summary>
        /// <param name="baseObject"></param>
        /// <param name="point"></param>
        /// <returns></returns>
        public virtual int GetAnchorPointIndex(BaseObject baseObject, Vector3 point)
        {
            return -1;
        }

        //Determine the intersection points of baseobject/measuring line
        public virtual bool GetMeasureIntersectionPoints(BaseObject baseObject, Line3 ml, Vector3List iPoints)
        {
            return false;
        }

        /// <summary>
        /// Zooms the display in by the zoom factor and
        /// leaving it at the position where the cursor is pointing to
        /// </summary>
        public virtual void ZoomInAtCursorPos(Vector3 p)
        {
            this.ZoomFactorAtCursorPos(p, zoomFactor);
        }

        /// <summary>
        /// Zooms the display out by the zoom factor and
        /// leaving it at the position where the cursor is pointing to
        /// </summary>
        public virtual void ZoomOutAtCursorPos(Vector3 p)
        {
            this.ZoomFactorAtCursorPos(p, 1 / zoomFactor);
        }

        public virtual void ZoomRect(BBox2 zoomBox)
        {
            // Required by Interface IViewMapGeo
        }

        public virtual void ZoomFactorAtCursorPos(Vector3 p, double factor)
        {
            // Required by Interface IViewMapGeo
        }

        #endregion

        public virtual void PanLeft()
        {
            // Left and up pass -10, right and down pass +10. PanStepX and PanStepY give the units
            // and direction.
            this.PanStepX(-panStep, true);
        }

        public virtual void PanRight()
        {
            this.PanStepX(panStep, true);
        }

        public virtual void PanDown()
        {
            this.PanStepY(panStep, true);
        }

        public virtual void PanUp()
        {
            this.PanStepY(-panStep, true);
        }

        public virtual void PanStepXY(int PanStepX, int PanStepY)
        {
        }

        /// <summary>
        /// Method for getting the ToolTipText
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public virtual ObjectToolTipInfo GetToolTipInfoAtPoint(Point point)
        {
            ObjectToolTipInfo ttInfo = null;

            // No tooltip is shown while a tool is active. Drag point hints take priority over
            // object tooltips.
            if (!ToolStack.IsEmpty)
                return ttInfo;


            ObjectDetectionArgs args = new ObjectDetectionArgs();
            args.FindNearest = true;

            DragInformationList diList = DragpointUnderCursor(point, ToolStack.Document.SelectedObjects, args);
            if (diList != null)
            {
                if (diList.Count > 0)
                {
                    ObjectToolTipInfo ttInfo_ = GetDragTooltipInfo(diList[0]);
                    if (ttInfo_ != null)
                        return ttInfo_;
                }
            }

            BaseObject objUnder = ObjectUnderCursor(point, args) as BaseObject;

            if (objUnder == null)
                return null;

            // An object's custom tooltip takes priority. The object is stored in Tag, so the
            // receiver knows which object it describes.
            ttInfo = objUnder.GetToolTipInfoCustomize(point, this);
            if (ttInfo == null)
                ttInfo = objUnder.GetToolTipInfo();
            if (ttInfo != null)
                ttInfo.Tag = objUnder;

            return ttInfo;
        }

        ObjectToolTipInfo GetDragTooltipInfo(ViewMapGeo.DragInformation L)
        {
            ObjectToolTipInfo ttInfo = null;

            switch (L.DragType)
            {
                case DragPoint.eType.change_coordinates:
                    {
                        ttInfo = new ObjectToolTipInfo();
                        ttInfo.ToolTipText = Strings.dragMovePoint + Environment.NewLine + Strings.dragVariant + Strings.dragClick1 + Environment.NewLine + Strings.dragVariant + Strings.dragClick2 + Environment.NewLine + Strings.dragClick2b;
                        break;
                    }
                case DragPoint.eType.insert:
                    {
                        ttInfo = new ObjectToolTipInfo();
                        ttInfo.ToolTipText = Strings.dragInsertPoint + Environment.NewLine + Strings.dragVariant + Strings.dragClick1 + Environment.NewLine + Strings.dragVariant + Strings.dragClick2 + Environment.NewLine + Strings.dragClick2b;
                        break;
                    }
                case DragPoint.eType.change_edge_coordinates:
                    {
                        ttInfo = new ObjectToolTipInfo();
                        ttInfo.ToolTipText = Strings.dragMoveEdge + Environment.NewLine + Strings.dragVariant + Strings.dragClick1 + Environment.NewLine + Strings.dragVariant + Strings.dragClick2 + Environment.NewLine + Strings.dragClick2b;
                        break;
                    }
            }

            return ttInfo;
        }

        #endregion
        #region Kontextmenue
        /// <summary>
        /// This method gets called when the visibility menu entry was clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected virtual void OnCmdViewVisibilities(object sender, EventArgs e)
        {
            ViewVisibilitySettings dlg = new ViewVisibilitySettings(this.ViewMan);
            DialogResult res = dlg.ShowDialog(Application.MDIWindow);
            if (res == DialogResult.OK)
                VisibleFoilsChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// This method gets called when the view properties menu entry was clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected virtual void OnCmdViewProperties(object sender, EventArgs e)
        {
            ShowVisibilityDialog();
        }

        /// <summary>
        /// Überschrieben in den DerivedClasses
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected virtual void OnCmdViewDeleteObjects(object sender, EventArgs e)
        {
        }

        public void ShowVisibilityDialog()
        {
            ViewVisibilitySettings dlg = new ViewVisibilitySettings(this.ViewMan);

            // With a view foil, the visibility lists are added to the foil's own dialog for one
            // showing and always removed afterwards. Errors from the dialog are swallowed.
            if (viewFoil != null)
            {
                try
                {
                    viewFoil.Properties.Add(dlg.VisibleCategories);
                    viewFoil.Properties.Add(dlg.VisibleFoils);

                    if (viewFoil.ShowDialog(Application.MDIWindow) == DialogResult.OK)
                    {
                        // InitializeUpdate decides whether everything must be recalculated, and
                        // FinalizeUpdate receives that decision.
                        bool recalcAll = dlg.InitializeUpdate();
                        dlg.FinalizeUpdate(recalcAll);
                        VisibleFoilsChanged?.Invoke(this, EventArgs.Empty);
                    }
                }
                catch
                { }
                finally
                {
                    viewFoil.Properties.Remove(dlg.VisibleCategories);
                    viewFoil.Properties.Remove(dlg.VisibleFoils);

                }
            }
            else
            {
                DialogResult res = dlg.ShowDialog(Application.MDIWindow);
                if (res == DialogResult.OK)
                {
                    VisibleFoilsChanged?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// This method gets called when the numerical scaling menu entry was clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void OnCmdNumericalScaling(object sender, EventArgs e)
        {
            // The menu commands work on the document of the active foil, so activeFoil must be set
            // when they run. Only the first selected object is used.
            Document doc = activeFoil.Document;
            if (doc == null)
                return;
            if (doc.SelectedObjects.Count < 1)
                return;

            IBaseObject selectedObject = doc.SelectedObjects[0];
            if (selectedObject == null)
                return;

            AssignProperties.AssignObjectProperties(selectedObject);
        }

        void OnCmdDeleteObjects(object sender, EventArgs e)
        {
            Document doc = activeFoil.Document;
            if (doc == null)
                return;
            if (doc.SelectedObjects.Count < 1)
                return;

            doc.DeleteSelectedObjects();
        }

        void OnCmdCopyObject(object sender, EventArgs e)
        {
            Document doc = activeFoil.Document;
            if (doc == null)
                return;
            if (doc.SelectedObjects.Count < 1)
                return;
            
            if (doc.SelectedObjects[0] == null)
                return;

            doc.ToolStack.Push(new ToolMultiCopy(doc, activeFoil), false);
        }


        /// <summary>
        /// This method gets called when the text dialog menu entry was clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void OnCmdEditText(Object sender, EventArgs e)
        {
            Document doc = activeFoil.Document;
            if (doc == null)
                return;
            if (doc.SelectedObjects.Count < 1)
                return;

            IItemTextProvider itemTextProvider = doc.SelectedObjects[0] as IItemTextProvider;
            if (itemTextProvider == null)
                return;

            EditTextDialog editDialog = new EditTextDialog(itemTextProvider.ItemText);
            editDialog.Title = ResourceHelper.GetString("textTextDialogTitle");
            if (((CyDialog)editDialog).ShowDialog(Application.MDIWindow) == DialogResult.OK)
            {
                itemTextProvider.ItemText = editDialog.CurrentValue;
                BaseObject baseObject = itemTextProvider as BaseObject;
                if (baseObject != null)
                    baseObject.FirePropertyChanged(new BaseObjectEventArgs(baseObject, BaseObjectEventDescription.ObjectChanged, null));
            }
        }


        /// <summary>
        /// This method gets called when the properties menu entry was clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void OnCmdProperties(object sender, EventArgs e)
        {
            activeFoil.Document.PropertiesDialog(this);
        }

        #endregion
        #region File Method

        /// <summary>
        /// Returns the name of the file represented by <paramref name="dataObject"/> and null if none could be retrieved.
        /// </summary>
        /// <param name="dataObject"></param>
        /// <returns></returns>
        /// <summary>
        /// Inserts an item into the menu at the given index ("-" makes a separator) and returns it.
        /// </summary>
        public static MenuItem ContextMenuAddItem(Menu menu, string text, EventHandler click, EventHandler select, EventHandler popup,
            Shortcut shortcut, bool enabled, int index)
        {
            MenuItem item = new MenuItem(text, click, shortcut);
            if (select != null) item.Select += select;
            if (popup != null) item.Popup += popup;
            item.Enabled = enabled;
            menu.MenuItems.Add(Math.Min(Math.Max(index, 0), menu.MenuItems.Count), item);
            return item;
        }

        /// <summary>
        /// Adds an entry with the text and click handler to the context menu strip and returns it.
        /// </summary>
        public static ToolStripMenuItem ContextMenuAddItem(ContextMenuStrip menu, string text, EventHandler click)
        {
            ToolStripMenuItem item = new ToolStripMenuItem(text, null, click);
            menu.Items.Add(item);
            return item;
        }

        public static string GetDragDropFileName(IDataObject dataObject)
        {
            if (dataObject == null)
                return null;

            string fileName = null;

            // String data takes priority over a file drop. For a file drop, only the first file is
            // used.
            object tmpObj = dataObject.GetData(DataFormats.StringFormat);
            if (tmpObj != null)
                fileName = tmpObj as String;
            else
            {
                Array tmpArr = dataObject.GetData(DataFormats.FileDrop) as Array;
                if (tmpArr != null && tmpArr.Length > 0)
                    fileName = tmpArr.GetValue(0).ToString();
            }

            return fileName;
        }

        #endregion

    }
}
