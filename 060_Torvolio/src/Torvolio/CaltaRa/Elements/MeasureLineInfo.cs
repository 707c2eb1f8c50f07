using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Tag of an opening's measure line: the line measured, the direction a change of its value
	/// moves the opening, and the index of the contour point it starts at.
	/// </summary>
	public class MeasureLineInfo
	{
		private readonly bool moveOuter;
		private readonly Line2 line;
		private readonly int pointIndex;

		public MeasureLineInfo(bool moveOuter, Line2 line, int pointIndex)
		{
			this.moveOuter = moveOuter;
			this.line = line;
			this.pointIndex = pointIndex;
		}

		/// <summary>
		/// True when a larger value moves the opening along the line's direction (away from p1).
		/// </summary>
		public bool MoveOuter
		{
			get { return moveOuter; }
		}

		/// <summary>
		/// The measured line; its points are updated when the measure line is rebuilt.
		/// </summary>
		public Line2 Line
		{
			get { return line; }
		}

		public int PointIndex
		{
			get { return pointIndex; }
		}
	}
}
