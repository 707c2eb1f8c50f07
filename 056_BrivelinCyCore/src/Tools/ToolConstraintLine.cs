using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Keeps the tool's points on a line: the plumb foot of the point on the line, held between the
	/// line's end points when the line is bounded.
	/// </summary>
	public class ToolConstraintLine : ToolConstraint
	{
		private readonly Line3 line;
		private readonly bool infinite;

		public ToolConstraintLine(Line3 line, bool infinite)
		{
			this.line = line;
			this.infinite = infinite;
		}

		public Line3 Line
		{
			get { return this.line; }
		}

		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			if (this.line == null || point == null)
			{
				return false;
			}

			double lambda = this.line.GetLambdaPlumb(point);
			if (!this.infinite)
			{
				lambda = Math.Max(0.0, Math.Min(1.0, lambda));
			}

			Vector3 constrained = this.line.CreateCollinearPointEx(lambda);
			bool changed = !constrained.Equals(point);
			point = constrained;
			return changed;
		}
	}
}
