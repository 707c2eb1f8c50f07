using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A rule that restricts the points a tool takes (to a plane, a line, a level...). The tool's
	/// constraint stack applies it to each new cursor point.
	/// </summary>
	public abstract class ToolConstraint
	{
		protected ToolConstraint()
		{
		}

		/// <summary>
		/// Moves the point onto what the constraint allows; true when the point was changed.
		/// </summary>
		public abstract bool ConstrainPoint(Tool tool, ref Vector3 point);

		/// <summary>
		/// Called when the tool that holds the constraint becomes active.
		/// </summary>
		public virtual void OnToolActivate(Tool tool)
		{
		}

		/// <summary>
		/// Called when the tool that holds the constraint stops being active.
		/// </summary>
		public virtual void OnToolDeactivate(Tool tool)
		{
		}
	}
}
