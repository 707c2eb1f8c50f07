/*
 * Holds a base line from (-100, 0) to (100, 0) and copies of it rotated by successive multiples of
 * the configured radial angle, and snaps a point onto the nearest of these lines. When enabled, it
 * also rounds the point's distance from origin to a multiple of the grid size. Settings are read
 * once, in the settings constructor. After that the lines change only through Transform, which
 * moves origin and lines together. The object draws nothing and reports no lines, and its common
 * snap and select overrides return false, so SnapToClosestLine is its only snapping route.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Settings;

namespace Torvolio.CyCore.V2D
{
	[Serializable()]
	public class V2DGridRadial : V2DObject
	{
		private readonly double		angleOrigin;	// start angle for radials
		private readonly double		angleDivision;	// angle between radials
		/// <summary>
		/// Zero turns off the length rounding in SnapToClosestLine; the settings constructor sets
		/// it to the grid size only when radial length division is enabled, otherwise to 0.
		/// </summary>
		private readonly double		lengthDivision;	// distance between grid lines, if specified as > 0
		private readonly bool		usePointProjection;

		// The following members are calculated from the above given data.
		private readonly Line2List	gridLines;		// line 0 is the base line, others are progressively rotated

		/// <summary>
		/// Reference point for the length rounding; it starts as a default Vector2 and is moved by
		/// Transform in step with gridLines.
		/// </summary>
		private	readonly Vector2	origin;

		//-------------------------------- Constructors ---------------------------
		public V2DGridRadial(V2DObjectBehaviorFlags behaviorFlags) : base(behaviorFlags)
		{
			GridSettings settings = Application.Settings.Grid;

			this.angleOrigin			= 0;
			this.angleDivision			= settings.RadialDivision;
			this.lengthDivision			= settings.RadialLengthDivision ? settings.GridSize : 0;
			this.usePointProjection		= settings.RadialProjectPoint;
			origin						= new Vector2();
			gridLines					= new Line2List();

			// create the set of actual lines for this grid; these will be used to draw and snap
            Line2 line = new Line2(new Vector2(-100.0, 0.0), new Vector2(100.0, 0.0));

            gridLines.Add(line);
			// Angles grow by angleDivision from one division while they stay below 2π. For
			// example, a division of 1.0 adds copies at 1, 2, 3, 4, 5 and 6, giving seven lines
			// with the base line.
			double angle = angleDivision;
			while (angle < 6.283185317179586)
			{
				Line2 newLine = new Line2(line);
				newLine.Rotate(angle);
				gridLines.Add(newLine);

				angle += angleDivision;
			}
		}

		/// <summary>
		/// Clone goes through this constructor; origin and gridLines come from new Vector2(...) and
		/// Copy() rather than by assigning the source's references.
		/// </summary>
		public V2DGridRadial(V2DGridRadial source) : base(source)
		{
			this.angleOrigin			= source.angleOrigin;
			this.angleDivision			= source.angleDivision;
			this.lengthDivision			= source.lengthDivision;
			this.usePointProjection		= source.usePointProjection;
			this.origin					= new Vector2(source.origin);
			this.gridLines				= source.gridLines.Copy();
		}

		//-------------------------------- Serialization --------------------------
		protected V2DGridRadial(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Keys must match those written in GetObjectData; gridLines is restored as stored
			// rather than rebuilt from the current settings, so any earlier Transform is kept.
			angleOrigin					= (double)		info.GetValue("Aorigin",	typeof(double));
			angleDivision				= (double)		info.GetValue("Adivision",	typeof(double));
			lengthDivision				= (double)		info.GetValue("Ldivision",	typeof(double));
			usePointProjection			= (bool)		info.GetValue("Mprojection",typeof(bool));
			origin						= (Vector2)		info.GetValue("Gorigin",	typeof(Vector2));
			gridLines					= (Line2List)	info.GetValue("Glines",		typeof(Line2List));
		}
		
		//-------------------------------- Methods --------------------------------
		public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// Returns a default-constructed BBox2, not the extent of gridLines.
			return new V2DBoundingBox(new BBox2());
		}

		public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			return GetBoundingBox(viewMan, viewMap);
		}

		public override Line2List GetLines()
		{
			return null;
		}

		public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			throw new NotSupportedException();
		}

		public override void Draw(ViewMap2D viewMap, Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
		}

		public override void DrawSelected(ViewMap2D viewMap, Graphics graphics)
		{
		}

		/// <summary>
		/// Projects point perpendicularly onto every grid line and keeps the nearest projection;
		/// because the comparison is strict, a tie keeps the earlier line. distance is that
		/// perpendicular distance, measured before the length rounding below.
		/// </summary>
		public void SnapToClosestLine(ViewMap2D viewMap, Vector2 point, out Vector2 snapPoint, out Line2 snapLine, out double distance)
		{
			if (viewMap == null)
				throw new BaseArgumentNullException("viewMap");
			if (point == null)
				throw new BaseArgumentNullException("point");

			Vector2 newPoint = null;
			int lineIndex = -1;

			double minDistanceToPoint = Double.MaxValue;
			for (int lineInd = 0; lineInd < gridLines.Count; lineInd++)
			{
				Vector2 projPoint = gridLines[lineInd].PerpendicularPoint(point);
				double dist = point.GetDistanceTo(projPoint);
				if (dist < minDistanceToPoint)
				{
					minDistanceToPoint = dist;
					newPoint = projPoint;
					lineIndex = lineInd;
				}
			}
			snapPoint = newPoint;
			// The range check covers the -1 left when no line was matched; otherwise a new Line2
			// is built from the matched line for the caller.
			snapLine = (lineIndex < 0 || lineIndex >= gridLines.Count) ? null : new Line2(gridLines[lineIndex]);
			distance = minDistanceToPoint;

			// calculate the snap point, if a radial division defined
			if (!Util.NearZero(lengthDivision))
			{
				Vector2 lineVector = snapPoint - origin;

				double len = lineVector.Length;
				int lenMult = (int) Math.Floor(len / lengthDivision);
				double floor = lenMult * lengthDivision;
				double ceil = (lenMult + 1) * lengthDivision;

				// snap to closest one
				double snapLen = Util.Abs(len - floor) < Util.Abs(len - ceil) ? floor : ceil;
				lineVector.Length = snapLen;

				snapPoint = origin.Translated(lineVector);
			}
		}

		/// <summary>
		/// The common snap and select overrides here return false; radial snapping is reached only
		/// through SnapToClosestLine.
		/// </summary>
		public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			return false;
		}

		public override bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance)
		{
			return false;
		}

		public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
		{
			return false;
		}

		public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			return false;
		}

		public override object Clone()
		{
			return new V2DGridRadial(this);
		}

		//-------------------------------- Transformation ----------------------------------------
		public override void Transform(Matrix4 matrix)
		{
			// Origin and lines move together, so the length rounding in SnapToClosestLine keeps
			// measuring from the moved grid's reference point.
			origin.Transform(matrix);
			gridLines.Transform(matrix);
		}

		//-------------------------------- Serialization --------------------------
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Writes the keys read back by the serialization constructor; renaming any of them
			// stops stored data from loading.
			base.GetObjectData (info, context);

			info.AddValue("Aorigin",	angleOrigin);
			info.AddValue("Adivision",	angleDivision);
			info.AddValue("Ldivision",	lengthDivision);
			info.AddValue("Mprojection",usePointProjection);
			info.AddValue("Gorigin",	origin);
			info.AddValue("Glines",		gridLines);
		}
	}
}
