/*
 * Computes quantity totals for roof elements inside the constructor: cladding area, two cornice
 * shuttering areas and edge lengths summed by edge type. ComputeAreas and ComputeEdges walk the
 * polygons the roof returns for RoofCladdingBottom in the same way, adding into the instance
 * fields. A surface counts with its holes, or only through its rungs when it has rungs. The fields
 * are never reset, so with the list constructor each roof adds to the totals of the roofs before
 * it.
 */
using System;

using Torvolio.CyCore.Collections;
using Torvolio.CySolid;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public class RoofBillOfQuantities
    {
        /// <summary>
        /// Assigned by the constructors before computing; with a list, it ends as the last roof
        /// found.
        /// </summary>
        private AECRoofElement roofElement;

		/// <summary>
		/// Roof windows whose width × height reaches this value, less a 0.00001 tolerance, are
		/// subtracted from the cladding area; smaller windows are not.
		/// </summary>
		private double minAreaOfRoofWindow = 2.5;
        private double areasCladding;
        private double areaCorniceShutteringBottom;
        private double areaCorniceShutteringVerge;
        private double lenOthers;
        private double lenEaves;
        private double lenRidge;
        private double lenHalfRidge;
        private double lenVerge;
        private double lenCrease;
        private double lenAngle;
        private double lenAngleValley;
        private double lenValley;
        private double lenValleyBoard;
        private double lenCreaseOffset;
        private double lenHole;
        private double lenHoleReaplacement;
        public RoofBillOfQuantities( AECRoofElement roof) {
            this.roofElement = roof;
            this.ctor();
        }
        /// <summary>
        /// Objects that are not roofs are skipped. For each AECRoofElement both passes run again
        /// and add to the running totals. An empty list, or one with no roofs, leaves every total
        /// at zero and roofElement null.
        /// </summary>
        public RoofBillOfQuantities( BaseObjectCollList objList) {
            foreach (IBaseObject baseObject in objList) {
                AECRoofElement roof = baseObject as AECRoofElement;
                if (roof != null) {
                    roofElement = roof;
                    ctor();
                }
            }
        }
        /// <summary>
        /// Areas are computed before edges. The two passes share only roofElement, not each other's
        /// results.
        /// </summary>
        private void ctor() {
            this.ComputeAreas();
            this.ComputeEdges();
        }
        protected virtual void ComputeAreas() {
            double gutterOverhang = this.roofElement.RoofProps.CladdingProps.GutterOverhang;
            // For a surface without rungs, the outline area minus its holes' areas is counted. For
            // a surface with rungs, only the rungs' areas are summed, and the outline and holes
            // are ignored. Abs is applied to each area, so a negatively signed area still adds.
            foreach (Poly3 poly3 in this.roofElement.GetRoofPolygons(this.roofElement.RoofCladdingBottom)) {
                CyRoofSurface rs = (CyRoofSurface)poly3;
                if (rs.Rungs == null) {
                    areasCladding += Util.Abs(rs.Area);
                    if (rs.Holes != null) {
                        foreach (Poly3 holePoly3 in rs.Holes) {
                            CyRoofSurface hole = (CyRoofSurface)holePoly3;
                            areasCladding -= Util.Abs(hole.Area);
                        }
                    }
                } else {
                    foreach (Poly3 poly3Rung in rs.Rungs) {
                        CyRoofSurface rung = (CyRoofSurface)poly3Rung;
                        areasCladding += Util.Abs(rung.Area);
                    }
                }
                // When the gutter overhang exceeds 0.0001 in either direction, each edge of type 1
                // adds its length times the overhang. For example, a 10.0 edge with overhang 0.3
                // adds 3.0. Type 1 is the type ComputeElement totals as eaves.
                if (Util.Abs(gutterOverhang) > 0.0001) {
                    foreach (Vector3 vector in poly3.Points) {
                        CyRoofEdge ce = (CyRoofEdge)vector;
                        CyRoofEdgeInfo info = ce.Info;
                        if (info != null && info.TypeID==1) {
                            // Each edge object is its own start point, so its length is the
                            // distance to P2.
                            Double locLength=ce.GetDistanceTo(ce.P2);
                            double dblLength = locLength * gutterOverhang;
                            this.areasCladding += dblLength;
                        } 
                    }
                }
            }
            // A second pass over the polygons the roof returns for its Roof. Holes tagged with a
            // large enough BaseRoofWindow reduce the cladding area by width × height. For example,
            // 1.0 × 2.5 = 2.5 is subtracted, while 1.0 × 2.0 is not.
            foreach (Poly3 poly3 in this.roofElement.GetRoofPolygons(this.roofElement.Roof)) {
                CyRoofSurface rs = (CyRoofSurface)poly3;
                if (rs.Holes != null) {
                    foreach (Poly3 holePoly3 in rs.Holes) {
                        Poly3W hole = (Poly3W)((CyRoofSurface)holePoly3);
                        if (hole.Tag is BaseRoofWindow) {
                            BaseRoofWindow theWindow = (BaseRoofWindow)hole.Tag;
                            double whWindow = theWindow.Width * theWindow.Height;
                            if (whWindow > this.minAreaOfRoofWindow - 0.00001) {
                                areasCladding -= whWindow;
                            }
                        }
                    }
                }
            }
            // A solid whose NC node name exactly matches ShutteringBottom or VergeHORIBOARD
            // (case-sensitive comparison) adds the page's sizeX × sizeY to the matching shuttering
            // area. Solids without a node, or with other names, add nothing.
            foreach (Solid solid  in this.roofElement.Solids) {
                NcNode nc = SolidObj.GetNcNodeRef(solid );
                if (nc != null) {
                    if (string.Compare(nc.Name, "ShutteringBottom") == 0) {
                        NcPage n = new NcPage(nc, eRefPageTyp.none);
                        double d = n.sizeX * n.sizeY;
                        this.areaCorniceShutteringBottom += d;//m2
                    } else if (string.Compare(nc.Name, "VergeHORIBOARD") == 0) {
                        NcPage n = new NcPage(nc, eRefPageTyp.none);
                        double d = n.sizeX * n.sizeY;//below verge
                        this.areaCorniceShutteringVerge += d;//m2
                    }
                }
            }
        }
        void ComputeElement(CyRoofEdge vector) {
            try {
                double len = vector.GetDistanceTo(vector.P2);
                try {
                    // An edge that has a neighbour edge is counted only when its info marks it
                    // active.
                    if (vector.Info.NeighbourEdge != null && !vector.Info.IsActive) { 
                        //nothing
                        return;
                    }
                    // Types 1 to 12 each have their own total, type 13 is ignored, and any other
                    // type goes to lenOthers.
                    switch (vector.Info.TypeID) {
                        default:
                            this.lenOthers += len;
                            break;
                        case 1:
                            this.lenEaves += len;
                            break;
                        case 2:
                            this.lenRidge += len;
                            break;
                        case 3:
                            this.lenHalfRidge += len;
                            break;
                        case 4:
                            this.lenVerge += len;
                            break;
                        case 5:
                            this.lenCrease += len;
                            break;
                        case 6:
                            this.lenAngle += len;
                            break;
                        case 7:
                            this.lenAngleValley += len;
                            break;
                        case 8:
                            this.lenValley += len;
                            break;
                        case 9:
                            this.lenValleyBoard += len;
                            break;
                        case 10:
                            this.lenCreaseOffset += len;
                            break;
                        case 11:
                            this.lenHole += len;
                            break;
                        case 12:
                            this.lenHoleReaplacement += len;
                            break;
                        case 13:
                            break;
                    }
                } catch {
                    // A failure while reading Info, such as a null Info, still counts the length,
                    // under lenOthers.
                    this.lenOthers += len;
                }
            } catch(Exception ex) {
                // Only failures while computing the length reach this handler; they are logged,
                // and the edge adds nothing.
                Logging.Log(this, ex);
            }
        }
        /// <summary>
        /// The cast to CyRoofEdge happens outside ComputeElement's try blocks, so a point of
        /// another type throws InvalidCastException to the caller.
        /// </summary>
        void ComputeElements(CyRoofSurface rs) {
            foreach (Vector3 vector in rs.Points) {
                CyRoofEdge ce = (CyRoofEdge)vector;
                ComputeElement(ce);
            }
        }
        /// <summary>
        /// Traverses surfaces exactly as the cladding area pass does, so the lengths come from the
        /// same outlines: a surface and its holes, or only its rungs.
        /// </summary>
        protected virtual void ComputeEdges() {
            foreach (Poly3 poly3 in this.roofElement.GetRoofPolygons(this.roofElement.RoofCladdingBottom)) {
                CyRoofSurface rs = (CyRoofSurface)poly3;
                if (rs.Rungs == null) {
                    ComputeElements(rs);
                    if (rs.Holes != null) {
                        foreach (Poly3 holePoly3 in rs.Holes) {
                            CyRoofSurface hole = (CyRoofSurface)holePoly3;
                            ComputeElements(hole);
                        }
                    }
                } else {
                    foreach (Poly3 poly3Rung in rs.Rungs) {
                        CyRoofSurface rung = (CyRoofSurface)poly3Rung;
                        ComputeElements(rung);
                    }
                }
            }
        }

        //properties
        public double AreaCladding { get { return this.areasCladding; } }
        /// <summary>
        /// Every total is fixed once construction finishes; a type with no counted edges reports
        /// 0.0.
        /// </summary>
        public double LenOthers { get { return this.lenOthers; } }
        public double LenEaves { get { return this.lenEaves; } }
        public double LenRidge { get { return this.lenRidge; } }
        public double LenHalfRidge { get { return this.lenHalfRidge; } }
        public double LenVerge { get { return this.lenVerge; } }
        public double LenCrease { get { return this.lenCrease; } }
        public double LenAngle { get { return this.lenAngle; } }
        public double LenAngleValley { get { return this.lenAngleValley; } }
        public double LenValley { get { return this.lenValley; } }
        public double LenValleyBoard { get { return this.lenValleyBoard; } }
        public double LenCreaseOffset { get { return this.lenCreaseOffset; } }
        public double LenHole { get { return this.lenHole; } }
        public double LenHoleReaplacement { get { return this.lenHoleReaplacement; } }
        public double AreaCorniceShutteringBottom { get { return this.areaCorniceShutteringBottom; } }
        public double AreaCorniceShutteringVerge { get { return this.areaCorniceShutteringVerge; } }
    }
}
