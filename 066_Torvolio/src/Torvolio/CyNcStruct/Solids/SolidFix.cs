/*
 * Lets a ready-made solid with no parameters stand in the NC tree beside the parametric ones.
 * Building places it in global coordinates through the node's placement, and cloning hands the
 * copy a solid built from the held one.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;

namespace Torvolio.CyNcStruct.Solids
{
	/// <summary>
	/// A solid given as it is (no parameters): it is placed at the node's global placement.
	/// </summary>
	[Serializable]
	public class SolidFix : NcBaseSolid
	{
		private CySolid.Solid mFixSolid;

		internal SolidFix(NcBaseNode parent) : base(parent)
		{
		}

		public SolidFix(NcBaseNode parent, string name, CySolid.Solid solid) : base(parent)
		{
			Name = name;
			mFixSolid = solid;
		}

		protected SolidFix(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		public CySolid.Solid FixSolid
		{
			get { return mFixSolid; }
		}

		public override NcBaseObj Clone(object parentObj)
		{
			SolidFix solid = new SolidFix(parentObj as NcBaseNode);
			solid.Copy(this);
			// Set after Copy, so the clone holds its own solid built from this one; a null solid
			// stays null.
			solid.mFixSolid = mFixSolid == null ? null : new CySolid.Solid(mFixSolid);
			return solid;
		}

		/// <summary>
		/// False without a solid.
		/// </summary>
		public override bool CreateSolid(Matrix34 globMatrix)
		{
			try
			{
				// An empty solid counts as a missing one: no body is built and mSolid keeps what
				// it held.
				if (mFixSolid == null || mFixSolid.IsEmpty)
				{
					return false;
				}
				CySolid.Solid solid = mFixSolid.Transformed(new Matrix4(globMatrix));
				mSolid = new SolidObj(globMatrix, this, solid, null);
				return true;
			}
			catch
			{
				return false;
			}
		}
	}
}
