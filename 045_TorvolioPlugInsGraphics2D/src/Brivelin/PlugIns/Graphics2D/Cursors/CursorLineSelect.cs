/*
 * Highlights objects that callers place in a public untyped list, drawing them only while the tool
 * is a ToolLineNestable. Each Draw clears the line buffer and sets the width to 2. Three passes,
 * all gated by the line flag, add Line3 entries, BaseLine entries and the BaseLine inside each
 * TargetLine, using a red colour. A pass gated by the plane flag adds triangle outlines from each
 * Triangle3List. The Add methods append to the list, and the Clear methods remove entries by type.
 */
using System;
using System.Collections;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.Tools;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.BridaRen.Lib3D;
using Brivelin.PlugIns.Graphics2D.Tools;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.Graphics2D.Cursors
{
	/// <summary>
	/// Bit values for cursorFlags; Draw tests only line and plane, and line is the default.
	/// </summary>
	[Flags]
	public enum CursorLineSelectFlags
	{
		boxed = 1,
		boxArrow = 2,
		boxPlane = 4,
		line = 8,
		plane = 0x10
	}

	/// <summary>
	/// A TargetLine is a separate type from BaseLine, so ClearTargetLines and ClearBaseLines each
	/// remove only their own kind, even though both draw the same segment.
	/// </summary>
	public class TargetLine
	{
		public TargetLine(BaseLine line)
		{
			Line = line;
		}

		internal BaseLine Line;
	}


	public class CursorLineSelect : Cursor
	{
		private CursorLineSelectFlags cursorFlags_ = CursorLineSelectFlags.line;
		/// <summary>
		/// Entries of any type can be added here; each draw pass picks out only its own type with
		/// "as".
		/// </summary>
		public ArrayList theObjects = new ArrayList();

		public CursorLineSelect(Tool tool) : base(tool)
		{
		}

		public override void Draw(System.Drawing.Graphics graphics, Brivelin.CyCore.IViewMapGeo viewMap, Vector3 point)
		{
			try
			{
				Lines3DClear();
				if (Tool is ToolLineNestable)
				{
					lineWidth = 2;

					if (FlagSet.AnyFlagsSet(cursorFlags_, CursorLineSelectFlags.line))
					{
						DrawLines();
					}
					if (FlagSet.AnyFlagsSet(cursorFlags_, CursorLineSelectFlags.line))
					{
						DrawTargetLines();
					}
					if (FlagSet.AnyFlagsSet(cursorFlags_, CursorLineSelectFlags.line))
					{
						DrawBaseLines();
					}
					if (FlagSet.AnyFlagsSet(cursorFlags_, CursorLineSelectFlags.plane))
					{
						DrawPlanes();
					}
				}

				base.Draw(graphics, viewMap, new Vector3());
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		private void DrawPlanes()
		{
			try
			{
				foreach (var o in theObjects)
				{
					var triList = o as Triangle3List;
					if (triList != null)
					{
						DrawPlane(triList);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Zeichnen einer Planelist", ex, LoggingType.Error);
			}
		}

		private void DrawLines()
		{
			try
			{
				lineColor = System.Drawing.Color.Red;
				foreach (var o in theObjects)
				{
					var line = o as Line3;
					if (line != null)
					{
						Lines3DAddLine(line);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		private void DrawTargetLines()
		{
			try
			{
				lineColor = System.Drawing.Color.Red;
				foreach (var o in theObjects)
				{
					var tl = o as TargetLine;
					if (tl != null)
					{
						var bl = tl.Line;
						var l = new Line3(bl.StartPoint, bl.EndPoint);
						Lines3DAddLine(l);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		private void DrawBaseLines()
		{
			try
			{
				lineColor = System.Drawing.Color.Red;
				foreach (var o in theObjects)
				{
					var line = o as BaseLine;
					if (line != null)
					{
						Lines3DAddLine(new Line3(line.StartPoint, line.EndPoint));
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		private void DrawPlane(Triangle3List triangles)
		{
			try
			{
				if (triangles == null)
					return;
				foreach (Triangle3 t in triangles)
				{
					// Triangles whose p1 or p2 is the origin, or whose p2 equals p3, add no
					// outline; every other triangle becomes a closed three-point polygon.
					var v = new Vector3(0.0, 0.0, 0.0);
					if (t.p1 == v)
						continue;
					if (t.p2 == v || t.p2 == t.p3)
						continue;
					var Poly = new Poly3();
					Poly.Points.Add(t.p1);
					Poly.Points.Add(t.p2);
					Poly.Points.Add(t.p3);
					Lines3DAddPoly(Poly);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Darstellen eines Dreiecks im 3D", ex, LoggingType.Error);
			}
		}

		public void ClearObjects()
		{
			theObjects.Clear();
		}

		/// <summary>
		/// Matches the exact type or any subclass of it. Matches are gathered first and removed
		/// afterwards, because removing from an ArrayList while enumerating it makes the enumerator
		/// throw.
		/// </summary>
		private void Clear(Type type)
		{
			var toRemove = new ArrayList();
			foreach (var o in theObjects)
			{
				Type oType = o.GetType();
				if ((oType.Equals(type)) || (oType.IsSubclassOf(type)))
					toRemove.Add(o);
			}
			foreach (var o in toRemove)
			{
				theObjects.Remove(o);
			}
		}

		public void ClearTargetLines()
		{
			Clear(typeof(TargetLine));
		}

		public void ClearLines()
		{
			Clear(typeof(Line3));
		}

		public void ClearSystemNodes()
		{
			Clear(typeof(Vector3));
		}

		public void ClearBaseLines()
		{
			Clear(typeof(BaseLine));
		}

		public void ClearPlanes()
		{
			Clear(typeof(Triangle3List));
		}

		public void ClearPlanePNs()
		{
			Clear(typeof(PlanePN));
		}

		/// <summary>
		/// None of the Add methods checks for duplicates, so an object added twice is drawn twice,
		/// and its Clear method removes both copies.
		/// </summary>
		public void AddLine(Line3 line)
		{
			var i = theObjects.Add(line);
		}

		public void AddBaseLine(BaseLine line)
		{
			var i = theObjects.Add(line);
		}

		public void AddSystemNode(Vector3 node)
		{
			var i = theObjects.Add(node);
		}

		public void AddTargetLine(TargetLine tLine)
		{
			var i = theObjects.Add(tLine);
		}

		public void AddPlane(Triangle3List triList)
		{
			var i = theObjects.Add(triList);
		}

		public void AddHipBirdMouthPlane(PlanePN pl1)
		{
			var i = theObjects.Add(pl1);
		}

		public void AddSystemAxis(RayXYZ axis)
		{
			var i = theObjects.Add(axis);
		}

		/// <summary>
		/// Setting this to plane alone turns off all three line passes.
		/// </summary>
		public CursorLineSelectFlags cursorFlags
		{
			get { return cursorFlags_; }
			set { cursorFlags_ = value; }
		}
	}
}
