/*
 * Holds one crease of a roof section: its pitch, width, position, overhang and flags, the surfaces
 * computed for it, extern surfaces and 2D openings. AddSurface and AddExternSurface point each
 * surface's Crease back at this crease, and ParentSection points at the owning section, so the
 * links run both ways. Clone builds a copy of the same type through MemberwiseClone and then
 * CopyValues, which gives the copy its own position, extern surface clones and opening clones.
 * IsVerge and EavesHeight combine the pitch, passed to Cos and Tan, with Pos.y and the overhang.
 */
using System;
using System.Runtime.InteropServices;

namespace C1Roof
{
    public partial class C1RoofCreaseBase : IDisposable
    {
        protected double m_dPitch;
        protected double m_dWidth;
        protected bool m_bManuel;
        protected bool m_bWingSupported;
        /// <summary>
        /// Stays -1 until set; Clone and CopyValues carry it over to copies.
        /// </summary>
        protected int m_lExternalIndex;
        /// <summary>
        /// Created empty here and replaced by a fresh empty list in Clone, so a crease and its copy
        /// never share computed surfaces.
        /// </summary>
        protected System.Collections.ArrayList mRoofSurfaces;
        /// <summary>
        /// This field, mSweepVector and mEavesDragPoints are held by reference only. The
        /// MemberwiseClone in Clone leaves all three shared between a crease and its copy.
        /// </summary>
        protected Brivelin.CyMath.Collections.Vector3List mCurvePoints;
        protected Brivelin.CyMath.Vector3 mSweepVector;
        protected Brivelin.CyMath.Collections.Vector3List mEavesDragPoints;
        /// <summary>
        /// Set by C1RoofSection.AddCrease and CopyValue, and reset to null by Clone.
        /// </summary>
        protected C1RoofSection mParentSection;
        /// <summary>
        /// Stays null until the first AddExternSurface, so readers of ExternSurfaces must allow for
        /// null.
        /// </summary>
        protected System.Collections.ArrayList mExternSurfaces;
        protected System.Collections.ArrayList mRoofOpenings;
        protected object mCreaseDataObject;
        /// <summary>
        /// Height and GetHeightAboutWall read its y, and the Height setter writes y on this same
        /// object.
        /// </summary>
        protected Brivelin.CyMath.Vector2 mPos;
        protected double m_dOverhang;

        public C1RoofCreaseBase()
        {
            // The default pitch is π/4, whose tangent is 1, so with a nonzero overhang EavesHeight
            // sits exactly one overhang below Height.
            m_dPitch = 0.78539816339744828;
            m_dWidth = 0;
            m_bManuel = false;
            m_bWingSupported = false;
            m_lExternalIndex = -1;
            mRoofSurfaces = new System.Collections.ArrayList();
            mCurvePoints = null;
            mSweepVector = null;
            mEavesDragPoints = null;
            mParentSection = null;
            mExternSurfaces = null;
            mRoofOpenings = new System.Collections.ArrayList();
            mCreaseDataObject = null;
            mPos = new Brivelin.CyMath.Vector2();
            m_dOverhang = 0.0;
            return;
        }

        //// Methoden
        /// <summary>
        /// A copy of the crease (of the same kind) with its values, openings and extern surfaces;
        /// its computed surfaces are not copied, and it belongs to no section until added to one.
        /// </summary>
        public virtual C1RoofCreaseBase Clone()
        {
            // MemberwiseClone keeps the runtime type and copies every field, including those of
            // derived crease kinds. Reference fields still point at the original's objects, so the
            // lists are replaced right after.
            C1RoofCreaseBase clone = (C1RoofCreaseBase) this.MemberwiseClone();
            clone.mRoofSurfaces = new System.Collections.ArrayList();
            clone.mRoofOpenings = new System.Collections.ArrayList();
            // Cleared so that CopyValues rebuilds it only when the source has extern surfaces.
            clone.mExternSurfaces = null;
            clone.mParentSection = null;
            // clone is the target and this the source. CopyValues overwrites the value fields and
            // fills the fresh lists.
            CopyValues(clone, this);
            return clone;
        }

