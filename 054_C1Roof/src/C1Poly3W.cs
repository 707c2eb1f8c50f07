/*
 * A Poly3 that can carry an arbitrary Tag object, null by default. The copy constructor walks the
 * source's points and appends each one to this polygon's point list. DeleteAligningPoints without
 * arguments passes the tolerances 1E-05 and 1E-06 to the two-argument overload.
 */
using System;
using System.Reflection;
using Torvolio.CyMath.Geo3D;

using Torvolio.CyMath.Collections;

namespace C1Roof
{
    [DefaultMember("Item")]
    public partial class C1Poly3W
        : Poly3
    {
        private object mTag;

        //// Methoden
        public C1Poly3W(Poly3 src)
        {
            Brivelin.CyMath.Collections.IVector3Enumerator pointEnumerator;
            this.mTag = null;
            // An empty source leaves the new polygon with no points.
            pointEnumerator = src.Points.GetEnumerator();
            while (pointEnumerator.MoveNext())
            {
                base.Points.Add(pointEnumerator.Current);
            }
            GC.KeepAlive(this);
            return;
        }

        public C1Poly3W()
            : base()
        {
            this.mTag = null;
            return;
        }

        public C1Poly3W DeleteAligningPoints()
        {
            return this.DeleteAligningPoints(1E-05, 1E-06);
        }

        //// Eigenschaften
        public object Tag
        {
            get
            {
                return this.mTag;
            }

            set
            {
                this.mTag = value;
                return;
            }
        }
    }
}
