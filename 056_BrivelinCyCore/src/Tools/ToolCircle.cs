using System;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes the points of a circle: centre and a point on it, the two ends of a
	/// diameter, or three points on it.
	/// </summary>
	public class ToolCircle : ToolNPoints
	{
		public enum CircleType
		{
			CenterRadius,
			CenterDiameter,
			ThreePointsToCircle,
			// named by the how tools (2D graphics, foundations, openings) and the
			// foundation tool; each has its own value
			CENTER,
			DIAMETER,
			THREEPNT,
			CIRCLE_2P_DIAMETER,
			CIRCLE_2P_RADIUS,
			CIRCLE_3P,
			Radius2Points,
			Diameter2Points,
			Radius3Points,
			Diametral
		}

		protected CircleType circleType;
		protected bool diameter;

		public ToolCircle(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, int numberOfPoints, CircleType circleType, bool diameter)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints)
		{
			this.circleType = circleType;
			this.diameter = diameter;
		}

		public CircleType Type
		{
			get { return this.circleType; }
		}

		/// <summary>
		/// Whether the size is given (and shown) as a diameter rather than a radius.
		/// </summary>
		public bool Diameter
		{
			get { return this.diameter; }
		}

		/// <summary>
		/// Sets the tool's cursor to a cross wire with a rubber line from the last point.
		/// </summary>
		public virtual void CreateDefaultCursor()
		{
			this.cursor = new CursorStandard(this, CursorStandard.CursorType.RubberLine);
		}

		/// <summary>
		/// The centre of the circle through three points; null when the points lie on one line.
		/// </summary>
		public static Vector2 GetCenterFromThreePoints(Vector2 p1, Vector2 p2, Vector2 p3)
		{
			// Intersection of the perpendicular bisectors of p1-p2 and p1-p3.
			double bx = p2.x - p1.x;
			double by = p2.y - p1.y;
			double cx = p3.x - p1.x;
			double cy = p3.y - p1.y;
			double d = 2.0 * (bx * cy - by * cx);
			if (Util.NearZero(d))
				return null;

			double b2 = bx * bx + by * by;
			double c2 = cx * cx + cy * cy;
			double ux = (cy * b2 - by * c2) / d;
			double uy = (bx * c2 - cx * b2) / d;
			return new Vector2(p1.x + ux, p1.y + uy);
		}
	}
}
