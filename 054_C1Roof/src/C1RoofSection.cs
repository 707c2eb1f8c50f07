/*
 * Models one section of a roof built on a base line. It owns an ordered list of creases and a list
 * of 2D eaves break polygons, and links to its roof style and to another section through Opposide.
 * AddCrease and CopyValue set each crease's ParentSection to this section, giving the two-way link
 * that crease code reads. The public constructor builds the base line and both lists; the
 * protected one leaves them null for derived code to fill. IsDormer and ParentSection are virtual,
 * and C1DormerSection overrides both.
 */
using System;
using System.Runtime.InteropServices;

namespace C1Roof
{ 
    public class C1RoofSection
        : IDisposable
    {

        /// <summary>
        /// Null only for sections made through the protected constructor.
        /// </summary>
        protected Brivelin.CyMath.Geo2D.Line2 baseLine;
        protected double m_dWallThickness;
        protected System.Collections.ArrayList mRoofCreases;
        protected System.Collections.ArrayList roofEavesBreaks;
        protected C1RoofStyle mParentRoof;
        /// <summary>
        /// Another section, assigned from outside; this class only stores it and returns it through
        /// Opposide.
        /// </summary>
        protected C1RoofSection mOpposide;
        protected object mRefObject;

        // Konstruktoren
        public C1RoofSection(Brivelin.CyMath.Geo3D.Line3 line)
            : base()
        {
            if (line == null)
            {
                // A null line throws the library's argument-null exception, naming the parameter
                // and this constructor.
                throw new Brivelin.PrilaZo.BaseArgumentNullException("line", "RoofSection-Constructor");
            }
            // The section stores a Line2 built from the 3D line, not the line itself.
            this.baseLine = new Brivelin.CyMath.Geo2D.Line2(line);
            this.mRoofCreases = new System.Collections.ArrayList();
            this.roofEavesBreaks = new System.Collections.ArrayList();
            return;
        }

        protected C1RoofSection()
            : base()
        {
            this.baseLine = null;
            this.m_dWallThickness = 0.0;
            // Both lists stay null, so GetCreaseCount, GetCrease, AddCrease, AddEavesBreak and
            // CopyValue need them assigned first.
            this.mRoofCreases = null;
            this.roofEavesBreaks = null;
            this.mParentRoof = null;
            this.mOpposide = null;
            return;
        }

        //// Methoden
        protected void CopyValue(C1RoofSection source)
        {
            System.Collections.IEnumerator enumerator;
            System.Collections.ArrayList eavesBreaks;
            Brivelin.CyMath.Geo2D.Poly2 eavesBreak;
            C1RoofCreaseBase crease;
            // Appends clones of the source creases after any creases already here. Each clone is
            // re-parented to this section, since Clone leaves the parent null; the source crease
            // list must not be null.
            enumerator = source.mRoofCreases.GetEnumerator();
            while (enumerator.MoveNext())
            {
                crease = (C1RoofCreaseBase) (enumerator.Current as C1RoofCreaseBase).Clone();
                crease.ParentSection = this;
                this.mRoofCreases.Add(crease);
            }
            // A source with no eaves break list contributes none; otherwise each polygon is cloned
            // and appended.
            eavesBreaks = source.roofEavesBreaks;
            if (eavesBreaks != null)
            {
                enumerator = eavesBreaks.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    eavesBreak = enumerator.Current as Brivelin.CyMath.Geo2D.Poly2;
                    this.roofEavesBreaks.Add(eavesBreak.Clone() as Brivelin.CyMath.Geo2D.Poly2);
                }
            }
            GC.KeepAlive(this);
            return;
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.ReleaseManaged();
            }
            return;
        }

        public int GetCreaseCount()
        {
            int count;
            count = this.mRoofCreases.Count;
            GC.KeepAlive(this);
            return count;
        }

        public C1RoofCreaseBase GetCrease(int creaseIndex)
        {
            object crease;
            // There is no range check: the ArrayList indexer throws ArgumentOutOfRangeException
            // for an index below 0 or at or above GetCreaseCount().
            crease = this.mRoofCreases[creaseIndex];
            GC.KeepAlive(this);
            return (C1RoofCreaseBase) crease;
        }

        public void AddCrease(C1RoofCreaseBase crease)
        {
            // The parent is set before the crease is appended, overwriting any section it had
            // before. The crease stays in that earlier section's list.
            crease.ParentSection = this;
            this.mRoofCreases.Add(crease);
            GC.KeepAlive(this);
            return;
        }

        public void AddEavesBreak(Brivelin.CyMath.Geo2D.Poly2 poly2)
        {
            // Stored as given, without a copy.
            this.roofEavesBreaks.Add(poly2);
            GC.KeepAlive(this);
            return;
        }

        //// Eigenschaften
        public double WallThickness
        {
            get
            {
                return this.m_dWallThickness;
            }

            set
            {
                this.m_dWallThickness = value;
                return;
            }
        }

        public System.Collections.ArrayList RoofCreases
        {
            get
            {
                // Returns the live list. Adding through it skips the ParentSection assignment that
                // AddCrease performs.
                return this.mRoofCreases;
            }
        }

        public virtual bool IsDormer
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        public virtual C1RoofSection ParentSection
        {
            get
            {
                // Plain sections have no parent; C1DormerSection returns the section it was built
                // with.
                return null;
            }
        }

        public C1RoofStyle ParentRoof
        {
            get
            {
                return this.mParentRoof;
            }

            set
            {
                this.mParentRoof = value;
                return;
            }
        }

        public C1RoofSection Opposide
        {
            get
            {
                return this.mOpposide;
            }

            set
            {
                this.mOpposide = value;
                return;
            }
        }

        public System.Collections.ArrayList EavesBreaks
        {
            get
            {
                return this.roofEavesBreaks;
            }
        }

        public Brivelin.CyMath.Geo2D.Line2 BaseLine
        {
            get
            {
                return this.baseLine;
            }
        }

        //// IDispose-Deklarationen
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
            return;
        }

        private void ReleaseManaged()
        {
            return;
        }
    }
}
