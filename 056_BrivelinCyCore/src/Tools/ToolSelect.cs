using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Selects objects with the mouse: a click selects the object under the cursor (clicking the
	/// same spot again steps through the objects found there), dragging a rectangle
	/// (<see cref="BehaviourFlags.RectSelect"/>) selects the objects inside it. With
	/// <see cref="BehaviourFlags.MultiSelect"/> and the control key held the new objects are added
	/// to the selection; with <see cref="BehaviourFlags.PanMode"/> dragging moves the view instead.
	/// </summary>
	public class ToolSelect : Tool
	{
		[Flags]
		public enum BehaviourFlags
		{
			None = 0,
			MultiSelect = 1 << 0,
			RectSelect = 1 << 1,
			PanMode = 1 << 2
		}

		public enum ToolState
		{
			WaitForFirstPoint,
			Selecting
		}

		/// <summary>Pixels the mouse may move and still count as a click.</summary>
		private const int ClickTolerance = 3;

		private static SelectionList currentSelection = new SelectionList();
		private static BaseObjectCollList foundSelection = new BaseObjectCollList();
		private static int index;
		private static Point lastClickPixel = new Point(int.MinValue, int.MinValue);

		private readonly BehaviourFlags behaviour;
		private ToolState state = ToolState.WaitForFirstPoint;
		private Vector3 firstPoint;
		private Point firstPixel;
		private Point lastPanPixel;

		public ToolSelect(Document doc, BehaviourFlags behaviour)
			: base(doc, null, null, null, Tool.ExclusiveMode.Exclusive)
		{
			this.behaviour = behaviour;
			this.restrictToWorkingPlane = false;
			this.flags |= ToolFlags.NoPointConstruction;
		}

		#region properties

		/// <summary>
		/// The objects the last selection found; tools and plug-ins may add to it before it is
		/// applied.
		/// </summary>
		public static SelectionList CurrentSelection
		{
			get { return currentSelection; }
		}

		/// <summary>
		/// The objects found under the cursor by the last click.
		/// </summary>
		public static BaseObjectCollList FoundSelection
		{
			get { return foundSelection; }
		}

		/// <summary>
		/// The index in <see cref="FoundSelection"/> of the object the last click selected.
		/// </summary>
		public static int Index
		{
			get { return index; }
			set { index = value; }
		}

		public BehaviourFlags Behaviour
		{
			get { return this.behaviour; }
		}

		public ToolState State
		{
			get { return this.state; }
		}

		/// <summary>
		/// Where the mouse went down (world coordinates).
		/// </summary>
		public Vector3 FirstPoint
		{
			get { return this.firstPoint; }
		}

		#endregion

		protected override Result TransferPoint(Vector3 point)
		{
			if (this.state == ToolState.WaitForFirstPoint)
			{
				this.firstPoint = new Vector3(point);
				this.firstPixel = this.currentPixPoint;
				this.lastPanPixel = this.currentPixPoint;
				this.currentPoint = point;
				this.state = ToolState.Selecting;
				if ((this.behaviour & BehaviourFlags.RectSelect) != 0 || (this.behaviour & BehaviourFlags.MultiSelect) != 0)
				{
					// from now on the rectangle from the first point to the cursor is shown
					this.cursor = new CursorSelectionRect(this);
				}
				return Result.GoOn;
			}
			return Result.GoOn;
		}

		public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			if (this.state == ToolState.Selecting && (this.behaviour & BehaviourFlags.PanMode) != 0)
			{
				ViewMapGeo viewMapGeo = viewMap as ViewMapGeo;
				if (viewMapGeo != null)
				{
					int dx = e.X - this.lastPanPixel.X;
					int dy = e.Y - this.lastPanPixel.Y;
					this.lastPanPixel = new Point(e.X, e.Y);
					// the view follows the mouse
					if (dx != 0)
					{
						viewMapGeo.PanStepX(-dx, false);
					}
					if (dy != 0)
					{
						viewMapGeo.PanStepY(-dy, true);
					}
				}
				return Result.GoOn;
			}
			return base.OnMouseMove(sender, e, viewMap);
		}

		public override Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
		{
			if (this.state != ToolState.Selecting)
			{
				return base.OnMouseUp(sender, e, viewMap, contextMenu);
			}

			UpdateAllViews(ViewUpdateReason.ClearCursor);
			bool isClick = Math.Abs(e.X - this.firstPixel.X) <= ClickTolerance && Math.Abs(e.Y - this.firstPixel.Y) <= ClickTolerance;
			if ((this.behaviour & BehaviourFlags.PanMode) != 0 && !isClick)
			{
				return Result.Done;
			}

			ViewMapGeo viewMapGeo = viewMap as ViewMapGeo;
			if (viewMapGeo == null)
			{
				return Result.Done;
			}

			currentSelection = new SelectionList();
			if (isClick)
			{
				SelectAtPoint(viewMapGeo, new Point(e.X, e.Y));
			}
			else if ((this.behaviour & BehaviourFlags.RectSelect) != 0 || (this.behaviour & BehaviourFlags.MultiSelect) != 0)
			{
				SelectInRect(viewMapGeo, viewMapGeo.DCtoWC(new Point(e.X, e.Y)));
			}

			bool addToSelection = (this.behaviour & BehaviourFlags.MultiSelect) != 0 && (Control.ModifierKeys & Keys.Control) == Keys.Control;
			if (currentSelection.Count > 0 || !addToSelection)
			{
				this.document.SelectObjects(currentSelection, !addToSelection);
			}
			return Result.Done;
		}

		/// <summary>
		/// Selects one object under the point. A click on the same spot as the one before steps to
		/// the next of the objects found there.
		/// </summary>
		private void SelectAtPoint(ViewMapGeo viewMap, Point pixel)
		{
			bool samePlace = Math.Abs(pixel.X - lastClickPixel.X) <= ClickTolerance && Math.Abs(pixel.Y - lastClickPixel.Y) <= ClickTolerance;
			lastClickPixel = pixel;

			SelectionList found = new SelectionList();
			viewMap.SelectByPoint(this.firstPoint, found);

			BaseObjectCollList foundObjects = new BaseObjectCollList();
			foreach (Selection selection in found)
			{
				if (selection.SelectedObject != null && !foundObjects.Contains(selection.SelectedObject))
				{
					foundObjects.Add(selection.SelectedObject);
				}
			}

			if (samePlace && foundObjects.Count > 0 && SameObjects(foundObjects, foundSelection))
			{
				index = (index + 1) % foundSelection.Count;
			}
			else
			{
				foundSelection = foundObjects;
				index = 0;
			}

			if (foundSelection.Count > 0)
			{
				currentSelection.Add(new Selection((BaseObject)foundSelection[index], 0.0));
			}
		}

		private static bool SameObjects(BaseObjectCollList a, BaseObjectCollList b)
		{
			if (a.Count != b.Count)
			{
				return false;
			}
			foreach (object obj in a)
			{
				if (!b.Contains((BaseObject)obj))
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Selects the objects in the rectangle from the first point to the point (in the view
		/// manager's coordinates for a 2D view).
		/// </summary>
		private void SelectInRect(ViewMapGeo viewMap, Vector3 secondPoint)
		{
			Vector2 p1 = new Vector2(this.firstPoint.x, this.firstPoint.y);
			Vector2 p2 = new Vector2(secondPoint.x, secondPoint.y);
			ViewMap2D viewMap2D = viewMap as ViewMap2D;
			if (viewMap2D != null && viewMap2D.ViewMan2D != null)
			{
				p1 = new Vector2(viewMap2D.ViewMan2D.WCtoViewManC(this.firstPoint));
				p2 = new Vector2(viewMap2D.ViewMan2D.WCtoViewManC(secondPoint));
			}
			BBox2 rect = new BBox2(Math.Min(p1.x, p2.x), Math.Min(p1.y, p2.y), Math.Max(p1.x, p2.x), Math.Max(p1.y, p2.y));
			viewMap.SelectByRect(rect, currentSelection);
		}
	}
}
