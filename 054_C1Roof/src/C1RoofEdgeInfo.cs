/*
 * Records per-edge data for a roof surface: a numeric type, an active flag, the surface it belongs
 * to, a neighbouring edge and surface, an opaque NC component object and a cross-referenced edge.
 * Both constructors run Init first and set the parent surface afterwards. The typed constructor
 * also replaces the type that Init reset to 0.
 */
using System.Runtime.InteropServices;

namespace C1Roof
{
    /// <summary>
    ///  C1RoofEdgeInfo beschreibt die einzelne aktueller Dachkante.
    /// </summary>
    public class C1RoofEdgeInfo
    {
        //// Felddefinitionen
        private int typeID;
        /// <summary>
        /// True from Init onwards; only the IsActive setter changes it.
        /// </summary>
        private bool isActive;
        private C1RoofEdge neighbourEdge;
        private C1RoofSurface parentSurface;
        /// <summary>
        /// Reset to null by Init and changed only through the NeighbourSurface setter.
        /// </summary>
        private C1RoofSurface neighbourSurface;
        private object ncComponent;
        private C1RoofEdge crossReference;

        //// Methoden
        private void Init()
        {
            // Init leaves parentSurface alone, so each constructor must set it after this call.
            this.typeID = 0;
            this.isActive = true;
            this.neighbourEdge = null;
            this.neighbourSurface = null;
            this.ncComponent = null;
            this.crossReference = null;
            return;
        }

        // Konstruktoren
        public C1RoofEdgeInfo(C1RoofSurface parent, int typ)
            : base()
        {
            this.Init();
            this.parentSurface = parent;
            // Assigned after Init, so Init's reset to 0 does not overwrite the given type.
            this.typeID = typ;
            return;
        }

        public C1RoofEdgeInfo(C1RoofSurface parent)
            : base()
        {
            this.Init();
            // The type stays at 0 from Init.
            this.parentSurface = parent;
            return;
        }

        //// Eigenschaften
        public C1RoofEdge CrossReference
        {
            get
            {
                return this.crossReference;
            }

            set
            {
                this.crossReference = value;
                return;
            }
        }

        public object NcComponent
        {
            get
            {
                // An opaque object that nothing in this class reads.
                return this.ncComponent;
            }

            set
            {
                this.ncComponent = value;
                return;
            }
        }

        public int TypeID
        {
            get
            {
                return this.typeID;
            }

            set
            {
                this.typeID = value;
                return;
            }
        }

        public bool IsActive
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.isActive;
            }

            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.isActive = value;
                return;
            }
        }

        /// <summary>
        /// Only a setter exists, so the stored edge cannot be read back through this class.
        /// </summary>
        public C1RoofEdge NeighbourEdge
        {
            set
            {
                this.neighbourEdge =  value;
                return;
            }
        }

        public C1RoofSurface ParentSurface
        {
            get
            {
                return this.parentSurface;
            }

            set
            {
                this.parentSurface = value;
                return;
            }
        }

        public C1RoofSurface NeighbourSurface
        {
            get
            {
                return this.neighbourSurface;
            }

            set
            {
                this.neighbourSurface = value;
                return;
            }
        }
    }

}
