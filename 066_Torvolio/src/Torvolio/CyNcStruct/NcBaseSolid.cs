/*
 * Wraps the solid body of an NC tree node. A subclass builds the body in CreateSolid from a global
 * matrix. ConstructSolidGeometry and GetPlaneFromSolid first compute that matrix and a mirror
 * count, take the parent's material id if none is set, and then build. An odd mirror count drives
 * a normal flip, either of the whole body or of the returned plane. ApplyBooleanOperation folds
 * another solid into this one using that solid's operation, then disposes the consumed body.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Solids;
using System.Runtime.Serialization;

namespace Torvolio.CyNcStruct
{
	[Serializable]
	public class NcBaseSolid : NcBaseObj
	{
		protected SolidObj			mSolid;
		protected eBooleanOperation	mBoolOp;

		public NcBaseSolid(NcBaseNode parent) : base(parent)
		{
			mMatrix = new Matrix34();
		}

		public NcBaseSolid(NcBaseNode parent, Matrix34 matrix) : base(parent)
		{
			mMatrix = matrix;
		}

		/// <summary>
		/// Of this class's own fields, only boolOp is written and read back. mSolid is not stored,
		/// so a deserialized object has no body until it is built again.
		/// </summary>
		protected NcBaseSolid(SerializationInfo d, StreamingContext i) : base(d, i)
		{
			mBoolOp		= (eBooleanOperation)d.GetValue("boolOp",	typeof(eBooleanOperation));
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("boolOp", mBoolOp);
		}

		protected override void Copy(NcBaseObj src)
		{
			base.Copy(src);
			
			NcBaseSolid b = src as NcBaseSolid;
			if (b != null)
			{
				mBoolOp	= b.mBoolOp;
			}
		}
		
		/// <summary>
		/// The base version builds nothing and returns false, so both builders yield false or null
		/// unless a subclass overrides it and fills mSolid.
		/// </summary>
		public virtual bool CreateSolid(Matrix34 globMatrix)
		{
			return false; // not implemented in base class
		}

		public eBooleanOperation BooleanOperation
		{
			get
			{
				return mBoolOp;
			}
			set
			{
				mBoolOp = value;
			}
		}

		public SolidObj SolidObject
		{
			get { return mSolid; }
			set { mSolid = value; }
		}
		
		public override void Dispose()
		{
			base.Dispose();
			
			if (SolidObject != null)
			{
				SolidObject.Dispose();
			}
		}

		public PlanePN GetPlaneFromSolid(int solidIndex, int faceIndex)
		{
            // Create global matrix
            int mirrowCount;
            // The parity of mirrowCount decides below whether the face normal keeps or flips its
            // sign.
            Matrix34 globalMatrix = ComputeGlobalMatrix(out mirrowCount);

            // A negative MaterialID counts as unset, and the parent's id is taken over before the
            // body is built.
            if (MaterialID < 0)
            {
                 MaterialID = ParentBaseObj.MaterialID;
            } 

            if (CreateSolid(globalMatrix))
			{
				// faceIndex selects a face of the freshly built body; the first point of its first
				// contour anchors the returned plane.
				Poly3Ex poly = (Poly3Ex) SolidObject.mCySolid.FacesPolys()[faceIndex];

				// With one mirror (count 1) the polygon normal is kept as is; with zero or two
				// mirrors it is negated.
				if ((mirrowCount % 2) != 0) // is odd number of mirrows ?
					return new PlanePN(poly.Contours[0].Points[0], poly.Contours[0].GetPolygonPlane().Normal);
				else
					return new PlanePN(poly.Contours[0].Points[0], poly.Contours[0].GetPolygonPlane().Normal*-1.0);
			}
			else
				return null;
		}

		public bool ConstructSolidGeometry()
		{
            // Create global matrix
            int mirrowCount;
            Matrix34 globalMatrix = ComputeGlobalMatrix(out mirrowCount);

            if (MaterialID < 0)
			{
                MaterialID = ParentBaseObj.MaterialID;
			} 

			if (CreateSolid(globalMatrix))
			{
				// This must come after CreateSolid, because it acts on the mSolid that was just
				// built.
				FixSolutionNormal(mirrowCount);
				return true;
			}
			else
				return false;
		}
		
        internal virtual bool DisassemblerObject(bool bSingleObject, double precision)
        {
            return true;
        }
		
        /// <summary>
        /// This always returns true. For a count of 3 the normals are swapped once; for a count of
        /// 2 they are left as they are.
        /// </summary>
        internal bool FixSolutionNormal(int mirrowCount)
        {
            if (mSolid != null)
            {
                if ((mirrowCount % 2) != 0) // falls anzahl der Spiegelungen ungerade ist
                {
                    mSolid.SwapNormalDirection();
                }
            }
            return true;
        }

		
		internal virtual bool ApplyBooleanOperation(NcBaseSolid obj)
		{
			// Combining a solid with itself is refused and returns false.
			if (mSolid.Equals(obj.mSolid))
				return false;

			// The operation is read from obj, the operand being folded in, not from this solid.
			switch(obj.mBoolOp)
			{
				case eBooleanOperation.eDifference:
                    mSolid.mCySolid = mSolid.mCySolid - obj.mSolid.mCySolid;
					break;
				case eBooleanOperation.eUnion:
                    mSolid.mCySolid = mSolid.mCySolid + obj.mSolid.mCySolid;
					break;
				case eBooleanOperation.eIntersection:
                    mSolid.mCySolid = mSolid.mCySolid * obj.mSolid.mCySolid;
					break;
				default:
					return false;	
			}

			// obj's body is used up: it is disposed and nulled, so obj holds no body until it is
			// rebuilt.
			obj.mSolid.Dispose();
			obj.mSolid = null;

			return true;
		}

	}
}
