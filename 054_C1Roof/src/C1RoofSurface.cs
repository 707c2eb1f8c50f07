/*
 * A roof surface polygon that belongs to a crease and may carry holes and rungs as polygon lists.
 * RungIndex and the parent surface decide what it is: a RungIndex of 0 or more makes it a rung,
 * and a parent surface with RungIndex below 0 makes it a hole. A surface with a parent and
 * RungIndex 2 is therefore a rung, not a hole. Clone gives a separate outline and lists but keeps
 * the crease and parent links.
 */
using System.Reflection;
using System.Runtime.InteropServices;

namespace C1Roof
{ 
    [DefaultMember("Item")]
    public class C1RoofSurface 
        : C1Poly3W
    {
        private int externalIndex;
        private Brivelin.CyMath.Collections.Poly3List holes;
        private Brivelin.CyMath.Collections.Poly3List rungs;
        private C1RoofCreaseBase mParentCrease;
        private C1RoofSurface mParentSurface;
        private int mRungIndex;

        //// Methoden
        /// <summary>
        /// A copy of the outline (the edge points with their infos), the holes, rungs and indices;
        /// the copy belongs to the same crease.
        /// </summary>
        public override object Clone()
        {
            C1RoofSurface clone = new C1RoofSurface();
            foreach (Brivelin.CyMath.Vector3 point in this.Points)
            {
                // Points are cloned one by one, so the copy's outline can be edited without
                // touching this one; the Tag object itself is shared.
                clone.Points.Add((Brivelin.CyMath.Vector3) point.Clone());
            }
            clone.Closed = this.Closed;
            clone.Tag = this.Tag;
            clone.externalIndex = this.externalIndex;
            // The copy still names the same crease. C1RoofCreaseBase.AddExternSurface reassigns it
            // when the copy is added to another crease.
            clone.mParentCrease = this.mParentCrease;
            clone.mParentSurface = this.mParentSurface;
            clone.mRungIndex = this.mRungIndex;
            // Holes and rungs are cloned as lists when present and stay null otherwise, which
            // keeps IsCurved the same on the copy.
            clone.holes = this.holes == null ? null : (Brivelin.CyMath.Collections.Poly3List) this.holes.Clone();
            clone.rungs = this.rungs == null ? null : (Brivelin.CyMath.Collections.Poly3List) this.rungs.Clone();
            return clone;
        }

        private void SetParentSurface(C1RoofSurface parentSurface)
        {
            this.mParentSurface = parentSurface;
            return;
        }

        // Konstruktoren
        public C1RoofSurface()
            : base()
        {
            this.mParentCrease = null;
            this.mParentSurface = null;
            // -1 means the surface is not a rung; values from 0 upwards make IsRung true.
            this.mRungIndex = -1;
            this.holes = null;
            this.rungs = null;
            this.externalIndex = -1;
            return;
        }

        //// Eigenschaften
        public int ExternalIndex
        {
            get
            {
                return this.externalIndex;
            }

            set
            {
                this.externalIndex = value;
                return;
            }
        }

        public C1RoofCreaseBase Crease
        {
            get
            {
                // Set by the owning crease's AddSurface and AddExternSurface.
                return this.mParentCrease;
            }

            set
            {
                this.mParentCrease = value;
                return;
            }
        }

        public Brivelin.CyMath.Collections.Poly3List Holes
        {
            get
            {
                return this.holes;
            }
        }

        public Brivelin.CyMath.Collections.Poly3List Rungs
        {
            get
            {
                return this.rungs;
            }
        }

        public bool IsCurved
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // True exactly when a rung list exists, even an empty one.
                return this.rungs != null;
            }
        }

        public bool IsRung
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.mRungIndex >= 0;
            }
        }

        public bool IsHole
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (this.mParentSurface != null) && (this.mRungIndex < 0);
            }
        }

        public int RungIndex
        {
            get
            {
                return this.mRungIndex;
            }

            set
            {
                this.mRungIndex = value;
                return;
            }
        }
    }
}
