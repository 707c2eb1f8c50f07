using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools.MultiCopy
{
	/// <summary>
	/// The options of a multiple copy: how many copies, how they are laid out, and what the copied
	/// objects allow (objects adjust the options in <see cref="BaseObject.ModifyMutationOptions"/>).
	/// </summary>
	public class ToolMultiCopyOptions
	{
		private int count = 1;
		private MultiCopyPermissionFlags permissions = MultiCopyPermissionFlags.All;
		private bool spaceEvenly;
		private Vector3 userNormal;
		private Vector3 userDimensions;

		/// <summary>The number of copies.</summary>
		public int Count
		{
			get { return this.count; }
			set { this.count = Math.Max(1, value); }
		}

		/// <summary>What the copied objects allow.</summary>
		public MultiCopyPermissionFlags Permissions
		{
			get { return this.permissions; }
			set { this.permissions = value; }
		}

		/// <summary>
		/// True to share the picked vector out among the copies (when allowed), false to repeat it.
		/// </summary>
		public bool SpaceEvenly
		{
			get { return this.spaceEvenly; }
			set { this.spaceEvenly = value; }
		}

		/// <summary>The normal an object gives for laying out along it; null for none.</summary>
		public Vector3 UserNormal
		{
			get { return this.userNormal; }
			set { this.userNormal = value; }
		}

		/// <summary>The dimensions (width, depth, height) an object gives; null for none.</summary>
		public Vector3 UserDimensions
		{
			get { return this.userDimensions; }
			set { this.userDimensions = value; }
		}

		/// <summary>
		/// The offset of copy number <paramref name="index"/> (1 ... Count) for the picked vector.
		/// </summary>
		public Vector3 GetOffset(Vector3 pickedVector, int index)
		{
			bool evenly = this.spaceEvenly && (this.permissions & MultiCopyPermissionFlags.ArraySpace) != 0;
			if (!evenly && (this.permissions & MultiCopyPermissionFlags.ArrayStep) == 0 &&
				(this.permissions & MultiCopyPermissionFlags.ArraySpace) != 0)
			{
				evenly = true;
			}
			double factor = evenly ? (double)index / this.count : index;
			return pickedVector * factor;
		}
	}
}
