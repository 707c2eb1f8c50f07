/*
 * Drives an interactive 3D view of a document. It owns a scene graph, an interactive renderer, a
 * camera and five internal lights, and turns mouse, keyboard and timer input into camera moves,
 * picking, snapping, selection and drag-point editing. Mouse input goes to the active tool stack
 * unless Alt is held; otherwise left drags rotate, pan or start move and drag tools, right drags
 * zoom, and a release without movement selects an object or fills the context menu. Drag points
 * are built per object as child nodes of its visualization, cached in objDragInfos, and tested in
 * screen space by the hover and click code. OnClosed detaches and disposes the renderer and scene
 * graph and sets those fields to null, so members that use them must not run afterwards. Static
 * helpers at the end drape lines and points onto scene surfaces by casting vertical rays from
 * above.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Printing;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using HiddenLine = Torvolio.CyMath.HiddenLine;

namespace Torvolio.CyCore
{
    /// <summary>
    /// Each instance builds its own scene graph, renderer, camera and lights in the constructor;
    /// the camera and lights are nodes of the same graph that receives document visualization
    /// through AddVisuObject, so picking and snapping run against one graph.
    /// </summary>
    public class ViewMap3D : ViewMapGeo
    {
        #region Fields
		/// <summary>
		/// Holds the renderer's hilited snap point from the previous mouse move; OnMouseMove
		/// compares it by reference with the current one and invalidates the window only when it
		/// changed, so hovering over the same point does not repaint on every move.
		/// </summary>
		private Vector3 activeWorkingPlane = null;
        /// <summary>
        /// Drag points found under the cursor while hovering; a following left drag with an empty
        /// tool stack starts a ToolDragging with this list, so the hover result must still be here
        /// when the drag begins.
        /// </summary>
        private DragInformationList activeDraggedPointInfo = null;
        /// <summary>
        /// Used only inside OnMouseUp to hold the drag points under a click while the dragging tool
        /// is pushed; it is set back to null before that method returns.
        /// </summary>
        private DragInformationList lastDraggedPointInfo = null;
		/// <summary>
		/// ShowSelectedDragPoint compares these two so the view is invalidated only when the
		/// highlighted drag point actually changes.
		/// </summary>
		private DragPoint lastHotPoint = null, lastHilitedPoint = null;

        /// <summary>
        /// Path of the current background image; BackgroundImageFileName compares against it to
        /// skip reloading the same file.
        /// </summary>
        protected string backpicURL = string.Empty;

		/// <summary>
		/// Created in the constructor and disposed in OnClosed.
		/// </summary>
		protected ISceneGraph world;                  // content of scene
		/// <summary>
		/// The interactive renderer; it is bound to the form's window handle on attach and released
		/// on detach, while raytracing creates and disposes separate temporary renderers.
		/// </summary>
		protected IRenderer worldView;
		/// <summary>
		/// One ambient and four directional lights; ResetLights sets all of them, and OnClosed
		/// clears their internal flags before dropping them.
		/// </summary>
		protected ILightNode lightA, light0, light1, light2, light3;
		protected ICameraNode camera;

		/// <summary>
		/// Set by InitViewMap after the first attach; until then OnVisibleChanged does not touch
		/// the renderer, and while it is false AttachWorldViewToWindow places the default camera.
		/// </summary>
		private bool isViewInit;
		/// <summary>
		/// True while a raytrace render runs; painting, mouse handling and GetImage are skipped,
		/// and clearing it (Escape in OnKeyUp) makes OnProgressAbort abort the render.
		/// </summary>
		protected bool raytracing;
		/// <summary>
		/// Right button held since OnMouseDown: vertical mouse movement zooms until OnMouseUp or a
		/// double click ends it.
		/// </summary>
		protected bool mouseRightTrack;
		/// <summary>
		/// Left button held since OnMouseDown: movement rotates, pans or starts a tool, and a
		/// release without movement counts as a click.
		/// </summary>
		protected bool mouseLeftTrack;
		/// <summary>
		/// Scene node hit by the last hover snap in OnMouseMove; a left click selects the document
		/// object of its root, and a left drag on it may start a move.
		/// </summary>
		protected ISceneNode lastPickedObject;
		protected Vector3 lastPickedPosition;
		/// <summary>
		/// Root node moved by the current left drag; taken from lastPickedObject.Root on the first
		/// drag move and cleared when no move can start or the button is released.
		/// </summary>
		protected ISceneNode draggedObject;
		/// <summary>
		/// Like raytracing, blocks painting and input, and OnKeyUp clears it on Escape.
		/// </summary>
		protected bool walkthrough;
		#endregion

        /// Constructors and factory methods

        public ViewMap3D(IView view, ViewManGeo viewMan) : base(view, viewMan)
        {
            // The scene graph and renderer come first because every following step adds a node to
            // the graph.
            world = SceneManager.CreateSceneGraph();
            // This is the renderer for interactive drawing; SavePicture and Raytrace create their
            // own renderers and leave this one untouched.
            worldView = SceneManager.CreateRenderer(A.PP.L(13416) /*P3openGL*/);

            // The camera is flagged internal before it joins the graph; OnClosed clears the flag
            // again before the graph is disposed.
            camera = SceneManager.CreateCameraNode();
            camera.IsInternal = true;
            world.AddObject(camera);

            // All five lights must exist before ResetLights runs, because it configures every one
            // of them without null checks.
            lightA = SceneManager.CreateAmbientLight();
            world.AddObject(lightA);

            light0 = SceneManager.CreateDirectionalLight();
            world.AddObject(light0);

            light1 = SceneManager.CreateDirectionalLight();
            world.AddObject(light1);

            light2 = SceneManager.CreateDirectionalLight();
            world.AddObject(light2);

            light3 = SceneManager.CreateDirectionalLight();
            world.AddObject(light3);

            ResetLights();

			// Applied after the camera and lights are built; the sun-and-moon settings are applied
			// again by OnNorthArrowAddToEvent whenever a north arrow is added to the document.
			Application.VisuSettings.View.ApplyToViewMap(this);
			Application.VisuSettings.Snap3d.ApplyToViewMap(this);
			Application.VisuSettings.SunAndMoon.ApplyToViewMap(this);
			
			// Only a north arrow present at construction is subscribed; OnClosed looks it up again
			// and removes the same handler method.
			BNorthArrow nArrow = BNorthArrow.FindNorthArrow(view.Document);
			if (nArrow != null) nArrow.DelegateAddToEvent(new BaseObjectEventHandler(OnNorthArrowAddToEvent));
        }

        // VIEW-PORT MANAGEMENTS
        public override void InitViewMap(Vector3 wcMin, Vector3 wcMax)
		{
			// AttachWorldViewToWindow places the default camera only while isViewInit is still
			// false, so the flag must be set after the attach, not before.
			AttachWorldViewToWindow();
            isViewInit = true;
        }

        // CONVERTING PIXEL COORDINATES TO WORLD COORDINATES
        public override Vector3 DCtoWC(Point pixPoint)
        {
			// Casts the pixel's view ray and intersects the line through two of its points with
			// the current working plane; when Intersect reports no point, a default-constructed
			// vector is returned instead of a point on the plane.
			Ray ray = GetViewRay(pixPoint);
			Line3 line = new Line3(ray.origin, ray.origin + ray.direction);
            Vector3 wp;
            if (WorkingPlane.Intersect(line, out wp))
                return wp;
            else
                return new Vector3();
        }

        // CONVERTING WORLD COORDINATES TO PIXEL COORDINATES
        public override Point WCtoDC(Vector3 worldPoint)
        {
			// Adding 0.5 before the int cast rounds to the nearest pixel for non-negative
			// coordinates, e.g. 12.5 becomes 13 and 12.4 becomes 12.
			Vector2 dc = worldView.WCtoDC(worldPoint);
			return new Point((int)(dc.x + 0.5), (int)(dc.y + 0.5));
        }


        /// <summary>
        /// Updates content of viewform. Updateing is called after the redraw event. Graphics is null at this point.
        /// If Graphics is needed the properties Graphics is set.
        /// </summary>
        /// <param name="reason"></param>
        /// <param name="viewMap"></param>
        public override void UpdateView(ViewUpdateReason reason, IViewMap viewMap)
        {
			// Only a visible Form gets a Graphics; for any other view or a hidden form the update
			// is dropped rather than deferred.
			Form form = View as Form;
			if (form == null) return;
            if (!form.Visible) return;
			using (Graphics graphics = form.CreateGraphics())
				UpdateView(reason, viewMap, graphics);
        }

        public override void UpdateView(ViewUpdateReason reason, IViewMap viewMap, Graphics graphics)
        {
            // The cursor cases hand the Graphics to the tool stack, which draws the active tool's
            // cursor; only InvalidateView repaints the 3D content.
            switch (reason)
            {
                case ViewUpdateReason.Nothing:
                    return;                                 // nothing to do

                case ViewUpdateReason.ClearCursor:          // cursor has to be cleared
                    // cursorCleared makes a repeated ClearCursor request skip the tool stack while
                    // the cursor is already cleared.
                    if (!IsCursorCleared)
                    {
						ToolStack.ClearCursor(graphics, this);
                        cursorCleared = true;
                    }

                    break;

                case ViewUpdateReason.ReplaceCursor:        // cursor has to be replaced
					ToolStack.ReplaceCursor(graphics, this);

                    break;

                case ViewUpdateReason.DrawCursor:           // cursor has to be drawn
					ToolStack.DrawCursor(graphics, this);

                    break;

                case ViewUpdateReason.DrawOldCursor:        // special case
					ToolStack.DrawOldCursor(graphics, this);

                    break;

				case ViewUpdateReason.InvalidateView:       // update geometry shown
					// Update after Invalidate forces the paint, and so worldView.Render in
					// OnPaint, to run before this call returns instead of at the next message loop
					// pass.
					viewForm.Invalidate();
					viewForm.Update();
					break;
            }
        }

        public override void Print()
        {
			// Printing needs the application's print document; without one nothing happens.
			PrintDocument printDocument = Application.PrintDocument;
			if (printDocument == null) return;
			// A before-print handler can set returnValueAbort to cancel, and cancelling the page
			// setup dialog also stops; only after both does PrintView run.
			PrintViewEventArgs vArgs = new PrintViewEventArgs(printDocument, this);
			printDocument.OnBeforePrintUserAction(vArgs);			
			if (vArgs.returnValueAbort)
				return;
			
			if (!printDocument.ShowPageSetup(false)) return;						
			printDocument.PrintView(this);						
        }
		public override void OnPaint(object sender, PaintEventArgs e)
		{
			// While a raytrace or walkthrough owns the window, the interactive renderer must not
			// draw over it, so the paint is skipped.
			if (raytracing || walkthrough)
				return;
			// Do not update the world cursor, because the mouse moves
			// give a more sensible cursor update.
			worldView.Render(world,camera);
			if (sender is Form)
				(sender as Form).Validate();
		}

		public override void OnSizeChanged(object sender, EventArgs e)
		{
			// A zero width or height, as with a minimized form, is skipped so the renderer is
			// never resized to an empty viewport.
			if (viewForm.ClientSize.Width == 0 || viewForm.ClientSize.Height == 0)
				return;
			// AttachWorldViewToWindow calls this with null arguments, which works because only the
			// form's own client size is read.
			if (worldView!= null)
				worldView.Resize(viewForm.ClientSize.Width, viewForm.ClientSize.Height);
		}

        public override void OnClosed(object sender, EventArgs e)
        {
            base.OnClosed(sender, e);
            // The renderer lets go of the window handle before it is disposed below.
            DetachWorldViewFromHandle();
			// The internal flags set by the constructor and ResetLights are cleared before the
			// nodes are dropped and their graph disposed.
			lightA.IsInternal = false;
			light0.IsInternal = false;
			light1.IsInternal = false;
			light2.IsInternal = false;
			light3.IsInternal = false;
			lightA   = null;
			light0   = null;
			light1   = null;
			light2   = null;
			light3   = null;
			camera.IsInternal = false;
			camera   = null;

			// The renderer is disposed before the scene graph it renders.
			SceneManager.DisposeRenderer(worldView);
			worldView = null;

			SceneManager.DisposeSceneGraph(world);
			world = null;

			// The north arrow is looked up again; if it was added after construction, no handler
			// was ever registered for it.
			BNorthArrow nArrow = BNorthArrow.FindNorthArrow(view.Document);
			if (nArrow != null) nArrow.DelegateRemoveFromEvent(new BaseObjectEventHandler(OnNorthArrowAddToEvent));
			walkthrough = false;
			raytracing = false;
        }

        public override void OnVisibleChanged(object sender, EventArgs e)
        {
            // Before InitViewMap nothing has been attached, so visibility changes only reach the
            // base class. Showing reattaches the renderer to the handle, hiding detaches it, and
            // in both cases raytrace and walkthrough modes end.
            if (isViewInit)
            {
                Form form = sender as Form;
                if ((form != null) && form.Visible)
                    AttachWorldViewToWindow();
                else
                    DetachWorldViewFromHandle();
				walkthrough = false;
				raytracing = false;
            }
            base.OnVisibleChanged(sender, e);
        }

        public override void OnMouseMove(object sender, MouseEventArgs e)
        {
			// Filled only by the hover snap below and read right after that call.
			SnapResult snapResult = default(SnapResult);

			// Mouse moves are ignored entirely while the window is raytraced or walked through.
			if (raytracing || walkthrough)
				return;

			ToolStack toolStack = ToolStack;
			// Holding Alt lets the user navigate the camera while a tool is active; without Alt
			// the active tool gets the move.
			if (!toolStack.IsEmpty && (Control.ModifierKeys & Keys.Alt) == 0)
            {
                // forward event to current active function
                base.OnMouseMove(sender, e);
                return;
            }

            // Check if mouse is moved with the button pressed, if not let it go
            if (dragStarting)
            {
                // A press only becomes a drag once the pointer is 3 pixels or more from the press
                // point: dx 2, dy 2 gives about 2.83 and is ignored, dx 3, dy 0 gives exactly 3
                // and starts the drag. After that, dragStarting stays false and OnMouseUp no
                // longer treats the release as a click.
                int dx = e.X - mousePos.X;
                int dy = e.Y - mousePos.Y;
                if (Math.Sqrt(dx * dx + dy * dy) < 3)
                    // mouse hasn't been dragged, skip edit
                    return;
                else
                    dragStarting = false;
            }

            // After OnClosed the renderer is null and nothing below may run.
            if (worldView == null) return;

			// Cleared on every move; only the hover branch below sets it again, and the comparison
			// at the end decides on a repaint.
			worldView.HilitedSnapPoint = null;

			if (mouseLeftTrack)
            {
                // check if active tool exist, if not
                // check for dragpoint or pikced object
                if ((activeDraggedPointInfo != null) && (activeDraggedPointInfo.Count > 0))
                {
                    // we use an Tooldragging with a predefined dragpoint !
                    if (toolStack.IsEmpty)
                    {
						if (toolStack.Document != null)
						{
							// Tool erzeugen, ins Stack einfügen und ausführen
							Tool tool = new ToolDragging(toolStack.Document, activeFoil, activeDraggedPointInfo, false, false, true);
							// Once the tool is pushed the stack is no longer empty, so later moves
							// go to the tool through the check at the top instead of creating
							// another one.
							toolStack.Push(tool, true);                   // hochklappen auf first Tool
						}
                        return;
                    }
                }
                else if ((lastPickedObject != null) || (draggedObject != null))
                {
                    // there is no dragpoint, than check if there is an object under the cursor
                    {
                        // we found an object, make sure that it is one of our
                        // and moovable by mouse, than move it !
                        if (draggedObject == null)
                            draggedObject = lastPickedObject.Root;
                        // Only an object of this document that is part of the current selection
                        // may be moved by dragging.
                        BaseObject baseObject = View.Document.FindBaseObjectByGuid(draggedObject.GUID) as BaseObject;
                        if (baseObject != null)
                        {
                            if (View.Document.SelectedObjects.Contains(baseObject))
                            {
                                // Counts the selected objects that allow a move along at least one
                                // of X, Y or Z, and keeps the first of them for the single-object
                                // case.
                                int numberTransformable = 0;
                                BaseObject baseObjectTransformable = null;
                                foreach (IBaseObject current in View.Document.SelectedObjects)
                                {
                                    if (!current.IsMutableBy(CyCore.Modifications.MoveX) && (!current.IsMutableBy(CyCore.Modifications.MoveY)) && (!current.IsMutableBy(CyCore.Modifications.MoveZ))) continue;
                                    numberTransformable++;
                                    if (baseObjectTransformable == null)
                                        baseObjectTransformable = current as BaseObject;
                                }

                                if (numberTransformable > 0)
                                {
                                    // A handler of this event can take over the move, in which
                                    // case FireCallTransformToolEvent returns true and no tool is
                                    // pushed. Otherwise a single movable object supplies its own
                                    // mutation tool, and several objects, or one without its own
                                    // tool, get a general ToolMove.
                                    TransformEventArgs tArgs = new TransformEventArgs(TransformEventArgs.eTransformtype.translation_global, view, Util.AxisType.Z, true, null, View.Document.SelectedObjects);
                                    if (!View.Document.FireCallTransformToolEvent(tArgs))
                                    {
                                        Tool mouseDragTool = null;
                                        if (numberTransformable == 1 && baseObjectTransformable != null)
                                            mouseDragTool = baseObjectTransformable.GetMutationTool(CyCore.Modifications.MoveX | CyCore.Modifications.MoveY | CyCore.Modifications.MoveZ);
                                        if (mouseDragTool == null)
                                            mouseDragTool = new ToolMove(toolStack.Document, activeFoil, false, false, true);
                                        toolStack.Push(mouseDragTool, true);
                                    }
                                    return;
                                }
                                else
                                {
                                    // Nothing selected is movable, so the drag falls through to
                                    // rotating or panning below.
                                    draggedObject = null;
                                }
                            }
                            else
                            {
                                draggedObject = null;
                            }
                        }
                        else
                        {
                            draggedObject = null;
                        }
                    }
                }

				// Reached only when no tool was started: Shift pans, any other drag orbits the
				// camera.
				if (toolStack.IsEmpty)
                {
                    if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)
                    {
                        // mousePos is moved to the current point after each step, so every pan
                        // uses only the movement since the previous event.
                        int dx = (mousePos.X - e.X);
                        int dy = (mousePos.Y - e.Y);
                        worldView.PanBy(dx, dy, world, camera);
                        mousePos.X = e.X;
                        mousePos.Y = e.Y;
                        viewForm.Invalidate();
                    }
                    else
                    {
                        // rotate virtual camera
                        double aPhi = camera.Phi;
                        double aPsi = camera.Psi;
                        // Each pixel turns the camera by 0.75: a move of 10 pixels right and 4
                        // down adds 7.5 to Phi and subtracts 3.0 from Psi, the minus because
                        // screen y grows downward.
                        aPhi += (e.X - mousePos.X) * 0.75;
                        aPsi -= (e.Y - mousePos.Y) * 0.75;

                        camera.SetPhiPsi(aPhi, aPsi);

                        mousePos.X = e.X;
                        mousePos.Y = e.Y;

                        viewForm.Invalidate();
                    }
                }
            }
            else if (mouseRightTrack)
            {
                // Zoom factor is 1 + 0.005 per pixel of upward movement: 20 pixels up gives 1.1,
                // 20 pixels down gives 0.9. An empty world skips zooming, and so does a purely
                // horizontal move.
                if ((mousePos.Y - e.Y != 0) && !world.WorldBounds.Empty)
                {
                    double zoom = (double)(mousePos.Y - e.Y);
                    zoom = 1.0 + 0.005 * zoom;

                    worldView.ZoomFactor(zoom, world, camera);
                    mousePos.X = e.X;
                    mousePos.Y = e.Y;
                    
					viewForm.Invalidate();
                }
            }
            else if (!world.Empty)
            {
                // The assignment inside the condition keeps the hover result for a following left
                // drag; hovering a drag point highlights its position and forgets any picked
                // object.
                if ((activeDraggedPointInfo = DragpointUnderCursor(new System.Drawing.Point(e.X, e.Y), View.Document.SelectedObjects, new ObjectDetectionArgs())) != null)
                {
                    lastPickedObject = null;
                    worldView.HilitedSnapPoint = GetDragPointPosition(activeDraggedPointInfo);
                }
                else if (worldView.SnapCursor(e.X + 0.5, e.Y + 0.5, world, camera, (ISceneNode)null, SnapFlags.SnapOnAll, (double)Application.Settings.Snap.SnapRadius, out snapResult))
                {
                    lastPickedObject = snapResult.NodeHit;
                    lastPickedPosition = snapResult.PointHit;
                }
                else if (lastPickedObject != null)
                {
                    lastPickedObject = null;
                }
            }
            else
            {
                // forward event to current active function
                base.OnMouseMove(sender, e);
            }

            // Reference comparison: a new highlighted point or a change to null invalidates the
            // window once, then the new value is kept for the next move.
            if (activeWorkingPlane != worldView.HilitedSnapPoint)
            {
                viewForm.Invalidate();
                activeWorkingPlane = worldView.HilitedSnapPoint;
            }
        }

        /// <summary>
        /// fills the active snapped/picked DragpointInformation in the DragInformationList
        /// which contains all points which are located on the actual position of the cursor.
        /// </summary>
        /// <param name="args"></param>
        /// <returns>returns the active DragPoint information with all necessary
        /// information for the concern object, returns null if nothing exists
        /// </returns>
        public override DragInformationList DragpointUnderCursor(Point point, BaseObjectCollList selectedObjects, ObjectDetectionArgs args)
        {
            // Stays null on the early returns, which the finally block relies on.
            DragInformationList dSelected = null;
            try
            {
                // Without a selection there is nothing to test; the finally block still runs and
                // sets the cursor for a null result.
                if (selectedObjects.Count < 1) return null;

                // first save all points for redraw ...
                DragpointsDeselect();

                // Radius in pixels around the cursor within which a projected drag point counts as
                // hit.
                int selectionRadius = Application.Settings.Selection.SelectionRadius;
                
                Vector2 PointDC = new Vector2(point.X, point.Y);
                
                dSelected = new DragInformationList();                
                
                // Only objects whose drag points were built by ShowDragPoints are tested. Each
                // point's centre is projected to pixels; the last point within the radius wins
                // because dsFound and its index are overwritten. With radius 5 and the cursor at
                // (100,100), a point at (103,104) is exactly 5 away and is not hit.
                foreach (IBaseObject selectedObject in selectedObjects)
                {
                    DragInformation dsFound = null;
                    if (objDragInfos.ContainsKey(selectedObject.ObjectGuid))
                        foreach (DragInformation ds in objDragInfos[selectedObject.ObjectGuid])
                            foreach (DragPoint dragpoint in ds.Points)
                            {
                                Vector3 dragPointWC = dragpoint.GetCenter();
                                if (dragPointWC != null)
                                {
                                    Vector2 dragPointDC = worldView.WCtoDC(dragPointWC);
                                    if (PointDC.GetDistanceTo(dragPointDC) < selectionRadius)
                                    {
                                        // The cached DragInformation itself is changed here, so
                                        // its SelectedIndex and SelectedBaseObject stay set for
                                        // later users of objDragInfos.
                                        dsFound = ds;
                                        dsFound.SelectedIndex = ds.Points.IndexOf(dragpoint);
                                        dsFound.SelectedBaseObject = selectedObject as BaseObject;
                                    }
                                }
                            }
                    // At most one DragInformation per selected object ends up in the result.
                    if (dsFound != null)
                        dSelected.Add(dsFound);
                    // else no dragpoints for this object found or dragpoints hidden ...
                }

                // check if dSelected contains more than 1 drag point, this can be caused 
                // if more than 1 points are located on the same or nearby position.
                if (dSelected.Count < 1)
                {
                    return null;
                }
                else
                {
                    // Marks the chosen point of each entry; ShowSelectedDragPoint later finds the
                    // highlighted point through these flags.
                    foreach (DragInformation dInfo in dSelected)
                        dInfo.Points[dInfo.SelectedIndex].IsSelected = true;
                    SetDragpointCursor(dSelected);
                    return dSelected;
                }
            }
            catch
            {
                // Any exception during the search returns null as if nothing were under the
                // cursor.
                return null;
            }
            finally
            {
                // Runs on every path, including the early returns and the catch, so the cursor
                // always follows the result; on success it is set a second time with the same
                // list.
                SetDragpointCursor(dSelected);
            }
        }

        public override void OnMouseDown(object sender, MouseEventArgs e)
        {
			// Presses are ignored while raytracing or walking through.
			if (raytracing || walkthrough)
				return;
			ToolStack toolStack = ToolStack;
			// As in OnMouseMove, Alt bypasses the active tool so the camera can be moved while it
			// runs.
			if (!toolStack.IsEmpty && (Control.ModifierKeys & Keys.Alt) == 0)
            {
                // forward event to current active function
                toolStack.OnMouseDown(sender, e, this);
            }
            else if (!mouseLeftTrack && !mouseRightTrack)
            {
                // A track starts only when neither button is tracked yet, so pressing the second
                // button during a drag is ignored.
                if (e.Button == MouseButtons.Left)
                {
                    mouseLeftTrack = true;
                    mousePos.X = e.X;
                    mousePos.Y = e.Y;
                    // Mouse capture keeps move and up events coming when the pointer leaves the
                    // window during the drag.
                    viewForm.Capture = true;
                    // Cleared by OnMouseMove once the pointer moves 3 pixels; if still set at
                    // release, the release is a click.
                    dragStarting = true;
                    viewForm.Focus();         // 3D-view has now mouse "focus"
                }
                else if (e.Button == MouseButtons.Right)
                {
                    mouseRightTrack = true;
                    mousePos.X = e.X;
                    mousePos.Y = e.Y;
                    viewForm.Capture = true;
                    dragStarting = true;
                    viewForm.Focus();         // 3D-view has now mouse "focus"
                }
            }
        }

        public override void OnMouseUp(object sender, MouseEventArgs e, ContextMenu contextMenu)
        {
			// Releases are ignored while raytracing or walking through.
			if (raytracing || walkthrough)
				return;
			ToolStack toolStack = ToolStack;
			// Forwarding does not return: a track started at mouse-down (tool stack empty or Alt
			// held then) is still ended below.
			if (!toolStack.IsEmpty)
            { // forward event to current active function
				if ((Control.ModifierKeys & Keys.Alt) == 0)
				{
					base.OnMouseUp(sender, e, contextMenu);
					toolStack.OnMouseUp(sender, e, this, contextMenu);
				}				
            }

            // Without a tracked button there is nothing more to do, which is also the case right
            // after a double click.
            if (!mouseLeftTrack && !mouseRightTrack)
                return;
            else if (mouseLeftTrack)
            {
                mouseLeftTrack = false;
                viewForm.Capture = false;

                #region check for a selected DRAGPOINT
                // Still set means the pointer never moved 3 pixels since the press, so this
                // release is handled as a click.
                if (dragStarting)
                {
                    dragStarting = false;
                    // we know that there is no active tool, but maybe there is an point
                    // to drag, check the mouse-position !
                    lastDraggedPointInfo = DragpointUnderCursor(new Point(e.X, e.Y), toolStack.Document.SelectedObjects, new ObjectDetectionArgs());
                    if (lastDraggedPointInfo != null)
                    {
						if (toolStack.IsEmpty)
                        {
							if (toolStack.Document != null)
							{
								// Tool erzeugen, ins Stack einfügen und ausführen
								Tool tool = new ToolDragging(toolStack.Document, activeFoil, lastDraggedPointInfo, false, false, false);
								toolStack.Push(tool, true);                   // hochklappen auf first Tool
							}
                        }
						lastDraggedPointInfo = null;
						return;
                    }
                    // A click on a mark of the shown 3D measure lets its object edit that length.
                    if (Measurement.Measures.Measure3DObject.OnNodeClicked(lastPickedObject))
                    {
                    }
                    // keep information
                    else if (lastPickedObject != null)
                    {
                        // Shift decides the second argument of SelectObjects below, true without
                        // Shift and false with it.
                        bool bShift = (Control.ModifierKeys & Keys.Shift) == Keys.Shift;
                        // select object
                        ISceneNode sceneNode = lastPickedObject.Root;
                        // Only a group or geometry root is mapped back to a document object; other
                        // roots leave the selection unchanged.
                        if (sceneNode != null && (sceneNode is IGroupNode || sceneNode is IGeometryNode))
                        {
                            // find document object which belongs to visual object
                            Document document = View.Document;
                            
                            BaseObject baseObject = document.FindBaseObjectByGuid(sceneNode.GUID) as BaseObject;
                            if (baseObject != null)
                            {
                                // Only objects allowed by the selection settings and the active
                                // foil are selected; a click on any other object selects nothing.
                                ObjectDetectionArgs objectDetectionArgs = new ObjectDetectionArgs(Application.Settings.Selection.SelectableObjectsList);
                                objectDetectionArgs.ActiveFoil = ActiveFoil;

                                if (objectDetectionArgs.Matches(baseObject))
                                {
                                    // mousePos still holds the press point, which equals the
                                    // release point within 3 pixels, and it is converted onto the
                                    // working plane for the selection list.
                                    SelectionList selectionList = new SelectionList(DCtoWC(mousePos), this);
                                    selectionList.Add(new Selection(baseObject, 0.0));
                                    document.SelectedObjectsWithDragging = true;
                                    document.SelectObjects(selectionList, !bShift);
                                }
                                else
                                {
                                    document.SelectObjects(null, true);
                                }
                            }
                        }
                    }
                    else
                    {
                        // A click on empty space passes null with true, the same call as for a
                        // non-matching object.
                        View.Document.SelectObjects(null, true);
                    }
                }
                #endregion

                // Ends any object drag started in OnMouseMove.
                if (draggedObject != null)
                {
                    draggedObject = null;
                }
            }
            else if (mouseRightTrack)
            {
                mouseRightTrack = false;
                viewForm.Capture = false;
                // Only a right click without movement opens the context menu; a right drag was a
                // zoom.
                if (dragStarting && contextMenu != null)
                {
                    base.OnMouseUp(sender, e, contextMenu);

                    // When the first menu item has a submenu, the new items go into that submenu
                    // instead of the top level.
                    Menu.MenuItemCollection mis = contextMenu.MenuItems;
                    if (mis.Count > 0)
                        if (mis[0].MenuItems.Count > 0)
                            mis = contextMenu.MenuItems[0].MenuItems;
                    ((IList)mis).Insert(0, new MenuItem(A.PP.L(12467)/*dash*/));
                    MenuItem miShowall = new MenuItem(ResourceHelper.GetString(A.PP.L(12893) /*Show all*/), new EventHandler(this.OnCmdShowAll), Shortcut.None);
                    // Show all is disabled when the world is empty.
                    miShowall.Enabled = !world.Empty;
                    ((IList)mis).Insert(0, miShowall);
                    CompleteContextMenu(contextMenu);
                }
                dragStarting = false;
            }
        }

        public override void OnDoubleClick(object sender, EventArgs e)
        {
            // Clearing both tracks makes the next OnMouseUp return at once, so the double click's
            // release is neither a click selection nor a context menu.
            mouseLeftTrack = false;
            mouseRightTrack = false;
            base.OnDoubleClick(sender, e);
        }

        public override void OnPrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            if ((e == null) || (e.Graphics == null))
                return;
            // Setting Cancel on the page event stops the print job from this handler; Print goes
            // through PrintDocument.PrintView instead.
            e.Cancel = true;
        }

        public override void OnKeyUp(object sender, KeyEventArgs e)
        {
            if (raytracing || walkthrough)
            {
                // While raytracing or walking through, only Escape is handled; clearing both flags
                // also lets OnProgressAbort abort a running raytrace.
                if (e.KeyCode == Keys.Escape)
                {
                    raytracing = false;
                    walkthrough = false;
                }
            }
            else
                base.OnKeyUp(sender, e);
        }

		public override bool ProcessDialogKey(Keys keyData)
		{
            // In walkthrough mode keys are left to normal processing by returning false.
            if (walkthrough)        // do not process keys
                return false;

			double aPhi, aPsi;
			// Each arrow key turns the camera by 3.75 per press, e.g. Left takes Phi from 30 to
			// 26.25; any other key returns false so the form processes it.
			switch (keyData)
			{
				case Keys.Left:			aPhi = camera.Phi - 3.75;
										aPsi = camera.Psi;
										camera.SetPhiPsi(aPhi, aPsi);
										break;
				
				case Keys.Right:		aPhi = camera.Phi + 3.75;
										aPsi = camera.Psi;
										camera.SetPhiPsi(aPhi, aPsi);
										break;

				case Keys.Up:			aPhi = camera.Phi;
										aPsi = camera.Psi - 3.75;
										camera.SetPhiPsi(aPhi, aPsi);
										break;

				case Keys.Down:			aPhi = camera.Phi;
										aPsi = camera.Psi + 3.75;
										camera.SetPhiPsi(aPhi, aPsi);
										break;

				default:				return false;					// this key was not concerned
			}
			viewForm.Invalidate();
			// True marks the key as handled, so it is not processed further by the form.
			return true;
		}

		public override void RotateViewLeft(object sender, int elapsedTime)
		{
			// Timer-driven: a zero or negative elapsed time does nothing.
			if (elapsedTime <= 0)
				return;
		
			double aPhi;
		
			// Angle is elapsed milliseconds times RotationSpeed per second: 200 ms at the default
			// 0.75 gives 0.15, and with Shift 0.45.
			aPhi = elapsedTime * RotationSpeed/1000;
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift to turn faster
				aPhi *= 3;

			Matrix4 R = new Matrix4();
			// The view vector is turned about the camera's Up axis while the position stays fixed,
			// so the camera turns on the spot; RotateViewRight uses the same steps with the
			// opposite sign.
			R.InitAxisRotated(camera.Up, -aPhi);
			Vector3 temp = camera.Target - camera.Position;
			temp.Transform(R);
			camera.Target = camera.Position+temp;
			worldView.Render(world,camera);
		}

		public override void RotateViewRight(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;

			double aPhi;

			aPhi = elapsedTime * RotationSpeed/1000;
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift to turn faster
				aPhi *= 3;

			Matrix4 R = new Matrix4();
			R.InitAxisRotated(camera.Up, aPhi);
			Vector3 temp = camera.Target - camera.Position;
			temp.Transform(R);
			camera.Target = camera.Position+temp;
			worldView.Render(world,camera);
		}

		public override void RotateViewUp(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;

			double aPsi;

			aPsi = elapsedTime * RotationSpeed/1000;
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift to turn faster
				aPsi *= 3;

			// Horizontal axis across the view: Direction cross Up with its z removed, normalized,
			// so the camera tilts about a level axis.
			Vector3 v = camera.Direction.CrossProduct(camera.Up);
			v.z = 0.0;

			double d = v.Normalize();

			Matrix4 R = new Matrix4();
			R.InitAxisRotated(v, aPsi);
			Vector3 temp = camera.Target - camera.Position;
			temp.Transform(R);

			// If the tilted view vector's cross product with Up points against that axis, the tilt
			// would carry the view past the vertical, so the step is dropped and the camera left
			// unchanged.
			if (temp.Normalized().CrossProduct(camera.Up).DotProduct(v) < 0.0)
				return;

			camera.Target = camera.Position+temp;
			
			worldView.Render(world,camera);
		}

		public override void RotateViewDown(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;
		
			double aPsi;

			aPsi = elapsedTime * RotationSpeed/1000;
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)
				aPsi *= 3;

			// Same horizontal tilt axis as in RotateViewUp, with the angle negated.
			Vector3 v = camera.Direction.CrossProduct(camera.Up);
			v.z = 0.0;
			v.Normalize();

			Matrix4 R = new Matrix4();
			R.InitAxisRotated(v, -aPsi);
			Vector3 temp = camera.Target - camera.Position;
			temp.Transform(R);

			// Same check as in RotateViewUp: a tilt past the vertical is dropped.
			if (temp.Normalized().CrossProduct(camera.Up).DotProduct(v) < 0.0)
				return;

			camera.Target = camera.Position+temp;
			
			worldView.Render(world,camera);
		}

		public override void MoveViewLeft(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;

			// Sideways step along the horizontal axis Direction cross Up with z removed, so
			// strafing never changes height; MoveViewRight adds the same vector that this method
			// subtracts.
			Vector3 v = camera.Direction.CrossProduct(camera.Up);
			v.z = 0.0;
			double d = v.Normalize();
			
			// Step length is elapsed milliseconds times MovementSpeed per second: 400 ms at the
			// default 2.5 gives 1.0, and with Shift and the default factor of 3 gives 3.0.
			double aPhi = elapsedTime * MovementSpeed/1000;

			// Scale the direction vector with amountdt
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift for 3 fold walkspeed
				aPhi *= ShiftSpeedupFactor;
			v.Scale(aPhi, aPhi, aPhi);

			// Subract this vector from position and direction
			camera.Position = camera.Position - v;
			camera.Target = camera.Target - v;
			worldView.Render(world,camera);
		}

		public override void MoveViewRight(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;
		
			Vector3 v = camera.Direction.CrossProduct(camera.Up);
			v.z = 0.0;
			double d = v.Normalize();
			
			double aPhi = elapsedTime * MovementSpeed/1000;

			// Scale the direction vector with amountdt
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift for 3 fold walkspeed
				aPhi *= ShiftSpeedupFactor;
			v.Scale(aPhi, aPhi, aPhi);

			// Add this vector to position and direction
			camera.Position = camera.Position + v;
			camera.Target = camera.Target + v;
			worldView.Render(world,camera);
		}

		public override void MoveViewUp(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;

			// Only the z part of Up is kept, so after normalizing the step is straight up along z
			// when Up points upward, whatever the camera tilt.
			Vector3 v = new Vector3(camera.Up);
			v.x = v.y = 0.0;
			v.Normalize();

			double aPhi = elapsedTime * MovementSpeed/1000;			

			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift for 3 fold walkspeed
				aPhi *= ShiftSpeedupFactor;

			// Scale the direction vector with amountdt
			v.Scale(aPhi, aPhi, aPhi);

			camera.Position = camera.Position + v;
			camera.Target = camera.Target + v;
			worldView.Render(world,camera);
		}

		public override void MoveViewDown(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;
		
			// Same vertical unit vector as MoveViewUp, subtracted below to go down.
			Vector3 v = new Vector3(camera.Up);
			v.x = v.y = 0.0;
			double d = v.Normalize();

			double aPhi = elapsedTime * MovementSpeed/1000;

			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift for 3 fold walkspeed
				aPhi *= ShiftSpeedupFactor;

			// Scale the direction vector with amountdt
			v.Scale(aPhi, aPhi, aPhi);

			// Subract this vector from position and direction
			camera.Position = camera.Position - v;
			camera.Target = camera.Target - v;
			worldView.Render(world,camera);
		}

		public override void MoveViewForward(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;
		
			// The view direction with z removed, so walking forward stays level even when the
			// camera looks up or down; MoveViewBack subtracts the same vector.
			Vector3 v = new Vector3(camera.Direction);
			v.z = 0.0;
			double d = v.Normalize();

			double aPhi = elapsedTime * MovementSpeed/1000;			

			// Scale the direction vector with amountdt
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift for 3 fold walkspeed
				aPhi *= ShiftSpeedupFactor;
			v.Scale(aPhi, aPhi, aPhi);

			camera.Position = camera.Position + v;
			camera.Target = camera.Target + v;
			worldView.Render(world,camera);
		}
		
		public override void MoveViewBack(object sender, int elapsedTime)
		{
			if (elapsedTime <= 0)
				return;
		
			Vector3 v = new Vector3(camera.Direction);
			v.z = 0.0;
			double d = v.Normalize();

			double aPhi = elapsedTime * MovementSpeed/1000;

			// Scale the direction vector with amountdt
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)		// shift for 3 fold walkspeed
				aPhi *= ShiftSpeedupFactor;
			v.Scale(aPhi, aPhi, aPhi);

			camera.Position = camera.Position - v;
			camera.Target = camera.Target - v;
			worldView.Render(world,camera);
		}

		public void MoveViewByVectors(Vector3 deltaPosition, Vector3 deltaTarget)
		{
			// Both deltas are subtracted: passing (1,0,0) for each moves position and target by −1
			// in x and keeps the view direction; different deltas also turn the camera.
			if ((deltaPosition==null) || (deltaTarget==null))
				return;
			camera.Position = camera.Position - deltaPosition;
			camera.Target = camera.Target - deltaTarget;
			worldView.Render(world,camera);
		}

		/// <summary>
		/// Turns the camera, placed by the caller, to the building: a top view keeps looking
		/// straight down at the height of <paramref name="center"/>, a side view stands at
		/// <paramref name="position"/> and looks level at the centre. Then the view is drawn anew.
		/// </summary>
		public void AdjustView(bool top, Vector3 center, Vector3 position)
		{
			if (center == null || position == null)
				return;
			Vector3 target;
			if (top)
			{
				// Top view: the camera stays where it is and the target is straight below or above
				// it at the height of the centre.
				target = new Vector3(camera.Position.x, camera.Position.y, center.z);
			}
			else
			{
				// Side view: the camera moves to the given position and looks at the centre's x
				// and y at its own height, so the line of sight is level.
				camera.Position = new Vector3(position);
				target = new Vector3(center.x, center.y, position.z);
			}
			// A target on the camera gives no direction: the camera keeps the one it has.
			if (!target.NearEqual(camera.Position))
				camera.Target = target;
			// The camera has already been changed at this point; without a view or form only the
			// redraw is skipped.
			if (view == null || viewForm == null)
				return;
			worldView.Render(world, camera);
			viewForm.Invalidate();
		}

		#region Drag Management

        // This is a item reference from the picked dragInformationList.
        private Vector3 GetDragPointPosition(DragInformation dragInformation)
        {
            try
            {
                // Only constructional elements carry drag-point nodes in their visualization.
                BConstructionalElement cobject = dragInformation.SelectedBaseObject as BConstructionalElement;
                if(cobject==null)
                    return null;
                
                ISceneNode rootNode = cobject.GetVisualizationObject();
                if (rootNode == null) return null;
                
                for (int j = 0; j < rootNode.ChildCount; j++)
                {
                    IDragpointsNode dnode = rootNode.GetChild(j) as IDragpointsNode;
                    if (dnode == null) continue;
                    
                    // Insertion nodes serve insert drag points and changeable-coordinate nodes
                    // serve coordinate changes; the first matching child node supplies the
                    // coordinate at the selected index.
                    if ((dnode.DragType == DragpointsType.InsertionPoints && dragInformation.DragType == DragPoint.eType.insert) || (dnode.DragType == DragpointsType.ChangeableCoordinatesPoints && dragInformation.DragType == DragPoint.eType.change_coordinates))
                    {
                        // We found that DragpointsNode !
                        return dnode.DragCoordinates[(int)dragInformation.SelectedIndex];
                    }
                }
                return null;
            }
            catch
            {
                // An exception, such as a selected index beyond the node's coordinates, yields
                // null like a missing node.
                return null;
            }
        }

        private Vector3 GetDragPointPosition(DragInformationList dragInformationList)
        {
            Vector3 newDragCoordinate;
            // Returns the position of the first entry whose drag-point node is found, or null if
            // none is found or the list is empty.
            foreach (DragInformation iteration in dragInformationList)
            {
                newDragCoordinate = GetDragPointPosition(iteration);
                if (newDragCoordinate != null)
                {
                    return newDragCoordinate;
                }
            }
            return null;
        }

		public override void ShowDragPoints(BaseObject obj)
        {
            // Drag-point nodes are built only once per object; HideDragPoints removes both the
            // nodes and the cache entry.
            if (!objDragInfos.ContainsKey(obj.ObjectGuid))
            {
                BConstructionalElement cobject = obj as BConstructionalElement;
                if (cobject == null)
                    return;

                // Dragpoints in parents
                DragPointList basicDragpointsList = obj.GetDragPoints(DragPoint.eType.change_coordinates);
                // Without change-coordinate points nothing is built or cached, so insert points
                // are only shown for objects that also have change-coordinate points.
                if (basicDragpointsList == null || basicDragpointsList.Count < 1) return;
                #region Add dragpoints to visu-tree (only 3D)
                ISceneNode rootNode = cobject.GetVisualizationObject();
                if (rootNode == null) return;

                DragInformationList draginfo = new DragInformationList();

                if ((basicDragpointsList != null) && (basicDragpointsList.Count > 0))
                {
                    DragInformation newDragInfo = new DragInformation(DragPoint.eType.change_coordinates);
                    newDragInfo.Points = basicDragpointsList;
                    draginfo.Add(newDragInfo);

                    // Each node position copies the drag point's LinkPoint1 and is tagged with the
                    // DragInformation it belongs to.
                    List<Vector3> basicDragpoints = new List<Vector3>();
                    foreach (DragPoint dp in basicDragpointsList)
                    {
                        Vector3 nv = new Vector3(dp.LinkPoint1);
                        nv.Tag = newDragInfo;
                        basicDragpoints.Add(nv);
                    }

                    // Two child nodes are made from the same positions, one of relative points and
                    // one of changeable-coordinate points; GetDragPointPosition looks up the
                    // latter.
                    IDragpointsNode visuDP = SceneManager.CreateDragpointsNode(DragpointsType.RelativePoints, basicDragpoints, newDragInfo.Points.IsClosedPoly);
                    int visuDPIndex = rootNode.AddChild(visuDP);

                    IDragpointsNode visuCCP = SceneManager.CreateDragpointsNode(DragpointsType.ChangeableCoordinatesPoints, basicDragpoints, newDragInfo.Points.IsClosedPoly);
                    int visuCCIndex = rootNode.AddChild(visuCCP);
                }
                // Insert-Dragpoints in parents
                DragPointList basicInsertList = obj.GetDragPoints(DragPoint.eType.insert);
                if (basicInsertList != null && basicInsertList.Count > 0)
                {
                    DragInformation newInsertInfo = new DragInformation(DragPoint.eType.insert);
                    newInsertInfo.Points = basicInsertList;
                    draginfo.Add(newInsertInfo);

                    List<Vector3> basicInsert = new List<Vector3>();

                    foreach (DragPoint dp in basicInsertList)
                    {
                        // Insert points sit midway between the two link points: (0,0,0) and
                        // (4,2,0) give (2,1,0).
                        Vector3 nv = new Vector3((dp.LinkPoint1 + dp.LinkPoint2) * 0.5);
                        nv.Tag = newInsertInfo;
                        basicInsert.Add(nv);
                    }

                    IDragpointsNode visuInsert = SceneManager.CreateDragpointsNode(DragpointsType.InsertionPoints, basicInsert, newInsertInfo.Points.IsClosedPoly);
                    int visuIDPIndex = rootNode.AddChild(visuInsert);
                }
                #endregion

                // The cache entry lets DragpointUnderCursor test this object's points.
                objDragInfos.Add(obj.ObjectGuid, draginfo);
            }
        }

		public override void HideDragPoints(BaseObject obj)
        {
            // Objects that have no cached drag points are left untouched.
            if (objDragInfos.ContainsKey(obj.ObjectGuid))
            {
                BConstructionalElement cobject = obj as BConstructionalElement;
                if (cobject != null)
                {
                    ISceneNode rootNode = cobject.GetVisualizationObject();
                    if (rootNode == null) return;

                    List<IDragpointsNode> toDel = new List<IDragpointsNode>();
                    // Drag-point children are collected first and removed afterwards, so removing
                    // does not shift the indexes of the loop; their snap points are cleared before
                    // removal.
                    for (int j = 0; j < rootNode.ChildCount; j++)
                    {
                        IDragpointsNode dnode = rootNode.GetChild(j) as IDragpointsNode;
                        if (dnode == null) continue;
                        dnode.SnapPoints.Clear();
                        toDel.Add(dnode);
                    }

                    foreach (IDragpointsNode dnode in toDel)
                        rootNode.RemoveChild(dnode);
                }
                // The cache entry is removed even when the object is not a constructional element.
                objDragInfos.Remove(obj.ObjectGuid);
            }
            return;
        }

		public override void DragPointsUpdateView()
		{
			base.DragPointsUpdateView();
			// After the base update the scene graph's snap points are rebuilt from the current
			// nodes.
			world.UpdateSnapPoints();
		}

		#endregion
		protected override void ShowSelectedDragPoint(object sender, MouseEventArgs e)
		{
			if (ViewMan == null)
				return;
			// Only checked while no tool is active; otherwise the hot point stays null.
			ToolStack toolStack = ToolStack;
			lastHotPoint = null;
			if (toolStack.IsEmpty)
			{
				// The search marks the points under the cursor as selected; the last one marked
				// becomes the hot point.
				DragInformationList arr = DragpointUnderCursor(new Point(e.X, e.Y), toolStack.Document.SelectedObjects, new ObjectDetectionArgs());
				if (arr != null)
				{
					if (arr.Count > 0)
					{
						foreach (DragInformation di in arr)
						{
							foreach (DragPoint dp in di.Points)
							{
								if (dp.IsSelected)
									lastHotPoint = dp;
							}
						}
					}
				}
			}

			// The view is invalidated only when the hot point differs from the one last shown,
			// including a change to or from null.
			if (lastHotPoint != lastHilitedPoint)
			{
				lastHilitedPoint = lastHotPoint;
				UpdateView(ViewUpdateReason.InvalidateView, this);
			}
		}

		public override bool Snap(Vector3 point, SnapInfo snapInfo)
		{
			// check args
			if (point == null)
				throw new BaseException(A.PP.L(12914));
			if (snapInfo == null)
				throw new BaseException(A.PP.L(12967));

			// The snap record refers back to this view.
			snapInfo.ViewMap = this;

			// The world point is projected to pixels and snapped there, skipping the nodes in
			// snapInfo.IgnoreObjects.
			Vector2 pointDC = worldView.WCtoDC(point);

			SnapResult snapResult = default(SnapResult);
			if (worldView.SnapCursor(pointDC.x, pointDC.y, world, camera, snapInfo.IgnoreObjects, SnapFlags.SnapOnAll, (double)Application.Settings.Snap.SnapRadius, out snapResult))
			{
				// The record stores the distance in world units from the given point to the hit
				// and starts as a point snap.
				SnapData rec = new SnapData(snapResult.PointHit.GetDistanceTo(point), pointDC, SnapData.SnapType.Point);
				rec.SnapPointWC = snapResult.PointHit;
				rec.SnapPoint = worldView.WCtoDC(snapResult.PointHit);

				// Exactly PointInPlane makes a line snap; exactly PointInPlane together with
				// PointOnLine makes an intersection; any other combination stays a point snap.
				if (snapResult.SnappedOn == SnapFlags.PointInPlane)
				{
					rec.SnapLineWC = snapResult.LineHit;
					rec.SnapLine = new Line2(worldView.WCtoDC(snapResult.LineHit.p1),
						worldView.WCtoDC(snapResult.LineHit.p2));

					rec.Type = SnapData.SnapType.Line;
				}
				else if (snapResult.SnappedOn == (SnapFlags.PointInPlane|SnapFlags.PointOnLine))
				{
					rec.SnapLineWC = snapResult.LineHit;
					rec.SnapLine = new Line2(worldView.WCtoDC(snapResult.LineHit.p1),
						worldView.WCtoDC(snapResult.LineHit.p2));

					rec.Type = SnapData.SnapType.Intersection;
				}

				// Plane, node and face of the hit are kept for every snap type.
				rec.SnapPlane = snapResult.PlaneHit;

                rec.SnapObject3D = snapResult.NodeHit;
                rec.SnapObject3DTriangleID = snapResult.FaceHit;

				// Every successful snap adds exactly one record.
				int index = snapInfo.Add(rec);
				return true;
			}
			return false;
        }

        public override bool SelectByPoint(Vector3 point, SelectionList selectedObjects)
        {
			// check args
			if (point == null)
				throw new BaseException(A.PP.L(12914));
			if (selectedObjects == null)
				throw new BaseException(A.PP.L(13026));

            return false;

        }
        
        public override BaseObjectCollList ObjectsUnderCursor(Point point, ObjectDetectionArgs args)
        {
            // Collects every matching object along the cursor ray.
            return ObjectsUnderCursor(point, args, false);
        }

        public override IBaseObject ObjectUnderCursor(Point point, ObjectDetectionArgs args)
        {
            // Stops at the first matching object, so an empty list means nothing matched under the
            // cursor.
            BaseObjectCollList list = ObjectsUnderCursor(point, args, true);
            if (list.Count <= 0)
                return null;
            return list[0];
        }

        public override IBaseObject ObjectUnderCursor(Vector3 point, ObjectDetectionArgs args)
        {
            // The world point is rounded to a pixel and then picked like a cursor position.
            Point dcPoint = WCtoDC(point);
            return ObjectUnderCursor(dcPoint, args);
        }

		public override IMaterial MaterialUnderCursor(Point point, ref Transform3D texTrans)
		{
			// texTrans is reset first so a caller never keeps a previous transform when nothing is
			// hit.
			texTrans = null;
			if (world.Empty)
				return null;

			// The pixel centre is picked with the selection radius; the hit node's material and
			// texture transform are returned.
			ISceneNode hitNode = null;
			Vector3 hitPosition = new Vector3();

			// note +0.5 conversion, because of ambiguity
			if (worldView.PickObject(point.X + 0.5, point.Y + 0.5, world, camera, ref hitNode, hitPosition, SnapFlags.All, (double)Application.Settings.Selection.SelectionRadius) && hitNode != null)
			{
				texTrans = hitNode.TextureTransform;
				return hitNode.Material;
			}
			else
			{
				return null;
			}
		}

		public override Ray GetViewRay(Point pixPoint)
		{
			// The 0.5 offset makes the ray pass through the pixel centre.
			return worldView.GetRay(pixPoint.X + 0.5, pixPoint.Y + 0.5, camera);
		}

		public override Ray GetViewRay(Vector3 worldPoint)
        {
			Point dcPoint = WCtoDC(worldPoint);
            return GetViewRay(dcPoint);
        }

        /// <summary>
        /// Zoom in to a certain world point
        /// </summary>
        /// <param name="p">Point to zoom in to</param>
        public override void ZoomInAtCursorPos(Vector3 p)
        {
			// Position and target move along the ray through p by 0.5/0.7, about 0.714 times the
			// ray direction; ZoomOutAtCursorPos moves back by the same amount.
			Point pdc = WCtoDC(p);
			Ray viewRay = worldView.GetRay(pdc.X+0.5, pdc.Y+0.5, camera);
			camera.Position = camera.Position + viewRay.direction*(0.5/0.7);
			camera.Target = camera.Target + viewRay.direction*(0.5/0.7);
			viewForm.Invalidate();
        }

        /// <summary>
        /// Zoom out from a certain world point
        /// </summary>
        /// <param name="p">Point to zoom out from</param>
        public override void ZoomOutAtCursorPos(Vector3 p)
        {
			Point pdc = WCtoDC(p);
			Ray viewRay = worldView.GetRay(pdc.X+0.5, pdc.Y+0.5, camera);
			camera.Position = camera.Position - viewRay.direction*(0.5/0.7);
			camera.Target = camera.Target - viewRay.direction*(0.5/0.7);
			viewForm.Invalidate();
        }

        /// <summary>
        /// Zooms the view by the given factor
        /// </summary>
        /// <param name="factor">The zoom factor</param>
        /// <param name="immediateUpdate">apply changes now</param>
        public override void ZoomFactor(double factor, bool immediateUpdate)
        {
			// The factor is inverted for the renderer: a factor of 2 reaches it as 0.5, the same
			// value a 100-pixel downward right drag produces in OnMouseMove.
			worldView.ZoomFactor(1.0/factor, world, camera);
			viewForm.Invalidate();
        }

        public override void ZoomRect(BBox2 zoomBox)
        {
            // Without a view or form the rectangle is ignored.
            if (view == null || viewForm == null) return;
            
				worldView.ZoomRect(zoomBox, world, camera);
			viewForm.Invalidate();
		}

        public override void ShowAll()
        {
            OnCmdShowAll(null, null);
        }

        /// <summary>
        /// Pans the view horizontally
        /// </summary>
        /// <param name="panStep">direction to pan the view; if negative view will be panned to the left or down</param>
        /// <param name="immediateUpdate"></param>
        public override void PanStepX(int panStep, bool immediateUpdate)
        {
			// The step is in pixels and goes straight to the renderer.
			worldView.PanBy(panStep, 0, world, camera);
			viewForm.Invalidate();
        }

        public override void PanStepY(int panStep, bool immediateUpdate)
        {
			worldView.PanBy(0, panStep, world, camera);
			viewForm.Invalidate();
        }

		public override Image GetImage(int width, int height)
		{
			// No image while raytracing or walking through, or after OnClosed.
			if (raytracing || walkthrough)
				return null;
			if (worldView == null)
				return null;
			return worldView.RenderToImage(world, camera, width, height);
		}
		
		public virtual void ResetLights()
		{
			// One ambient and four directional lights, with only light0 casting shadows.
			lightA.Enabled = true;
			lightA.LightColor = new Color4(1.0, 1.0, 1.0, 0.0);
			lightA.Intensity = 0.15;
			lightA.IsInternal = true;

			light0.Enabled = true;
			light0.Direction = new Vector3(0.7714483, 0.5744828, -0.2735632);
			light0.LightColor = new Color4(1.0, 1.0, 0.9, 0.0);
			light0.IsInternal = true;
			light0.CastsShadows = true;
			light0.Radius = 0.0;
			light0.CastsSmoothShadows = false;

			light1.Enabled = true;
			light1.Direction = new Vector3(0.0, -0.7249994, -0.6887494);
			light1.LightColor = new Color4(0.8, 0.8, 1.0, 0.0);
			light1.IsInternal = true;
			light1.CastsShadows = false;
			light1.Radius = 0.0;
			light1.CastsSmoothShadows = false;
			
			light2.Enabled = true;
			light2.Direction = new Vector3(-0.836125, 0.434785, -0.33445);
			light2.LightColor = new Color4(1.0, 1.0, 1.0, 0.0);
			light2.IsInternal = true;
			light2.CastsShadows = false;
			light2.Radius = 0.0;
			light2.CastsSmoothShadows = false;
			
			light3.Enabled = true;
			light3.Direction = new Vector3(0.0, 0.0, 1.0);
			light3.LightColor = new Color4(1.0, 1.0, 1.0, 0.0);
			light3.IsInternal = true;
			light3.CastsShadows = false;
			light3.Radius = 0.0;
			light3.CastsSmoothShadows = false;

			// Intensities are set last, after each light's enable, colour, direction and shadow
			// settings.
			lightA.AmbientIntensity = 0.15;
			light0.Intensity = 1.0;
			light1.Intensity = 0.5;
			light2.Intensity = 0.3;
			light3.Intensity = 0.1;
		}

        public override bool IsDropableFile(string fileName)
        {
            bool dropAble = base.IsDropableFile(fileName);
            
            if (dropAble)
            { // check if it is a view-map file type
                // Files the view-map IO registry supports are refused here even when the base
                // class would accept the drop.
                if (IOManager.IORegistry[CyFileType.ViewMap].IsSupportedFileType(fileName))
                    return false;
            }
            return dropAble;
        }

		#region Properties

        /// <summary>
        /// Get an initial movement speed [cm/s] in walk-through mode
        /// </summary>
        public double MovementSpeed
        {
            get
            {
                // Without a 3D view foil or walkthrough properties the speed is 250/1000*10, which
                // is 2.5 per second.
                BView3D view3D = viewFoil as BView3D;
                if(view3D==null || view3D.WalkthroughProps==null)
                    return 250.0/1000.0*10.0;
				return view3D.WalkthroughProps.MovementSpeed;
            }
        }

        /// <summary>
        /// Get an initial rotation speed [degree/s] in walk-through mode
        /// </summary>
        public double RotationSpeed
        {
            get
            {
                // Default of 0.75 per second without a 3D view foil or walkthrough properties.
                BView3D view3D = viewFoil as BView3D;
                if(view3D==null || view3D.WalkthroughProps==null)
                    return 0.75;
                return view3D.WalkthroughProps.RotationSpeed;
            }
        }

        /// <summary>
        /// Get an Multiplication factor to speed up using key shift
        /// </summary>
        public double ShiftSpeedupFactor
        {
            get
            {
                // Default of 3 without a 3D view foil or walkthrough properties.
                BView3D view3D = viewFoil as BView3D;
                if (view3D == null || view3D.WalkthroughProps == null)
                    return 3.0;
                return view3D.WalkthroughProps.ShiftSpeedupFactor;
            }
        }

		///	Rendermode specific
		public virtual BackgroundMode BackgroundMode
		{
			get			{	return worldView.BackgroundMode;		}
			set			
			{
				// Background settings go to the renderer first and are mirrored into the 3D view
				// foil's properties, so ExtractViewPoint and a reopened view see the same values.
				worldView.BackgroundMode = value;
                BView3D view3D = viewFoil as BView3D;
                if (view3D != null)
                    view3D.VisuProps.BackgroundMode = value;
                viewForm.Invalidate();
			}
		}

		public virtual DisplayMode DisplayMode
		{
			get			{	return worldView.DisplayMode;	}
			set			{	
				// Only an actual change is stored and redrawn.
				if (worldView.DisplayMode != value)
				{
					worldView.DisplayMode = value;
                    BView3D view3D = viewFoil as BView3D;
                    if (view3D != null)
                        view3D.VisuProps.DisplayMode = value;
                    viewForm.Invalidate();
                }
			}
		}

		public virtual Color4 BackgroundColor
		{
			get { return worldView.BackgroundColor; }
			set
			{
                // A colour counts as changed only beyond the tolerance of 1/256 in CompareTo, so
                // near-identical values cause no store or redraw; the other colour setters below
                // use the same test.
                if (worldView.BackgroundColor.CompareTo(value, 1.0 / 256.0) != 0)
				{
					worldView.BackgroundColor = value;
                    BView3D view3D = viewFoil as BView3D;
                    if (view3D != null)
                    {
                        System.Drawing.Color colorValue = new System.Drawing.Color();
                        value.CopyValuesTo(out colorValue);
                        view3D.VisuProps.BackgroundColor = colorValue;
                    }
                    viewForm.Invalidate();
                }
			}
		}

		public virtual string BackgroundImageFileName
		{
			get			{	return backpicURL;		}
			set
			{
				// Null or empty clears the background image and the stored path; the foil's
				// properties keep their old value.
				if (value == null || value == string.Empty)
				{
					backpicURL = "";
					worldView.BackgroundImage = null;
					return;
				}
				// The same path in different letter case is treated as unchanged and not reloaded.
				if (backpicURL != null && string.Compare(backpicURL, value, true) == 0)
					return;
				
				backpicURL = value;
				// If loading fails the renderer keeps its old image, yet the new path is stored
				// and mirrored into the foil.
				ITexture tex = SceneManager.LoadTexture(backpicURL, FileTypeCategoryType.Images);
				if (tex != null)
					worldView.BackgroundImage = tex;
                BView3D view3D = viewFoil as BView3D;
                if (view3D != null)
                    view3D.VisuProps.BackgroundImage = value;
                
                viewForm.Invalidate();
			}
		}

		public virtual Color4 BackgroundTopColor
		{
			get { return worldView.TopColor;	}
			set
			{
                if (worldView.TopColor.CompareTo(value, 1.0 / 256.0) != 0)
				{
					worldView.TopColor = value;
                    BView3D view3D = viewFoil as BView3D;
                    if (view3D != null)
                    {
                        System.Drawing.Color colorValue = new System.Drawing.Color();
                        value.CopyValuesTo(out colorValue);
                        view3D.VisuProps.TopColor = colorValue;
                    }
                    viewForm.Invalidate();
                }
			}
		}

		public virtual Color4 BackgroundHighColor
		{
			get { return worldView.HighColor; }
			set
			{
                if (worldView.HighColor.CompareTo(value, 1.0 / 256.0) != 0)
				{
					worldView.HighColor = value;
                    BView3D view3D = viewFoil as BView3D;
                    if (view3D != null)
                    {
                        System.Drawing.Color colorValue = new System.Drawing.Color();
                        value.CopyValuesTo(out colorValue);
                        view3D.VisuProps.HighColor = colorValue;
                    }
                    viewForm.Invalidate();
                }
			}
		}

		public virtual Color4 BackgroundLowColor
		{
			get { return worldView.LowColor; }
			set
			{
				if (worldView.LowColor.CompareTo(value, 1.0 / 256.0) != 0)
				{
					worldView.LowColor = value;
					viewForm.Invalidate();
                    BView3D view3D = viewFoil as BView3D;
                    if (view3D != null)
                    {
                        System.Drawing.Color colorValue = new System.Drawing.Color();
                        value.CopyValuesTo(out colorValue);
                        view3D.VisuProps.LowColor = colorValue;
                    }
                }
			}
		}
		
		public virtual Color4 BackgroundBottomColor
		{
			get { return worldView.BottomColor; }
			set
			{
				if (worldView.BottomColor.CompareTo(value, 1.0 / 256.0) != 0)
				{
					worldView.BottomColor = value;
					viewForm.Invalidate();
                    BView3D view3D = viewFoil as BView3D;
                    if (view3D != null)
                    {
                        System.Drawing.Color colorValue = new System.Drawing.Color();
                        value.CopyValuesTo(out colorValue);
                        view3D.VisuProps.BottomColor = colorValue;
                    }
                }
			}
		}
		
		public virtual bool SnapPointsVisible
		{
			get { return true; }
			set
			{
				if (worldView.SnapPointsVisible != value)
				{
					worldView.SnapPointsVisible = value;
					viewForm.Invalidate();
				}
			}
		}
		public virtual int SnapPointDrawingRadius
		{
			get			{	return worldView.SnapPointRadius;		}
			set			{	if (worldView.SnapPointRadius != value)
							{	worldView.SnapPointRadius = value;	
								viewForm.Invalidate();				}	}
		}
		public virtual Color4 SnapPointColor
		{
			get			{	return worldView.SnapPointColor;		}
			set			{	if (worldView.SnapPointColor.CompareTo(value, 1.0 / 256.0) != 0)
							{	worldView.SnapPointColor = value;
								viewForm.Invalidate();				}	}
		}
		public virtual Color4 SnapPointHighlightColor
		{
			get			{	return worldView.SnapPointHiliteColor;			}
			set			{	if (worldView.SnapPointHiliteColor.CompareTo(value, 1.0 / 256.0) != 0)
							{	worldView.SnapPointHiliteColor = value;
								viewForm.Invalidate();					}	}
		}
		public virtual double SnapPointTransparency
		{
			get { return worldView.SnapPointTransparency; }
			set
			{
				// Any difference larger than double.Epsilon counts as a change.
				if (Math.Abs(worldView.SnapPointTransparency - value) > double.Epsilon)
				{
					worldView.SnapPointTransparency = value;
					viewForm.Invalidate();
				}
			}
		}
		public virtual bool MeasurementsVisible
		{
			get			{	return worldView.ShowMeasurements;			}
			set			{	if (worldView.ShowMeasurements != value)
							{	worldView.ShowMeasurements = value;
								viewForm.Invalidate();					}	}
		}
		public virtual bool IsOrtho
		{
			get			{	return camera.Ortho;			}
			// Switching projection reframes the whole world, unlike the toggle in
			// OnCmdDisplayMode.
			set			{	if (camera.Ortho != value)
							{	camera.Ortho = value;
								worldView.ShowAll(world, camera);
								viewForm.Invalidate();
							}
			}
		}
		public virtual bool IsRaytracing
		{
			get			{	return raytracing;		}
		}
		public virtual ISceneGraph SceneGraph
		{
			get { return world; }
		}
		public virtual IRenderer Renderer
		{
			get			{	return worldView;		}
		}
		public virtual ICameraNode Camera
		{
			get			{	return camera;			}
		}
		/// <summary>
		/// The scene node hit by the last pick under the cursor (null when nothing was hit).
		/// </summary>
		public ISceneNode LastPickedObject
		{
			get			{	return lastPickedObject;	}
		}
		public virtual bool InternalLightsOn
		{
			// Only light0 is read, while the setter switches all five lights together.
			get			{	return light0.Enabled;	}
			set			{
							light0.Enabled = value;
							light1.Enabled = value;
							light2.Enabled = value;
							light3.Enabled = value;
							lightA.Enabled = value;
							viewForm.Invalidate();
						}
		}
		public virtual ILightNode AmbientLightSource
		{
			get			{	return lightA;			}
		}
		public virtual ILightNode LightSource0
		{
			get			{	return light0;			}
		}
		public virtual ILightNode LightSource1
		{
			get			{	return light1;			}
		}
		public virtual ILightNode LightSource2
		{
			get			{	return light2;			}
		}
		public virtual ILightNode LightSource3
		{
			get			{	return light3;			}
		}

		#endregion

		#region Viewing options

		// ATTACHING VIEW-PORT TO WINDOW

		public virtual void AttachWorldViewToWindow()
		{
			// The renderer takes the form's handle and is sized to the current client area before
			// any camera placement.
			worldView.GotWindow(viewForm.Handle);
			OnSizeChanged(null, null);
			// On the first attach only, this default viewpoint sets the viewing direction, and
			// ShowAll then frames the world from it. Later attaches keep the current camera.
			if (!isViewInit)
			{
				camera.Position = new Vector3(3.5, -7.0, 6.0);
				camera.Target = new Vector3(3.0, 3.5, 1.0);
				worldView.ShowAll(world,camera);
			}
		}

		public virtual void DetachWorldViewFromHandle()
		{
			// Called on hide and close; the renderer can be attached again by
			// AttachWorldViewToWindow.
			worldView.LostWindow();
		}

		public virtual bool SnapToSnapPoints(ISceneNode sourceNode, ISceneNodeList ignoreNodes, int snapRadius, Vector3 snapDir)
		{
			// Snaps using this view's scene graph and camera.
			return worldView.SnapToSnapPoints(sourceNode, ignoreNodes, snapRadius, snapDir, world, camera);
		}

		#endregion
		/// ObjectsUnderCursor

		private BaseObjectCollList ObjectsUnderCursor(Point point, ObjectDetectionArgs args, bool stopOnFirst)
        {
            BaseObjectCollList objects = new BaseObjectCollList();
			if (!world.Empty)
			{
                // Only the first accepted object's hit position is copied into args.
                bool setHitPosition = true;
				ISceneNode hitNode = null;
				Vector3 hitPosition = new Vector3();

                // pCursor stays the same through all picks; only the ray origin moves forward.
                Vector2 pCursor = new Vector2(point.X+0.5, point.Y+0.5);
    			Ray viewRay = worldView.GetRay(pCursor.x, pCursor.y, camera);
                ISceneNode igNode = null;
                if (args != null)
                {
                    igNode = args.IgnoreNode;
                    // PickedNodes is emptied so it lists only the nodes picked by this call.
                    args.PickedNodes.Clear();
                }

                SceneNodeList ignores = new SceneNodeList();
                if (igNode != null)
                    ignores.Add(igNode);


                // Repeated picking walks through everything along the ray; the count stops it
                // after 100 hits.
                int safety = 0;
                while(worldView.PickObject(pCursor, viewRay, igNode, world, camera, ref hitNode, hitPosition, SnapFlags.All, 5.0))
				{
                    safety++;
                    if (safety > 100) break;

                    // The next pick starts 0.001 past this hit along the ray, so it finds the next
                    // surface behind it.
                    viewRay.origin = hitPosition + viewRay.direction * 0.001;
                    
                    // note +0.5 conversion, because of ambiguity
                    if (hitNode != null)
						{
							// Hits are mapped to document objects through the GUID of their group
							// root; hits whose root is not a group node are skipped.
							IGroupNode root = hitNode.Root as IGroupNode;
							if (root != null)
							{
								// find document object which belongs to visual object
								BaseObject baseObject = View.Document.FindBaseObjectByGuid(root.GUID) as BaseObject;
                                // Each object is listed once even when the ray hits several of its
                                // surfaces.
                                if (baseObject != null && !objects.Contains(baseObject))
								{
                                    if (args==null || args.Matches(baseObject))
                                    {
                                        int index = objects.Add(baseObject);
                                        if (args != null)
                                            args.PickedNodes.Add(hitNode);
                                        // With stopOnFirst the loop ends right after the first
                                        // accepted object and its hit position.
                                        if (setHitPosition)
                                        {
                                            if(args != null)
                                                args.HitPosition.CopyValuesFrom(hitPosition);
                                            if (stopOnFirst) break;
                                            setHitPosition = false;
                                        }
                                    }
								}
							}
						}
				}
			}
			return objects;
		}

		protected virtual void OnCmdShowAll(object sender, EventArgs e)
		{
			// Does nothing after OnClosed.
			if (worldView == null)
				return;
            worldView.ShowAll(world, camera);
			viewForm.Invalidate();
		}

		protected virtual void OnCmdLoadObject(object sender, EventArgs e)
		{
			if (worldView == null)
				return;

			// The user picks a graphical object file; cancelling the dialog changes nothing.
			CyOpenFileDialog fileDialog = new CyOpenFileDialog(CyFileType.GraphicalBaseObject);
			if (fileDialog.ShowDialog() != DialogResult.OK)
				return;
			string fileName = fileDialog.ChosenFile;

			// A wait cursor is shown while loading, and the old cursor is restored at the end on
			// every path after the dialog.
			Cursor oldCursor = viewForm.Cursor;
			viewForm.Cursor = System.Windows.Forms.Cursors.WaitCursor;

			BMeshObject bObj = null;
			try
			{
				// A load or insert failure is logged; the message box below is shown when the mesh
				// object could not be created.
				bObj = new BMeshObject(View.Document, fileName);
				View.Document.Insert(bObj, View.ActiveFoil, Document.UndoMode.CreateItem);
            }
            catch (Exception x)
            {
                Logging.Log(this, A.PP.L(13099), x.Message, LoggingType.Error);
            }
            if (bObj == null)
			{
				MessageBox.Show(A.PP.L(13130)/*"The desired file could not be loaded !"*/, A.PP.L(13233)/*"Load Object Error"*/);
			}
			// The view is reframed after every load attempt, successful or not.
			OnCmdShowAll(null, null);
			viewForm.Invalidate();
			viewForm.Cursor = oldCursor;
		}

		protected virtual void OnCmdDisplayMode(object sender, EventArgs e)
		{
			DisplayMode dm = worldView.DisplayMode;
			// Menu positions 0 to 4 choose a display mode; position 6 toggles the projection
			// without reframing and returns; any other position keeps the current mode.
			switch ((sender as MenuItem).Index)
			{
				case 0:	dm = DisplayMode.QuickFill;	break;
				case 1:	dm = DisplayMode.Lines;		break;
				case 2:	dm = DisplayMode.Filled;	break;
				case 3:	dm = DisplayMode.Transparent; break;
				case 4:	dm = DisplayMode.Shaded;	break;
				case 6:	camera.Ortho = !camera.Ortho;
						viewForm.Invalidate();
						return;
			}
			worldView.DisplayMode = dm;
			viewForm.Invalidate();
		}

		protected virtual void OnCmdBackMode(object sender, EventArgs e)
		{
			// Position 0 edits the background colour in a colour dialog; positions 1 to 4 ask for
			// an image and set background picture, sky dome, horizontal or chess mode.
			if ((sender as MenuItem).Index == 0)
			{
				ColorDialog dlg = new ColorDialog();
				Color c = new Color();
				worldView.BackgroundColor.CopyValuesTo(out c);
				dlg.Color = c;
				if (dlg.ShowDialog() == DialogResult.OK)
				{
					worldView.BackgroundColor.CopyValuesFrom(dlg.Color);
					viewForm.Invalidate();
				}
			}
			else if ((sender as MenuItem).Index == 1)
			{
				// If the image fails to load the mode still switches, with the renderer's previous
				// image.
				string newURL = "";
				if (BrowseForTexture(ref newURL))
				{
					Cursor oldCursor = viewForm.Cursor;
					viewForm.Cursor = System.Windows.Forms.Cursors.WaitCursor;
					backpicURL = newURL;
					ITexture tex = SceneManager.LoadTexture(backpicURL, FileTypeCategoryType.Images);
					if (tex != null)
						worldView.BackgroundImage = tex;
					worldView.BackgroundMode = BackgroundMode.Backpic;
					viewForm.Cursor = oldCursor;
					viewForm.Invalidate();
				}
			}
			else if ((sender as MenuItem).Index == 2)
			{
				string newURL = "";
				if (BrowseForTexture(ref newURL))
				{
					Cursor oldCursor = viewForm.Cursor;
					viewForm.Cursor = System.Windows.Forms.Cursors.WaitCursor;
					backpicURL = newURL;
					ITexture tex = SceneManager.LoadTexture(backpicURL, FileTypeCategoryType.Images);
					if (tex != null)
						worldView.BackgroundImage = tex;
					worldView.BackgroundMode = BackgroundMode.Skydome;
					viewForm.Cursor = oldCursor;
					viewForm.Invalidate();
				}
			}
			else if ((sender as MenuItem).Index == 3)
			{
				string newURL = "";
				if (BrowseForTexture(ref newURL))
				{
					Cursor oldCursor = viewForm.Cursor;
					viewForm.Cursor = System.Windows.Forms.Cursors.WaitCursor;
					backpicURL = newURL;
					ITexture tex = SceneManager.LoadTexture(backpicURL, FileTypeCategoryType.Images);
					if (tex != null)
						worldView.BackgroundImage = tex;
					worldView.BackgroundMode = BackgroundMode.Horizontal;
					viewForm.Cursor = oldCursor;
					viewForm.Invalidate();
				}
			}
			else if ((sender as MenuItem).Index == 4)
			{
				string newURL = "";
				if (BrowseForTexture(ref newURL))
				{
					Cursor oldCursor = viewForm.Cursor;
					viewForm.Cursor = System.Windows.Forms.Cursors.WaitCursor;
					backpicURL = newURL;
					ITexture tex = SceneManager.LoadTexture(backpicURL, FileTypeCategoryType.Images);
					if (tex != null)
						worldView.BackgroundImage = tex;
					worldView.BackgroundMode = BackgroundMode.Chess;
					viewForm.Cursor = oldCursor;
					viewForm.Invalidate();
				}
			}
			viewForm.Invalidate();
		}
		
		protected bool BrowseForTexture(ref string fileName)
		{
			CyOpenFileDialog fileDialog = new CyOpenFileDialog(CyFileType.Texture, IOManager.IORegistry[CyFileType.Texture].Loaders);
			if (fileDialog.ShowDialog() != DialogResult.OK)
				return false;
			fileName = fileDialog.ChosenFile;
            // The chosen path is stored in the 3D view foil even before the texture is loaded.
            BView3D view3D = viewFoil as BView3D;
            if (view3D != null)
                view3D.VisuProps.BackgroundImage = fileName;
			return true;
		}


		#region Model Raytracing

		// Called by the raytrace renderer to report its progress
		private void OnProgressAbort(object sender, RenderProgressEventArgs e)
		{
			// The render is aborted once raytracing has been cleared, e.g. by Escape in OnKeyUp;
			// otherwise the status bar shows the percentage or completion.
			e.Abort = !raytracing;
			if (e.Abort)
				Application.StatusbarText = ResourceHelper.GetString(A.PP.L(13248) /*Rendering interrupted by user.*/);
			else if (e.Progress >= 100)
				Application.StatusbarText = ResourceHelper.GetString(A.PP.L(13277) /*Rendering completed.*/);
			else 				
				Application.StatusbarText = string.Format(ResourceHelper.GetString(A.PP.L(13298) /*Rendering [{0}% done]*/), (int)e.Progress);
			// DoEvents lets the key events that clear raytracing be processed while the render
			// runs.
			System.Windows.Forms.Application.DoEvents();
		}

		public virtual Bitmap SavePicture(ICameraNode camera, int width, int height)
		{
			// A second call while a raytrace runs returns null.
			if (raytracing) return null;

			raytracing = true;
			Cursor oldCursor = viewForm.Cursor;
			viewForm.Cursor = System.Windows.Forms.Cursors.WaitCursor;

			// A separate image renderer is sized to the requested width and height, uses the
			// camera passed in, and takes background and raytrace settings from this view; the 3D
			// view foil must be a BView3D for the cast.
			IRendererImage raytraceRenderer = (IRendererImage)SceneManager.CreateRenderer(A.PP.L(13327) /*P3rayTr*/);
			// hand over OpenGL window to renderer
			raytraceRenderer.GotWindow(viewForm.Handle);
			// fix window size
			raytraceRenderer.Resize(width, height);
			// copy background settings
			raytraceRenderer.CopyBackgroundSettingsFrom(this.worldView);
			// copy raytrace settings
			((BView3D)viewFoil).RaytraceProps.ApplyToRenderer(raytraceRenderer);
			// raytrace
			raytracing = true;
			// No progress handler is attached here, so this render cannot be aborted through
			// OnProgressAbort.
			raytraceRenderer.Render(world, camera);
			raytracing = false;
			// save picture
			Bitmap resultBitmap = new Bitmap(raytraceRenderer.Target);
			// ready and tidy up
			raytraceRenderer.LostWindow();
			// The bitmap was copied from the renderer's target before the renderer is disposed.
			SceneManager.DisposeRenderer(raytraceRenderer);
			viewForm.Cursor = oldCursor;
			return resultBitmap;
		}

		public virtual void Raytrace()
		{
			// Only one raytrace at a time; a call during a running one returns at once.
			if (raytracing) return;

			// prevent that two raytraces are running simultaneously
			raytracing = true;
			Cursor oldCursor = viewForm.Cursor;
			viewForm.Cursor = System.Windows.Forms.Cursors.WaitCursor;

			// create raytrace renderer
			IRendererImage raytraceRenderer = (IRendererImage)SceneManager.CreateRenderer(A.PP.L(13327));

			// hand over OpenGL window to renderer
			raytraceRenderer.GotWindow(viewForm.Handle);
			// fix window size
			raytraceRenderer.Resize(viewForm.ClientSize.Width, viewForm.ClientSize.Height);
			// copy background settings
			raytraceRenderer.CopyBackgroundSettingsFrom(this.worldView);
			// copy raytrace settings

			((BView3D)viewFoil).RaytraceProps.ApplyToRenderer(raytraceRenderer);
			// The progress callback lets Escape abort this render and keeps the status bar
			// updated.
			raytraceRenderer.ProgressAbort += new ProgressEventFunc(this.OnProgressAbort);

			// raytrace
			raytracing = true;
			// Renders into the view window at its client size with this view's camera.
			raytraceRenderer.Render(world, camera);
			raytracing = false;
			// ready and tidy up
			raytraceRenderer.LostWindow();
			SceneManager.DisposeRenderer(raytraceRenderer);
			viewForm.Cursor = oldCursor;
		}

		public virtual void Walkthrough()
		{
 		}

		#endregion

		#region Miscellaneous

        public void AddVisuObject(ISceneNode visuObject)
        {
   			if (visuObject == null)
				throw new BaseArgumentNullException(A.PP.L(11951), A.PP.L(13354));
			// A node already in the world is not added twice and causes no redraw.
			if (!world.Objects.Contains(visuObject))
			{
	            world.AddObject(visuObject);
			    viewForm.Invalidate();
			}
        }
        public void RemoveVisuObject(ISceneNode visuObject, bool updateOnly)
        {
   			if (visuObject == null)
				throw new BaseArgumentNullException(A.PP.L(11951), A.PP.L(13354));
			if (world.Objects.Contains(visuObject))
			{
			    world.RemoveObject(visuObject);
			    // With updateOnly false the node is removed without invalidating the window.
			    if (updateOnly)
			        viewForm.Invalidate();
			}
        }

		public void SetViewpoint(BViewPoint viewPoint)
		{
			if(viewPoint==null)
				throw new BaseArgumentNullException(A.PP.L(13397));
             
            // Copies the camera settings that ExtractViewPoint stores, then redraws.
            camera.FieldOfView = viewPoint.FieldOfView;
            camera.Ortho = viewPoint.Ortho;
            camera.Position   = viewPoint.Position;
            camera.Target     = viewPoint.Target;
            camera.Up         = viewPoint.Up;

			viewForm.Invalidate();
			
            // Note that more settings could be affected by a view-point
            // such as render mode, frame size, etc
        }

		#endregion

		/// <summary>
		/// Rendert den 3D-Inhalt der Sichtfenstermap in eine 2D-Poly-Zeichnung.
		/// Dabei kann die 3D-Geometrie auch flächenhaft sein.
		/// Hilfreich zum Erstellen von Plänen eines fertigen Bootsmodells
		/// Auch ein Teilkontent kann gewählt werden.
		/// Zum Schluß müssen noch die verdeckte Linien gestrichelt angezeigt werden,
		/// so dass das für die statischen Berechnungen notwendige Zerteilen der
		/// bemassten Fläche gewährleistet ist.
		/// </summary>
		/// <param name="removeHiddenLines">Linien verdeckter Fächen werden entfernt</param>
		/// <returns>2D-Zeichung</returns>
		public Poly2List GetContentAsGraphics2D(bool removeHiddenLines)
		{
			// calculate the transformation between world frame and 2D frame. 
			// The x-y-axis need to beplanar for the 2D projection
			// The origin should be the top center of the view map

			// rotation of ray according to view-map in z-axis
			double aPhi = Util.DegreesToRadians(-31.21);  
			// rotation of ray according to view-map in x-axis
			double aPsi = Util.DegreesToRadians(-30.11);

			// The ray through the centre of the client area gives the current viewing direction.
			Point centerOfClientArea = new Point(ViewForm.ClientSize.Width/2, ViewForm.ClientSize.Height/2);
			Ray ray = GetViewRay(centerOfClientArea);

			// project ray.direction in x-y-plane
			Vector2 rayProjXY = new Vector2(ray.direction.x, ray.direction.y);
			// When the direction is nearly vertical its horizontal projection is under 1e-5 long,
			// the azimuth is undefined and set to 0, and only the elevation is taken.
			if (rayProjXY.Length < 1.0e-5)
			{
				// this the case we look from above or below to the origin,
				aPhi = 0;
				aPsi = Util.Atan2(ray.direction.z, 0);
			}
			else
			{
				// this the normal case when we do not look from above or below
				aPhi = Util.Atan2(ray.direction.x, ray.direction.y);
				// Otherwise the azimuth comes from the horizontal x and y parts and the elevation
				// from z against the horizontal length.
				aPsi = Util.Atan2(ray.direction.z, rayProjXY.Length);
			}

			// modify viewing direction in a way, so that top axis of view map is on top
			// in understandable by human, unchanged viewing directions are
			// x to right, z to top, y to screen.
			Matrix4 worldFrame = new Matrix4();
			// Starts from a frame with the z axis reversed, then appends a fixed rotation about x,
			// the elevation about x and the azimuth about z; the inverse maps world points into
			// the view-aligned frame given to each mesh.
			worldFrame.SetCoordinateSystem(
				new Vector3(0.0,0.0,0.0),
				new Vector3(1.0,0.0,0.0),
				new Vector3(0.0,1.0,0.0),
				new Vector3(0.0,0.0,-1.0));
			worldFrame *= Matrix4.RotationX(0,-1);
			worldFrame *= Matrix4.RotationX(-aPsi);
			worldFrame *= Matrix4.RotationZ(aPhi);
			worldFrame = worldFrame.Inverse();

			Poly2List poly2List = new Poly2List();

			// create triangulated object sorted by hash value
			// i.e. order is defined by position in the 3D-space.
			ViewManSection.TriangledObjectList triangledObjectList 
				= new ViewManSection.TriangledObjectList();
			
			// Every drawable display list with a scene node becomes one triangulated mesh in that
			// frame.
			IDisplayListEnumerator displayListEnumerator = world.DrawableObjects.GetEnumerator();
			while (displayListEnumerator.MoveNext())
			{
				IDisplayList displayList = displayListEnumerator.Current;
				if (displayList != null)
				{
					ISceneNode sceneNode = displayList.SceneNode;
					if (sceneNode != null)
					{
						triangledObjectList.Add(
							new ViewManSection.MeshInfo(
							sceneNode, 
							worldFrame,
							ViewMan2D.Representation2D.MeshObjectsContour));
					}
				}
			}

			HiddenLine.HiddenLine hiddenLine;
			// Without hidden-line removal each triangle becomes its own polygon, overlaps
			// included, and the method returns at once.
			if (removeHiddenLines)
			{
				hiddenLine = new HiddenLine.HiddenLine(
					HiddenLine.eUnitOfMeasurement.Millimeter); 
			}
			else
			{
				foreach (ViewManSection.TriangledObject triangledObject in triangledObjectList)
				{
					if (triangledObject.faceTris != null)
					{
						foreach (Triangle3 tri in triangledObject.faceTris)
						{
							if (tri != null)
							{
								poly2List.Add(new Poly2(tri));
							}
						}
					}
				}
				return poly2List;
			}

			// iterating in order to hash-value
			foreach (ViewManSection.TriangledObject triangledObject in triangledObjectList)
			{
				if (triangledObject.faceTris != null)
				{
					// Each triangle goes to the hidden-line computation with three edge flags,
					// each the negation of the triangle's neighbour flag for that edge.
					foreach (Triangle3 tri in triangledObject.faceTris)
					{
						// add triangle to hidden line removing algorithm
						bool edge1 = !HiddenLine.TriangleNeighbours.TriangleGetFlag(tri, 0);
						bool edge2 = !HiddenLine.TriangleNeighbours.TriangleGetFlag(tri, 1);
						bool edge3 = !HiddenLine.TriangleNeighbours.TriangleGetFlag(tri, 2);

                        bool ok = hiddenLine.AddTriangle(tri.p1, tri.p2, tri.p3, edge1, edge2, edge3, false, null);
					}
				}
			}

			// execute the hidden line removing algorithm to generate the 2D-NURBS curves
			Poly2List listOfPolys = hiddenLine.Compute();
			// The computed polygons are added when the computation returns any; otherwise the list
			// is returned empty.
			if (listOfPolys != null)
			{
				poly2List.AddRange(listOfPolys);
			}

			return poly2List;
		}

		public BViewPoint ExtractViewPoint()
		{
            // The view point belongs to the active foil's document; camera settings, the
            // background colours and mode, and a copy of the 3D view foil's raytrace settings are
            // stored.
            BViewPoint viewPoint = new BViewPoint(activeFoil.Document);
            viewPoint.Position   = camera.Position;
            viewPoint.Target     = camera.Target;
            viewPoint.Up         = camera.Up;
            viewPoint.Ortho      = camera.Ortho;
            viewPoint.FieldOfView= camera.FieldOfView;
            viewPoint.RenderProps.BackColor = worldView.BackgroundColor;
            viewPoint.RenderProps.HighColor = worldView.HighColor;
            viewPoint.RenderProps.LowColor  = worldView.LowColor;
            viewPoint.RenderProps.TopColor  = worldView.TopColor;
            viewPoint.RenderProps.BottomColor = worldView.BottomColor;
            viewPoint.RenderProps.BackMode  = worldView.BackgroundMode;
			viewPoint.RaytraceProps.CopyValuesFrom(((BView3D)viewFoil).RaytraceProps);
			return viewPoint;
        }

		private void OnNorthArrowAddToEvent(object sender, BaseObjectEventArgs bArgs)
		{
			// Only a north arrow reapplies sun and moon: the 3D view foil's settings are used when
			// present, the application's otherwise.
			if (bArgs.Sender is BNorthArrow)
			{
				BView3D baseView3D = viewFoil as BView3D;
				SunAndMoonData sunAndMoonData = null;
				if (baseView3D != null)
					sunAndMoonData = baseView3D.SunAndMoonProps;
				if (sunAndMoonData != null)
					sunAndMoonData.ApplyToViewMap(this);
				else
					Application.VisuSettings.SunAndMoon.ApplyToViewMap(this);
				viewForm.Invalidate();
			}
		}

		/// <summary>
		/// Splits the line into a polyline of pieces of segmentLength (measured along the line).
		/// With keepSegmentLength the pieces have that length and the last one is shorter;
		/// otherwise the line is divided into equal pieces no longer than segmentLength. With
		/// followSurface each point is put onto the highest of the surface nodes below or above
		/// it (a vertical ray; without nodes the scene of the 3D view map is searched, leaving out
		/// ignoreNode); a point that finds no surface keeps the height of the line when
		/// keepHeightWithoutHit, else it is left out. The end point of the line is the last point
		/// when includeEndPoint.
		/// </summary>
		public static Poly3 CreateSegments(IViewMap viewMap, Line3 line, Document document, double segmentLength,
			ISceneNode ignoreNode, bool followSurface, SceneNodeList surfaceNodes, bool keepHeightWithoutHit,
			bool keepSegmentLength, bool includeEndPoint)
		{
			// Points are placed by distance along the line and then optionally dropped onto a
			// surface.
			Poly3 result = new Poly3();
			double length = line.Length;

			// the distances along the line of the points
			List<double> distances = new List<double>();
			// A non-positive segment length or a line no longer than one segment yields only the
			// start point.
			if (segmentLength <= 0.0 || length <= segmentLength)
			{
				distances.Add(0.0);
			}
			else if (keepSegmentLength)
			{
				// With fixed lengths a line of 10 and segment 3 gives 0, 3, 6 and 9; a line of 9
				// gives 0, 3 and 6, since the epsilon keeps 9 itself out of the loop.
				for (double d = 0.0; d < length - Util.Epsilon; d += segmentLength)
				{
					distances.Add(d);
				}
			}
			else
			{
				// With equal pieces a line of 10 and segment 3 gives ceil(3.33) = 4 pieces at 0,
				// 2.5, 5 and 7.5; the epsilon keeps 9/3 from rounding up to 4 pieces.
				int count = (int)Math.Ceiling(length / segmentLength - Util.Epsilon);
				for (int i = 0; i < count; i++)
				{
					distances.Add(length * i / count);
				}
			}
			// The end point is added after the loop, so with fixed lengths the last piece is the
			// shorter one, e.g. 9 to 10. A zero-length line then gets its start point twice.
			if (includeEndPoint)
			{
				distances.Add(length);
			}

			// The scene is searched only without surface nodes and only when the view map is a
			// ViewMap3D; otherwise no scene is used.
			ISceneGraph scene = (surfaceNodes == null && viewMap is ViewMap3D) ? ((ViewMap3D)viewMap).SceneGraph : null;
			// Rays start 10000 above the higher end of the line.
			double top = Math.Max(line.p1.z, line.p2.z) + 10000.0;
			foreach (double distance in distances)
			{
				// Points are interpolated along the line; for a zero-length line each point is a
				// copy of p1.
				Vector3 point = length > 0.0 ? line.p1 + (line.p2 - line.p1) * (distance / length) : new Vector3(line.p1);
				if (followSurface)
				{
					double surfaceHeight;
					if (GetSurfaceHeight(point.x, point.y, top, surfaceNodes, scene, ignoreNode, out surfaceHeight))
					{
						point.z = surfaceHeight;
					}
					else if (!keepHeightWithoutHit)
					{
						// A point without a surface hit is dropped unless keepHeightWithoutHit is
						// set.
						continue;
					}
				}
				result.Points.Add(point);
			}
			return result;
		}

		/// <summary>
		/// Puts the point onto the top of the surface below or above it (a vertical ray from high
		/// above): onto the node when one is given, else onto the highest of the intersection
		/// nodes, else onto the scene of the 3D view map leaving out the excluded nodes. Without a
		/// hit the point keeps its height. Returns the point itself.
		/// </summary>
		public static Vector3 GetTopInterSectionPoint(Vector3 point, ViewMap3D viewMap, SceneNodeList excludedNodes,
			SceneNodeList intersectionNodes, Torvolio.CyVisu.Geometry.SceneNode node)
		{
			// Rays start 10000 above the point: with the point at z 5 and a hit 10003 below the
			// start, z becomes 2.
			double top = point.z + 10000.0;
			double height;
			int face;
			if (node != null || intersectionNodes != null)
			{
				// A single node takes precedence over the node list, and excludedNodes plays no
				// part in this branch.
				if (GetSurfaceHeight(point.x, point.y, top, node != null ? new SceneNodeList { node } : intersectionNodes, null, null, out height))
				{
					point.z = height;
				}
			}
			else if (viewMap != null && viewMap.SceneGraph != null)
			{
				// Without nodes the view map's scene is searched, leaving out the excluded nodes
				// or none when the list is null.
				Ray ray = new Ray(new Vector3(point.x, point.y, top), new Vector3(0.0, 0.0, -1.0));
				ISceneNode hitNode = null;
				if (viewMap.SceneGraph.GetRayIntersection(ray, excludedNodes ?? new SceneNodeList(), ref hitNode, new Vector3(), null, null, out face) && ray.length < double.MaxValue)
				{
					// The intersection call leaves the hit distance in ray.length, and the height
					// is the start height minus that distance.
					point.z = top - ray.length;
				}
			}
			return point;
		}

		/// <summary>
		/// The scene nodes that a search for the surface below a point leaves out: the
		/// visualization of the objects on the document's foils that cannot be selected, the node
		/// of the given object and the given nodes.
		/// </summary>
		public static SceneNodeList GetExcludedSceneNodes(Document document, ViewMap3D viewMap, BaseObject excludedObject,
			SceneNodeList excludedNodes)
		{
			SceneNodeList result = new SceneNodeList();
			// Every object on each foil of the document group that cannot be selected contributes
			// its visualization node.
			foreach (IBaseObject obj in document.DocumentGroup.BaseObjectList)
			{
				BFoil foil = obj as BFoil;
				if (foil == null || foil.IsSelectable)
				{
					continue;
				}
				foreach (IBaseObject foilObject in foil.BaseObjectList)
				{
					ISceneNode visu = (foilObject as BaseObject)?.GetVisualizationObject();
					if (visu != null)
					{
						result.Add(visu);
					}
				}
			}
			// The given object's node and the given nodes are added afterwards.
			ISceneNode excludedVisu = excludedObject?.GetVisualizationObject();
			if (excludedVisu != null)
			{
				result.Add(excludedVisu);
			}
			if (excludedNodes != null)
			{
				foreach (ISceneNode excludedNode in excludedNodes)
				{
					result.Add(excludedNode);
				}
			}
			return result;
		}

		/// <summary>
		/// The height of the highest hit of a vertical ray from the given height down on the
		/// nodes (or, without nodes, on the scene).
		/// </summary>
		private static bool GetSurfaceHeight(double x, double y, double top, SceneNodeList surfaceNodes,
			ISceneGraph scene, ISceneNode ignoreNode, out double height)
		{
			// Starts at double.MinValue so any hit is higher.
			height = double.MinValue;
			bool hit = false;
			int face;
			if (surfaceNodes != null)
			{
				foreach (ISceneNode node in surfaceNodes)
				{
					// Null entries and the ignored node are skipped.
					if (node == null || node == ignoreNode)
					{
						continue;
					}
					Ray ray = new Ray(new Vector3(x, y, top), new Vector3(0.0, 0.0, -1.0));
					ISceneNode hitNode = null;
					// The highest hit wins: hits 10003 and 10001 below a start at 10005 give
					// heights 2 and 4, and 4 is returned.
					if (node.GetRayIntersection(ray, ref hitNode, new Vector3(), null, null, out face) && ray.length < double.MaxValue)
					{
						height = Math.Max(height, top - ray.length);
						hit = true;
					}
				}
			}
			else if (scene != null)
			{
				Ray ray = new Ray(new Vector3(x, y, top), new Vector3(0.0, 0.0, -1.0));
				ISceneNode hitNode = null;
				// With a scene, the first hit of the ray, leaving out the ignored node, sets the
				// height.
				if (scene.GetRayIntersection(ray, ignoreNode, ref hitNode, new Vector3(), null, null, out face) && ray.length < double.MaxValue)
				{
					height = top - ray.length;
					hit = true;
				}
			}
			return hit;
		}
    }
}
