using System;
using System.Collections.Generic;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The constraints of a tool. A point is put through every constraint, the first pushed first,
	/// so the last pushed has the last word.
	/// </summary>
	public class ToolConstraintStack
	{
		private readonly List<ToolConstraint> constraints = new List<ToolConstraint>();

		public int Count
		{
			get { return this.constraints.Count; }
		}

		public void Push(ToolConstraint constraint)
		{
			if (constraint != null)
			{
				this.constraints.Add(constraint);
			}
		}

		/// <summary>
		/// Takes the last pushed constraint off; null when there is none.
		/// </summary>
		public ToolConstraint Pop()
		{
			if (this.constraints.Count == 0)
			{
				return null;
			}

			ToolConstraint constraint = this.constraints[this.constraints.Count - 1];
			this.constraints.RemoveAt(this.constraints.Count - 1);
			return constraint;
		}

		public ToolConstraint Peek()
		{
			return this.constraints.Count > 0 ? this.constraints[this.constraints.Count - 1] : null;
		}

		public void Clear()
		{
			this.constraints.Clear();
		}

		/// <summary>
		/// Puts the point through every constraint; true when any of them changed it.
		/// </summary>
		public bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			bool changed = false;
			foreach (ToolConstraint constraint in this.constraints.ToArray())
			{
				if (constraint.ConstrainPoint(tool, ref point))
				{
					changed = true;
				}
			}

			return changed;
		}

		public void OnToolActivate(Tool tool)
		{
			foreach (ToolConstraint constraint in this.constraints.ToArray())
			{
				constraint.OnToolActivate(tool);
			}
		}

		public void OnToolDeactivate(Tool tool)
		{
			foreach (ToolConstraint constraint in this.constraints.ToArray())
			{
				constraint.OnToolDeactivate(tool);
			}
		}
	}
}
