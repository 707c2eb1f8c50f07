/*
 * InversionPosPoint holds a position and a crease piece that its constructor leaves null.
 * InversionPosPointArray is a typed list of them, tied to the ParamFieldDivider whose angle sets
 * the ray direction.
 */
using System;
using System.Collections;
using Torvolio.CyMath;
using FenviVan.MelvaTix.Elements.Beams;

namespace FenviVan.MelvaTix.IxreTia
{
    class InversionPosPoint
    {
        public CreasePiece mPair;
        public Vector3 mPos;

        public InversionPosPoint(Vector3 v)
        {
            mPos = v;
        }
    }

    class InversionPosPointArray : CollectionBase
    {
        private ParamFieldDivider mParent;

        public InversionPosPointArray(ParamFieldDivider parent)
        {
            mParent = parent;
        }

        public int Add(InversionPosPoint p)
        {
            return this.List.Add(p);
        }

        public InversionPosPoint this[int i]
        {
            get { return (InversionPosPoint)List[i]; }
            set { List[i] = value; }
        }

        /// <summary>
        /// With a = mAngleZ in radians, gives the horizontal unit vector (sin a, cos a, 0): a = 0
        /// yields (0, 1, 0), a = π/2 yields (1, 0, 0).
        /// </summary>
        public Vector3 GetLocalRayDirection()
        {
            return new Vector3(Math.Sin(mParent.mAngleZ), Math.Cos(mParent.mAngleZ), 0);
        }
    }
}