        /// <summary>
        /// Copies b into a. a's mRoofOpenings must already exist, because openings are appended to
        /// it; a's computed surfaces and parent section are left alone.
        /// </summary>
        protected static void CopyValues(C1RoofCreaseBase a, C1RoofCreaseBase b)
        {
            System.Collections.ArrayList openings;
            System.Collections.IEnumerator openingEnumerator;
            System.Collections.IEnumerator surfaceEnumerator;
            Brivelin.CyMath.Geo2D.Poly2 opening;
            a.m_dWidth = b.m_dWidth;
            a.m_bManuel = b.m_bManuel;
            a.m_bWingSupported = b.m_bWingSupported;
            a.mCreaseDataObject = b.mCreaseDataObject;
            a.m_dPitch = b.m_dPitch;
            // a gets its own Vector2 instance instead of b's, so setting Height on one crease
            // writes to a different object than on the other.
            a.mPos = new Brivelin.CyMath.Vector2(b.mPos);
            a.m_lExternalIndex = b.m_lExternalIndex;
            // When b has no extern surfaces, a's list is left as it was; Clone has already set it
            // to null.
            if (b.mExternSurfaces != null)
            {
                a.mExternSurfaces = new System.Collections.ArrayList();
                surfaceEnumerator = b.mExternSurfaces.GetEnumerator();
                while (surfaceEnumerator.MoveNext())
                {
                    // Each surface is cloned and then added through AddExternSurface. Because
                    // C1RoofSurface.Clone keeps the old crease, this step is what moves the
                    // clone's Crease from b to a.
                    a.AddExternSurface((surfaceEnumerator.Current as C1RoofSurface).Clone() as C1RoofSurface);
                }
            }
            openings = b.mRoofOpenings;
            if (openings != null)
            {
                openingEnumerator = openings.GetEnumerator();
                while (openingEnumerator.MoveNext())
                {
                    opening = openingEnumerator.Current as Brivelin.CyMath.Geo2D.Poly2;
                    // Openings are cloned one by one and appended after any openings a already
                    // holds.
                    a.mRoofOpenings.Add(opening.Clone() as Brivelin.CyMath.Geo2D.Poly2);
                }
            }
            return;
        }

        public virtual double GetHeightAboutWall()
        {
            return this.mPos.y;
        }

        /// <summary>
        /// Returns 0 rather than failing when the surface list is null.
        /// </summary>
        public int GetSurfaceCount()
        {
            System.Collections.ArrayList surfaces;
            surfaces = this.mRoofSurfaces;
            if (surfaces == null)
            {
                return 0;
            }
            return surfaces.Count;
        }

        /// <summary>
        /// A null surface is ignored. Otherwise the surface's Crease is pointed at this crease
        /// before it is appended, replacing any earlier owner.
        /// </summary>
        public void AddSurface(C1RoofSurface surface)
        {
            if (surface != null)
            {
                surface.Crease = ((C1RoofCreaseBase) this);
                this.mRoofSurfaces.Add(surface);
            }
            GC.KeepAlive(this);
            return;
        }

        public void AddExternSurface(C1RoofSurface surface)
        {
            if (surface != null)
            {
                surface.Crease = ((C1RoofCreaseBase) this);
                // The extern list is created on first use.
                if (this.mExternSurfaces == null)
                {
                    this.mExternSurfaces = new System.Collections.ArrayList();
                }
                this.mExternSurfaces.Add(surface);
            }
            GC.KeepAlive(this);
            return;
        }

        /// <summary>
        /// An out-of-range index gives null instead of an exception: with three surfaces, index 3
        /// or -1 returns null.
        /// </summary>
        public C1RoofSurface GetSurface(int surfaceIndex)
        {
            if (surfaceIndex >= 0 && surfaceIndex < this.GetSurfaceCount())
            {
                object surface;
                surface = this.mRoofSurfaces[surfaceIndex];
                GC.KeepAlive(this);
                return (C1RoofSurface) surface;
            }
            return null;
        }

        public void AddOpening(Brivelin.CyMath.Geo2D.Poly2 poly2)
        {
            // Appends the polygon as given, with no null check and no copy.
            this.mRoofOpenings.Add(poly2);
            GC.KeepAlive(this);
            return;
        }

        //// Eigenschaften
        public double Pitch
        {
            get
            {
                return this.m_dPitch;
            }

            set
            {
                this.m_dPitch = value;
                return;
            }
        }

        public double Width
        {
            get
            {
                return this.m_dWidth;
            }

            set
            {
                this.m_dWidth = value;
                return;
            }
        }

