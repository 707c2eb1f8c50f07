using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools.MultiSelection
{
	/// <summary>
	/// One object of a multi-selection being modified by a tool: the object, the point its
	/// modification starts from (its mutation origin) and the constraints the object puts on the
	/// points of the modification.
	/// </summary>
	public class MultiSelectionModification
	{
		private readonly BaseObject transformableObject;
		private readonly Modifications modification;
		private readonly Vector3 mutationOrigin;
		private readonly ToolConstraintStack toolConstraintStack = new ToolConstraintStack();

		public MultiSelectionModification(BaseObject transformableObject, Modifications modification, Tool tool)
		{
			if (transformableObject == null)
			{
				throw new ArgumentNullException("transformableObject");
			}
			this.transformableObject = transformableObject;
			this.modification = modification;
			Vector3 origin = transformableObject.GetMutationOrigin(modification);
			this.mutationOrigin = origin != null ? new Vector3(origin) : new Vector3();
			ToolConstraint constraint = transformableObject.GetMutationConstraint(tool, modification);
			if (constraint != null)
			{
				this.toolConstraintStack.Push(constraint);
			}
		}

		/// <summary>
		/// The object being modified.
		/// </summary>
		public BaseObject TransformableObject
		{
			get { return this.transformableObject; }
		}

		public Modifications Modification
		{
			get { return this.modification; }
		}

		/// <summary>
		/// The point the modification of the object starts from (world coordinates).
		/// </summary>
		public Vector3 MutationOrigin
		{
			get { return this.mutationOrigin; }
		}

		/// <summary>
		/// The constraints of the object (e.g. stay on a wall); applied to each point the tool
		/// computes for it.
		/// </summary>
		public ToolConstraintStack ToolConstraintStack
		{
			get { return this.toolConstraintStack; }
		}
	}
}
