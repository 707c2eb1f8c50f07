/*
 * Builds the timber members of one roof element as a tree of NC beam nodes and can turn that tree
 * into placed solids. CreateTree runs three passes in order: purlins, then members on angled edges
 * together with valley boards, then rafters, window pieces and collars, each pass under its own
 * logical node. The angled-edge pass stores each member on its edge info as NcComponent, and the
 * rafter pass reads it back through FindNcNode to cut rafters against it, so the pass order
 * matters. Most builders catch and log exceptions and return null or false, so a failing member is
 * skipped.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

namespace ad
{
    /// <summary>
    /// The roof element is the only field, but several passes write into that element's data: edge
    /// info NcComponent and TypeID, purlin templates, rafter axes and a curved crease's ridge type.
    /// A run of CreateTree therefore changes the roof model as well as returning a tree.
    /// </summary>
    internal class RoofTimberSection
    {
        /// <summary>
        /// Supplies the sections, creases, edge data, sizes and materials that drive every member.
        /// </summary>
        private AECRoofElement roofElement;

        /// <summary>
        /// Only stores the reference; no geometry is built until CreateTree or CreateSolids is
        /// called.
        /// </summary>
        public RoofTimberSection(AECRoofElement r)
        {
            this.roofElement = r;
        }

        /// <summary>
        /// The rafter pass cuts rafters against hip and valley members that it finds through the
        /// edge infos filled by the second pass, so that order must stay. The three pass methods
        /// return a bool that is ignored here, so a pass that fails only logs and leaves its part
        /// of the tree incomplete.
        /// </summary>
        public NcTree CreateTree()
        {
            try
            {
                // The passes only add nodes under the root; the ref parameter is not used to swap
                // the tree.
                NcTree result = new NcTree();
                this.CreatePurlins(ref result);
                this.CreateAngleRafters(ref result);
                this.CreateRafterLayers(ref result);
                return result;
            }
            catch (Exception e)
            {
                // Only an exception that escapes a pass itself lands here. The partly built tree
                // is dropped and null is returned, which CreateSolids reports as false.
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// Returns false when no tree could be built, and true when the tree yields no solids or
        /// after every solid has been added. Any exception is turned into a
        /// BaseNotSupportedException that carries only the original message.
        /// </summary>
        public bool CreateSolids(Torvolio.CySolid.Collections.SolidCollList solids)
        {
            try
            {
                NcTree ncTree = this.CreateTree();
                if (ncTree == null)
                {
                    return false;
                }
                SolidObjCollection solidObjCollection = ncTree.CreateSolids(null);
                if (solidObjCollection == null)
                {
                    return true;
                }
                // Read once, because the same vertical shift applies to every solid.
                double levelZ = this.roofElement.GetLevelZ();
                foreach (SolidObj solidObj in solidObjCollection)
                {
                    // Each solid's matrix is combined with a vertical translation by the element's
                    // level height before the solid is handed on.
                    solidObj.mMatrix *= Matrix34.Translation(0.0, 0.0, levelZ);
                    // The inverted texture matrix is computed after the shift, so it matches the
                    // final placement. The Tag links the solid back to its SolidObj.
                    solidObj.mCySolid.TextureMatrixInverted = Matrix34.Invert(solidObj.mMatrix);
                    solidObj.mCySolid.Tag = solidObj;
                    AECRoofElement.AddSolid(solids, solidObj.mCySolid);
                }
                return true;
            }
            catch (Exception ex)
            {
                // Callers see a single exception type; the inner exception and its stack trace are
                // not passed on.
                throw new BaseNotSupportedException(ex.Message);
            }
        }

        /// <summary>
        /// Builds one horizontal collar axis per rafter pair at the collar height, bounded by the
        /// pair's two side planes, and adds one or two of them to collarAxes. The list is shared by
        /// the calls for all pair groups, so the crossing test below also sees axes from earlier
        /// groups, and earlier axes win.
        /// </summary>
        private void AddCollarBeamAxes(TemplateCollarBeam collarBeam, ae.RafterPairList rafterPairs, ref RayXYZArray collarAxes)
        {
            // The position option comes from the default crease and applies to every pair.
            eCollarBeamPos collarBeamOpt = this.roofElement.RoofProps.DefaultCrease.CollarBeamOpt;
            double width = collarBeam.Width;
            double upHeight = collarBeam.UpHeight;
            double planeHeight = collarBeam.UpHeight;
            foreach (ae.RafterPair pair in rafterPairs)
            {
                // GetPlane may return null. Both sides are tried first with that side's own rafter
                // set.
                PlanePN plane1 = pair.GetPlane(pair.mRafters1, upHeight, planeHeight);
                PlanePN plane2 = pair.GetPlane(pair.mRafters2, upHeight, planeHeight);
                // A pair with neither side plane is skipped. With at least one, the missing side
                // is filled by the fallbacks below.
                if (!(plane1 == null) || !(plane2 == null))
                {
                    RayXYZ axis = new RayXYZ(pair.mBaseAxis);
                    // The pair's base axis is copied and moved to the collar height, so only its z
                    // changes.
                    axis.Org.z = upHeight;
                    // Recorded before the fallbacks fill in the missing plane, because only
                    // one-sided collars get the crossing test.
                    bool oneSided = plane1 == null || plane2 == null;
                    if (plane1 == null)
                    {
                        // Second try for a missing side, through the overload that takes a side
                        // flag.
                        plane1 = pair.GetPlane(true, upHeight, planeHeight);
                    }
                    if (plane2 == null)
                    {
                        plane2 = pair.GetPlane(false, upHeight, planeHeight);
                    }
                    // When still missing, the last resort is a plane through the axis start facing
                    // backwards, and below it one through the axis end facing forwards, so the
                    // collar then spans the base axis exactly. Example: a base axis from x 0 with
                    // direction (3,0,0) gives collar ends at x 0 and x 3.
                    if (plane1 == null)
                    {
                        plane1 = new PlanePN(axis.Org, Vector3.Normalize(axis.Dir * -1.0));
                    }
                    if (plane2 == null)
                    {
                        plane2 = new PlanePN(axis.Org + axis.Dir, Vector3.Normalize(axis.Dir * 1.0));
                    }
                    // The axis line's hits on the two planes become its new ends, and the ray is
                    // rebuilt from these two points.
                    Vector3 start = axis.InterSection(plane1);
                    Vector3 end = axis.InterSection(plane2);
                    axis = new RayXYZ(withDir: true, start, end);
                    // Collars 0.1 long or shorter are dropped.
                    if (!(axis.Dir.Length > 0.1))
                    {
                        continue;
                    }
                    bool crossing = false;
                    // A one-sided collar that meets any already collected axis within 0.02 is
                    // dropped, so the axis added earlier is kept.
                    if (oneSided)
                    {
                        foreach (RayXYZ ray in collarAxes.Rays)
                        {
                            if (RayXYZ.InterSectionTwoLines(axis, ray, 0.02) != null)
                            {
                                crossing = true;
                                break;
                            }
                        }
                    }
                    if (crossing)
                    {
                        continue;
                    }
                    // The option sets where the axis lies relative to the pair's centre line,
                    // shifted by the collar width along pair.mPlaneDir. Every kept axis carries
                    // its two end planes in its Tag, and CreateRafterLayers cuts the collar ends
                    // with them.
                    switch (collarBeamOpt)
                    {
                        case eCollarBeamPos.Central:
                            axis.Tag = new ae.DormerCutPlaneInfo(plane1, plane2);
                            collarAxes.Add(axis);
                            continue;
                        case eCollarBeamPos.BothSides:
                            {
                                // Two axes are placed, at plus and minus the collar width. With a
                                // width of 0.08 their centre lines are 0.16 apart.
                                RayXYZ secondAxis = new RayXYZ(axis);
                                secondAxis.Org += pair.mPlaneDir * width;
                                axis.Org -= pair.mPlaneDir * width;
                                axis.Tag = new ae.DormerCutPlaneInfo(plane1, plane2);
                                collarAxes.Add(axis);
                                secondAxis.Tag = new ae.DormerCutPlaneInfo(plane1, plane2);
                                collarAxes.Add(secondAxis);
                                continue;
                            }
                        case eCollarBeamPos.Left:
                            // Left shifts the axis by plus the collar width.
                            axis.Org += pair.mPlaneDir * width;
                            axis.Tag = new ae.DormerCutPlaneInfo(plane1, plane2);
                            collarAxes.Add(axis);
                            continue;
                    }
                    // Reached for any option not handled in the switch. The shift is minus the
                    // width, opposite to Left.
                    axis.Org -= pair.mPlaneDir * width;
                    axis.Tag = new ae.DormerCutPlaneInfo(plane1, plane2);
                    collarAxes.Add(axis);
                }
            }
        }

        /// <summary>
        /// Looks for a member of the given Typ stored on the edge's info, then on the info of its
        /// neighbour edge, so a member created from either side of a shared edge is found. Returns
        /// null when an info is missing, no node is stored, the Typ differs, or an exception
        /// occurs.
        /// </summary>
        private NcNode FindNcNode(CyRoofEdge edge, int type)
        {
            try
            {
                CyRoofEdgeInfo info = edge.Info;
                if (info == null)
                {
                    return null;
                }
                // Anything stored that is not an NcNode counts as absent.
                NcNode ncNode = info.NcComponent as NcNode;
                if (ncNode != null && ncNode.Typ == type)
                {
                    return ncNode;
                }
                CyRoofEdge neighbourEdge = info.NeighbourEdge;
                if (neighbourEdge == null)
                {
                    return null;
                }
                info = neighbourEdge.Info;
                if (info == null)
                {
                    return null;
                }
                ncNode = info.NcComponent as NcNode;
                if (ncNode != null && ncNode.Typ == type)
                {
                    return ncNode;
                }
                return null;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// Same two-step lookup as the typed overload, but returns the first stored node of any
        /// Typ. PlaceEdgeCuts uses it for TypeID 6, 7 and 8 edges.
        /// </summary>
        private NcNode FindNcNode(CyRoofEdge edge)
        {
            try
            {
                CyRoofEdgeInfo info = edge.Info;
                if (info == null)
                {
                    return null;
                }
                NcNode result = info.NcComponent as NcNode;
                if (result != null)
                {
                    return result;
                }
                CyRoofEdge neighbourEdge = info.NeighbourEdge;
                if (neighbourEdge == null)
                {
                    return null;
                }
                info = neighbourEdge.Info;
                if (info == null)
                {
                    return null;
                }
                result = info.NcComponent as NcNode;
                if (result != null)
                {
                    return result;
                }
                return null;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// Builds a vertical side plane from the member with Typ 10019 stored on the edge. That
        /// member's two bottom long sides are intersected with a plane taken from the page of the
        /// member being cut, and the side plane is set through the hit nearer to start. Returns
        /// false and leaves sidePlane unchanged when there is no such member or either intersection
        /// fails; the caller then uses its own fallback plane.
        /// </summary>
        private bool GetHipRafterSidePlane(Vector3 start, Vector3 end, CyRoofEdge edge, double offsetFactor, NcPage page, ref PlanePN sidePlane)
        {
            try
            {
                NcNode ncNode = this.FindNcNode(edge, 10019);
                if (ncNode != null)
                {
                    // offsetFactor picks the side of the member being cut. ComputeEndCutPlanes
                    // passes -0.5 and 0.5, so the plane lies half the page's sizeY to one side or
                    // the other.
                    PlanePN planePN = new PlanePN(page.GetPlaneXZ(offsetFactor * page.sizeY));
                    NcPage hipPage = new NcPage(ncNode, eRefPageTyp.eBottom, middel: true);
                    // The member's bottom page in middle mode gives its two long sides at minus
                    // and plus half its sizeY.
                    RayXYZ lowerRay = new RayXYZ(hipPage.GetRay(-0.5 * hipPage.sizeY, 0.0));
                    RayXYZ upperRay = new RayXYZ(hipPage.GetRay(0.5 * hipPage.sizeY, 0.0));
                    Vector3 lowerPoint = lowerRay.InterSection(planePN);
                    if (lowerPoint != null)
                    {
                        Vector3 upperPoint = upperRay.InterSection(planePN);
                        if (upperPoint != null)
                        {
                            Vector3 point = new Vector3(lowerPoint);
                            // GetLambdaPlumb gives each point's position along start→end, and the
                            // point with the smaller value is used. Example: 0.4 for the lower hit
                            // and 0.3 for the upper hit pick the upper hit.
                            double lambdaPlumb = Vector3.GetLambdaPlumb(start, end, lowerPoint);
                            if (Vector3.GetLambdaPlumb(start, end, upperPoint) < lambdaPlumb)
                            {
                                point = upperPoint;
                            }
                            Vector3 direction = end - point;
                            // The normal is the plan direction of point→end turned 90 degrees with
                            // z set to zero, so the plane is vertical and contains that line in
                            // plan. Example: a direction (2,1,z) gives the normal (-1,2,0),
                            // normalised.
                            sidePlane = new PlanePN(point, Vector3.Normalize(new Vector3(0.0 - direction.y, direction.x, 0.0)));
                            return true;
                        }
                    }
                }
                // Also reached when the member exists but a side line misses the plane.
                return false;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return false;
            }
        }

        /// <summary>
        /// Cuts both ends of an angled member or valley board against the outlines of the two
        /// creases that meet at its edge. node.Tag must be the member's axis, and the axis Tag its
        /// roof edge with parent and neighbour surfaces; otherwise the exception is logged and
        /// false is returned. The low end is cut against the crease edges that meet it, with the
        /// plane chosen by TypeID. The high end is cut only against side edges of TypeID 2, 6 or 7.
        /// </summary>
        private bool PlaceEndCuts(NcNode node)
        {
            try
            {
                // Distance within which an outline edge's end point counts as touching a member
                // end.
                double tolerance = 0.001;
                RayXYZ axis = node.Tag as RayXYZ;
                CyRoofEdge edge = axis.Tag as CyRoofEdge;
                CyRoofEdgeInfo info = edge.Info;
                CyRoofCreaseBase crease = info.ParentSurface.Crease;
                CyRoofCreaseBase neighbourCrease = info.NeighbourSurface.Crease;
                RayXYZArray edges = crease.GetEdges(getDir: true);
                RayXYZArray neighbourEdges = neighbourCrease.GetEdges(getDir: true);
                CyRoofEdge lowerEdge = null;
                CyRoofEdge neighbourLowerEdge = null;
                CyRoofEdge upperEdge = null;
                CyRoofEdge neighbourUpperEdge = null;
                RayXYZ lowerRay = null;
                RayXYZ neighbourLowerRay = null;
                RayXYZ upperRay = null;
                RayXYZ neighbourUpperRay = null;
                Vector3 low = null;
                Vector3 high = null;
                // On a straight crease the member's ends are the roof edge's own points. On a
                // curved crease, where the member was swept, they come from the axis stored on the
                // node.
                if (crease.CurvePoints == null)
                {
                    low = new Vector3(edge);
                    high = new Vector3(edge.P2);
                }
                else
                {
                    low = new Vector3(axis.Org);
                    high = axis.End;
                }
                // After this swap low has the smaller z, so lower and upper below refer to height,
                // not to the edge's direction.
                if (low.z > high.z)
                {
                    Vector3 swap = new Vector3(low);
                    low = high;
                    high = swap;
                }
                // Finds on the member's own crease one edge touching the low end and one touching
                // the high end. A later match replaces an earlier one until both have been found.
                foreach (RayXYZ ray in edges.Rays)
                {
                    Vector3 rayStart = ray.Org;
                    Vector3 rayEnd = ray.Org + ray.Dir;
                    bool lowAtStart = low.GetDistanceTo(rayStart) < tolerance;
                    bool lowAtEnd = low.GetDistanceTo(rayEnd) < tolerance;
                    bool highAtStart = high.GetDistanceTo(rayStart) < tolerance;
                    bool highAtEnd = high.GetDistanceTo(rayEnd) < tolerance;
                    // The member's own edge touches both ends, in either direction, and is
                    // skipped.
                    if (lowAtStart && highAtEnd)
                    {
                        continue;
                    }
                    if (lowAtEnd && highAtStart)
                    {
                        continue;
                    }
                    // On a curved crease the other segments of the same run share the member
                    // edge's TypeID and are skipped too, so they are not taken as neighbours.
                    if (crease.CurvePoints != null && (ray.Tag as CyRoofEdge).Info.TypeID == info.TypeID)
                    {
                        continue;
                    }
                    if (lowAtStart || lowAtEnd)
                    {
                        lowerEdge = ray.Tag as CyRoofEdge;
                        lowerRay = ray;
                    }
                    if (highAtStart || highAtEnd)
                    {
                        upperEdge = ray.Tag as CyRoofEdge;
                        upperRay = ray;
                    }
                    if (lowerEdge != null && upperEdge != null)
                    {
                        break;
                    }
                }
                // Same search on the neighbouring crease, without the TypeID filter.
                foreach (RayXYZ ray in neighbourEdges.Rays)
                {
                    Vector3 rayStart = ray.Org;
                    Vector3 rayEnd = ray.Org + ray.Dir;
                    bool lowAtStart = low.GetDistanceTo(rayStart) < tolerance;
                    bool lowAtEnd = low.GetDistanceTo(rayEnd) < tolerance;
                    bool highAtStart = high.GetDistanceTo(rayStart) < tolerance;
                    bool highAtEnd = high.GetDistanceTo(rayEnd) < tolerance;
                    if (lowAtStart && highAtEnd)
                    {
                        continue;
                    }
                    if (highAtStart && lowAtEnd)
                    {
                        continue;
                    }
                    if (lowAtStart || lowAtEnd)
                    {
                        neighbourLowerEdge = ray.Tag as CyRoofEdge;
                        neighbourLowerRay = ray;
                    }
                    if (highAtStart || highAtEnd)
                    {
                        neighbourUpperEdge = ray.Tag as CyRoofEdge;
                        neighbourUpperRay = ray;
                    }
                    if (neighbourLowerEdge != null && neighbourUpperEdge != null)
                    {
                        break;
                    }
                }
                // A low-end cut is placed only when a low edge was found on at least one crease
                // and both creases supply rafter head plane directions. Otherwise the low end
                // stays uncut.
                if (lowerEdge != null || neighbourLowerEdge != null)
                {
                    CyRoofEdge sideEdge = null;
                    CyRoofEdge neighbourSideEdge = null;
                    RayXYZ sideRay = null;
                    RayXYZ neighbourSideRay = null;
                    Vector3 headNormal = null;
                    Vector3 secondNormal = null;
                    Vector3 secondOffset = null;
                    Vector3 neighbourHeadNormal = null;
                    Vector3 neighbourSecondNormal = null;
                    Vector3 neighbourSecondOffset = null;
                    RoofCrease roofCrease = crease.CreaseDataReference as RoofCrease;
                    RoofCrease neighbourRoofCrease = neighbourCrease.CreaseDataReference as RoofCrease;
                    if (roofCrease.GetRafterHeadPlaneDirs(out headNormal, out secondOffset, out secondNormal) && neighbourRoofCrease.GetRafterHeadPlaneDirs(out neighbourHeadNormal, out neighbourSecondOffset, out neighbourSecondNormal))
                    {
                        PlanePN plane = null;
                        PlanePN secondPlane = null;
                        PlanePN neighbourPlane = null;
                        PlanePN neighbourSecondPlane = null;
                        // Head cuts are pulled back by the board in front, except when the
                        // rafter's first cut type is horizontal, which makes the offset zero. The
                        // neighbour crease follows the same rule below.
                        double boardThickness = roofCrease.Cornice.GetThicknessBoardInFront();
                        if (roofCrease.Rafter.CutType1 == eRafterCutType.eHorizontal)
                        {
                            boardThickness = 0.0;
                        }
                        double neighbourBoardThickness = neighbourRoofCrease.Cornice.GetThicknessBoardInFront();
                        if (neighbourRoofCrease.Rafter.CutType1 == eRafterCutType.eHorizontal)
                        {
                            neighbourBoardThickness = 0.0;
                        }
                        // An own low edge of TypeID 4 gives a vertical plane through that edge's
                        // start point, perpendicular in plan to its ray.
                        if (lowerEdge != null && lowerEdge.IsTyp(4))
                        {
                            // When the member's own edge is TypeID 9, the plane is pushed by the
                            // eaves overhang plus the wall thickness, but only when the overhang
                            // is smaller than the default verge visible length. The overhang is
                            // found through a TypeID 6 edge at the lower point, then a TypeID 1
                            // edge on that edge's neighbour surface; any failure in this search
                            // leaves the push at zero. Example: overhang 0.4, wall 0.3 and visible
                            // length 0.5 give a push of 0.7.
                            if (edge.IsTyp(9))
                            {
                                Vector3 normal = Vector3.Normalize(new Vector3(0.0 - lowerRay.Dir.y, lowerRay.Dir.x, 0.0));
                                double value = 0.0;
                                try
                                {
                                    Vector3 point = lowerEdge.P2;
                                    // Picks the lower of the low edge's two end points.
                                    if (point.z > lowerEdge.z)
                                    {
                                        point = lowerEdge;
                                    }
                                    // Search tolerance 0.0001, on the low edge's own surface.
                                    CyRoofEdge hipEdge = lowerEdge.Info.ParentSurface.FindEdge(lowerEdge, 6, point, 0.0001);
                                    if (hipEdge != null)
                                    {
                                        CyRoofEdge eavesEdge = hipEdge.Info.NeighbourSurface.FindEdge(hipEdge, 1, point, 0.0001);
                                        if (eavesEdge != null)
                                        {
                                            double visibleLength = this.roofElement.RoofProps.DefaultVergeProps.VisibleLength;
                                            double overhang = eavesEdge.Info.ParentSurface.Crease.Overhang;
                                            if (overhang < visibleLength)
                                            {
                                                value = overhang + eavesEdge.Info.ParentSurface.Crease.ParentSection.WallThickness;
                                            }
                                        }
                                    }
                                }
                                catch { }
                                plane = new PlanePN(new Vector3(lowerEdge), normal);
                                plane.InParallelDisplace(value);
                            }
                            else
                            {
                                // For member edges of other TypeIDs, the same vertical plane is
                                // pulled back by the board thickness instead.
                                Vector3 normal = Vector3.Normalize(new Vector3(0.0 - lowerRay.Dir.y, lowerRay.Dir.x, 0.0));
                                plane = new PlanePN(new Vector3(lowerEdge), normal);
                                plane.InParallelDisplace(0.0 - boardThickness);
                            }
                        }
                        else if (lowerEdge != null && lowerEdge.IsTyp(1))
                        {
                            // A TypeID 1 low edge gives a plane through its midpoint with the head
                            // normal, pulled back by the board thickness, plus an optional second
                            // plane moved from the first by secondOffset.
                            plane = new PlanePN(lowerRay.Org + lowerRay.Dir * 0.5, headNormal);
                            plane.InParallelDisplace(0.0 - boardThickness);
                            if (secondNormal != null)
                            {
                                secondPlane = new PlanePN(plane.Point + secondOffset, secondNormal);
                            }
                        }
                        else if (lowerEdge != null && (lowerEdge.IsTyp(2) || lowerEdge.IsTyp(6) || lowerEdge.IsTyp(7) || lowerEdge.IsTyp(8) || lowerEdge.IsTyp(9)))
                        {
                            // Side-type edges are held back and handled below as a pair with the
                            // neighbour's side edge.
                            sideEdge = lowerEdge;
                            sideRay = lowerRay;
                        }
                        // The neighbour crease gets the same TypeID 1 and side-edge handling, but
                        // has no TypeID 4 case.
                        if (neighbourLowerEdge != null && neighbourLowerEdge.IsTyp(1))
                        {
                            neighbourPlane = new PlanePN(neighbourLowerRay.Org + neighbourLowerRay.Dir * 0.5, neighbourHeadNormal);
                            neighbourPlane.InParallelDisplace(0.0 - neighbourBoardThickness);
                            if (neighbourSecondNormal != null)
                            {
                                neighbourSecondPlane = new PlanePN(neighbourPlane.Point + neighbourSecondOffset, neighbourSecondNormal);
                            }
                        }
                        else if (neighbourLowerEdge != null && (neighbourLowerEdge.IsTyp(2) || neighbourLowerEdge.IsTyp(6) || neighbourLowerEdge.IsTyp(7) || neighbourLowerEdge.IsTyp(8) || neighbourLowerEdge.IsTyp(9)))
                        {
                            neighbourSideEdge = neighbourLowerEdge;
                            neighbourSideRay = neighbourLowerRay;
                        }
                        // When both creases give side edges, a TypeID 8 edge meeting a TypeID 2
                        // edge yields one vertical plane along the TypeID 2 edge, through its
                        // midpoint, with 0.2 passed as the offset. Any other pairing gets two side
                        // planes from ComputeEndCutPlanes.
                        if (sideEdge != null && neighbourSideEdge != null)
                        {
                            CyRoofEdge valleyEdge = null;
                            // sideRay is switched to the neighbour's TypeID 2 ray here; in the
                            // mirrored case below, sideRay already is the TypeID 2 ray.
                            if (sideEdge.IsTyp(8) && neighbourSideEdge.IsTyp(2))
                            {
                                valleyEdge = sideEdge;
                                sideRay = neighbourSideRay;
                            }
                            if (neighbourSideEdge.IsTyp(8) && sideEdge.IsTyp(2))
                            {
                                valleyEdge = neighbourSideEdge;
                            }
                            if (valleyEdge != null)
                            {
                                plane = new PlanePN(sideRay.Org + sideRay.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - sideRay.Dir.y, sideRay.Dir.x, 0.0)));
                                CncSaws.CNC_PlaceSaw(node, low, plane, null, 0.2, addCut: true);
                            }
                            else
                            {
                                // Passing false makes ComputeEndCutPlanes swap start and end
                                // before it builds planes from hip members, so those are measured
                                // from high toward low.
                                this.ComputeEndCutPlanes(false, node, low, high, ref sideEdge, ref neighbourSideEdge, ref sideRay, ref neighbourSideRay, ref plane, ref neighbourPlane);
                                CncSaws.CNC_PlaceSaw(node, low, plane, neighbourPlane, 0.0, addCut: true);
                            }
                        }
                        else
                        {
                            // Without a side pair, whichever plane exists becomes the first
                            // argument and the other, if any, the second. With neither plane, no
                            // cut is placed. The second planes are handled the same way below.
                            if (plane != null || neighbourPlane != null)
                            {
                                if (plane == null)
                                {
                                    plane = neighbourPlane;
                                    neighbourPlane = null;
                                }
                                CncSaws.CNC_PlaceSaw(node, low, plane, neighbourPlane, 0.0, addCut: true);
                            }
                            if (secondPlane != null || neighbourSecondPlane != null)
                            {
                                if (secondPlane == null)
                                {
                                    secondPlane = neighbourSecondPlane;
                                    neighbourSecondPlane = null;
                                }
                                CncSaws.CNC_PlaceSaw(node, low, secondPlane, neighbourSecondPlane, 0.0, addCut: true);
                            }
                        }
                    }
                }
                // At the high end only side edges of TypeID 2, 6 or 7 count; other TypeIDs give no
                // upper cut.
                if (upperEdge != null || neighbourUpperEdge != null)
                {
                    CyRoofEdge upperSideEdge = null;
                    CyRoofEdge neighbourUpperSideEdge = null;
                    RayXYZ upperSideRay = null;
                    RayXYZ neighbourUpperSideRay = null;
                    if (upperEdge != null && (upperEdge.IsTyp(2) || upperEdge.IsTyp(6) || upperEdge.IsTyp(7)))
                    {
                        upperSideEdge = upperEdge;
                        upperSideRay = upperRay;
                    }
                    if (neighbourUpperEdge != null && (neighbourUpperEdge.IsTyp(2) || neighbourUpperEdge.IsTyp(6) || neighbourUpperEdge.IsTyp(7)))
                    {
                        neighbourUpperSideEdge = neighbourUpperEdge;
                        neighbourUpperSideRay = neighbourUpperRay;
                    }
                    PlanePN upperPlane = null;
                    PlanePN neighbourUpperPlane = null;
                    // Two side edges get paired planes from ComputeEndCutPlanes. A single side
                    // edge gets a vertical plane through its midpoint, perpendicular in plan to
                    // it.
                    if (upperSideEdge != null && neighbourUpperSideEdge != null)
                    {
                        this.ComputeEndCutPlanes(true, node, low, high, ref upperSideEdge, ref neighbourUpperSideEdge, ref upperSideRay, ref neighbourUpperSideRay, ref upperPlane, ref neighbourUpperPlane);
                        CncSaws.CNC_PlaceSaw(node, high, upperPlane, neighbourUpperPlane, 0.0, addCut: true);
                    }
                    else if (upperSideEdge != null || neighbourUpperSideEdge != null)
                    {
                        neighbourUpperPlane = null;
                        upperPlane = null;
                        if (upperSideEdge != null)
                        {
                            upperPlane = new PlanePN(upperSideRay.Org + upperSideRay.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - upperSideRay.Dir.y, upperSideRay.Dir.x, 0.0)));
                        }
                        if (neighbourUpperSideEdge != null)
                        {
                            neighbourUpperPlane = new PlanePN(neighbourUpperSideRay.Org + neighbourUpperSideRay.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - neighbourUpperSideRay.Dir.y, neighbourUpperSideRay.Dir.x, 0.0)));
                        }
                        if (upperPlane != null || neighbourUpperPlane != null)
                        {
                            if (upperPlane == null)
                            {
                                upperPlane = neighbourUpperPlane;
                                neighbourUpperPlane = null;
                            }
                        }
                        // In this branch at least one side edge exists, so the first plane passed
                        // to the saw is never null.
                        CncSaws.CNC_PlaceSaw(node, high, upperPlane, neighbourUpperPlane, 0.0, addCut: true);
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
        /// Orders the two side edges and builds one cutting plane for each side. Both rays are
        /// taken into the frame of start→end, and the ray whose lowest local y is smaller becomes
        /// ray1 and edge1; the swap reaches the caller through ref. Example: local y ranges 0.5 to
        /// 2.0 and -1.0 to 0.3 have minima 0.5 and -1.0, so the second ray becomes ray1.
        /// </summary>
        private void ComputeEndCutPlanes(bool fromLow, NcNode node, Vector3 start, Vector3 end, ref CyRoofEdge edge1, ref CyRoofEdge edge2, ref RayXYZ ray1, ref RayXYZ ray2, ref PlanePN plane1, ref PlanePN plane2)
        {
            Matrix34 matrix = Matrix34.Invert(Matrix34.FromTwoPoints(start, end));
            Vector3 ray1Start = matrix.MultPoint(ray1.Org);
            Vector3 ray1End = matrix.MultPoint(ray1.Org + ray1.Dir);
            Vector3 ray2Start = matrix.MultPoint(ray2.Org);
            Vector3 ray2End = matrix.MultPoint(ray2.Org + ray2.Dir);
            double min1 = Util.Min(ray1Start.y, ray1End.y);
            double min2 = Util.Min(ray2Start.y, ray2End.y);
            if (min2 < min1)
            {
                CyRoofEdge swapEdge = edge1;
                edge1 = edge2;
                edge2 = swapEdge;
                RayXYZ swapRay = ray1;
                ray1 = ray2;
                ray2 = swapRay;
            }
            // start and end are swapped only inside this method; the caller's variables are not
            // reassigned.
            if (!fromLow)
            {
                Vector3 swapPoint = start;
                start = end;
                end = swapPoint;
            }
            // The page of the member being cut, used by GetHipRafterSidePlane to place its section
            // plane.
            NcPage ncPage = new NcPage(node, eRefPageTyp.eBottom, middel: true);
            // Each side first tries a plane from a hip member on its edge, with side -0.5 for
            // edge1 and 0.5 for edge2. Without one, a vertical plane through the ray's midpoint,
            // perpendicular in plan to the ray, is used.
            if (!this.GetHipRafterSidePlane(start, end, edge1, -0.5, ncPage, ref plane1))
            {
                plane1 = new PlanePN(ray1.Org + ray1.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - ray1.Dir.y, ray1.Dir.x, 0.0)));
            }
            if (!this.GetHipRafterSidePlane(start, end, edge2, 0.5, ncPage, ref plane2))
            {
                plane2 = new PlanePN(ray2.Org + ray2.Dir * 0.5, Vector3.Normalize(new Vector3(0.0 - ray2.Dir.y, ray2.Dir.x, 0.0)));
            }
        }

        /// <summary>
        /// Creates the member on a TypeID 6 or 7 edge and marks it with Typ 10019, the value
        /// GetHipRafterSidePlane looks for. Curved parent surfaces are skipped, and so are curved
        /// neighbours unless they are dormer wings. On success the node is stored as the edge
        /// info's NcComponent and both ends are cut by CNC_PlaceSawValleyHipRidge.
        /// </summary>
        private NcNode CreateHipRafter(NcNode parent, CyRoofEdge edge, ae.DormerRafterAxisBlock sizes)
        {
            try
            {
                NcNode ncNode = null;
                PlanePN startPlane = null;
                PlanePN finalPlane = null;
                RayXYZ baseAxis = null;
                if (edge.Info.ParentSurface.IsCurved)
                {
                    return null;
                }
                if (edge.Info.NeighbourSurface.IsCurved && !edge.Info.NeighbourSurface.IsDormerWing)
                {
                    return null;
                }
                ncNode = null;
                Vector3 referencePoint = null;
                // Next to a dormer wing the axis runs along the edge itself, and only a start
                // plane is used: the parent surface's polygon plane through the axis origin.
                if (edge.Info.NeighbourSurface.IsDormerWing)
                {
                    baseAxis = new RayXYZ(withDir: true, edge, edge.P2, edge);
                    Vector3 normal = (edge.Info.ParentSurface as Poly3).GetPolygonPlane().Normal;
                    // An edge that runs downward is turned so the axis rises, and that case uses
                    // the eYHorizEdge posture instead of eXHorizEdge. In both cases the saw
                    // reference point is the centre of the member's top page.
                    if (baseAxis.Dir.z < 0.0)
                    {
                        baseAxis = RayXYZ.Turn180(baseAxis);
                        ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strHipRafter"), baseAxis, eAxisPosture.eYHorizEdge, sizes.mSize.x, sizes.mSize.y, roofElement.MatRafter);
                        startPlane = new PlanePN(baseAxis.Org, normal, null);
                        finalPlane = null;
                        referencePoint = new NcPage(ncNode, eRefPageTyp.eTop, middel: true).GetRay(0.0, 0.0).Org;
                    }
                    else
                    {
                        ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strHipRafter"), baseAxis, eAxisPosture.eXHorizEdge, sizes.mSize.x, sizes.mSize.y, roofElement.MatRafter);
                        startPlane = new PlanePN(baseAxis.Org, normal, null);
                        finalPlane = null;
                        referencePoint = new NcPage(ncNode, eRefPageTyp.eTop, middel: true).GetRay(0.0, 0.0).Org;
                    }
                }
                else
                {
                    // Everywhere else, the size block computes the axis and both end planes; if it
                    // cannot, no member is created.
                    if (!sizes.ComputeCutPlanes(edge, ref baseAxis, ref startPlane, ref finalPlane))
                    {
                        return null;
                    }
                    // A copy of the origin, taken before the node is built from baseAxis.
                    referencePoint = (baseAxis.Org.Clone() as Vector3);
                    ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strHipRafter"), baseAxis, eAxisPosture.eZHorizEdge, sizes.mSize.x, sizes.mSize.y, roofElement.MatRafter);
                }
                if (ncNode == null)
                {
                    return null;
                }
                // Typ, Tag and NcComponent are set before the end cuts. PlaceEndCuts and
                // FindNcNode rely on them later.
                ncNode.Typ = 10019;
                ncNode.Tag = baseAxis;
                edge.Info.NcComponent = ncNode;
                CncSaws.CNC_PlaceSawValleyHipRidge(ncNode, referencePoint, startPlane, finalPlane);
                return ncNode;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// Creates the member on a TypeID 8 edge and marks it with Typ 10020; both adjacent
        /// surfaces must be flat. After the size block gives the axis and end planes, the axis is
        /// raised by a lift taken from where those planes meet the member's two sides in the axis
        /// frame.
        /// </summary>
        private NcNode CreateValleyRafter(NcNode parent, CyRoofEdge edge, ae.DormerRafterAxisBlock sizes)
        {
            try
            {
                NcNode ncNode = null;
                PlanePN startPlane = null;
                PlanePN finalPlane = null;
                RayXYZ baseAxis = null;
                if (edge.Info.ParentSurface.IsCurved)
                {
                    return null;
                }
                if (edge.Info.NeighbourSurface.IsCurved)
                {
                    return null;
                }
                if (!sizes.ComputeCutPlanes(edge, ref baseAxis, ref startPlane, ref finalPlane))
                {
                    return null;
                }
                // result is the frame along the axis and matrix is its inverse. The plane normals
                // are taken into that frame without normalising.
                Matrix34 result = Matrix34.FromTwoPoints(baseAxis.Org, baseAxis.Org + baseAxis.Dir);
                Matrix34 matrix = Matrix34.Invert(result);
                Vector3 startNormal = matrix.MultNormalNotNormalize(startPlane.Normal);
                Vector3 finalNormal = matrix.MultNormalNotNormalize(finalPlane.Normal);
                // The four-number rays are read as origin and direction in the local
                // cross-section. Each end line runs perpendicular to its normal's (y, z) part,
                // with opposite signs for the two ends, and the side lines stand at minus and plus
                // half the width. Example: width 0.12 and an end line with direction (1, 0.5) meet
                // the right side at 0.03 and the left side at -0.03, so that plane contributes a
                // lift of 0.03.
                RayXYZ startLine = new RayXYZ(0.0, 0.0, startNormal.z, 0.0 - startNormal.y);
                RayXYZ finalLine = new RayXYZ(0.0, 0.0, 0.0 - finalNormal.z, finalNormal.y);
                RayXYZ leftSide = new RayXYZ(-0.5 * sizes.mSize.x, 0.0, 0.0, 1.0);
                RayXYZ rightSide = new RayXYZ(0.5 * sizes.mSize.x, 0.0, 0.0, 1.0);
                Vector3 startLeft = RayXYZ.InterSectionTwoRays(startLine, leftSide);
                Vector3 finalLeft = RayXYZ.InterSectionTwoRays(finalLine, leftSide);
                Vector3 startRight = RayXYZ.InterSectionTwoRays(startLine, rightSide);
                Vector3 finalRight = RayXYZ.InterSectionTwoRays(finalLine, rightSide);
                // A missing intersection, for example from a line parallel to a side, is ignored.
                // The lift never drops below zero.
                double lift = 0.0;
                if (startLeft != null)
                {
                    lift = Math.Max(lift, startLeft.y);
                }
                if (finalLeft != null)
                {
                    lift = Math.Max(lift, finalLeft.y);
                }
                if (startRight != null)
                {
                    lift = Math.Max(lift, startRight.y);
                }
                if (finalRight != null)
                {
                    lift = Math.Max(lift, finalRight.y);
                }
                // The lift is applied along the frame's local z and moves the axis origin in place
                // before the node is built.
                if (lift > 0.0)
                {
                    baseAxis.Org = baseAxis.Org + result.MultNormalNotNormalize(new Vector3(0.0, 0.0, lift));
                }
                // The lifted axis defines the beam, and the same lifted origin is the saw
                // reference point below.
                ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strValleyRafter"), baseAxis, eAxisPosture.eZHorizEdge, sizes.mSize.x, sizes.mSize.y, roofElement.MatRafter);
                if (ncNode == null)
                {
                    return null;
                }
                ncNode.Typ = 10020;
                ncNode.Tag = baseAxis;
                edge.Info.NcComponent = ncNode;
                CncSaws.CNC_PlaceSawValleyHipRidge(ncNode, baseAxis.Org, startPlane, finalPlane);
                return ncNode;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// TypeID 8 and 9 are treated alike; a null info counts as false.
        /// </summary>
        private bool IsValleyEdge(CyRoofEdgeInfo info)
        {
            if (info == null)
            {
                return false;
            }
            return info.TypeID == 8 || info.TypeID == 9;
        }

        /// <summary>
        /// Builds one swept board along a run of TypeID 8 or 9 edges on a curved dormer surface.
        /// The run is collected from the surface's edge list, wrapping past its end, and one
        /// following edge is added. The run's points are swept along the crease's sweep vector onto
        /// the neighbouring crease plane, shifted by the board height, and a rectangular profile is
        /// swept through the resulting points. Also returns true when the board would be shorter
        /// than 0.1 and nothing is created.
        /// </summary>
        private bool CreateCurvedValleyBoard(CyRoofSurface surface, NcNode parent)
        {
            try
            {
                Vector3List boardEdges = new Vector3List();
                Vector3List edgeList = surface.GetEdgeList(withDir: false);
                // The last edge decides whether the run wraps around the end of the list.
                CyRoofEdge lastEdge = edgeList[edgeList.Count - 1] as CyRoofEdge;
                Vector3List trailingEdges = new Vector3List();
                // The trailing run is collected backwards and then reversed so it keeps list
                // order. Example: TypeIDs [8, 1, 5, 9, 9] give trailing edges 4 and 3, reversed to
                // 3, 4; the main loop then adds edge 0, adds edge 1 and stops, giving 3, 4, 0, 1.
                if (this.IsValleyEdge(lastEdge.Info))
                {
                    for (int i = edgeList.Count - 1; i >= 0; i--)
                    {
                        CyRoofEdge roofEdge = edgeList[i] as CyRoofEdge;
                        if (!this.IsValleyEdge(roofEdge.Info))
                        {
                            break;
                        }
                        trailingEdges.Add(roofEdge);
                    }
                    for (int i = trailingEdges.Count - 1; i >= 0; i--)
                    {
                        boardEdges.Add(trailingEdges[i]);
                    }
                }
                // When a wrapped run is already collected, the first non-matching edge in the main
                // loop ends the run.
                bool inValley = boardEdges.Count > 0;
                // Edges before the first match are skipped. After the run, one non-matching edge
                // is appended and the loop stops.
                foreach (Vector3 item in edgeList)
                {
                    CyRoofEdge roofEdge = item as CyRoofEdge;
                    if (this.IsValleyEdge(roofEdge.Info))
                    {
                        boardEdges.Add(roofEdge);
                        inValley = true;
                    }
                    else
                    {
                        if (!inValley)
                        {
                            continue;
                        }
                        if (edgeList.IndexOf(roofEdge) >= edgeList.Count)
                        {
                            break;
                        }
                        boardEdges.Add(roofEdge);
                        break;
                    }
                }
                // With no matching edge the list is empty and this line throws; the catch logs it
                // and returns false.
                CyRoofEdge firstEdge = boardEdges[0] as CyRoofEdge;
                CyRoofSurface neighbourSurface = null;
                // The neighbour surface of the first board edge that has one supplies the target
                // crease. If none has one, the matrix lookup below throws.
                foreach (Vector3 item in boardEdges)
                {
                    CyRoofEdge roofEdge = item as CyRoofEdge;
                    if (roofEdge.Info.NeighbourSurface != null)
                    {
                        neighbourSurface = roofEdge.Info.NeighbourSurface;
                        break;
                    }
                }
                // Every edge of the run, including those that were TypeID 8, is rewritten to
                // TypeID 9 in the roof model. PlaceEndCuts relies on this shared TypeID to skip
                // these segments.
                foreach (Vector3 item in boardEdges)
                {
                    CyRoofEdge roofEdge = item as CyRoofEdge;
                    if (this.IsValleyEdge(roofEdge.Info))
                    {
                        roofEdge.Info.TypeID = 9;
                    }
                }
                Matrix34 matrix = (neighbourSurface.Crease.CreaseDataReference as RoofCrease).GetMatrix();
                Matrix34 inverse = Matrix34.Invert(matrix);
                // The neighbour crease's plane through its matrix origin, with the frame's local z
                // as its normal.
                PlanePN planePN = new PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0)));
                Vector2 boardSize = this.roofElement.RoofProps.SizeValleyBoard.Clone() as Vector2;
                Vector3 sweepVector = surface.Crease.SweepVector;
                inverse.MultNormalNotNormalize(sweepVector);
                double left = 0.0;
                double right = boardSize.x;
                // Rectangular profile running from x 0 to the board width and hanging down by the
                // board height below y 0.
                Poly2 profile = new Poly2();
                profile.Points.Add(new Vector2(left, 0.0));
                profile.Points.Add(new Vector2(right, 0.0));
                profile.Points.Add(new Vector2(right, 0.0 - boardSize.y));
                profile.Points.Add(new Vector2(left, 0.0 - boardSize.y));
                RayXYZArray sweepRays = new RayXYZArray();
                foreach (Vector3 item in boardEdges)
                {
                    sweepRays.Add(new RayXYZ(withDir: false, item, sweepVector));
                }
                // The plane is shifted by the board height, and each point's sweep ray is cut with
                // it to give the board's path points. These points replace the edge list.
                planePN.InParallelDisplace(boardSize.y);
                boardEdges = new Vector3List();
                foreach (RayXYZ ray in sweepRays.Rays)
                {
                    boardEdges.Add(ray.InterSection(planePN));
                }
                // The path ends are taken into the crease frame and flattened to z 0, so the beam
                // frame runs along their plan direction inside that frame. Example: local ends
                // (0,0,0.2) and (3,4,0.5) give a length of 5.
                Vector3 start = inverse.MultPoint(boardEdges[0]);
                Vector3 end = inverse.MultPoint(boardEdges[boardEdges.Count - 1]);
                start.z = (end.z = 0.0);
                matrix = Matrix34.FromTwoPoints(start, end) * matrix;
                Vector3 direction = end - start;
                if (direction.Length < 0.1)
                {
                    return true;
                }
                // From here on, start and end are the original edge points. The Tag axis built
                // from them, with the first edge in its own Tag, is what PlaceEndCuts reads.
                start = sweepRays.Item(0).Org;
                end = sweepRays.Item(sweepRays.Count - 1).Org;
                NcNode ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strValleyBoard"), matrix, direction.Length, boardEdges, profile, roofElement.MatValleyBoard);
                RayXYZ tag = new RayXYZ(withDir: true, start, end);
                tag.Tag = firstEdge;
                ncNode.Tag = tag;
                tag.Org.Tag = ncNode;
                // The board's ends are cut here, at once; it is not in the list that
                // CreateAngleRafters cuts later.
                this.PlaceEndCuts(ncNode);
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return false;
            }
        }

        /// <summary>
        /// Creates a straight board on a TypeID 9 edge and marks it with Typ 10021, skipping hole
        /// surfaces and curved neighbours. The axis runs along the edge, turned to rise, and is
        /// expressed in the neighbour crease's frame, so the board's section is aligned with that
        /// crease. The board is cut once, with the parent crease's plane.
        /// </summary>
        private NcNode CreateValleyBoard(CyRoofEdge edge, NcNode parent)
        {
            try
            {
                CyRoofSurface parentSurface = edge.Info.ParentSurface;
                if (parentSurface.IsHole)
                {
                    return null;
                }
                CyRoofSurface neighbourSurface = edge.Info.NeighbourSurface;
                if (neighbourSurface.IsCurved)
                {
                    return null;
                }
                Vector2 boardSize = this.roofElement.RoofProps.SizeValleyBoard.Clone() as Vector2;
                // The posture changes to eYHorizEdgeInv when the edge has to be turned.
                eAxisPosture axisPosture = eAxisPosture.eXHorizEdgeInv;
                RayXYZ axis = new RayXYZ(withDir: true, edge.Clone() as Vector3, edge.P2, edge);
                if (axis.Org.z > axis.End.z)
                {
                    axis = RayXYZ.Turn180(axis);
                    axisPosture = eAxisPosture.eYHorizEdgeInv;
                }
                Matrix34 neighbourMatrix = (neighbourSurface.Crease.CreaseDataReference as RoofCrease).GetMatrix();
                Matrix34 neighbourInverse = Matrix34.Invert(neighbourMatrix);
                Matrix34 parentMatrix = (parentSurface.Crease.CreaseDataReference as RoofCrease).GetMatrix();
                // The axis in neighbour-crease coordinates. The beam matrix is the frame along
                // that local axis followed by the neighbour matrix, and the local axis length is
                // the board length.
                RayXYZ localAxis = RayXYZ.TransCoordinates(axis, neighbourInverse);
                Matrix34 beamMatrix = Matrix34.FromTwoPoints(localAxis.Org, localAxis.End) * neighbourMatrix;
                NcNode ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strValleyBoard"), beamMatrix, axisPosture, localAxis.Dir.Length, boardSize.x, boardSize.y, roofElement.MatValleyBoard);
                if (ncNode == null)
                {
                    return null;
                }
                ncNode.Typ = 10021;
                ncNode.Tag = axis;
                edge.Info.NcComponent = ncNode;
                // Reference point 0.1 along the board and half the board height up, given in the
                // beam frame and mapped to world coordinates.
                Vector3 referenceAxisOrg = beamMatrix.MultPoint(new Vector3(0.1, 0.0, 0.5 * boardSize.y));
                PlanePN planePN = new PlanePN(parentMatrix.Origin, parentMatrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0)));
                CncSaws.CNC_PlaceSawValleyHipRidge(ncNode, referenceAxisOrg, planePN, null);
                return ncNode;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// Second pass: members along angled edges. It is skipped, returning true, when the default
        /// crease does not use rafters. Curved dormer surfaces first get swept boards. Then every
        /// edge of every flat surface is dispatched by TypeID: 8 to CreateValleyRafter, active 6
        /// and 7 to CreateHipRafter, and 9 to CreateValleyBoard. End cuts for these members are
        /// placed last, once all of them exist.
        /// </summary>
        private bool CreateAngleRafters(ref NcTree tree)
        {
            try
            {
                if (!roofElement.RoofProps.DefaultCrease.IsComponentUsed(RoofComponentType.Rafter))
                {
                    return true;
                }
                NcNode ncNode = tree.Root.CreateLogicalNode(ResourceHelper.GetString("strAngleRafter"));
                // hipSize and valleySize both come from the same property. They are separate
                // copies, so each ae.DormerRafterAxisBlock gets its own vector.
                Vector2 hipSize = this.roofElement.RoofProps.SizeHipValleyRafter.Clone() as Vector2;
                Vector2 valleySize = this.roofElement.RoofProps.SizeHipValleyRafter.Clone() as Vector2;
                // Collects the straight members for the final end-cut loop; swept boards cut
                // themselves.
                NcBaseObjCollection createdNodes = new NcBaseObjCollection();
                Poly3List roofPolygons = roofElement.GetRoofPolygons(roofElement.Roof);
                foreach (Poly3 item in roofPolygons)
                {
                    CyRoofSurface roofSurface = item as CyRoofSurface;
                    if (roofSurface.IsCurved && roofSurface.IsFromDormer)
                    {
                        this.CreateCurvedValleyBoard(roofSurface, ncNode);
                    }
                }
                // Curved surfaces are skipped here because their edges were handled above.
                foreach (Poly3 item in roofPolygons)
                {
                    CyRoofSurface roofSurface = item as CyRoofSurface;
                    if (roofSurface.IsCurved)
                    {
                        continue;
                    }
                    foreach (Vector3 edgeItem in roofSurface.GetEdgeList(withDir: true))
                    {
                        CyRoofEdge roofEdge = edgeItem as CyRoofEdge;
                        CyRoofEdgeInfo info = roofEdge.Info;
                        if (info == null)
                        {
                            continue;
                        }
                        switch (info.TypeID)
                        {
                            case 8:
                                // Failures here are swallowed without logging, and the loop
                                // continues with the next edge.
                                try
                                {
                                    CyRoofEdge valleyEdge = null;
                                    // A TypeID 8 edge gets a member when its neighbour surface
                                    // comes from a dormer, or when the edge is active and its own
                                    // surface is not from a dormer.
                                    if (info.NeighbourSurface.IsFromDormer)
                                    {
                                        valleyEdge = roofEdge;
                                    }
                                    else if (info.IsActive && !roofSurface.IsFromDormer)
                                    {
                                        valleyEdge = roofEdge;
                                    }
                                    if (valleyEdge != null)
                                    {
                                        // A new size block is built for each member on the shared
                                        // size vector.
                                        NcNode created = this.CreateValleyRafter(ncNode, valleyEdge, new ae.DormerRafterAxisBlock(valleySize));
                                        if (created != null)
                                        {
                                            createdNodes.Add(created);
                                        }
                                    }
                                }
                                catch
                                {
                                }
                                break;
                            case 6:
                            case 7:
                                if (info.IsActive)
                                {
                                    NcNode created = this.CreateHipRafter(ncNode, roofEdge, new ae.DormerRafterAxisBlock(hipSize));
                                    if (created != null)
                                    {
                                        createdNodes.Add(created);
                                    }
                                }
                                break;
                            case 9:
                                {
                                    NcNode created = this.CreateValleyBoard(roofEdge, ncNode);
                                    if (created != null)
                                    {
                                        createdNodes.Add(created);
                                    }
                                    break;
                                }
                        }
                    }
                }
                // Placed after all members exist, so GetHipRafterSidePlane can also find a hip
                // member created later in the loop than the member being cut.
                foreach (NcNode item in createdNodes)
                {
                    this.PlaceEndCuts(item);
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
        /// Adds one crease's purlin axes to axes, in world coordinates, with each axis Tag holding
        /// its purlin template. Verge creases and eyebrow dormer creases add nothing. A crease
        /// without a previous crease may add the section's inferior purlin, and straight creases
        /// may add a centre purlin and ridge purlins on active TypeID 2 or 3 edges.
        /// </summary>
        private bool AddPurlinAxes(RoofCrease roofCrease, Line3 referenceEdge, ref RayXYZArray axes)
        {
            try
            {
                CyRoofCreaseBase creaseReference = roofCrease.CreaseReference;
                if (creaseReference.IsVerge)
                {
                    return true;
                }
                if (creaseReference is CyDormerCreaseEyebrow)
                {
                    return true;
                }
                // Plumb distance below the crease plane: rafter height minus kerf depth. Example:
                // a rafter 0.20 high with a 0.03 kerf gives 0.17.
                double kerfHeight = roofCrease.Rafter.Height - this.roofElement.RoofProps.DefaultKerfDepth;
                Matrix34 matrix = roofCrease.GetMatrix();
                Matrix34 inverse = Matrix34.Invert(matrix);
                TemplatePurlinCollection templatePurlinCollection = new TemplatePurlinCollection();
                // The section's own template object is changed in place (name, plumb distance,
                // support height, material) and then added.
                if (creaseReference.CreasePrevious == null && roofCrease.ParentSection != null)
                {
                    TemplatePurlin purlin = roofCrease.ParentSection.JampPurlProps.Purlin;
                    if (purlin.ToCreate)
                    {
                        purlin.Name = ResourceHelper.GetString("strInferiorPurlin");
                        purlin.PlumbDis = kerfHeight;
                        purlin.SuppHeight = roofCrease.ParentSection.JampPurlProps.GetSupportheight();
                        purlin.matId = roofElement.MatInfPurlin;
                        templatePurlinCollection.Add(purlin);
                    }
                }
                if (roofCrease.IsComponentUsed(RoofComponentType.CentrePurlin) && creaseReference.CurvePoints == null)
                {
                    TemplatePurlin templatePurlin = new TemplatePurlin(roofCrease, ResourceHelper.GetString("strCommonPurlin"), roofCrease.CentrePurlinHeightBE, kerfHeight, roofElement.MatCentrePurlin);
                    templatePurlin.Size = new Vector2(roofCrease.GetWoodDimension(RoofComponentType.CentrePurlin, retrieveHeight: false), roofCrease.GetWoodDimension(RoofComponentType.CentrePurlin, retrieveHeight: true));
                    templatePurlin.PlumbDis = kerfHeight;
                    templatePurlinCollection.Add(templatePurlin);
                }
                if (templatePurlinCollection.Count >= 1)
                {
                    // The crease plane in world coordinates. A normal whose horizontal part is
                    // below 1E-08 counts as horizontal.
                    PlanePN planePN = new PlanePN(new Vector3(), new Vector3(0.0, 0.0, 1.0)) * matrix;
                    bool horizontal = Math.Sqrt(planePN.Normal.x * planePN.Normal.x + planePN.Normal.y * planePN.Normal.y) < 1E-08;
                    foreach (TemplatePurlin item in templatePurlinCollection)
                    {
                        double suppHeight = 0.0;
                        item.PlumbDis = kerfHeight;
                        RayXYZ axis;
                        // On a horizontal crease the template's support height is used directly.
                        if (horizontal)
                        {
                            suppHeight = item.SuppHeight;
                        }
                        else
                        {
                            // On a sloped crease, the template's horizontal ray meets the crease
                            // plane, and that point's y in crease coordinates, less plumb distance
                            // times tan(pitch), is the support height. Example: y 2.0, plumb 0.17
                            // and pitch 30 degrees give 2.0 − 0.17 × 0.577 ≈ 1.902. When no point
                            // results, the template is skipped.
                            Vector3 point = item.GetHorizInterRay(planePN).InterSection(planePN);
                            if (point == null)
                            {
                                continue;
                            }
                            point = inverse.MultPoint(point);
                            suppHeight = point.y - item.PlumbDis * Math.Tan(roofCrease.Pitch);
                        }
                        // The local axis starts at x 0 and runs the reference edge length, at the
                        // support height and the plumb distance below the plane; it is then mapped
                        // to world coordinates.
                        axis = new RayXYZ(withDir: false, new Vector3(0.0, suppHeight, 0.0 - item.PlumbDis), new Vector3(referenceEdge.Length, 0.0, 0.0), item);
                        RayXYZ.TransCoordinates(axis, matrix);
                        axes.Add(RayXYZ.TransCoordinates(axis, matrix));
                    }
                }
                if (roofCrease.IsComponentUsed(RoofComponentType.RidgePurlin) && creaseReference.CurvePoints == null)
                {
                    TemplatePurlinRidge templatePurlinRidge = new TemplatePurlinRidge(roofCrease, ResourceHelper.GetString("strRidgePurlin"), kerfHeight, roofElement.MatRidgePurlin);
                    templatePurlinRidge.Size = new Vector2(roofCrease.GetWoodDimension(RoofComponentType.RidgePurlin, retrieveHeight: false), roofCrease.GetWoodDimension(RoofComponentType.RidgePurlin, retrieveHeight: true));
                    if (templatePurlinRidge.ToCreate)
                    {
                        for (int i = 0; i < creaseReference.GetSurfaceCount(); i++)
                        {
                            CyRoofSurface surface = creaseReference.GetSurface(i);
                            if (surface == null)
                            {
                                continue;
                            }
                            for (int j = 0; j < surface.EdgeCount; j++)
                            {
                                CyRoofEdgeInfo edgeInfo = surface.GetEdgeInfo(j);
                                // Ridge purlin axes come from active TypeID 2 or 3 edges of every
                                // surface of the crease.
                                if (edgeInfo != null && edgeInfo.IsActive && (edgeInfo.TypeID == 2 || edgeInfo.TypeID == 3))
                                {
                                    RayXYZ ridgeAxis = templatePurlinRidge.ComputeAxis(surface.GetEdge(j));
                                    if (ridgeAxis != null)
                                    {
                                        axes.Add(ridgeAxis);
                                    }
                                }
                            }
                        }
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
        /// Collects plan intersections between an axis and the outline of each surface that belongs
        /// to the purlin's crease. Each hit carries as Tag the edge where that outline side starts.
        /// Returns false only when the axis is shorter than 0.01 in plan; with no hits it still
        /// returns true and adds no points.
        /// </summary>
        private bool GetPurlinIntersections(RayXYZ axis, Poly3List surfaces, ref Vector2List points)
        {
            Line2 line = new Line2(new Vector2(axis.Org.x, axis.Org.y), new Vector2(axis.Org.x + axis.Dir.x, axis.Org.y + axis.Dir.y));
            if (line.Length < 0.01)
            {
                return false;
            }
            TemplatePurlin templatePurlin = axis.Tag as TemplatePurlin;
            Vector2 intersection = new Vector2();
            foreach (Poly3 item in surfaces)
            {
                CyRoofSurface roofSurface = item as CyRoofSurface;
                if (!roofSurface.Crease.Equals(templatePurlin.ParentCrease.CreaseReference))
                {
                    continue;
                }
                for (int i = 0; i < roofSurface.PointCount; i++)
                {
                    CyRoofEdge edge = roofSurface.GetEdge(i);
                    // The last corner closes back to corner 0.
                    int next = i + 1;
                    if (next >= roofSurface.PointCount)
                    {
                        next = 0;
                    }
                    CyRoofEdge nextEdge = roofSurface.GetEdge(next);
                    Line2 edgeLine = new Line2(new Vector2(edge.x, edge.y), new Vector2(nextEdge.x, nextEdge.y));
                    if (line.IntersectLine(edgeLine, intersection) == Line2.IntersectLineResult.Intersecting)
                    {
                        points.Add(new Vector2(intersection.x, intersection.y, edge));
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Maps each point in place with the matrix's 2D rotation and translation entries and
        /// records the indices of the smallest and largest x. Ties keep the first index, and an
        /// empty list leaves both at -1. The points remain in the new frame afterwards.
        /// </summary>
        private void FindExtremeIndices(Matrix34 matrix, Vector2List points, out int minIndex, out int maxIndex)
        {
            minIndex = -1;
            maxIndex = -1;
            double maxX = -1E+99;
            double minX = 1E+99;
            int index = 0;
            foreach (Vector2 item in points)
            {
                Vector2 original = new Vector2(item);
                item.x = original.x * matrix[0, 0] + original.y * matrix[1, 0] + matrix[3, 0];
                item.y = original.x * matrix[0, 1] + original.y * matrix[1, 1] + matrix[3, 1];
                if (item.x > maxX)
                {
                    maxX = item.x;
                    maxIndex = index;
                }
                if (item.x < minX)
                {
                    minX = item.x;
                    minIndex = index;
                }
                index++;
            }
        }

        /// <summary>
        /// Lengthens an axis by 0.1 at one end when the edge there has TypeID 6, 7, 8 or 9; other
        /// TypeIDs leave it unchanged. At the start, the origin moves back and the direction grows
        /// by the same vector, so the far end stays put. Example: origin (0,0,0) and direction
        /// (4,0,0) become (-0.1,0,0) and (4.1,0,0).
        /// </summary>
        private void ExtendPurlinAxis(bool atStart, CyRoofEdge edge, RayXYZ axis)
        {
            double extension = 0.0;
            switch (edge.Info.TypeID)
            {
                case 8:
                case 9:
                    extension = 0.1;
                    break;
                case 6:
                case 7:
                    extension = 0.1;
                    break;
            }
            if (!(extension > 0.0001))
            {
                return;
            }
            Vector3 v = Vector3.Normalize(axis.Dir) * extension;
            if (atStart)
            {
                axis.Org -= v;
                axis.Dir += v;
            }
            else
            {
                axis.Dir += v;
            }
        }

        /// <summary>
        /// Returns null when the surface, its crease or its data reference is missing, or when the
        /// data reference is not a RoofCrease.
        /// </summary>
        private RoofSection GetSection(CyRoofSurface surface)
        {
            try
            {
                return (surface.Crease.CreaseDataReference as RoofCrease).ParentSection;
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// First pass: purlins. For each section, the creases' axes are clipped in plan to their
        /// outermost crossings with the section's surfaces and extended at angled edges. Axes that
        /// cross at overlapping heights are then shortened against each other. Finally beams are
        /// built, and all axes are handed to the roof element's ClippPurlins.
        /// </summary>
        private bool CreatePurlins(ref NcTree tree)
        {
            try
            {
                NcNode ncNode = tree.Root.CreateLogicalNode(ResourceHelper.GetString("strPurlin"));
                RayXYZArray purlinAxes = new RayXYZArray();
                foreach (RoofSection roofSection in roofElement.RoofProps.RoofSections)
                {
                    // Sections with a zero-length reference edge are skipped. angle is the plan
                    // direction of that edge.
                    Line3 referenceEdge = roofSection.ReferenceEdge;
                    if (referenceEdge.Length < 1E-08)
                    {
                        continue;
                    }
                    double dx = referenceEdge.p2.x - referenceEdge.p1.x;
                    double angle = Math.Atan2(referenceEdge.p2.y - referenceEdge.p1.y, dx);
                    RayXYZArray sectionAxes = new RayXYZArray();
                    foreach (RoofCrease roofCrease in roofSection.RoofCreases)
                    {
                        this.AddPurlinAxes(roofCrease, referenceEdge, ref sectionAxes);
                    }
                    // inverse is applied to the hit points by FindExtremeIndices, which rewrites
                    // them in place; matrix maps the two chosen points back.
                    Matrix34 matrix = Matrix34.RotationZ(0.0 - angle) * Matrix34.Translation(referenceEdge.p1.x, referenceEdge.p1.y, 0.0);
                    Matrix34 inverse = Matrix34.Invert(matrix);
                    Poly3List surfaces = roofSection.GetSurfaces();
                    if (surfaces.Count > 0)
                    {
                        RayXYZArray clippedAxes = new RayXYZArray();
                        foreach (RayXYZ ray in sectionAxes.Rays)
                        {
                            // Each axis is first stretched by 50 in both directions, so its final
                            // extent comes from the surface outline rather than its template
                            // length.
                            Vector3 extension = Vector3.Normalize(ray.Dir) * 50.0;
                            RayXYZ extendedRay = new RayXYZ(withDir: false, ray.Org - extension, ray.Dir + extension * 2.0, ray.Tag);
                            Vector2List intersections = new Vector2List();
                            if (!this.GetPurlinIntersections(extendedRay, surfaces, ref intersections))
                            {
                                continue;
                            }
                            this.FindExtremeIndices(inverse, intersections, out var minIndex, out var maxIndex);
                            // At least two crossings are needed. The outermost pair in the mapped
                            // frame become the new ends, kept at the axis's original height.
                            if (minIndex >= 0 && maxIndex >= 0 && intersections.Count > 1)
                            {
                                CyRoofEdge startEdge = intersections[minIndex].Tag as CyRoofEdge;
                                CyRoofEdge endEdge = intersections[maxIndex].Tag as CyRoofEdge;
                                if (startEdge != null && endEdge != null)
                                {
                                    Vector3 org = matrix.MultPoint(new Vector3(intersections[minIndex].x, intersections[minIndex].y, extendedRay.Org.z));
                                    Vector3 end = matrix.MultPoint(new Vector3(intersections[maxIndex].x, intersections[maxIndex].y, extendedRay.Org.z));
                                    ray.Org = org;
                                    ray.Dir = end - org;
                                    (ray.Tag as TemplatePurlin).Tag = new ae.DormerEdgeRef(startEdge, endEdge);
                                    // The edge stored for each end, also kept on the template as
                                    // an edge reference, decides the extension at that end.
                                    this.ExtendPurlinAxis(atStart: true, startEdge, ray);
                                    this.ExtendPurlinAxis(atStart: false, endEdge, ray);
                                    clippedAxes.Add(ray);
                                }
                            }
                        }
                        purlinAxes.AddRange(clippedAxes);
                    }
                }
                // 0.25 is the slack for crossing positions along both axes and the default limit
                // on how much may be cut off. 0.001 is the height slack.
                double tolerance = 0.25;
                double heightTolerance = 0.001;
                double lambda = 0.0;
                Vector3 intersection = null;
                // Each axis is tested against every other axis and shortened in place, so later
                // tests see shortened axes and the result depends on list order.
                foreach (RayXYZ axis in purlinAxes.Rays)
                {
                    TemplatePurlin templatePurlin = axis.Tag as TemplatePurlin;
                    Vector2 size = templatePurlin.Size;
                    double length = axis.Dir.Length;
                    foreach (RayXYZ other in purlinAxes.Rays)
                    {
                        if (axis.Equals(other))
                        {
                            continue;
                        }
                        TemplatePurlin otherPurlin = other.Tag as TemplatePurlin;
                        Vector2 otherSize = otherPurlin.Size;
                        // Skips pairs whose height bands do not overlap. Each band runs down from
                        // the axis origin's z by its template height, with 0.001 slack.
                        if (other.Org.z - otherSize.y > axis.Org.z - heightTolerance || other.Org.z + heightTolerance < axis.Org.z - size.y)
                        {
                            continue;
                        }
                        if ((intersection = RayXYZ.InterSectionTwoRays(axis, other, ref lambda)) == null)
                        {
                            continue;
                        }
                        // The crossing, measured as lambda against the axis length, must lie
                        // within both axes extended by 0.25 at each end, and not within 0.01 of
                        // this axis's end.
                        if (lambda >= 0.0 - tolerance && lambda <= length + tolerance)
                        {
                            double otherLength = other.Dir.Length;
                            double otherLambda = RayXYZ.GetLambdaPlumb(other, intersection);
                            if (!(otherLambda >= 0.0 - tolerance) || !(otherLambda <= otherLength + tolerance) || !(Math.Abs(lambda - length) >= 0.01))
                            {
                                continue;
                            }
                            double before = lambda;
                            double after = length - lambda;
                            Vector3 remaining = null;
                            CyRoofEdge cutEdge = null;
                            ae.DormerEdgeRef edges = templatePurlin.Tag as ae.DormerEdgeRef;
                            if (edges != null)
                            {
                                // The longer part is kept, and the edge at the end being removed
                                // is checked. Example: a length of 5 crossed at 0.2 keeps the 4.8
                                // from the crossing onward and would remove 0.2 at the start.
                                if (after > before)
                                {
                                    remaining = axis.End - intersection;
                                    cutEdge = edges.mEdgeOnBegin as CyRoofEdge;
                                }
                                else
                                {
                                    remaining = intersection - axis.Org;
                                    cutEdge = edges.mEdgeOnEnd as CyRoofEdge;
                                }
                                double remainingLength = remaining.Length;
                                if (remainingLength < 0.001)
                                {
                                    continue;
                                }
                                // The removed length may be at most 0.25, or zero when the edge at
                                // that end is TypeID 6, 8 or 9. In that case the limit is lifted
                                // entirely when the other purlin's section equals the section of
                                // that edge's neighbour surface.
                                double maxDeviation = tolerance;
                                double deviation = length - remainingLength;
                                if (cutEdge != null)
                                {
                                    switch (cutEdge.Info.TypeID)
                                    {
                                        case 6:
                                        case 8:
                                        case 9:
                                            maxDeviation = 0.0;
                                            try
                                            {
                                                RoofSection otherSection = otherPurlin.ParentCrease.ParentSection;
                                                RoofSection neighbourSection = this.GetSection(cutEdge.Info.NeighbourSurface);
                                                if (otherSection.Equals(neighbourSection))
                                                {
                                                    maxDeviation = 1E+99;
                                                }
                                            }
                                            catch (Exception e)
                                            {
                                                Logging.Log(this, e);
                                            }
                                            break;
                                    }
                                }
                                // In the example, 0.2 ≤ 0.25, so the start moves to the crossing
                                // when the start edge is not TypeID 6, 8 or 9.
                                if (Math.Abs(deviation) <= maxDeviation)
                                {
                                    if (after > before)
                                    {
                                        axis.Org = new Vector3(intersection);
                                        axis.Dir = new Vector3(remaining);
                                    }
                                    else
                                    {
                                        axis.Dir = intersection - axis.Org;
                                    }
                                }
                                continue;
                            }
                            continue;
                        }
                        continue;
                    }
                }
                // Only templated axes longer than 0.1 become beams. Each gets Typ 10008 and is
                // linked from the axis origin's Tag.
                foreach (RayXYZ axis in purlinAxes.Rays)
                {
                    TemplatePurlin templatePurlin = axis.Tag as TemplatePurlin;
                    if (templatePurlin != null && axis.Dir.Length > 0.1)
                    {
                        NcNode beam = ncNode.CreateBeamNode(addToTree: true, templatePurlin.Name, axis, eAxisPosture.eXHorizEdge, templatePurlin.Size.x, templatePurlin.Size.y, templatePurlin.MatID);
                        if (beam != null)
                        {
                            axis.Org.Tag = beam;
                            beam.Typ = 10008;
                        }
                    }
                }
                // Receives every axis, including those too short for a beam.
                this.roofElement.ClippPurlins(purlinAxes);
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return false;
            }
        }

        /// <summary>
        /// Cuts each node whose edge reference names this edge at its start or at its end, using
        /// the given planes and offset. The reference point given to the saw lies 10 units past
        /// that end along the axis. Nodes whose axis or edge reference cannot be read, or which
        /// name the edge at neither end, are skipped.
        /// </summary>
        private void PlaceSawAtEdge(CyRoofEdge edge, NcBaseObjCollection nodes, PlanePN plane, PlanePN secondPlane, double offset)
        {
            RayXYZ axis = null;
            ae.DormerEdgeRef edges = null;
            foreach (NcNode item in nodes)
            {
                if (!ae.DormerEdgeRef.FromNode(item, out axis, out edges))
                {
                    continue;
                }
                Vector3 referencePoint = null;
                // Edges are compared through the Vector3 == operator after casting.
                if ((Vector3)edge == (Vector3)edges.mEdgeOnBegin)
                {
                    referencePoint = new Vector3(axis.Org - Vector3.Normalize(axis.Dir) * 10.0);
                }
                else
                {
                    if (!((Vector3)edge == (Vector3)edges.mEdgeOnEnd))
                    {
                        continue;
                    }
                    referencePoint = new Vector3(axis.Org + axis.Dir + Vector3.Normalize(axis.Dir) * 10.0);
                }
                CncSaws.CNC_PlaceSaw(item, referencePoint, plane, secondPlane, offset, addCut: true);
            }
        }

        /// <summary>
        /// Cuts the ends of the given nodes that meet one crease edge, choosing the plane by the
        /// edge's TypeID. Returns false for a null edge or info, or after a logged exception;
        /// otherwise true, even when nothing could be cut.
        /// </summary>
        private bool PlaceEdgeCuts(RoofCrease roofCrease, CyRoofEdge edge, NcBaseObjCollection nodes)
        {
            try
            {
                if (edge == null)
                {
                    return false;
                }
                CyRoofEdgeInfo info = edge.Info;
                if (info == null)
                {
                    return false;
                }
                int typeID = info.TypeID;
                switch (typeID)
                {
                    // TypeID 5 and 10 are cut with the neighbour surface's plane. The offset
                    // becomes this crease's rafter height when the neighbour lies higher by Pos.y
                    // and is steeper, or lower and flatter. A shed-dormer crease on either side
                    // overrides it with the neighbour crease's rafter height.
                    case 5:
                    case 10:
                        {
                            CyRoofSurface neighbourSurface = info.NeighbourSurface;
                            if (neighbourSurface == null)
                            {
                                return true;
                            }
                            double offset = 0.0;
                            CyRoofCreaseBase neighbourCrease = neighbourSurface.Crease;
                            if (neighbourCrease != null && roofCrease.CreaseReference != null)
                            {
                                if (neighbourCrease.Pos.y > roofCrease.CreaseReference.Pos.y && neighbourCrease.Pitch > roofCrease.CreaseReference.Pitch)
                                {
                                    offset = roofCrease.Rafter.Height;
                                }
                                if (neighbourCrease.Pos.y < roofCrease.CreaseReference.Pos.y && neighbourCrease.Pitch < roofCrease.CreaseReference.Pitch)
                                {
                                    offset = roofCrease.Rafter.Height;
                                }
                                if (neighbourCrease is CyDormerCreaseShed && neighbourCrease.CreaseDataReference != null)
                                {
                                    offset = (neighbourCrease.CreaseDataReference as RoofCrease).Rafter.Height;
                                }
                                if (roofCrease.CreaseReference is CyDormerCreaseShed)
                                {
                                    offset = (neighbourCrease.CreaseDataReference as RoofCrease).Rafter.Height;
                                }
                            }
                            PlanePN plane = new PlanePN(neighbourSurface.Points[0], neighbourSurface.GetPolygonPlane().Normal, null);
                            this.PlaceSawAtEdge(edge, nodes, plane, null, offset);
                            break;
                        }
                    // TypeID 1 gets a head cut at whichever end of each node names this edge: a
                    // plane through that end point with the head normal, pulled back by the board
                    // thickness, plus an optional second plane. addCut is false here, unlike the
                    // other cases. A crease without head plane directions gets no cut.
                    case 1:
                        {
                            RayXYZ baseAxis = null;
                            ae.DormerEdgeRef edges = null;
                            Vector3 headNormal = null;
                            Vector3 secondNormal = null;
                            Vector3 secondOffset = null;
                            if (!roofCrease.GetRafterHeadPlaneDirs(out headNormal, out secondOffset, out secondNormal))
                            {
                                break;
                            }
                            double thicknessBoardInFront = roofCrease.Cornice.GetThicknessBoardInFront();
                            if (roofCrease.Rafter.CutType1 == eRafterCutType.eHorizontal)
                            {
                                thicknessBoardInFront = 0.0;
                            }
                            foreach (NcNode item in nodes)
                            {
                                if (!ae.DormerEdgeRef.FromNode(item, out baseAxis, out edges))
                                {
                                    continue;
                                }
                                Vector3 referencePoint = null;
                                Vector3 headPoint = null;
                                if ((Vector3)edge == (Vector3)edges.mEdgeOnBegin)
                                {
                                    referencePoint = new Vector3(baseAxis.Org - Vector3.Normalize(baseAxis.Dir) * 10.0);
                                    headPoint = new Vector3(baseAxis.Org);
                                }
                                else
                                {
                                    if (!((Vector3)edge == (Vector3)edges.mEdgeOnEnd))
                                    {
                                        continue;
                                    }
                                    referencePoint = new Vector3(baseAxis.Org + baseAxis.Dir + Vector3.Normalize(baseAxis.Dir) * 10.0);
                                    headPoint = baseAxis.Org + baseAxis.Dir;
                                }
                                PlanePN plane = null;
                                PlanePN secondPlane = null;
                                plane = new PlanePN(headPoint - headNormal * thicknessBoardInFront, headNormal);
                                if (secondNormal != null)
                                {
                                    secondPlane = new PlanePN(plane.Point + secondOffset, secondNormal);
                                }
                                CncSaws.CNC_PlaceSaw(item, referencePoint, plane, secondPlane, 0.0, addCut: false);
                            }
                            break;
                        }
                    // TypeID 12: the plane contains the edge and the crease's up direction. If the
                    // edge runs along that direction the cross product is near zero and no cut is
                    // placed.
                    case 12:
                        {
                            Vector3 normalUp = roofCrease.GetMatrix().MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0));
                            Vector3 normal = Vector3.CrossProduct(Vector3.Normalize(edge.P2 - edge), normalUp);
                            PlanePN plane;
                            if (normal.Length > 1E-05)
                            {
                                plane = new PlanePN(new Vector3(edge), normal);
                                this.PlaceSawAtEdge(edge, nodes, plane, null, 0.0);
                            }
                            break;
                        }
                    // TypeID 2: a vertical plane through the edge for the one-plumb ridge type, or
                    // the neighbour surface's plane for the lap-joint type; for any other ridge
                    // type the plane stays null. The section's ridge cut projection is the offset.
                    case 2:
                        {
                            Vector3 direction = new Vector3(edge.P2 - edge);
                            PlanePN plane = null;
                            double ridgeCutProjection = roofCrease.ParentSection.RafterRidgeCutProjection;
                            if (roofCrease.RafterRidgeType == eRafterRidgeType.eOnePlumb)
                            {
                                plane = new PlanePN(new Vector3(edge), Vector3.Normalize(new Vector3(0.0 - direction.y, direction.x, 0.0)));
                            }
                            else if (roofCrease.RafterRidgeType == eRafterRidgeType.eLapJoint)
                            {
                                CyRoofEdgeInfo edgeInfo = edge.Info;
                                Vector3 normal = new Vector3((edgeInfo.NeighbourSurface as Poly3).GetPolygonPlane().Normal);
                                plane = new PlanePN(new Vector3((edgeInfo.NeighbourSurface as Poly3).Points[0]), normal);
                            }
                            this.PlaceSawAtEdge(edge, nodes, plane, null, ridgeCutProjection);
                            break;
                        }
                    // TypeID 3: vertical plane through the edge, with no offset.
                    case 3:
                        {
                            Vector3 direction = new Vector3(edge.P2 - edge);
                            PlanePN plane = new PlanePN(new Vector3(edge), Vector3.Normalize(new Vector3(0.0 - direction.y, direction.x, 0.0)));
                            this.PlaceSawAtEdge(edge, nodes, plane, null, 0.0);
                            break;
                        }
                    // TypeID 9: the neighbour surface's plane, offset by minus the valley board
                    // height.
                    case 9:
                        {
                            CyRoofSurface neighbourSurface = info.NeighbourSurface;
                            if (neighbourSurface == null)
                            {
                                return true;
                            }
                            Vector3 normal = new Vector3(neighbourSurface.GetPolygonPlane().Normal);
                            PlanePN plane = new PlanePN(new Vector3(neighbourSurface.Points[0]), normal);
                            double y = this.roofElement.RoofProps.SizeValleyBoard.y;
                            this.PlaceSawAtEdge(edge, nodes, plane, null, 0.0 - y);
                            break;
                        }
                    // TypeID 6, 7 and 8: when a member is stored on this edge or its neighbour
                    // edge, the cut is a side plane of that member's bottom page, on the minus
                    // half-width side for a descending edge and the plus side otherwise. Without
                    // such a member, a vertical plane through the edge is used.
                    case 6:
                    case 7:
                    case 8:
                        {
                            NcNode ncNode = this.FindNcNode(edge);
                            if (ncNode != null)
                            {
                                Vector3 direction = new Vector3(edge.P2 - edge);
                                NcPage ncPage = new NcPage(ncNode, eRefPageTyp.eBottom, middel: true);
                                PlanePN plane = null;
                                if (direction.z < -0.0001)
                                {
                                    plane = ncPage.GetPlaneXZ(-0.5 * ncPage.sizeY);
                                }
                                else
                                {
                                    plane = ncPage.GetPlaneXZ(0.5 * ncPage.sizeY);
                                }
                                this.PlaceSawAtEdge(edge, nodes, plane, null, 0.0);
                            }
                            else
                            {
                                Vector3 direction = new Vector3(edge.P2 - edge);
                                PlanePN plane = new PlanePN(new Vector3(edge), Vector3.Normalize(new Vector3(0.0 - direction.y, direction.x, 0.0)));
                                this.PlaceSawAtEdge(edge, nodes, plane, null, 0.0);
                            }
                            break;
                        }
                    // Any other TypeID: a vertical plane through the edge, perpendicular to it in
                    // plan.
                    default:
                        {
                            Vector3 direction = new Vector3(edge.P2 - edge);
                            PlanePN plane = new PlanePN(new Vector3(edge), Vector3.Normalize(new Vector3(0.0 - direction.y, direction.x, 0.0)));
                            this.PlaceSawAtEdge(edge, nodes, plane, null, 0.0);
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
        /// Makes the beam for one window replacement piece, or returns null for a null axis or one
        /// of length 0.1 or less. Unlike the other beams here, it is created with addToTree false.
        /// It is tagged with its axis, which keeps any edge reference set by trimming.
        /// </summary>
        private NcNode CreateReplacementBeam(string name, NcNode parent, RayXYZ axis, Vector2 size, int type)
        {
            if (axis == null)
            {
                return null;
            }
            if (axis.Dir.Length > 0.1)
            {
                NcNode ncNode = parent.CreateBeamNode(addToTree: false, name, axis, eAxisPosture.eZHorizEdge, size.x, size.y, roofElement.MatRafter);
                if (ncNode != null)
                {
                    ncNode.Typ = type;
                    ncNode.Tag = axis;
                    axis.Org.Tag = ncNode;
                    return ncNode;
                }
            }
            return null;
        }

        /// <summary>
        /// True when the axis's plan segment keeps any piece after clipping by any of the polygons.
        /// </summary>
        private bool IntersectsAnyPoly(RayXYZ axis, Poly2List polygons)
        {
            Line2 line = new Line2(new Vector2(axis.Org), new Vector2(axis.End));
            foreach (Poly2 item in polygons)
            {
                Line2List line2List = item.CreateClippedLines(line, true);
                if (line2List != null && line2List.Count > 0)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Builds trimmers and packing pieces for one window hole in crease-local coordinates; the
        /// matrix passed in is the inverse of the crease matrix. Trimmers span the hole's box in x
        /// near its top and bottom. Packing pieces run along local y beside the replacement polygon
        /// wherever the gap to the nearest rafter is wider than a rafter. Each piece is then cut
        /// back to the surface outline, and cut pieces get edge cuts where they reach it. holes and
        /// replacementPolys are paired by index.
        /// </summary>
        private bool CreateWindowReplacement(RoofCrease roofCrease, Matrix34 matrix, RayXYZArray rafterAxes, int index, Poly3List holes, Poly2List replacementPolys, RayXYZArray surfaceEdges, ref NcNode parent)
        {
            try
            {
                Poly3 hole = holes[index];
                if (hole.Points.Count < 3)
                {
                    return false;
                }
                BBox3 holeBox = hole.GetBBox();
                double rafterWidth = roofCrease.GetWoodDimension(RoofComponentType.Rafter, retrieveHeight: false);
                double rafterHeight = roofCrease.GetWoodDimension(RoofComponentType.Rafter, retrieveHeight: true);
                NcNode replacementNode = parent.CreateLogicalNode("replacement");
                // The replacement node gets the crease matrix, matching the local coordinates used
                // for every axis below.
                replacementNode.TransformCoordinates(true, roofCrease.GetMatrix());
                string strTrimmerJoist = ResourceHelper.GetString("strTrimmerJoist");
                string strPackingPiece = ResourceHelper.GetString("strPackingPiece");
                Vector2 size = new Vector2(rafterWidth, rafterHeight);
                RayXYZ upperTrimmer = null;
                RayXYZ lowerTrimmer = null;
                // Trimmers are made only for holes with more than three corners. They are inset
                // half a rafter width from the box's top and bottom in y and span the box width in
                // x.
                if (hole.Points.Count > 3)
                {
                    double x = holeBox.min.x;
                    double width = holeBox.Width;
                    upperTrimmer = new RayXYZ(withDir: false, new Vector3(x, holeBox.max.y - 0.5 * rafterWidth, 0.0), new Vector3(width, 0.0, 0.0));
                    lowerTrimmer = new RayXYZ(withDir: false, new Vector3(x, holeBox.min.y + 0.5 * rafterWidth, 0.0), new Vector3(width, 0.0, 0.0));
                }
                Poly2 replacementPoly = replacementPolys[index];
                if (replacementPoly.Points.Count < 3)
                {
                    return false;
                }
                BBox2 polyBox = replacementPoly.GetBBox();
                RayXYZ leftRafter = null;
                RayXYZ rightRafter = null;
                // Only rafters running along local y (|Dir.x| ≤ 0.0001) are examined, in list
                // order. leftRafter is the one just before the first rafter whose right face
                // passes the polygon's left side; rightRafter is the first whose left face lies
                // beyond the polygon's right side.
                for (int i = 0; i < rafterAxes.Rays.Count; i++)
                {
                    RayXYZ rafter = rafterAxes.Rays[i] as RayXYZ;
                    if (Math.Abs(rafter.Dir.x) <= 0.0001)
                    {
                        double edgeX = rafter.Org.x + 0.5 * rafterWidth - 1E-08;
                        if (leftRafter == null && edgeX > polyBox.min.x && i > 0)
                        {
                            leftRafter = (rafterAxes.Rays[i - 1] as RayXYZ);
                        }
                        edgeX = rafter.Org.x - 0.5 * rafterWidth + 1E-08;
                        if (rightRafter == null && edgeX > polyBox.max.x)
                        {
                            rightRafter = rafter;
                            break;
                        }
                    }
                }
                // Clear gaps between the rafter faces and the polygon; zero without a rafter or
                // when they overlap. Example: rafter width 0.08 and a left rafter at x 1.0, with
                // its face at 1.04, next to a polygon starting at x 1.20 give a left gap of 0.16.
                double leftGap = 0.0;
                double rightGap = 0.0;
                if (leftRafter != null)
                {
                    leftGap = Math.Max(0.0, polyBox.min.x - (leftRafter.Org.x + 0.5 * rafterWidth));
                }
                if (rightRafter != null)
                {
                    rightGap = Math.Max(0.0, rightRafter.Org.x - 0.5 * rafterWidth - polyBox.max.x);
                }
                RayXYZ leftPacking = null;
                RayXYZ rightPacking = null;
                // Packing pieces start one rafter width above the box bottom and run the box depth
                // less two widths. Example: depth 1.2 and width 0.08 give a length of 1.04.
                double packingLength = holeBox.Depth - 2.0 * rafterWidth;
                double y = holeBox.min.y + rafterWidth;
                if (packingLength > 0.1)
                {
                    if (leftGap > rafterWidth)
                    {
                        // Placed 0.05 rafter widths outside the polygon (1.196 in the example) and
                        // dropped if it crosses any replacement polygon.
                        leftPacking = new RayXYZ(withDir: false, new Vector3(polyBox.min.x - 0.05 * rafterWidth, y, 0.0), new Vector3(0.0, packingLength, 0.0));
                        if (this.IntersectsAnyPoly(leftPacking, replacementPolys))
                        {
                            leftPacking = null;
                        }
                    }
                    if (rightGap > rafterWidth)
                    {
                        rightPacking = new RayXYZ(withDir: false, new Vector3(polyBox.max.x + 0.05 * rafterWidth, y, 0.0), new Vector3(0.0, packingLength, 0.0));
                        if (this.IntersectsAnyPoly(rightPacking, replacementPolys))
                        {
                            rightPacking = null;
                        }
                    }
                }
                RayXYZArray replacementAxes = new RayXYZArray();
                if (upperTrimmer != null)
                {
                    replacementAxes.Add(upperTrimmer);
                }
                if (lowerTrimmer != null)
                {
                    replacementAxes.Add(lowerTrimmer);
                }
                if (leftPacking != null)
                {
                    replacementAxes.Add(leftPacking);
                }
                if (rightPacking != null)
                {
                    replacementAxes.Add(rightPacking);
                }
                int trimmedCount = 0;
                // Each piece is intersected with every surface edge line, and the edge ray is
                // stored on each hit.
                foreach (RayXYZ ray in replacementAxes.Rays)
                {
                    Vector3List intersections = new Vector3List();
                    ae.DormerEdgeRef edges = null;
                    foreach (RayXYZ surfaceEdge in surfaceEdges.Rays)
                    {
                        Vector3 intersection = RayXYZ.InterSectionTwoLines(ray, surfaceEdge, 1E-08);
                        if (intersection != null)
                        {
                            intersection.Tag = surfaceEdge;
                            intersections.Add(intersection);
                        }
                    }
                    RayXYZ trimmed = null;
                    if (intersections.Count == 1)
                    {
                        // With one hit, if the piece starts inside the hit edge's surface in plan,
                        // the part from the start to the hit is kept, with the edge's cross
                        // reference at the end. Otherwise the part from the hit to the end is
                        // kept, with the cross reference at the start.
                        if (new Poly2(((intersections[0].Tag as RayXYZ).Tag as CyRoofEdge).Info.ParentSurface, Util.AxisType.Z).IsPointInside(new Vector2(ray.Org), true, false))
                        {
                            CyRoofEdge roofEdge = (intersections[0].Tag as RayXYZ).Tag as CyRoofEdge;
                            edges = new ae.DormerEdgeRef(null, roofEdge.Info.CrossReference);
                            trimmed = new RayXYZ(ray.Org, intersections[0]);
                        }
                        else
                        {
                            edges = new ae.DormerEdgeRef(((intersections[0].Tag as RayXYZ).Tag as CyRoofEdge).Info.CrossReference, null);
                            trimmed = new RayXYZ(intersections[0], ray.End);
                        }
                        // The piece is changed in place only when the kept part is longer than
                        // 0.3. Pieces with no hits or more than two keep their original axis and
                        // get no edge reference.
                        if (trimmed.Dir.Length > 0.3)
                        {
                            ray.CopyValuesFrom(trimmed);
                            ray.Tag = edges;
                            trimmedCount++;
                        }
                    }
                    else if (intersections.Count == 2)
                    {
                        // With two hits, the part between them is kept, with the first hit's edge
                        // at the start.
                        trimmed = new RayXYZ(intersections[0], intersections[1]);
                        if (trimmed.Dir.Length > 0.3)
                        {
                            RayXYZ firstEdgeRay = intersections[0].Tag as RayXYZ;
                            RayXYZ secondEdgeRay = intersections[1].Tag as RayXYZ;
                            CyRoofEdge firstEdge = firstEdgeRay.Tag as CyRoofEdge;
                            CyRoofEdge secondEdge = secondEdgeRay.Tag as CyRoofEdge;
                            edges = new ae.DormerEdgeRef(firstEdge.Info.CrossReference, secondEdge.Info.CrossReference);
                            ray.CopyValuesFrom(trimmed);
                            ray.Tag = edges;
                            trimmedCount++;
                        }
                    }
                }
                // Built after trimming, because the beams use the same axis objects that
                // CopyValuesFrom has just changed.
                NcNode upperTrimmerNode = this.CreateReplacementBeam(strTrimmerJoist, replacementNode, upperTrimmer, size, 10023);
                NcNode lowerTrimmerNode = this.CreateReplacementBeam(strTrimmerJoist, replacementNode, lowerTrimmer, size, 10023);
                NcNode leftPackingNode = this.CreateReplacementBeam(strPackingPiece, replacementNode, leftPacking, size, 10022);
                NcNode rightPackingNode = this.CreateReplacementBeam(strPackingPiece, replacementNode, rightPacking, size, 10022);
                NcBaseObjCollection beams = new NcBaseObjCollection();
                if (upperTrimmerNode != null)
                {
                    beams.Add(upperTrimmerNode);
                }
                if (lowerTrimmerNode != null)
                {
                    beams.Add(lowerTrimmerNode);
                }
                if (leftPackingNode != null)
                {
                    beams.Add(leftPackingNode);
                }
                if (rightPackingNode != null)
                {
                    beams.Add(rightPackingNode);
                }
                // Untrimmed pieces have no edge reference on their axis and get no edge cuts. For
                // each surface edge, the pieces that name its cross reference are gathered once
                // each and cut through PlaceEdgeCuts; a failure on one edge is logged and the loop
                // continues.
                if (trimmedCount > 0)
                {
                    foreach (RayXYZ surfaceEdge in surfaceEdges.Rays)
                    {
                        try
                        {
                            CyRoofEdge crossEdge = (surfaceEdge.Tag as CyRoofEdge).Info.CrossReference;
                            NcBaseObjCollection edgeBeams = new NcBaseObjCollection();
                            foreach (NcNode item in beams)
                            {
                                ae.DormerEdgeRef beamEdges = (item.Tag as RayXYZ).Tag as ae.DormerEdgeRef;
                                if (beamEdges != null && (crossEdge.Equals((object)beamEdges.mEdgeOnBegin) || crossEdge.Equals((object)beamEdges.mEdgeOnEnd)))
                                {
                                    bool found = false;
                                    foreach (NcNode added in edgeBeams)
                                    {
                                        if (item.Equals(added))
                                        {
                                            found = true;
                                            break;
                                        }
                                    }
                                    if (!found)
                                    {
                                        edgeBeams.Add(item);
                                    }
                                }
                            }
                            if (edgeBeams.Count > 0)
                            {
                                this.PlaceEdgeCuts(roofCrease, crossEdge, edgeBeams);
                            }
                        }
                        catch (Exception e)
                        {
                            Logging.Log(this, e);
                        }
                    }
                }
                return true;
            }
            catch (Exception e2)
            {
                Logging.Log(this, e2);
                return false;
            }
        }

        /// <summary>
        /// Handles roof window openings for one crease. Returns true when there are no windows and
        /// false when the crease's surfaces hold no window holes. It gathers the window holes with
        /// their replacement polygons, the crease's rafter axes and all surface edges in
        /// crease-local coordinates, then builds each hole's replacement pieces; failures for
        /// single holes are not reported.
        /// </summary>
        private bool CreateWindowReplacements(RoofCrease roofCrease, ref NcNode parent)
        {
            try
            {
                if (roofCrease.RoofWindowList == null || roofCrease.RoofWindowList.Count < 1)
                {
                    return true;
                }
                Matrix34 matrix = Matrix34.Invert(roofCrease.GetMatrix());
                Poly3List surfaces = new Poly3List();
                // Fills surfaces with the crease's roof surfaces in the local frame given by the
                // inverse matrix.
                ae.RafterGroup.GetRoofSurfaces(matrix, roofCrease, surfaces);
                Poly3List holes = new Poly3List();
                Poly2List replacementPolys = new Poly2List();
                foreach (Poly3 item in surfaces)
                {
                    CyRoofSurface roofSurface = item as CyRoofSurface;
                    if (roofSurface.Holes == null)
                    {
                        continue;
                    }
                    foreach (Poly3 holeItem in roofSurface.Holes)
                    {
                        CyRoofSurface hole = holeItem as CyRoofSurface;
                        BaseRoofWindow roofWindow = ((Poly3W)hole).Tag as BaseRoofWindow;
                        if (roofWindow != null)
                        {
                            holes.Add(hole);
                            // The hole and its polygon are added together, so they share an index.
                            replacementPolys.Add(new Poly2(roofCrease.GetReplacementPoly(null, matrix, roofWindow), Util.AxisType.Z));
                        }
                    }
                }
                if (holes.Count < 1)
                {
                    return false;
                }
                // Local copies of the rafter axes that keep their Tags; the originals are not
                // changed.
                RayXYZArray rafterAxes = new RayXYZArray();
                foreach (RayXYZ ray in roofCrease.RafterAxisField.Rays)
                {
                    rafterAxes.Add(new RayXYZ(withDir: false, matrix.MultPoint(ray.Org), matrix.MultNormalNotNormalize(ray.Dir), ray.Tag));
                }
                // Every surface edge, used as trimming lines for all holes.
                RayXYZArray surfaceEdges = new RayXYZArray();
                foreach (Poly3 item in surfaces)
                {
                    CyRoofSurface roofSurface = item as CyRoofSurface;
                    surfaceEdges.AddRange(roofSurface.GetEdges(getDir: false));
                }
                for (int i = 0; i < holes.Count; i++)
                {
                    this.CreateWindowReplacement(roofCrease, matrix, rafterAxes, i, holes, replacementPolys, surfaceEdges, ref parent);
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
        /// Cuts a polyline of points to the crease outline of the axis's surface, which is read
        /// from the axis direction's Tag. The first segment that hits an outline edge starts the
        /// result at that hit, the next such segment ends it there, and the points between are
        /// kept; with only one hit, the result runs to the last point. Each hit carries the outline
        /// edge ray as Tag. Returns true with the list unchanged when nothing is hit, and false
        /// without a surface or when fewer than two points remain.
        /// </summary>
        private bool TrimToCrease(RayXYZ rafterAxis, ref Vector3List points)
        {
            try
            {
                CyRoofSurface roofSurface = rafterAxis.Dir.Tag as CyRoofSurface;
                if (roofSurface == null)
                {
                    return false;
                }
                RayXYZArray edges = roofSurface.Crease.GetEdges(getDir: false);
                int segmentCount = points.Count - 1;
                int firstIndex = -1;
                int secondIndex = -1;
                Vector3 firstHit = null;
                Vector3 secondHit = null;
                for (int i = 0; i < segmentCount; i++)
                {
                    RayXYZ segment = new RayXYZ(withDir: true, points[i], points[i + 1]);
                    Vector3 hit = null;
                    // Only the first outline edge found for a segment is used. A third hitting
                    // segment stops the scan.
                    foreach (RayXYZ ray in edges.Rays)
                    {
                        hit = RayXYZ.InterSectionTwoLines(segment, ray, 0.0001, 1E-05);
                        if (hit != null)
                        {
                            hit.Tag = ray;
                            break;
                        }
                    }
                    if (hit != null)
                    {
                        if (firstHit == null)
                        {
                            firstHit = hit;
                            firstIndex = i;
                        }
                        else
                        {
                            if (!(secondHit == null))
                            {
                                break;
                            }
                            secondHit = hit;
                            secondIndex = i;
                        }
                    }
                }
                if (firstIndex < 0)
                {
                    return true;
                }
                // Example: points p0 to p4 with hits on segments 1 and 3 give [h1, p2, p3, h3]. A
                // hit lying on the next or previous point is not added a second time, and that end
                // then has no edge Tag.
                Vector3List trimmed = new Vector3List();
                for (int j = firstIndex; j < segmentCount; j++)
                {
                    if (j == firstIndex && firstHit.GetDistanceTo(points[j + 1]) > 0.0001)
                    {
                        trimmed.Add(firstHit);
                    }
                    if (secondIndex > firstIndex && j == secondIndex)
                    {
                        if (!(secondHit.GetDistanceTo(points[j]) > 0.0001))
                        {
                            break;
                        }
                        trimmed.Add(secondHit);
                        break;
                    }
                    trimmed.Add(points[j + 1]);
                }
                // The caller's list is replaced by the trimmed one.
                points = trimmed;
                return points.Count > 1;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return false;
            }
        }

        /// <summary>
        /// Builds one crease's rafters from its rafter axis field, then cuts them at each crease
        /// edge. Straight creases get rectangular beams; curved creases get a profile swept through
        /// points found on the crease's curve. A crease without an axis field is skipped with true.
        /// </summary>
        private bool CreateRafters(RoofCrease roofCrease, ref NcNode parent)
        {
            try
            {
                if (roofCrease.RafterAxisField == null)
                {
                    return true;
                }
                NcBaseObjCollection rafters = new NcBaseObjCollection();
                double woodWidth = roofCrease.GetWoodDimension(RoofComponentType.Rafter, retrieveHeight: false);
                double woodHeight = roofCrease.GetWoodDimension(RoofComponentType.Rafter, retrieveHeight: true);
                // On a straight crease, the slope and eaves directions are the crease frame's
                // local y and x.
                if (roofCrease.CreaseReference.CurvePoints == null)
                {
                    Vector3 slopeDir = roofCrease.GetMatrix().MultNormalNotNormalize(new Vector3(0.0, 1.0, 0.0));
                    Vector3 eavesDir = roofCrease.GetMatrix().MultNormalNotNormalize(new Vector3(1.0, 0.0, 0.0));
                    for (int i = 0; i < roofCrease.RafterAxisField.Count; i++)
                    {
                        RayXYZ axis = roofCrease.RafterAxisField.Item(i);
                        RayXYZ result = axis;
                        PlanePN cutPlane = null;
                        // An axis not parallel to the slope direction is raised and gets a cut
                        // parallel to the roof through its origin. The rise is where a vertical
                        // line, offset half the rafter width sideways in plan, meets the roof
                        // plane through the world origin, which is the plane's height change over
                        // half a width across the axis.
                        if (Util.Abs(Util.Abs(Vector3.DotProduct(Vector3.Normalize(axis.Dir), slopeDir)) - 1.0) > 1E-05)
                        {
                            PlanePN roofPlane = new PlanePN(new Vector3(), Vector3.CrossProduct(slopeDir, eavesDir));
                            Vector3 side = new Vector3(0.0 - axis.Dir.y, axis.Dir.x, 0.0);
                            side.Normalize();
                            Vector3 sidePoint = new RayXYZ(withDir: false, side * (0.5 * woodWidth), new Vector3(0.0, 0.0, 1.0)).InterSection(roofPlane);
                            result = (axis.Clone() as RayXYZ);
                            if (sidePoint != null)
                            {
                                result.Org.z += sidePoint.z;
                            }
                            cutPlane = new PlanePN(axis.Org, roofPlane.Normal);
                        }
                        // Only axes longer than 0.3 become rafters, with Typ 10006. The node keeps
                        // the original axis as Tag, while the raised copy shapes the beam.
                        if (axis.Dir.Length > 0.3)
                        {
                            NcNode ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strRafter"), result, eAxisPosture.eZHorizEdge, woodWidth, woodHeight, this.roofElement.MatRafter);
                            if (ncNode != null)
                            {
                                ncNode.Typ = 10006;
                                ncNode.Tag = axis;
                                axis.Org.Tag = ncNode;
                                rafters.Add(ncNode);
                                if (cutPlane != null)
                                {
                                    CncSaws.CNC_PlaceSawValleyHipRidge(ncNode, result.Org, cutPlane, null);
                                }
                            }
                        }
                    }
                }
                else
                {
                    // A curved crease writes its ridge type as eVertial into the model, which
                    // later reads of RafterRidgeType see.
                    roofCrease.RafterRidgeType = eRafterRidgeType.eVertial;
                    Matrix34 inverse = Matrix34.Invert(roofCrease.GetMatrix());
                    Vector3 sweepDir = roofCrease.CreaseReference.SweepVector.Normalized();
                    Vector3 localSweepDir = inverse.MultNormalNotNormalize(sweepDir);
                    double left = 0.0 - 0.5 * woodWidth;
                    double right = 0.5 * woodWidth;
                    double side = 1.0;
                    // side picks the rafter face to which the side plane is moved, opposite in
                    // sign to the sweep direction's local x.
                    if (localSweepDir.x > 1E-05)
                    {
                        side = -1.0;
                    }
                    Poly2 profile = new Poly2();
                    profile.Points.Add(new Vector2(left, 0.0));
                    profile.Points.Add(new Vector2(right, 0.0));
                    profile.Points.Add(new Vector2(right, 0.0 - woodHeight));
                    profile.Points.Add(new Vector2(left, 0.0 - woodHeight));
                    RayXYZArray sweepRays = new RayXYZArray();
                    foreach (Vector3 curvePoint in roofCrease.CreaseReference.CurvePoints)
                    {
                        sweepRays.Add(new RayXYZ(withDir: false, curvePoint, sweepDir));
                    }
                    int count = roofCrease.RafterAxisField.Count;
                    for (int j = 0; j < count; j++)
                    {
                        RayXYZ axis = roofCrease.RafterAxisField.Item(j);
                        // Each sweep ray is cut with the vertical plane through the rafter axis to
                        // give the rafter's path, which is then trimmed to the crease outline.
                        PlanePN axisPlane = new PlanePN(axis.Org, Vector3.Normalize(new Vector3(0.0 - axis.Dir.y, axis.Dir.x, 0.0)));
                        PlanePN sidePlane = new PlanePN(axisPlane);
                        sidePlane.InParallelDisplace(0.5 * woodWidth * side);
                        Vector3List points = new Vector3List();
                        foreach (RayXYZ ray in sweepRays.Rays)
                        {
                            points.Add(ray.InterSection(axisPlane));
                        }
                        if (!this.TrimToCrease(axis, ref points))
                        {
                            continue;
                        }
                        RayXYZ firstRay = sweepRays.Item(0);
                        Vector3 axisPoint = firstRay.InterSection(axisPlane);
                        // drop is how much higher the first sweep ray meets the side plane than
                        // the axis plane, and every path point is lowered by it. Example: heights
                        // 3.00 on the axis plane and 3.05 on the side plane lower all points by
                        // 0.05.
                        double drop = firstRay.InterSection(sidePlane).z - axisPoint.z;
                        foreach (Vector3 item in points)
                        {
                            item.z -= drop;
                        }
                        // The length test uses the original axis, before it is rewritten below.
                        if (!(axis.Dir.Length > 0.3))
                        {
                            continue;
                        }
                        Vector3 start = new Vector3(points[0]);
                        Vector3 end = new Vector3(points[points.Count - 1]);
                        Matrix34 beamMatrix = Matrix34.FromTwoPoints(start, end);
                        double length = start.GetDistanceTo(end);
                        NcNode ncNode = parent.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strRafter"), beamMatrix, length, points, profile, this.roofElement.MatRafter);
                        if (ncNode == null)
                        {
                            continue;
                        }
                        CyRoofEdge startEdge = null;
                        CyRoofEdge endEdge = null;
                        // The trimmed ends carry crease edge rays from TrimToCrease, and their
                        // edges become the rafter's edge reference.
                        RayXYZ startRay = points[0].Tag as RayXYZ;
                        RayXYZ endRay = points[points.Count - 1].Tag as RayXYZ;
                        if (startRay != null)
                        {
                            startEdge = (startRay.Tag as CyRoofEdge);
                        }
                        if (endRay != null)
                        {
                            endEdge = (endRay.Tag as CyRoofEdge);
                        }
                        // The axis in RafterAxisField is rewritten in place to the ends of the
                        // trimmed path.
                        axis.Org.CopyValuesFrom(start);
                        axis.Dir.CopyValuesFrom(end - start);
                        axis.Tag = new ae.DormerEdgeRef(startEdge, endEdge);
                        ncNode.Tag = axis;
                        axis.Org.Tag = ncNode;
                        rafters.Add(ncNode);
                    }
                }
                // For each crease edge, every rafter whose edge reference names that edge at
                // either end is cut by PlaceEdgeCuts. An empty set is still passed.
                foreach (RayXYZ ray in roofCrease.CreaseReference.GetEdges(getDir: true).Rays)
                {
                    CyRoofEdge roofEdge = ray.Tag as CyRoofEdge;
                    NcBaseObjCollection edgeRafters = new NcBaseObjCollection();
                    foreach (NcNode item in rafters)
                    {
                        ae.DormerEdgeRef edges = ae.DormerEdgeRef.FromNode(item);
                        if (edges != null && ((Vector3)roofEdge == (Vector3)edges.mEdgeOnBegin || (Vector3)roofEdge == (Vector3)edges.mEdgeOnEnd))
                        {
                            edgeRafters.Add(item);
                        }
                    }
                    this.PlaceEdgeCuts(roofCrease, roofEdge, edgeRafters);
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
        /// Third pass: rafter layers and collar beams. Sections with an opposite section are
        /// grouped in pairs and the rest singly, and pair groups give the rafter pairs from which
        /// collar axes are derived. When the default crease uses rafters, every crease of every
        /// section then gets rafters and window pieces; when it uses collar beams, the collar axes
        /// become beams.
        /// </summary>
        private bool CreateRafterLayers(ref NcTree tree)
        {
            try
            {
                ae.RafterGroupList rafterGroups = new ae.RafterGroupList();
                RoofSectionList roofSections = roofElement.RoofProps.RoofSections;
                foreach (RoofSection roofSection in roofSections)
                {
                    if (roofSection.OppositeSection != null)
                    {
                        // A section whose pair already has a group is added to that group as an
                        // extra section, unless it is that group's mSec2.
                        ae.RafterGroup existing = rafterGroups.IsExistObjWithSameSection(roofSection, roofSection.OppositeSection);
                        if (existing == null)
                        {
                            rafterGroups.Add(roofSection, roofSection.OppositeSection);
                        }
                        else
                        {
                            ae.SectionPairRafterGroup pairGroup = existing as ae.SectionPairRafterGroup;
                            if (pairGroup != null && !roofSection.Equals(pairGroup.mSec2))
                            {
                                pairGroup.AddExtSection(roofSection);
                            }
                        }
                    }
                }
                // Sections without an opposite section get a group of their own.
                foreach (RoofSection roofSection in roofSections)
                {
                    if (roofSection.OppositeSection == null)
                    {
                        rafterGroups.Add((ae.RafterGroup)new ae.SectionRafterGroup(roofSection));
                    }
                }
                RoofCrease defaultCrease = roofElement.RoofProps.DefaultCrease;
                ae.RafterPairList rafterAxes = new ae.RafterPairList();
                RayXYZArray collarAxes = new RayXYZArray();
                // One collar template, built from the default crease, serves every pair.
                TemplateCollarBeam templateCollarBeam = new TemplateCollarBeam();
                templateCollarBeam.UpHeight = defaultCrease.CollarBeamHeightBE;
                templateCollarBeam.Height = defaultCrease.GetWoodDimension(RoofComponentType.CollarBeam, retrieveHeight: true);
                templateCollarBeam.Width = defaultCrease.GetWoodDimension(RoofComponentType.CollarBeam, retrieveHeight: false);
                // Collar axes come only from pair groups, and those groups are handled first.
                foreach (ae.RafterGroup item in rafterGroups)
                {
                    if (item is ae.SectionPairRafterGroup)
                    {
                        ae.RafterPairList axes = item.RafterComputeAxisArray();
                        rafterAxes.AddRange(axes);
                        this.AddCollarBeamAxes(templateCollarBeam, axes, ref collarAxes);
                    }
                }
                foreach (ae.RafterGroup item in rafterGroups)
                {
                    if (!(item is ae.SectionPairRafterGroup))
                    {
                        rafterAxes.AddRange(item.RafterComputeAxisArray());
                    }
                }
                // Parent node for rafters, window pieces and collars.
                NcNode ncNode = tree.Root.CreateLogicalNode("Sparrenlagen");
                if (defaultCrease.IsComponentUsed(RoofComponentType.Rafter))
                {
                    foreach (RoofSection roofSection in roofElement.RoofProps.RoofSections)
                    {
                        foreach (RoofCrease item in roofSection.RoofCreases)
                        {
                            this.CreateRafters(item, ref ncNode);
                            this.CreateWindowReplacements(item, ref ncNode);
                        }
                    }
                }
                if (defaultCrease.IsComponentUsed(RoofComponentType.CollarBeam))
                {
                    // ClearOutsideCollars may change the shared list before any beam is built from
                    // it.
                    roofElement.ClearOutsideCollars(ref collarAxes);
                    for (int i = 0; i < collarAxes.Count; i++)
                    {
                        RayXYZ axis = collarAxes.Item(i);
                        // Collar beams get Typ 10010 and keep their axis as Tag.
                        NcNode collarNode = ncNode.CreateBeamNode(addToTree: true, ResourceHelper.GetString("strCollar"), axis, eAxisPosture.eZHorizEdge, templateCollarBeam.Width, templateCollarBeam.Height, roofElement.MatRafter);
                        if (collarNode != null)
                        {
                            collarNode.Typ = 10010;
                            collarNode.Tag = axis;
                            // Each collar is cut by its two Tag planes, with reference points half
                            // its length before its start and half its length beyond its end.
                            // Example: a collar 4 long uses points at -2 and 6 along its axis.
                            ae.DormerCutPlaneInfo planes = axis.Tag as ae.DormerCutPlaneInfo;
                            if (planes != null)
                            {
                                Vector3 referenceAxisOrg = axis.Org - axis.Dir * 0.5;
                                CncSaws.CNC_PlaceSaw(collarNode, referenceAxisOrg, planes.mPlane1, null, 0.0, addCut: true);
                                Vector3 referenceAxisOrg2 = axis.Org + axis.Dir * 1.5;
                                CncSaws.CNC_PlaceSaw(collarNode, referenceAxisOrg2, planes.mPlane2, null, 0.0, addCut: true);
                            }
                        }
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
