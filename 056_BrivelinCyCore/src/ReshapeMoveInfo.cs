using System;

using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// What an object did to itself while its parent was reshaped (it moved along, or it was
	/// removed), kept to take the step back.
	/// </summary>
	public class ReshapeMoveInfo
	{
		private readonly Vector3 moveBy;
		private readonly bool removed;

		/// <param name="moveBy">the move that takes the object back (null: it did not move)</param>
		/// <param name="removed">whether the object was removed</param>
		public ReshapeMoveInfo(Vector3 moveBy, bool removed)
		{
			this.moveBy = moveBy;
			this.removed = removed;
		}

		/// <summary>
		/// The move that takes the object back (null: it did not move).
		/// </summary>
		public Vector3 MoveBy
		{
			get { return this.moveBy; }
		}

		/// <summary>
		/// Whether the object was removed.
		/// </summary>
		public bool Removed
		{
			get { return this.removed; }
		}
	}
}
