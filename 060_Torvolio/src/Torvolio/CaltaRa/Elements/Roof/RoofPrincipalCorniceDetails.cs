/*
 * Builds the NC parts of a roof's principal cornice: boards along eaves edges, boards along verge
 * edges, and a corner cap where an eaves board meets a verge. L_CreateDetails drives this in two
 * passes over the roof polygons. The eaves pass runs first and stores each eaves front board in
 * its edge's Info.NcComponent, with the shuttering board in that node's Tag. The verge pass then
 * saws its boards against those stored boards. Verge sections are matched by geometry in plan, and
 * a shared template solid held in MipNode is subtracted from caps and valley-trimmed boards.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements.Roof;

namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Vergeboard and cornice of a Roof.
    /// </summary>
    public class RoofPrincipalCorniceDetails
    {
        /// <summary>
        /// Values of CyRoofEdgeInfo.TypeID that this class reacts to; edges of any other type fall
        /// to the default branches and get no board or cut.
        /// </summary>
        const int EDGE_EAVES = 1;
        const int EDGE_RIDGE = 2;
        const int EDGE_VERGE = 4;
        const int EDGE_HIP = 5;
        const int EDGE_VALLEY = 6;
        const int EDGE_INNER_GUTTER = 8;

        /// <summary>
        /// Roof being detailed; it supplies the roof polygons and top height, the cornice material,
        /// the plane builder for corner cuts and the cached above-rafters help solid.
        /// </summary>
        readonly AECRoofElement RoofElement;

        /// <summary>
        /// Template solid subtracted from caps and from valley-trimmed boards; it is null until
        /// L_CreateDetails builds it, so that method must run before any board or cap is made.
        /// </summary>
        NcNode MipNode;

        /// <summary>
        /// constructor
        /// </summary>
        public RoofPrincipalCorniceDetails(AECRoofElement roofElement)
        {
            RoofElement = roofElement;

            MipNode = null;
        }

        /// <summary>
        /// Finds the section a verge edge belongs to by passing its untransformed start and end
        /// points to the geometric search on the edge's own roof. A null edge or any exception
        /// along the parent chain yields null, which callers treat as no match.
        /// </summary>
        internal static CyRoofSection _FindVergeSection(CyRoofEdge b)
        {
            try
            {
                if (b == null)
                    return null;

                return _FindVergeSection(b.Info.ParentSurface.Crease.ParentSection.ParentRoof, b, b.P2);
            }
            catch (Exception e)
            {
                Logging.Log(null, e);
                return null;
            }
        }

        /// <summary>
        /// Same search as the single-argument overload, but both end points are first mapped
        /// through matGlobal, so the comparison with the section base lines happens in that frame.
        /// </summary>
        public static CyRoofSection FindVergeSection(Matrix34 matGlobal, CyRoofEdge edge)
        {
            try
            {
                if (edge == null)
                {
                    return null;
                }

                CyRoofStyle roof = edge.Info.ParentSurface.Crease.ParentSection.ParentRoof;
                Vector3 p1 = matGlobal.MultPoint(edge);
                Vector3 p2 = matGlobal.MultPoint(edge.P2);
                return _FindVergeSection(roof, p1, p2);
            }
            catch (Exception e)
            {
                Logging.Log(null, e);
                return null;
            }
        }

        /// <summary>
        /// Returns the first section whose outward-shifted base line lies along the given edge
        /// within 1e-05, comparing in plan only: the edge and the base lines are all flattened to z
        /// = 0. Sections with no first crease, or with a base line shorter than 1e-08, are skipped.
        /// No match, or an exception, gives null.
        /// </summary>
        internal static CyRoofSection _FindVergeSection(CyRoofStyle roof, Vector3 p1, Vector3 p2)
        {
            try
            {
                // Starting value for the error that LineAboutLine receives by ref; the same
                // variable is carried through every section test in the loop.
                const double iMAX_ERR = 1e+99;

                double error = iMAX_ERR;
                Vector3 vect = p2 - p1;
                vect.z = 0;

                Vector3 top = new Vector3(p1.x, p1.y, 0);
                RayXYZ ray = new RayXYZ(false, top, vect);

                for (int i = 0; i < roof.GetSectionCount(); ++i)
                {
                    CyRoofSection section = roof.GetSection(i);
                    CyRoofCreaseBase crease = section.GetCrease(0);
                    if (crease == null)
                        continue;
                    Line2 baseLine = section.BaseLine;
                    double lengt = baseLine.Length;
                    // Skipped so that the normalisation below never divides by a near-zero length.
                    if (lengt < 1e-08)
                        continue;
                    Vector2 dif = baseLine.p2 - baseLine.p1;
                    // Unit left normal of the base line, scaled by the overhang; subtracting it
                    // moves the line to its right side. Example: base line (0,0)→(10,0) with
                    // overhang 0.5 gives dif (10,0) and offset (0, 0.5), so the tested line starts
                    // at (0, -0.5) and runs along +x.
                    Vector2 offset = new Vector2(
                        -1 * dif.y / lengt * crease.Overhang,
                        dif.x / lengt * crease.Overhang);
                    RayXYZ rayT = new RayXYZ(false,
                        new Vector3(baseLine.p1.x - offset.x, baseLine.p1.y - offset.y, 0),
                        new Vector3(dif.x, dif.y, 0));
                    if (RayXYZ.LineAboutLine(ray, rayT, 1e-05, ref error))
                        return section;
                }

                return null;
            }
            catch (Exception e)
            {
                Logging.Log(null, e);
                return null;
            }
        }

        /// <summary>
        /// Builds the corner cap at one verge end of an eaves edge. The cap is a beam along the
        /// verge section's base line, running from its crossing with the eaves edge (pA) to its
        /// crossing with the eaves edge's own section base line (pB). The eaves pass calls this for
        /// Typ1 and Typ3, and nothing is built without a shuttering board (vertBoard). The beam
        /// then gets an optional top saw cut and has the MipNode template subtracted.
        /// </summary>
        private void _CreatePrincipalCornice(NcNode node, CyRoofEdge edge, CyRoofSection section, Vector3 p1, NcNode hortBoard, NcNode vertBoard)
        {
            try
            {
                if (vertBoard == null)
                    return;

                RoofCrease crease = edge.Info.ParentSurface.Crease.CreaseDataReference as RoofCrease;
                PrincipalCorniceProperties cornice = (crease != null) ? crease.Cornice : null;

                // rayA and rayC are set at the z of the shuttering board's XY page origin, so pB
                // lies at that level.
                NcPage page = new NcPage(vertBoard, eRefPageTyp.NC_PAGE_XY, false);
                Line2 la = section.BaseLine;
                Vector2 dira = la.p2 - la.p1;
                RayXYZ rayA = new RayXYZ(false, new Vector3(la.p1.x, la.p1.y, page.matrix.Origin.z), new Vector3(dira.x, dira.y, 0));

                RayXYZ rayB = new RayXYZ(true, edge, edge.P2);
                Vector3 pA = Torvolio.CyNcStruct.Lib3D.RayXYZ.InterSectionTwoRays(rayA, rayB);

                la = edge.Info.ParentSurface.Crease.ParentSection.BaseLine;
                dira = la.p2 - la.p1;
                RayXYZ rayC = new RayXYZ(false, new Vector3(la.p1.x, la.p1.y, page.matrix.Origin.z), new Vector3(dira.x, dira.y, 0));
                Vector3 pB = Torvolio.CyNcStruct.Lib3D.RayXYZ.InterSectionTwoRays(rayA, rayC);
                // Both axis ends are placed 0.005 below the intersection height found for pA,
                // which keeps the cap axis horizontal.
                pA.z -= 0.005;
                pB.z = pA.z;
                Matrix34 mat = Matrix34.FromTwoPoints(pA, pB);

                NcNode beamNode = null;
                // Cap height reaches from the axis up to the roof's highest z, but is never less
                // than 3. Example: with pA.z 6.0, a roof top of 8.2 gives 3 (2.2 is below the
                // floor), and a top of 10 gives 4.
                double BEAM_HEIGHT = CyMath.Util.Max(3, (RoofElement.Roof.Max.z - pA.z));

                // The cap stands on its axis; at the edge end it lies on the right of the axis,
                // at the edge start (mirrored corner) on the left.
                if (p1.GetDistanceTo(edge) > 1e-08)
                {
                    beamNode = node.CreateBeamNode(true,
                        "CAP",
                        mat,
                        eAxisPosture.POSTURE_RECT,
                        pA.GetDistanceTo(pB),
                        cornice.BoardWidth,
                        BEAM_HEIGHT,
                        RoofElement.matPrincipalCornice);
                }
                else
                {
                    beamNode = node.CreateBeamNode(
                        true,
                        "CAP",
                        mat,
                        eAxisPosture.POSTURE_CIRCULAR,
                        pA.GetDistanceTo(pB),
                        cornice.BoardWidth,
                        BEAM_HEIGHT,
                        RoofElement.matPrincipalCornice);
                }

                // A top cut is sawn only for Typ1, or for Typ3 when a front board exists. Its
                // plane comes from the front board's XZ page and is skipped when that plane is
                // vertical (|normal.z| ≤ 0.0001).
                if (cornice.Typ == ePrincipalCorniceType.Typ1 || (cornice.Typ == ePrincipalCorniceType.Typ3 && hortBoard != null))
                {
                    PlanePN maxPlane = new NcPage(hortBoard, eRefPageTyp.NC_PAGE_XZ, true).GetPlaneXZ(0);
                    if (Torvolio.CyMath.Util.Abs(maxPlane.Normal.z) > 0.0001)
                    {
                        Vector3 dirEdge = Vector3.Normalize(rayB.Dir);
                        // Second limiting plane: vertical and parallel in plan to the eaves edge,
                        // through the top plane's point, then shifted by twice the front board
                        // thickness.
                        PlanePN maxCut = new PlanePN(maxPlane.Point, new Vector3(-dirEdge.y, dirEdge.x, 0));
                        maxCut.InParallelDisplace(2 * cornice.GetThicknessBoardInFront());
                        CncSaws.CNC_PlaceSaw(beamNode, pA, maxPlane, maxCut, 0, false);
                    }
                }

                // Subtracts the above-rafters template built in L_CreateDetails from the cap.
                beamNode.PlaceTemplateNode(true, MipNode, new Matrix34()).BooleanOperation = eBooleanOperation.BO_SUB;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
            }
        }

        /// <summary>
        /// Tilt for a front board: the roof pitch for a right-angled cornice, otherwise the
        /// complement of the cornice angle. Example: a cornice angle of π/3 (60°) gives π/6 (30°).
        /// </summary>
        private double _GetBoardAngle(RoofCrease crease)
        {
            if (crease.Cornice.RightAngled)
                return crease.Pitch;

            return (System.Math.PI / 2 - crease.Cornice.Angle);
        }

        /// <summary>
        /// Creates the boards along one verge edge during the verge pass, after the eaves boards
        /// exist. Typ None returns true with nothing built. A verge edge matched to no section
        /// returns false, as does any exception. Board widths come from the matched section's
        /// first-crease overhang and follow the surface tilt; each end is then sawn according to
        /// what the neighbouring edge carries.
        /// </summary>
        private bool _CreateHorizontalAndVerticalBoard(RoofCrease creaseData, PlanePN surfacePlane, CyRoofEdge edge, NcNode node)
        {
            try
            {
                PrincipalCorniceProperties property = creaseData.Cornice;
                if (property.Typ == ePrincipalCorniceType.None)
                {
                    return true;
                }

                Matrix34 mat = Matrix34.FromTwoPoints(edge, edge.P2);
                double length = ((Vector3)edge).GetDistanceTo(edge.P2);

                NcNode hortBoard = null,
                    vertBoard = null;

                CyRoofSection section = _FindVergeSection(edge);
                if (section == null)
                    return false;

                double angle = 0;
                // Tilt of the edge frame against the surface: the point one unit along the frame's
                // local Y is measured against the surface plane, and the arcsine of that distance
                // becomes the rotation about the edge. Example: a distance of 0.5 gives π/6; a
                // distance under 1e-08 leaves the angle at 0.
                Vector3 pointY = mat.MultPoint(0, 1, 0);
                double distance = surfacePlane.DistanceToPoint(pointY);
                if (CyMath.Util.Abs(distance) > 1e-08)
                    angle = CyMath.Util.ASin(distance);

                switch (property.Typ)
                {
                    // Typ1, and any type other than Typ2 or Typ3, gets a single tilted horizontal
                    // board and no vertical board.
                    case ePrincipalCorniceType.Typ1:
                    default:
                        {
                            // The overhang is horizontal, so the tilted board is widened by
                            // 1/cos(angle). Example: overhang 0.4 at angle π/6 gives about 0.462.
                            double width = section.GetCrease(0).Overhang / CyMath.Util.Cos(angle);
                            Matrix34 mtx = Matrix34.RotationX(angle) * mat;
                            hortBoard = node.CreateBeamNode(
                                true,
                                "VergeHORIBOARD",
                                mtx,
                                eAxisPosture.POSTURE_PLATE_3_FF,
                                length,
                                width,
                                property.BoardWidth,
                                RoofElement.matPrincipalCornice);
                        }
                        break;
                    case ePrincipalCorniceType.Typ2:
                    case ePrincipalCorniceType.Typ3:
                        {
                            Line3 line = new Line3(edge, edge.P2);
                            // The vertical board frame runs 0.0201 past both ends of the edge, and
                            // the board length covers the extended line.
                            line.Extend(0.0201, 0.0201);
                            Matrix34 matExtended = Matrix34.FromTwoPoints(line.p1, line.p2);

                            double offset1 = property.BoardWidth;
                            // The horizontal board sits inside the vertical one. It loses one
                            // board width, is shifted BoardWidth in local Y and is lowered by
                            // Height − 0.005 − BoardWidth. Example: Height 0.2 and BoardWidth
                            // 0.025 give a drop of 0.17.
                            double width = section.GetCrease(0).Overhang / CyMath.Util.Cos(angle) - offset1;
                            double offset2 = property.Height - 0.005 - offset1;
                            Matrix34 mtx = Matrix34.RotationX(angle) * Matrix34.Translation(0, offset1, -offset2) * mat;

                            hortBoard = node.CreateBeamNode(
                                true,
                                "VergeHORIBOARD",
                                mtx,
                                eAxisPosture.POSTURE_PLATE_3_FF,
                                length,
                                width,
                                property.BoardWidth,
                                RoofElement.matPrincipalCornice);

                            mtx = matExtended;

                            // The vertical board is not rotated, is BoardWidth thick and Height
                            // tall, and its length is the edge length plus 0.0402.
                            vertBoard = node.CreateBeamNode(
                                true,
                                "VERTBOARD",
                                mtx,
                                eAxisPosture.POSTURE_PLATE_3_FF,
                                length + 2 * 0.0201,
                                property.BoardWidth,
                                property.Height,
                                RoofElement.matPrincipalCornice);
                        }
                        break;
                }

                // Index 0 pairs the edge's start point with the previous edge, and index 1 pairs
                // its end point with the next edge; each end is cut by the rule for that
                // neighbour's type.
                CyRoofEdge[] edges = { edge.PrevEdge, edge.NextEdge };
                Vector3 point = null;
                for (int i = 0; i < 2; ++i)
                {
                    if (i == 0)
                        point = edge;
                    else
                        point = edge.P2;

                    CyRoofEdgeInfo Me = edges[i].Info;

                    switch (Me.TypeID)
                    {
                        case EDGE_EAVES:
                            {
                                // NcComponent holds the eaves front board stored by the eaves
                                // pass; without one, this end is left uncut.
                                NcNode eavesBoard = Me.NcComponent as NcNode;
                                if (eavesBoard == null)
                                    continue;

                                PlanePN cutter1 = new NcPage(eavesBoard, eRefPageTyp.NC_PAGE_XZ).GetPlaneXZ(0);
                                if (hortBoard != null)
                                    CncSaws.CNC_PlaceSaw(hortBoard, point, cutter1, null, 0, false);
                                if (vertBoard == null)
                                    continue;

                                // The vertical board is sawn on the eaves board's XZ plane with an
                                // offset of BoardWidth + 0.005, while the horizontal board is sawn
                                // with no offset.
                                double offsetA = property.BoardWidth + 0.005;
                                CncSaws.CNC_PlaceSaw(vertBoard, point, cutter1, null, offsetA, false);
                            }
                            break;
                        case EDGE_RIDGE:
                        case EDGE_HIP:
                            {
                                CyRoofSurface neighbourSurface = Me.NeighbourSurface;
                                CyRoofEdge startEdge = Me.NeighbourEdge;
                                // The neighbour surface's edge that meets this end within 0.001 is
                                // paired with the verge edge to build the cut plane; if no edge is
                                // found or no plane results, this end is left uncut.
                                CyRoofEdge nextEdge = neighbourSurface.FindEdge(startEdge, point, 0.001);

                                PlanePN cutter1 = _CreatePlane(point, edge, nextEdge);
                                if (cutter1 == null)
                                    continue;

                                CncSaws.CNC_PlaceSaw(hortBoard, point, cutter1, null, 0, false);
                                CncSaws.CNC_PlaceSaw(vertBoard, point, cutter1, null, 0, false);
                            }
                            break;
                        case EDGE_VALLEY:
                            {
                                CyRoofSurface neighbourSurface = Me.NeighbourSurface;
                                // Valley end: the neighbour surface's own plane trims the
                                // horizontal board, and the MipNode template is subtracted only
                                // when that trim reports success. The vertical board is sawn on
                                // the same plane.
                                PlanePN cutter3 = new PlanePN(neighbourSurface.Points[0], neighbourSurface.GetPolygonPlane().Normal);

                                if (hortBoard.BeamTrimOnPlane(point, cutter3, 0))
                                {
                                    hortBoard.PlaceTemplateNode(true, MipNode, new Matrix34()).BooleanOperation = eBooleanOperation.BO_SUB;
                                }

                                CncSaws.CNC_PlaceSaw(vertBoard, point, cutter3, null, 0, false);
                            }
                            break;
                        default:
                            break;
                    }
                }
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return false;
            }
        }

        /// <summary>
        /// Orders two edges that meet at vertex as a chain for RoofElement.TwoEdges2PN: rayRibbonA
        /// is built from edgeA's far end toward the vertex, and rayRibbonB starts at the vertex and
        /// runs along edgeB. The vertex is matched to an end point within 0.001. A null edgeB or an
        /// exception gives null.
        /// </summary>
        private PlanePN _CreatePlane(Vector3 vertex, CyRoofEdge edgeA, CyRoofEdge edgeB)
        {
            if (edgeB == null)
                return null;

            try
            {
                RayXYZ rayRibbonA = null;
                RayXYZ rayRibbonB = null;

                Vector3 pointA = edgeA.P2;
                Vector3 pointB = edgeB.P2;

                if (pointA.GetDistanceTo(vertex) < 0.001)
                {
                    rayRibbonA = new RayXYZ(true, edgeA, pointA);
                }
                else
                {
                    rayRibbonA = new RayXYZ(true, pointA, edgeA);
                }

                if (rayRibbonA.End.GetDistanceTo(edgeB) < 0.001)
                {
                    rayRibbonB = new RayXYZ(true, edgeB, pointB);
                }
                else
                {
                    rayRibbonB = new RayXYZ(true, pointB, edgeB);
                }

                return RoofElement.TwoEdges2PN(rayRibbonA, rayRibbonB);
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// Creates the boards along one eaves edge in the first pass. These are a front board plus
        /// a bottom shuttering board, added when the overhang leaves more than 0.001, laid out by
        /// cornice type. Each end is then sawn against a neighbouring verge, valley or inner
        /// gutter, and caps are added at verge ends for Typ1 and Typ3. Typ None returns true with
        /// nothing built or stored; an exception returns false.
        /// </summary>
        private bool _CreatePrincipalCorniceNC(RoofCrease creaseData, CyRoofEdge edge, NcNode node)
        {
            try
            {
                PrincipalCorniceProperties property = creaseData.Cornice;
                if (property.Typ == ePrincipalCorniceType.None)
                {
                    return true;
                }

                Matrix34 mat = Matrix34.FromTwoPoints(edge, edge.P2);
                double length = ((Vector3)edge).GetDistanceTo(edge.P2);

                NcNode hortBoard = null,
                    vertBoard = null;

                switch (property.Typ)
                {
                    case ePrincipalCorniceType.Typ1:
                        {
                            hortBoard = node.CreateBeamNode(
                                true,
                                "FRONTBOARD",
                                mat,
                                eAxisPosture.POSTURE_PLATE_3_FF,
                                length,
                                property.BoardWidth,
                                property.Height,
                                RoofElement.matPrincipalCornice);

                            // Shuttering is shifted BoardWidth in local Y and lowered by Height −
                            // 0.005, and its width is what remains of the overhang. Example:
                            // overhang 0.5 and BoardWidth 0.025 give 0.475; anything of 0.001 or
                            // less builds no shuttering.
                            Matrix34 mtx = Matrix34.Translation(0, property.BoardWidth, -property.Height + 0.005) * mat;
                            double diff = creaseData.Overhang - property.BoardWidth;
                            if (diff > 0.001)
                            {
                                vertBoard = node.CreateBeamNode(
                                    true,
                                    "ShutteringBottom",
                                    mtx,
                                    eAxisPosture.POSTURE_RECT,
                                    length, diff,
                                    property.BoardWidth,
                                    RoofElement.matPrincipalCornice);
                            }
                        }
                        break;
                    case ePrincipalCorniceType.Typ2:
                        {
                            double angle = _GetBoardAngle(creaseData);
                            double cos = CyMath.Util.Cos(angle);
                            double sin = CyMath.Util.Sin(angle);
                            // angle1 = π/2 − angle + pitch; dividing Height by its sine stretches
                            // the tilted board. Example: for a right-angled cornice, angle equals
                            // pitch, so angle1 is π/2 and height1 equals Height.
                            double angle1 = (System.Math.PI / 2 - angle) + creaseData.Pitch;
                            double height1 = property.Height / CyMath.Util.Sin(angle1);

                            Matrix34 MrxA = Matrix34.RotationX(-angle) * mat;
                            hortBoard = node.CreateBeamNode(
                                true,
                                "FRONTBOARD",
                                MrxA,
                                eAxisPosture.POSTURE_PLATE_3_FF,
                                length,
                                property.BoardWidth,
                                height1,
                                RoofElement.matPrincipalCornice);

                            // Example for a right-angled cornice with pitch π/6, Height 0.2,
                            // BoardWidth 0.025 and overhang 0.5: height2 is 0.195 and diffLength
                            // is 0.025. offset1 ≈ 0.0975 + 0.0217 = 0.1192, offset2 ≈ 0.1689 −
                            // 0.0125 = 0.1564, and width ≈ 0.3808 / 0.866 ≈ 0.440.
                            double height2 = (property.Height - 0.005) / CyMath.Util.Sin(angle1);
                            double diffAngle = angle - creaseData.Pitch;
                            double diffLength = property.BoardWidth / CyMath.Util.Cos(diffAngle);
                            double offset1 = height2 * sin + diffLength * CyMath.Util.Cos(creaseData.Pitch);
                            double offset2 = height2 * cos - diffLength * CyMath.Util.Sin(creaseData.Pitch);
                            double width = (creaseData.Overhang - offset1) / CyMath.Util.Cos(creaseData.Pitch);
                            if (width > 0.001)
                            {
                                // Here the shuttering is rotated by −pitch, following the roof
                                // slope, unlike Typ1 and Typ3 where it stays in the edge frame.
                                MrxA =
                                    Matrix34.RotationX(-creaseData.Pitch) *
                                    Matrix34.Translation(0, offset1, -offset2) *
                                    mat;
                                vertBoard = node.CreateBeamNode(
                                    true,
                                    "ShutteringBottom",
                                    MrxA,
                                    eAxisPosture.POSTURE_RECT,
                                    length,
                                    width,
                                    property.BoardWidth,
                                    RoofElement.matPrincipalCornice);
                            }
                        }
                        break;
                    case ePrincipalCorniceType.Typ3:
                        {
                            double angle = _GetBoardAngle(creaseData);
                            Matrix34 mtx = Matrix34.RotationX(-angle) * mat;
                            hortBoard = node.CreateBeamNode(
                                true,
                                "FRONTBOARD",
                                mtx,
                                eAxisPosture.POSTURE_PLATE_3_FF,
                                length,
                                property.BoardWidth,
                                property.Height,
                                RoofElement.matPrincipalCornice);

                            // Typ3 keeps the front board at full Height and leaves the shuttering
                            // unrotated. Example: angle π/6, Height 0.2 and BoardWidth 0.025 give
                            // height 0.195, width 0.0125, offset1 ≈ 0.0975 + 0.0217 = 0.1192 and
                            // offset2 ≈ 0.1689 − 0.0125 = 0.1564. With overhang 0.5, diff is about
                            // 0.381.
                            double height = property.Height - 0.005;
                            double width = property.BoardWidth * CyMath.Util.Sin(angle);
                            double offset1 = height * CyMath.Util.Sin(angle) + property.BoardWidth * CyMath.Util.Cos(angle);
                            double offset2 = height * CyMath.Util.Cos(angle) - width;
                            double diff = creaseData.Overhang - offset1;
                            if (diff > 0.001)
                            {
                                mtx =
                                    Matrix34.Translation(0, offset1, -offset2) *
                                    mat;
                                vertBoard = node.CreateBeamNode(
                                    true,
                                    "ShutteringBottom",
                                    mtx,
                                    eAxisPosture.POSTURE_RECT,
                                    length, diff,
                                    property.BoardWidth,
                                    RoofElement.matPrincipalCornice);
                            }
                        }
                        break;
                    default:
                        break;
                }

                CyRoofEdge[] edges = { edge.PrevEdge, edge.NextEdge };
                Vector3 point = null;
                for (int i = 0; i < 2; ++i)
                {
                    if (i == 0)
                        point = edge;
                    else
                        point = edge.P2;

                    CyRoofEdgeInfo Me = edges[i].Info;

                    switch (Me.TypeID)
                    {
                        // Verge neighbour: both boards are cut back in plan toward the verge
                        // section's base line. For Typ1 and Typ3 a corner cap is then built at
                        // this end; an unmatched verge leaves the end untouched.
                        case EDGE_VERGE:
                            {
                                CyRoofSection section = _FindVergeSection(edges[i]);
                                if (section == null)
                                    continue;

                                Line2 line = section.BaseLine;
                                Vector2 dir = line.p2 - line.p1;
                                // Vertical plane through the verge base line, with its normal
                                // pointing to the line's left. The shuttering is sawn on it with
                                // offset −BoardWidth for Typ1 and Typ3, and 0 for Typ2.
                                PlanePN cutter1 = new PlanePN(new Vector3(line.p1.x, line.p1.y, 0), Vector3.Normalize(new Vector3(-dir.y, dir.x, 0)));
                                double offsetA = 0;
                                if (property.Typ == ePrincipalCorniceType.Typ1 || property.Typ == ePrincipalCorniceType.Typ3)
                                    offsetA = property.BoardWidth;
                                CncSaws.CNC_PlaceSaw(vertBoard, point, cutter1, null, -offsetA, false);

                                if (property.Typ == ePrincipalCorniceType.Typ1 || property.Typ == ePrincipalCorniceType.Typ2 || property.Typ == ePrincipalCorniceType.Typ3)
                                {
                                    // The front board is cut on a parallel plane through this end
                                    // point instead, at −BoardWidth.
                                    cutter1 = new PlanePN(point, Vector3.Normalize(new Vector3(-dir.y, dir.x, 0)));
                                    CncSaws.CNC_PlaceSaw(hortBoard, point, cutter1, null, -property.BoardWidth, false);
                                }

                                if (property.Typ == ePrincipalCorniceType.Typ1 || property.Typ == ePrincipalCorniceType.Typ3)
                                {
                                    _CreatePrincipalCornice(node, edge, section, point, hortBoard, vertBoard);
                                }
                            }
                            break;
                        case EDGE_VALLEY:
                        case EDGE_INNER_GUTTER:
                            {
                                CyRoofSurface neighbourSurface = Me.NeighbourSurface;
                                if (neighbourSurface != null)
                                {
                                    // Looks on the neighbour surface for a verge edge at this end,
                                    // within 0.001.
                                    CyRoofEdge edgeB = neighbourSurface.FindEdge(EDGE_VERGE, point, 0.001);
                                    if (edgeB == null)
                                    {
                                        // No verge there: both boards are cut by a vertical plane
                                        // through the end point that runs along the neighbouring
                                        // edge in plan.
                                        Vector3 vect = edges[i].P2 - edges[i];
                                        PlanePN cutter1 = new PlanePN(point, Vector3.Normalize(new Vector3(-vect.y, vect.x, 0)));
                                        CncSaws.CNC_PlaceSaw(hortBoard, point, cutter1, null, 0, false);
                                        CncSaws.CNC_PlaceSaw(vertBoard, point, cutter1, null, 0, false);
                                    }
                                    else
                                    {
                                        // A verge there: both boards are cut on the neighbour
                                        // surface's plane, with offset −Height for Typ2 and Typ3
                                        // and 0 otherwise.
                                        PlanePN cutter3 = new PlanePN(neighbourSurface.Points[0], neighbourSurface.GetPolygonPlane().Normal);
                                        double offsetA = 0;
                                        switch (property.Typ)
                                        {
                                            case ePrincipalCorniceType.Typ2:
                                            case ePrincipalCorniceType.Typ3:
                                                offsetA = -property.Height;
                                                break;
                                            default:
                                                break;
                                        }
                                        CncSaws.CNC_PlaceSaw(hortBoard, point, cutter3, null, offsetA, false);
                                        CncSaws.CNC_PlaceSaw(vertBoard, point, cutter3, null, offsetA, false);
                                    }
                                }
                            }
                            break;
                        default:
                            break;
                    }
                }

                // The eaves board is published here so the verge pass can saw against it, and its
                // partner board travels in Tag; vertBoard may be null when the overhang leaves no
                // room for it, and both are null for a type without boards (the default, nothing).
                edge.Info.NcComponent = hortBoard;
                if (hortBoard != null)
                    hortBoard.Tag = vertBoard;
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return false;
            }
        }

        /// <summary>
        /// Entry point. It groups all cornice parts under a new logical node "principalCornice",
        /// prepares the subtraction template, then runs the eaves pass and after it the verge pass
        /// over all roof polygons. The order matters, because verge boards read the eaves boards
        /// stored in edge infos by the first pass. Per-edge return values are ignored, so one
        /// failing edge does not stop the rest; only an exception here returns false.
        /// </summary>
        internal bool L_CreateDetails(NcNode mainNode)
        {
            try
            {
                mainNode = mainNode.CreateLogicalNode("principalCornice");

                // The above-rafters solid is built on first use and cached on RoofElement, so
                // later calls reuse it.
                if (RoofElement.aboveRaftersCaddingHelpElement == null)
                    RoofElement.aboveRaftersCaddingHelpElement = new RoofSolidHelpElement(eRoofSolidTyp.AboveRafters, RoofElement.CreateInverseRoofSolid(false, false), null, 0, true);
                // Set before any board is created, since caps and valley trims subtract this
                // template.
                MipNode = NcTree.CreateTemplateCySolid("DIFF", RoofElement.aboveRaftersCaddingHelpElement.theSolid);

                Poly3List surfaces = RoofElement.GetRoofPolygons(RoofElement.Roof);

                foreach (Poly3 poly3 in surfaces)
                {
                    // Roof polygons are CyRoofSurface objects whose points are CyRoofEdge
                    // instances; an edge used as a point is its start, and P2 is its end.
                    CyRoofSurface surface = (CyRoofSurface)poly3;
                    RoofCrease creaseData = surface.Crease.CreaseDataReference as RoofCrease;
                    foreach (Vector3 point in surface.Points)
                    {
                        CyRoofEdge edge = (CyRoofEdge)point;

                        if (edge.Info.TypeID != EDGE_EAVES)
                            continue;

                        _CreatePrincipalCorniceNC(creaseData, edge, mainNode);
                    }
                }

                foreach (Poly3 poly3 in surfaces)
                {
                    CyRoofSurface surface = (CyRoofSurface)poly3;
                    // Plane through the surface's first point with the polygon normal; the verge
                    // pass measures each edge frame's tilt against it.
                    PlanePN surfacePlane = new PlanePN(surface.Points[0], surface.GetPolygonPlane().Normal);
                    RoofCrease creaseData = surface.Crease.CreaseDataReference as RoofCrease;
                    foreach (Vector3 point in surface.Points)
                    {
                        CyRoofEdge edge = (CyRoofEdge)point;
                        if (edge.Info.TypeID != EDGE_VERGE)
                            continue;

                        _CreateHorizontalAndVerticalBoard(creaseData, surfacePlane, edge, mainNode);
                    }
                }

                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return false;
            }
        }
    }
}
