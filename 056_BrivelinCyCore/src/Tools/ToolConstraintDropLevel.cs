using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Puts the tool's points at the height where an object dropped there stands on the tool's foil
	/// (its bottom or its top level).
	/// </summary>
	public class ToolConstraintDropLevel : ToolConstraint
	{
		private readonly bool bottom;

		public ToolConstraintDropLevel(bool bottom)
		{
			this.bottom = bottom;
		}

		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			if (point == null || tool == null || tool.Foil == null)
			{
				return false;
			}

			double level = tool.Foil.GetDropLevel(point.x, point.y, this.bottom);
			if (point.z == level)
			{
				return false;
			}

			point = new Vector3(point.x, point.y, level);
			return true;
		}
	}
}
