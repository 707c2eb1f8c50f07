/*
 * Adds a corner to the polygon areas and boundaries of the foil. Once the tool has all its points,
 * it takes the first and the last picked point. Each polygon area or boundary with an edge through
 * the first point gets the last point inserted after that edge's start, and all changed elements
 * are resized together in one call. The points are then cleared so the next corner can be picked.
 */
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
	/// Adds a point to the outlines of a detail: every area or boundary edge through the first
	/// picked point gets a new point there, which then goes to the second picked point.
	/// </summary>
	public class ExtendPsiDetailToolAddPoint : ToolNPoints
	{
		public ExtendPsiDetailToolAddPoint(IViewMap viewMap, Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
			int numberOfPoints)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints)
		{
			this.startViewMap = viewMap;
			if (cursor == null)
				this.cursor = new Torvolio.CyCore.Cursors.CursorStandard(this, Torvolio.CyCore.Cursors.CursorStandard.CursorType.RubberLine);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result != Result.Done)
				return result;
			try
			{
				AddPoint(new Vector2(points[0]), new Vector2(points[points.Count - 1]));
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
			points.Clear();
			Count = 0;
			return Result.GoOn;
		}

		private void AddPoint(Vector2 at, Vector2 to)
		{
			BaseObjectCollList objects = new BaseObjectCollList();
			List<BaseObjectEventDataResized> resize = new List<BaseObjectEventDataResized>();
			foreach (BaseObject obj in ((BGroup)foil).BaseObjectList)
			{
				// Only polygon areas and boundaries take part; rectangle areas and U-value
				// sections stay as they are.
				if (!(obj is SuperElementPoly) && !(obj is BoundaryElement))
					continue;
				Poly3 orig = ((IResizableObject)obj).ResizeData as Poly3;
				if (orig == null)
					continue;
				Poly3 changed = new Poly3(orig);
				int count = changed.Points.Count;
				// An area is closed and also has the edge from its last point back to its first; a
				// boundary is open, so its last point starts no edge.
				int edges = obj is SuperElementPoly ? count : count - 1;
				for (int i = 0; i < edges; i++)
				{
					Line2 edge = new Line2(new Vector2(changed.Points[i]), new Vector2(changed.Points[(i + 1) % count]));
					if (edge.OnLineSegmentEx(at, false, ExtendPsiDetailTool.Tolerance))
					{
						// The new point lands at the second pick, not on the edge, and keeps the z
						// of the edge's start; for example, an edge from point 2 to point 3 puts
						// it at index 3, and 4 points become 5.
						changed.Points.Insert(i + 1, new Vector3(to.x, to.y, changed.Points[i].z));
						objects.Add(obj);
						resize.Add(new BaseObjectEventDataResized(new Poly3(orig), changed));
						// Only the first edge through the point changes in each element.
						break;
					}
				}
			}
			if (objects.Count > 0)
				document.ResizeObjects(objects, resize, true);
		}
	}
}