        public bool IsManuel
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.m_bManuel;
            }

            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.m_bManuel = value;
                return;
            }
        }

        /// <summary>
        /// The getter hands out the stored instance, so changes made to it move the crease. The
        /// setter stores a new Vector2 built from the value, not the caller's object.
        /// </summary>
        public Brivelin.CyMath.Vector2 Pos
        {
            get
            {
                return this.mPos;
            }

            set
            {
                this.mPos = new Brivelin.CyMath.Vector2(value);
                return;
            }
        }

        /// <summary>
        /// Reads the same value as Pos.y and GetHeightAboutWall. The setter changes y on the stored
        /// position object.
        /// </summary>
        public double Height
        {
            get
            {
                return this.mPos.y;
            }

            set
            {
                this.mPos.y = value;
                return;
            }
        }

        public object CreaseDataReference
        {
            get
            {
                return this.mCreaseDataObject;
            }

            set
            {
                this.mCreaseDataObject = value;
                return;
            }
        }

        public int ExternalIndex
        {
            get
            {
                return this.m_lExternalIndex;
            }

            set
            {
                this.m_lExternalIndex = value;
                return;
            }
        }

        public C1RoofSection ParentSection
        {
            get
            {
                return this.mParentSection;
            }

            set
            {
                this.mParentSection = value;
                return;
            }
        }

        public virtual bool IsVerge
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool isVerge;
                // True when the pitch's cosine is within 0.001 of zero, that is, when the pitch is
                // close to a right angle. A pitch of 1.5703 gives cos ≈ 0.0005, so it counts as a
                // verge.
                isVerge = Brivelin.CyMath.Util.Abs(Brivelin.CyMath.Util.Cos(this.m_dPitch)) < 0.001;
                GC.KeepAlive(this);
                return isVerge;
            }
        }

        public virtual bool IsDormerWing
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        public virtual double Overhang
        {
            get
            {
                return this.m_dOverhang;
            }

            set
            {
                this.m_dOverhang = value;
                return;
            }
        }

        public virtual double EavesHeight
        {
            get
            {
                double height;
                // A verge returns Pos.y directly, which also avoids the huge tangent near a right
                // angle.
                if (this.IsVerge)
                {
                    return this.mPos.y;
                }
                // Drops by tan(pitch) times the overhang: height 3, pitch π/4 and overhang 0.5
                // give 3 − 1 × 0.5 = 2.5. With the base default overhang of 0, it equals Height.
                height = this.mPos.y - (Brivelin.CyMath.Util.Tan(this.m_dPitch) * this.m_dOverhang);
                GC.KeepAlive(this);
                return height;
            }
        }

        public bool WingSupported
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.m_bWingSupported;
            }

            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.m_bWingSupported = value;
                return;
            }
        }

        public Brivelin.CyMath.Collections.Vector3List CurvePoints
        {
            get
            {
                return this.mCurvePoints;
            }

            set
            {
                this.mCurvePoints = value;
                return;
            }
        }

        public Brivelin.CyMath.Collections.Vector3List EavesDragPoints
        {
            get
            {
                return this.mEavesDragPoints;
            }

            set
            {
                this.mEavesDragPoints = value;
                return;
            }
        }

        public Brivelin.CyMath.Vector3 SweepVector
        {
            get
            {
                return this.mSweepVector;
            }

            set
            {
                this.mSweepVector = value;
                return;
            }
        }

        public System.Collections.ArrayList Surfaces
        {
            get
            {
                // Returns the live list. Items added through it bypass AddSurface and do not get
                // their Crease set.
                return this.mRoofSurfaces;
            }
        }

        public System.Collections.ArrayList ExternSurfaces
        {
            get
            {
                // Null until a surface is added through AddExternSurface or copied in by
                // CopyValues.
                return this.mExternSurfaces;
            }
        }

        public System.Collections.ArrayList RoofOpenings
        {
            get
            {
                return this.mRoofOpenings;
            }
        }

        //// IDispose-Deklarationen
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // Derived crease kinds forward their flag here unchanged, and only true reaches
                // ReleaseManaged.
                this.ReleaseManaged();
            }
            return;
        }

        public void Dispose()
        {
            this.Dispose(true);
            // Finalization is suppressed after disposing, so the object is not handled again by a
            // finalizer.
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
