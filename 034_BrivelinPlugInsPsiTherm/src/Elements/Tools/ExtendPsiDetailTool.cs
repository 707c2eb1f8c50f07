using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Stretches a detail: the first three points give a (rotated) rectangle, the last two a
	/// move; every point of the detail's elements inside the rectangle is moved by it, so the
	/// elements grow or shrink. With pointsInSlope the move only runs along the first side of the
	/// rectangle.
	/// </summary>
	public class ExtendPsiDetailTool : ToolRectangle
	{
		public enum ePsiDetailHandleType { all, boundaryAndUValues };
		public enum ePsiDetailExtendType { rectFree, pointsInSlope, pointFree };

		/// <summary>
		/// How near [m] a point must be to count as hit.
		/// </summary>
		internal const double Tolerance = 1e-4;

		private readonly bool showOptionsControl;
		private readonly ePsiDetailExtendType extendType;
		private readonly ePsiDetailHandleType handleType;

		public ExtendPsiDetailTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
			int numberOfPoints, RectType rectType, bool showOptionsControl, ePsiDetailExtendType extendType, ePsiDetailHandleType handleType)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints, rectType)
		{
			this.startViewMap = viewMap;
			this.showOptionsControl = showOptionsControl;
			this.extendType = extendType;
			this.handleType = handleType;
			if (cursor == null)
				CreateDefaultCursor(false);
		}

		protected override void CreateOptionsControl()
		{
			if (showOptionsControl)
				optionsControl = new ExtendPsiDetailOptionsControl(this);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result != Result.Done)
				return result;
			try
			{
				Poly2 rect = GetRectangle(points[0], points[1], points[2]);
				Vector3 move = points[4] - points[3];
				if (extendType == ePsiDetailExtendType.pointsInSlope)
				{
					Vector3 dir = Vector3.Normalize(points[1] - points[0]);
					move = dir * (move.x * dir.x + move.y * dir.y);
				}
				move.z = 0.0;
				ExtendPsiDetailOptionsControl options = optionsControl as ExtendPsiDetailOptionsControl;
				if (options != null)
				{
					options.CurrentDX = move.x;
					options.CurrentDY = move.y;
					options.CurrentDZ = move.z;
				}
				MovePoints(document, foil, handleType, delegate(Vector3 p) { return rect.IsPointInside(new Vector2(p)) || rect.IsPointOnBorder(new Vector2(p), Tolerance); }, move);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
			points.Clear();
			return Result.GoOn;
		}

		/// <summary>
		/// The rectangle of the side p0-p1 and the width up to p2.
		/// </summary>
		internal static Poly2 GetRectangle(Vector3 p0, Vector3 p1, Vector3 p2)
		{
			Vector2 a = new Vector2(p0);
			Vector2 b = new Vector2(p1);
			Line2 side = new Line2(a, b);
			Vector2 offset = new Vector2(p2) - side.PerpendicularPoint(new Vector2(p2));
			Poly2 rect = new Poly2();
			rect.AddPoint(a);
			rect.AddPoint(b);
			rect.AddPoint(b + offset);
			rect.AddPoint(a + offset);
			rect.Closed = true;
			return rect;
		}

		/// <summary>
		/// True for the elements the handle type lets the tools change.
		/// </summary>
		internal static bool IsHandled(BaseObject obj, ePsiDetailHandleType handleType)
		{
			if (obj is BoundaryElement || obj is UValueSectionElement)
				return true;
			return handleType == ePsiDetailHandleType.all && (obj is SuperElementPoly || obj is SuperElementRect);
		}

		/// <summary>
		/// Moves every point of the handled elements of the foil that the filter takes, in one
		/// undo step.
		/// </summary>
		internal static void MovePoints(Document document, BFoil foil, ePsiDetailHandleType handleType, Predicate<Vector3> take, Vector3 move)
		{
			BaseObjectCollList objects = new BaseObjectCollList();
			List<BaseObjectEventDataResized> resize = new List<BaseObjectEventDataResized>();
			foreach (BaseObject obj in ((BGroup)foil).BaseObjectList)
			{
				IResizableObject resizable = obj as IResizableObject;
				if (resizable == null || !IsHandled(obj, handleType))
					continue;
				Poly3 orig = resizable.ResizeData as Poly3;
				if (orig == null)
					continue;
				Poly3 moved = new Poly3(orig);
				bool changed = false;
				foreach (Vector3 p in moved.Points)
				{
					if (take(p))
					{
						p.Translate(move);
						changed = true;
					}
				}
				if (changed)
				{
					objects.Add(obj);
					resize.Add(new BaseObjectEventDataResized(new Poly3(orig), moved));
				}
			}
			if (objects.Count > 0)
				document.ResizeObjects(objects, resize, true);
		}
	}
}
