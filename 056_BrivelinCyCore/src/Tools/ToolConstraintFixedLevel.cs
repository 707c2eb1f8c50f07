/*
 * Sets each constrained point's z to the given level and keeps x and y, so every point lands on
 * one horizontal plane.
 */
using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Keeps the tool's points at a fixed height.
	/// </summary>
	public class ToolConstraintFixedLevel : ToolConstraint
	{
		private readonly double level;

		public ToolConstraintFixedLevel(double level)
		{
			this.level = level;
		}

		public double Level
		{
			get { return this.level; }
		}

		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			// An exact z match (no tolerance) or a null point reports no change.
			if (point == null || point.z == this.level)
			{
				return false;
			}

			point = new Vector3(point.x, point.y, this.level);
			return true;
		}
	}
}
