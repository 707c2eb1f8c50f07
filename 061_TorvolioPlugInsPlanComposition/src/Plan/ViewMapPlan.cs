/*
 * Shows a plan sheet as a 2D view and keeps at most one active plan child, which is the embedded
 * view that zoom, pan, mouse, click and tooltip input are redirected to. When the pointer lies
 * inside the active child's ChildRect, events are passed on with coordinates made relative to that
 * rectangle; otherwise the plan's own ViewMap2D behaviour runs. OnMouseMove records frame hover
 * state (hitCornerIndex, isMoveHover, isSizeHover), and the next OnViewClick reads it to push a
 * move or resize tool. The constructor subscribes to DocManager events that Dispose must remove.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Measuring;
using Torvolio.CyCore.Printing;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using Torvolio.PlugIns.PlanComposition.Tools;
using Application = Torvolio.CyCore.Application;
namespace Torvolio.PlugIns.PlanComposition.Plan
{
	public class ViewMapPlan : ViewMap2D, IDisposable
	{
		public delegate void ActivePlanChildChangedHandler(ViewMapPlan sender, BPlanChild activePlanChild);
		/// <summary>
		/// Child that receives redirected input; null means the plan itself handles everything.
		/// </summary>
		private BPlanChild activePlanChild;
		public event ActivePlanChildChangedHandler ActivePlanChildChanged;
		/// <summary>
		/// True only while ZoomRect runs, so the zoom and pan calls the base rectangle zoom makes
		/// act on the plan rather than on the child.
		/// </summary>
		private bool isZoomingRect;
		/// <summary>
		/// Frame corner found by FrameHitTest in OnMouseMove and read by the next OnViewClick; -1
		/// means no corner.
		/// </summary>
		private int hitCornerIndex = -1;
		/// <summary>
		/// Hover flags set in OnMouseMove and consumed by OnViewClick; at most one is true after a
		/// move.
		/// </summary>
		private bool isMoveHover;
		private bool isSizeHover;
		/// <summary>
		/// Set only for the duration of DrawAllToImage so drawing code can tell an image export
		/// from screen painting.
		/// </summary>
		private bool drawingToImage;
		private bool disposed;
		public BPlanChild ActivePlanChild
		{
			get
			{
				return this.activePlanChild;
			}
			// Assigning the current value returns early, so no repaint or event happens. Otherwise
			// the old child's area and the new child's area are both invalidated, IsSelected is
			// moved to the new child and ActivePlanChildChanged is raised.
			set
			{
				if (this.activePlanChild == value)
				{
					return;
				}
				try
				{
					Rectangle rectangle;
					if (this.activePlanChild != null)
					{
						this.activePlanChild.IsSelected = false;
						if (this.activePlanChild.V2DChild != null)
						{
							// The device rectangle uses Min and Abs because the mapped corners can
							// swap order; min at (10,80) and max at (60,20) give X=10, Y=20, W=50,
							// H=60.
							BBox2 boundingRect = this.activePlanChild.V2DChild.GetDrawingRect(this.ViewMan2D, this);
							Point minCorner = ViewManCtoDC(boundingRect.min);
							Point maxCorner = ViewManCtoDC(boundingRect.max);
							rectangle = new Rectangle(Math.Min(minCorner.X, maxCorner.X), Math.Min(minCorner.Y, maxCorner.Y), Math.Abs(minCorner.X - maxCorner.X), Math.Abs(minCorner.Y - maxCorner.Y));
						}
						else
						{
							rectangle = this.activePlanChild.ChildRect;
						}
						// Growing 4 pixels on each side turns (10,20,50,60) into (6,16,58,68), so
						// the selection frame drawn just outside the child is repainted too.
						rectangle.Inflate(4, 4);
						this.viewForm.Invalidate(rectangle);
					}
					this.activePlanChild = value;
					if (this.activePlanChild != null)
					{
						this.activePlanChild.IsSelected = true;
						if (this.activePlanChild.V2DChild != null)
						{
							BBox2 boundingRect2 = this.activePlanChild.V2DChild.GetDrawingRect(this.ViewMan2D, this);
							Point minCorner = ViewManCtoDC(boundingRect2.min);
							Point maxCorner = ViewManCtoDC(boundingRect2.max);
							rectangle = new Rectangle(Math.Min(minCorner.X, maxCorner.X), Math.Min(minCorner.Y, maxCorner.Y), Math.Abs(minCorner.X - maxCorner.X), Math.Abs(minCorner.Y - maxCorner.Y));
						}
						else
						{
							rectangle = this.activePlanChild.ChildRect;
						}
						rectangle.Inflate(4, 4);
						this.viewForm.Invalidate(rectangle);
					}
					// Paints synchronously so the view is current before listeners of the event
					// run.
					this.viewForm.Update();
					OnActivePlanChildChanged(this.activePlanChild);
				}
				catch
				{
					// On any failure the selection is dropped, the whole form is repainted and the
					// event is still raised, with null.
					if (this.activePlanChild != null)
					{
						this.activePlanChild.IsSelected = false;
						this.activePlanChild = null;
					}
					this.viewForm.Invalidate();
					OnActivePlanChildChanged(this.activePlanChild);
				}
			}
		}
		public bool DrawingToImage
		{
			get
			{
				return this.drawingToImage;
			}
		}
		internal Torvolio.CyCore.ViewMap2D.CoordTrans CoordinateTransform
		{
			get
			{
				return base.coordTrans;
			}
		}
		public ViewMapPlan(IView view, ViewManPlan viewMan) : base(view, viewMan)
		{
			if (view != null)
			{
				// The hook lets the view ask for the map that should get input, which is the
				// child's map while a child is active (see OnViewMapHook).
				view.ViewMapHook = new ViewMapHookDelegate(this.OnViewMapHook);
			}
			// These handlers stay attached until Dispose removes them.
			Application.DocManager.DocumentWriting += new DocumentCancelEventHandler(this.OnDocumentWriting);
			Application.DocManager.ViewClosing += new ViewCancelEventHandler(this.OnViewClosing);
		}
		/// <summary>
		/// For a plan foil the world extents passed in are ignored and the view spans the sheet
		/// size times the view scale, with one unit of margin. A 420 by 297 sheet at scale 1 gives
		/// (-1,-1) to (421,298).
		/// </summary>
		public override void InitViewMap(Vector3 wcMin, Vector3 wcMax)
		{
			System.Drawing.Rectangle clientRectangle = this.viewForm.ClientRectangle;
			Vector3 minPoint = wcMin;
			Vector3 maxPoint = wcMax;
			BViewPlan bViewPlan = base.ViewFoil as BViewPlan;
			if (bViewPlan != null)
			{
				SizeF sheetSize = bViewPlan.ViewSheetProps.SheetSize;
				minPoint = new Vector3(-1.0, -1.0, 0.0);
				maxPoint = new Vector3((double)sheetSize.Width * base.ViewMan2D.Scale + 1.0, (double)sheetSize.Height * base.ViewMan2D.Scale + 1.0, 0.0);
			}
			Vector3 viewMin = base.ViewMan2D.WCtoViewManC(minPoint);
			Vector3 viewMax = base.ViewMan2D.WCtoViewManC(maxPoint);
			// A section view whose extent has almost no height (under 1E-05) is given a square
			// extent instead: y runs from the working plane's z up to z plus the width.
			if (this.viewMan is ViewManSection && Util.Abs(viewMax.y - viewMin.y) < 1E-05)
			{
				double width = Util.Abs(viewMax.x - viewMin.x);
				double z = this.WorkingPlane.PlanePoint.z;
				viewMin.y = z;
				viewMax.y = z + width;
			}
			base.coordTrans.Construct(clientRectangle, viewMin, viewMax);
		}
		/// <summary>
		/// Only the listed tools, plus any tool whose type namespace contains
		/// "Torvolio.PlugIns.Graphics2D", may run in a plan view. Any other tool is refused.
		/// </summary>
		public override bool IsValid(IViewMapGeo startViewMap, Tool tool)
		{
			if (tool is ToolSelect)
			{
				return true;
			}
			if (tool is ToolMove)
			{
				return true;
			}
			if (tool is ToolRotate)
			{
				return true;
			}
			if (tool is ToolRotateInViewPlane)
			{
				return true;
			}
			if (tool is ToolRectZoom)
			{
				return true;
			}
			if (tool is ToolPlaceObject)
			{
				return true;
			}
			if (tool is ToolPlaceSymbol)
			{
				return true;
			}
			if (tool is ToolPrintArea)
			{
				return true;
			}
			if (tool is TextTool)
			{
				return true;
			}
			if (tool is MeasuringTool)
			{
				return true;
			}
			if (tool is Torvolio.CyCore.Measurement.MeasureTool)
			{
				return true;
			}
			if (tool is Torvolio.CyCore.Guides.ToolGuide)
			{
				return true;
			}
			if (tool is ToolReshapeableObject)
			{
				return true;
			}
			string @namespace = tool.GetType().Namespace;
			return @namespace.Contains("Torvolio.PlugIns.Graphics2D");
		}
		public override void UpdateView(ViewUpdateReason reason, IViewMap viewMap, System.Drawing.Graphics graphics)
		{
			// Cursor work runs only when no tool is active or the top tool accepts this view as
			// its context.
			bool toolActive = !this.ToolStack.IsEmpty;
			Tool tool = this.ToolStack.Peek();
			ViewUpdateReason viewUpdateReason = reason;
			switch (viewUpdateReason)
			{
			case ViewUpdateReason.Normal:
				if (!toolActive || (tool != null && tool.IsContextValid(this)))
				{
					// The cursor is cleared once and cursorCleared is set, so later Normal updates
					// do nothing until that flag is reset.
					if (!base.IsCursorCleared)
					{
						this.ToolStack.ClearCursor(graphics, this);
						base.cursorCleared = true;
						return;
					}
				}
				break;
			case ViewUpdateReason.CursorReplace:
				if (!toolActive || (tool != null && tool.IsContextValid(this)))
				{
					this.ToolStack.ReplaceCursor(graphics, this);
					return;
				}
				break;
			case ViewUpdateReason.CursorDraw:
				if (!toolActive || (tool != null && tool.IsContextValid(this)))
				{
					this.ToolStack.DrawCursor(graphics, this);
					return;
				}
				break;
			// Unlike the other cursor cases this one falls through to break, which has the same
			// effect as returning.
			case ViewUpdateReason.CursorDrawOld:
				if (!toolActive || (tool != null && tool.IsContextValid(this)))
				{
					this.ToolStack.DrawOldCursor(graphics, this);
				}
				break;
			default:
				return;
			}
		}
		public override bool DrawAllToImage(Image image)
		{
			if (image == null)
			{
				throw new BaseArgumentNullException("image");
			}
			if (image.Width == 0 || image.Height == 0)
			{
				throw new BaseInvalidOperationException("invalid image size");
			}
			bool result = false;
			// DrawingToImage reports true while the base draws. Any exception becomes a false
			// result, and finally resets the flag in every case.
			this.drawingToImage = true;
			try
			{
				result = base.DrawAllToImage(image);
			}
			catch
			{
				result = false;
			}
			finally
			{
				this.drawingToImage = false;
			}
			return result;
		}
		public override void ZoomFactor(double factor, bool immediateUpdate)
		{
			// The active child takes the zoom only if it is zoomable, meaning it has a map and is
			// not a fixed-scale 2D child, and no rectangle zoom is running.
			if (!this.isZoomingRect && this.IsChildZoomable(this.activePlanChild))
			{
				this.activePlanChild.ViewMapChild.ZoomFactor(factor, immediateUpdate);
				return;
			}
			base.ZoomFactor(factor, immediateUpdate);
		}
		public override void ZoomRect(BBox2 zoomBox)
		{
			// The finally block clears the flag even when the base zoom throws; otherwise all
			// later zooms would stay on the plan.
			this.isZoomingRect = true;
			try
			{
				base.ZoomRect(zoomBox);
			}
			finally
			{
				this.isZoomingRect = false;
			}
		}
		public override void ZoomFactorAtCursorPos(Vector3 p, double factor)
		{
			if (!this.isZoomingRect && this.IsChildZoomable(this.activePlanChild))
			{
				this.activePlanChild.ViewMapChild.ZoomFactorAtCursorPos(p, factor);
				return;
			}
			base.ZoomFactorAtCursorPos(p, factor);
		}
		public override void ShowAll()
		{
			// Unlike ZoomFactor this does not check isZoomingRect.
			if (this.IsChildZoomable(this.activePlanChild))
			{
				this.activePlanChild.ViewMapChild.ShowAll();
				return;
			}
			base.ShowAll();
		}
		public override void PanStepX(int panStep, bool immediateUpdate)
		{
			// Panning only needs a child map, not IsChildZoomable, so fixed-scale children can
			// still be panned.
			if (!this.isZoomingRect && this.activePlanChild != null && this.activePlanChild.ViewMapChild != null)
			{
				this.activePlanChild.ViewMapChild.PanStepX(panStep, immediateUpdate);
				return;
			}
			base.PanStepX(panStep, immediateUpdate);
		}
		public override void PanStepY(int panStep, bool immediateUpdate)
		{
			if (!this.isZoomingRect && this.activePlanChild != null && this.activePlanChild.ViewMapChild != null)
			{
				this.activePlanChild.ViewMapChild.PanStepY(panStep, immediateUpdate);
				return;
			}
			base.PanStepY(panStep, immediateUpdate);
		}
		public override void PanStepXY(int PanStepX, int PanStepY)
		{
			// This variant ignores isZoomingRect and always goes to the child when one with a map
			// is active.
			if (this.activePlanChild != null && this.activePlanChild.ViewMapChild != null)
			{
				this.activePlanChild.ViewMapChild.PanStepXY(PanStepX, PanStepY);
				return;
			}
			base.PanStepXY(PanStepX, PanStepY);
		}
		public override bool Snap(Vector3 point, SnapInfo snapInfo)
		{
			if (point == null)
			{
				throw new BaseArgumentNullException("point");
			}
			if (snapInfo == null)
			{
				throw new BaseArgumentNullException("snapInfo");
			}
			Torvolio.CyCore.Settings.SnapOnObjectsSettings snapOnObjects = Application.Settings.SnapOnObjects;
			Torvolio.CyCore.Settings.SnapSettings snap = Application.Settings.Snap;
			// Object snapping is tried first, with the point converted into view-manager
			// coordinates for snapInfo. If it finds nothing, the general snap runs through the
			// three-argument overload, but only when snapping is enabled.
			if (snapOnObjects.Enabled)
			{
				snapInfo.ViewMap = this;
				snapInfo.Point2D = new Vector2(base.ViewMan2D.WCtoViewManC(point));
				if (base.Snap(point, snapInfo, new ObjectDetectionArgs(snap.SnapableObjects)))
				{
					return true;
				}
			}
			if (!snap.Enabled)
			{
				return false;
			}
			ObjectDetectionArgs e = new ObjectDetectionArgs(snap.SnapableObjects);
			return this.Snap(point, snapInfo, e);
		}
		public override bool SelectByPoint(Vector3 point, SelectionList selectedObjects)
		{
			if (point == null)
			{
				throw new BaseArgumentNullException("point");
			}
			if (selectedObjects == null)
			{
				throw new BaseArgumentNullException("selectedObjects");
			}
			bool result;
			// Returns true only when the base picked an object. Otherwise a plan child under the
			// point may be activated, the document's selected objects are copied into
			// ToolSelect.CurrentSelection, and the result is still false.
			if (!base.SelectByPoint(point, selectedObjects))
			{
				if (this.SelectPlanChildAtPoint(point))
				{
					foreach (BaseObject baseObject in this.viewMan.ViewManDoc.SelectedObjects)
					{
						ToolSelect.CurrentSelection.Add(new Selection(baseObject, 0.0));
					}
				}
				result = false;
			}
			else
			{
				result = true;
			}
			return result;
		}
		public override void OnMouseMove(object sender, MouseEventArgs e)
		{
			// While the form timer runs and a hover state is set, moves are ignored so the hover
			// cursor and hitCornerIndex stay fixed.
			if (this.view.FormTimer.Enabled && (this.isMoveHover || this.isSizeHover))
			{
				return;
			}
			this.isMoveHover = false;
			this.isSizeHover = false;
			this.currentMousePos.X = e.X;
			this.currentMousePos.Y = e.Y;
			if (this.activePlanChild != null && this.activePlanChild.ViewMapChild != null)
			{
				Point point;
				// The frame is hit-tested only when no tool is running. Corners 1 and 3 show the
				// NWSE cursor, other corners show NESW, and a frame hit with index -1 means a
				// move.
				if (this.ToolStack.IsEmpty && this.activePlanChild.V2DChild != null)
				{
					point = new Point(e.X, e.Y);
					if (this.activePlanChild.V2DChild.FrameHitTest(this, point, ref this.hitCornerIndex))
					{
						if (this.hitCornerIndex >= 0)
						{
							this.isSizeHover = true;
							if (this.hitCornerIndex == 1 || this.hitCornerIndex == 3)
							{
								this.viewForm.Cursor = System.Windows.Forms.Cursors.SizeNWSE;
							}
							else
							{
								this.viewForm.Cursor = System.Windows.Forms.Cursors.SizeNESW;
							}
						}
						else
						{
							this.isMoveHover = true;
							this.viewForm.Cursor = System.Windows.Forms.Cursors.SizeAll;
						}
					}
					else
					{
						this.viewForm.Cursor = System.Windows.Forms.Cursors.Default;
					}
				}
				point = new Point(e.X, e.Y);
				Rectangle childRect = this.activePlanChild.ChildRect;
				if (childRect.Contains(point))
				{
					// Coordinates are made child-relative: a move at (150,90) over a ChildRect at
					// left 100, top 40 reaches the child as (50,50).
					MouseEventArgs eventArgs = new MouseEventArgs(e.Button, e.Clicks, e.X - childRect.Left, e.Y - childRect.Top, e.Clicks);
					this.activePlanChild.ViewMapChild.OnMouseMove(sender, eventArgs);
					return;
				}
			}
			else
			{
				// The base handler runs only when there is no active child with a map; moves
				// outside that child's rectangle are dropped.
				base.OnMouseMove(sender, e);
			}
		}
		public override void OnMouseUp(object sender, MouseEventArgs e, ContextMenu contextMenu)
		{
			if (this.activePlanChild != null && this.activePlanChild.ViewMapChild != null)
			{
				Point point = new Point(e.X, e.Y);
				Rectangle childRect = this.activePlanChild.ChildRect;
				if (childRect.Contains(point))
				{
					MouseEventArgs eventArgs = new MouseEventArgs(e.Button, e.Clicks, e.X - childRect.Left, e.Y - childRect.Top, e.Clicks);
					this.activePlanChild.ViewMapChild.OnMouseUp(sender, eventArgs, contextMenu);
					return;
				}
				// A release outside the active child ends a running rectangle zoom rather than
				// reaching the base handler.
				if (!this.ToolStack.IsEmpty && this.ToolStack.Peek() is ToolRectZoom)
				{
					this.ToolStack.AbortAllTools();
				}
			}
			else
			{
				base.OnMouseUp(sender, e, contextMenu);
			}
		}
		public override void OnViewClick(object sender, MouseEventArgs e)
		{
			// The child is deactivated first, which repaints it and raises the event, and the move
			// tool then takes over. Clearing the hover flag keeps the next click from starting
			// another tool.
			if (this.activePlanChild != null && this.isMoveHover)
			{
				BPlanChild bPlanChild = this.activePlanChild;
				this.ActivePlanChild = null;
				Tool tool = new PlanChildMoveTool(bPlanChild.Document, bPlanChild.Foil, ResourceHelper.GetString("strUndoPlanChildMove"), bPlanChild);
				this.ToolStack.Push(tool, true);
				this.isMoveHover = false;
				return;
			}
			if (this.activePlanChild != null && this.isSizeHover)
			{
				BPlanChild bPlanChild2 = this.activePlanChild;
				this.ActivePlanChild = null;
				// The resize point keeps Corner1's z and takes x and y from the corner extremes
				// chosen by hitCornerIndex. With corners (0,0) and (10,5), index 0 gives (10,5), 1
				// gives (10,0), 2 gives (0,0), and anything else gives (0,5).
				Vector3 p = new Vector3();
				p.z = bPlanChild2.Corner1.z;
				if (this.hitCornerIndex == 0)
				{
					p.x = Math.Max(bPlanChild2.Corner1.x, bPlanChild2.Corner2.x);
					p.y = Math.Max(bPlanChild2.Corner1.y, bPlanChild2.Corner2.y);
				}
				else if (this.hitCornerIndex == 1)
				{
					p.x = Math.Max(bPlanChild2.Corner1.x, bPlanChild2.Corner2.x);
					p.y = Math.Min(bPlanChild2.Corner1.y, bPlanChild2.Corner2.y);
				}
				else if (this.hitCornerIndex == 2)
				{
					p.x = Math.Min(bPlanChild2.Corner1.x, bPlanChild2.Corner2.x);
					p.y = Math.Min(bPlanChild2.Corner1.y, bPlanChild2.Corner2.y);
				}
				else
				{
					p.x = Math.Min(bPlanChild2.Corner1.x, bPlanChild2.Corner2.x);
					p.y = Math.Max(bPlanChild2.Corner1.y, bPlanChild2.Corner2.y);
				}
				Tool tool2 = new PlanChildResizeTool(bPlanChild2.Document, bPlanChild2.Foil, ResourceHelper.GetString("strUndoPlanChildSize"), bPlanChild2, p);
				this.ToolStack.Push(tool2, true);
				this.isSizeHover = false;
				return;
			}
			if (this.activePlanChild != null)
			{
				Point point = new Point(e.X, e.Y);
				Rectangle childRect = this.activePlanChild.ChildRect;
				if (childRect.Contains(point))
				{
					MouseEventArgs eventArgs = new MouseEventArgs(e.Button, e.Clicks, e.X - childRect.Left, e.Y - childRect.Top, e.Clicks);
					// A click inside the child is passed on only if its map is a ViewMap2D; either
					// way the plan does not handle it.
					if (this.activePlanChild.ViewMapChild is ViewMap2D)
					{
						((ViewMap2D)this.activePlanChild.ViewMapChild).OnViewClick(sender, eventArgs);
					}
					return;
				}
				// Outside the child, a click is swallowed while a tool runs and otherwise reaches
				// the base handler.
				if (!this.ToolStack.IsEmpty)
				{
					return;
				}
			}
			base.OnViewClick(sender, e);
		}
		public override void OnClosed(object sender, System.EventArgs e)
		{
			base.OnClosed(sender, e);
			// The plan object is the active foil, or else the first BViewPlan in the document
			// group whose View is this view. Its plan children are removed once the view has
			// closed.
			BViewPlan bViewPlan = this.activeFoil as BViewPlan;
			if (bViewPlan == null)
			{
				IEnumerator enumerator = this.viewMan.ViewManDoc.DocumentGroup.BaseObjectList.GetEnumerator();
				while (enumerator.MoveNext())
				{
					IBaseObject baseObject = (IBaseObject)enumerator.Current;
					BViewPlan bViewPlan2 = baseObject as BViewPlan;
					if (bViewPlan2 != null && bViewPlan2.View == this.view)
					{
						bViewPlan = bViewPlan2;
						break;
					}
				}
				if (bViewPlan == null)
				{
					return;
				}
			}
			bViewPlan.RemovePlanChilds();
		}
		public override ObjectToolTipInfo GetToolTipInfoAtPoint(Point point)
		{
			if (this.activePlanChild != null && this.activePlanChild.ViewMapChild != null)
			{
				Rectangle childRect = this.activePlanChild.ChildRect;
				if (childRect.Contains(point))
				{
					// Tooltips inside the active child are resolved by the child at child-relative
					// coordinates.
					Point childPoint = new Point(point.X - childRect.Left, point.Y - childRect.Top);
					return this.activePlanChild.ViewMapChild.GetToolTipInfoAtPoint(childPoint);
				}
			}
			return base.GetToolTipInfoAtPoint(point);
		}
		private void OnDocumentWriting(DocumentCancelEventArgs e)
		{
			// Clears the active child before this view's document is written; writes of other
			// documents are ignored.
			if (e != null && e.Document == this.viewMan.ViewManDoc)
			{
				this.ActivePlanChild = null;
			}
		}
		private void OnViewClosing(ViewCancelEventArgs e)
		{
			// Nothing is done when the whole application or this view's document is closing.
			// Otherwise closing this view removes its plan children and does not block the close.
			if (Application.MDIParent.IsApplicationClosing || Application.DocManager.IsClosingDocument(this.viewMan.ViewManDoc))
			{
				return;
			}
			if (e != null && e.View == this.view && e.View.ViewMap == this)
			{
				BViewPlan bViewPlan = this.viewFoil as BViewPlan;
				if (bViewPlan != null)
				{
					bViewPlan.RemovePlanChilds();
				}
				e.Cancel = false;
			}
		}
		private IViewMap OnViewMapHook()
		{
			// Supplies the map the view routes input to: the active child's map if there is one,
			// else this plan.
			if (this.activePlanChild != null && this.activePlanChild.ViewMapChild != null)
			{
				return this.activePlanChild.ViewMapChild;
			}
			return this;
		}
		private bool IsChildZoomable(BPlanChild bPlanChild)
		{
			if (bPlanChild == null || bPlanChild.ViewMapChild == null)
			{
				return false;
			}
			// Fixed-scale 2D children keep their zoom, so zoom requests fall back to the plan.
			if (bPlanChild is BPlanChild2D && ((BPlanChild2D)bPlanChild).FixedScale)
			{
				return false;
			}
			return true;
		}
		private void OnActivePlanChildChanged(BPlanChild e)
		{
			if (this.ActivePlanChildChanged != null)
			{
				this.ActivePlanChildChanged(this, e);
			}
		}
		private bool SelectPlanChildAtPoint(Vector3 point)
		{
			BViewPlan bViewPlan = this.viewFoil as BViewPlan;
			bool result;
			if (bViewPlan != null)
			{
				// Hit testing is in device pixels against each child's ChildRect widened by the
				// selection radius. The first match in BaseObjectList order wins.
				Point devicePoint = this.WCtoDC(point);
				foreach (IBaseObject baseObject in bViewPlan.BaseObjectList)
				{
					BPlanChild bPlanChild = baseObject as BPlanChild;
					if (bPlanChild != null)
					{
						Rectangle childRect = bPlanChild.ChildRect;
						int selectionRadius = Application.Settings.Selection.SelectionRadius;
						childRect.Inflate(selectionRadius, selectionRadius);
						if (childRect.Contains(devicePoint))
						{
							// Hitting the already active child returns true without a repaint or
							// event.
							if (bPlanChild != this.activePlanChild)
							{
								Rectangle rectangle;
								if (this.activePlanChild != null)
								{
									if (this.activePlanChild.V2DChild != null)
									{
										BBox2 boundingRect = this.activePlanChild.V2DChild.GetDrawingRect(this.ViewMan2D, this);
										Point minCorner = ViewManCtoDC(boundingRect.min);
										Point maxCorner = ViewManCtoDC(boundingRect.max);
										rectangle = new Rectangle(Math.Min(minCorner.X, maxCorner.X), Math.Min(minCorner.Y, maxCorner.Y), Math.Abs(minCorner.X - maxCorner.X), Math.Abs(minCorner.Y - maxCorner.Y));
									}
									else
									{
										rectangle = this.activePlanChild.ChildRect;
									}
									rectangle.Inflate(4, 4);
									this.viewForm.Invalidate(rectangle);
								}
								// The field is set directly rather than through ActivePlanChild,
								// so only the old area is invalidated here and the previous
								// child's IsSelected is not touched.
								this.activePlanChild = bPlanChild;
								this.activePlanChild.IsSelected = true;
								if (this.activePlanChild.V2DChild != null)
								{
									BBox2 boundingRect2 = this.activePlanChild.V2DChild.GetDrawingRect(this.ViewMan2D, this);
									Point minCorner = ViewManCtoDC(boundingRect2.min);
									Point maxCorner = ViewManCtoDC(boundingRect2.max);
									rectangle = new Rectangle(Math.Min(minCorner.X, maxCorner.X), Math.Min(minCorner.Y, maxCorner.Y), Math.Abs(minCorner.X - maxCorner.X), Math.Abs(minCorner.Y - maxCorner.Y));
								}
								else
								{
									rectangle = this.activePlanChild.ChildRect;
								}
								rectangle.Inflate(4, 4);
								this.viewForm.Invalidate(rectangle);
								this.viewForm.Update();
								this.OnActivePlanChildChanged(this.activePlanChild);
								result = true;
								return result;
							}
							result = true;
							return result;
						}
					}
				}
			}
			// No child was hit: any active child is deselected and repainted, and the event is
			// raised only if a child was actually active.
			result = false;
			if (this.activePlanChild != null)
			{
				Rectangle rectangle2;
				if (this.activePlanChild.V2DChild != null)
				{
					BBox2 boundingRect3 = this.activePlanChild.V2DChild.GetDrawingRect(this.ViewMan2D, this);
					Point minCorner = ViewManCtoDC(boundingRect3.min);
					Point maxCorner = ViewManCtoDC(boundingRect3.max);
					rectangle2 = new Rectangle(Math.Min(minCorner.X, maxCorner.X), Math.Min(minCorner.Y, maxCorner.Y), Math.Abs(minCorner.X - maxCorner.X), Math.Abs(minCorner.Y - maxCorner.Y));
				}
				else
				{
					rectangle2 = this.activePlanChild.ChildRect;
				}
				rectangle2.Inflate(4, 4);
				this.viewForm.Invalidate(rectangle2);
				result = true;
				this.activePlanChild.IsSelected = false;
			}
			this.activePlanChild = null;
			this.viewForm.Update();
			if (result)
			{
				this.OnActivePlanChildChanged(this.activePlanChild);
			}
			// The no-hit path always returns false, even when a child was deselected.
			return false;
		}
		public void Dispose()
		{
			// Runs the cleanup through Dispose(true) so the event unsubscriptions happen.
			this.Dispose(true);
		}
		protected virtual void Dispose(bool disposing)
		{
			// The disposed flag makes repeated calls no-ops. Removing with new delegate instances
			// works because delegates with the same target and method compare equal.
			if (!this.disposed)
			{
				if (disposing)
				{
					Application.DocManager.DocumentWriting -= new DocumentCancelEventHandler(this.OnDocumentWriting);
					Application.DocManager.ViewClosing -= new ViewCancelEventHandler(this.OnViewClosing);
				}
			}
			this.disposed = true;
		}
	}
}
