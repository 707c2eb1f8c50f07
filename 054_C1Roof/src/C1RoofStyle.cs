/*
 * Gathers a roof's sections and reports on them. GetRoofPolygons flattens every section's creases
 * into one list of their computed surfaces, and HasDormer checks whether any section is a dormer
 * section. Min and Max hold bounds set from outside. Disposing with true calls ReleaseRoof, and
 * Sections returns the live list of sections.
 */
using System;
using System.Runtime.InteropServices;

namespace C1Roof
{
    public partial class C1RoofStyle
        : IDisposable
    {
        //// Methoden
        public Brivelin.CyMath.Collections.Poly3List GetRoofPolygons()
        {
            Brivelin.CyMath.Collections.Poly3List polygons;
            int sectionIndex;
            int creaseIndex;
            int surfaceIndex;
            polygons = new Brivelin.CyMath.Collections.Poly3List();
            // Walks the sections, then each section's creases, then each crease's surfaces, in
            // list order, so the surfaces of section 0 come first. Extern surfaces are not
            // included.
            for (sectionIndex = 0; sectionIndex < this.mRoofSections.Count; sectionIndex++)
            {
                for (creaseIndex = 0; creaseIndex < this.GetSection(sectionIndex).GetCreaseCount(); creaseIndex++)
                {
                    for (surfaceIndex = 0; surfaceIndex < this.GetSection(sectionIndex).GetCrease(creaseIndex).GetSurfaceCount(); surfaceIndex++)
                    {
                        // Each surface is cast to Poly3 and added as the same object, not a copy.
                        polygons.Add((Brivelin.CyMath.Geo3D.Poly3) this.GetSection(sectionIndex).GetCrease(creaseIndex).GetSurface(surfaceIndex));
                    }
                }
            }
            GC.KeepAlive(this);
            return polygons;
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.ReleaseRoof();
            }
            return;
        }

        //// Eigenschaften
        public Brivelin.CyMath.Vector3 Min
        {
            get
            {
                // Without stored bounds, a new default Vector3 is returned on each call and never
                // kept, so changes made to it do not persist.
                if ((object) this.mMin == null)
                {
                    GC.KeepAlive(this);
                    return new Brivelin.CyMath.Vector3();
                }
                return this.mMin;
            }

            set
            {
                this.mMin = value;
                return;
            }
        }

        public bool HasDormer
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Stops at the first dormer section; a roof with no sections gives false.
                foreach (C1RoofSection section in this.mRoofSections)
                {
                    if (section.IsDormer)
                    {
                        GC.KeepAlive(this);
                        return true;
                    }
                }
                GC.KeepAlive(this);
                return false;
            }
        }

        public Brivelin.CyMath.Vector3 Max
        {
            get
            {
                // Same fallback as Min.
                if ((object) this.mMax == null)
                {
                    GC.KeepAlive(this);
                    return new Brivelin.CyMath.Vector3();
                }
                return this.mMax;
            }

            set
            {
                this.mMax = value;
                return;
            }
        }

        public System.Collections.ArrayList Sections
        {
            get
            {
                return this.mRoofSections;
            }
        }

        public object BaseObjectReference
        {
            get
            {
                return this.mBaseObjectReference;
            }

            set
            {
                this.mBaseObjectReference = value;
                return;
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

        //// Felddefinitionen
        private System.Collections.ArrayList mRoofSections;
        private unsafe RoofCalc.CRoofNet* mpRoof;
        private Brivelin.CyMath.Vector3 mMin;
        private Brivelin.CyMath.Vector3 mMax;
        private object mBaseObjectReference;
    }
}
