using System;
using Torvolio.CyMath;

namespace Torvolio.CyNcStruct.Solids
{
	/// <summary>
	/// A built body of the NC structure: the solid in global coordinates, the placement it was
	/// built with and the tree object it belongs to.
	/// </summary>
	public class SolidObj : IDisposable
	{
		/// <summary>
		/// Global placement of the body (local to global).
		/// </summary>
		public Matrix34 mMatrix;

		/// <summary>
		/// The node or solid of the NC tree the body was built for (may be null).
		/// </summary>
		public NcBaseObj mNcRef;

		public CySolid.Solid mCySolid;

		private object mTag;

		public SolidObj(Matrix34 matrix, NcBaseObj ncRef, CySolid.Solid solid)
			: this(matrix, ncRef, solid, null)
		{
		}

		public SolidObj(Matrix34 matrix, NcBaseObj ncRef, CySolid.Solid solid, object tag)
		{
			mMatrix = matrix;
			mNcRef = ncRef;
			mCySolid = solid;
			mTag = tag;
		}

		public object Tag
		{
			get { return mTag; }
			set { mTag = value; }
		}

		/// <summary>
		/// The node a built body belongs to, for a solid whose Tag holds its SolidObj (as the
		/// callers set it); null otherwise.
		/// </summary>
		public static NcNode GetNcNodeRef(CySolid.Solid solid)
		{
			SolidObj obj = (solid != null) ? solid.Tag as SolidObj : null;
			return (obj != null) ? obj.mNcRef as NcNode : null;
		}

		/// <summary>
		/// Turns the faces of the body around (after an odd number of mirrorings).
		/// </summary>
		public void SwapNormalDirection()
		{
			if (mCySolid != null)
			{
				mCySolid.Revert();
			}
		}

		/// <summary>
		/// Bounds of the body in its own (local) frame: the body is taken back through the inverse
		/// placement. False without body or placement.
		/// </summary>
		public bool GetLocalBox(out Vector3 min, out Vector3 max)
		{
			min = null;
			max = null;
			if (mCySolid == null || mCySolid.IsEmpty)
			{
				return false;
			}
			CySolid.Solid local = (mMatrix != null) ? mCySolid.Transformed(new Matrix4(mMatrix.Inverse())) : new CySolid.Solid(mCySolid);
			try
			{
				min = new Vector3();
				max = new Vector3();
				local.GetBounds(min, max);
				return true;
			}
			finally
			{
				local.Dispose();
			}
		}

		public void Dispose()
		{
			if (mCySolid != null)
			{
				mCySolid.Dispose();
				mCySolid = null;
			}
		}
	}
}
