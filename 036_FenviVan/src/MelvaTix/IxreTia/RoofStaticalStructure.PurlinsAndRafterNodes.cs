/*
 * Builds and trims the beam nodes for rafters and purlins on a roof, then cuts their ends with
 * saws and ridge laps. FixPartPurlins runs the trimming pipeline: it gathers axes from every roof
 * section, removes overlaps, refreshes each crease's projection rays, clips the purlins, then saws
 * the purlin ends where they meet other axes and where they meet verge edges. Each axis ray
 * carries an info object in its Tag, which receives the created node, beam matrix and edge
 * references, and each created node's Tag points back to its ray. Most methods catch and log their
 * exceptions instead of throwing them.
 */
using System;
using System.Collections.Generic;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints;

namespace FenviVan.MelvaTix.IxreTia
{
    using System.Linq;
    using Torvolio.CaltaRa.Elements.Roof;
    using Torvolio.CyCore;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyNcStruct;
    using Torvolio.CyNcStruct.CAM;
    using Torvolio.CyNcStruct.CAM;
    using Torvolio.CyNcStruct.Lib3D;
    using Torvolio.CyRoof;
    using Torvolio.PrilaZo;
    using GeoTools;
    using Elements.Roof;
    using ResourceHelper = FenviVan.MelvaTix.ResourceHelper;

    public partial class RoofStaticalStructure
    {
        #region Private methods

        /// <summary>
        /// 截断 相关相交Collins rafter ends
        /// </summary>
        private void TrimRafterEndsInCrease(RayXYZArray purlins)
        {
            // A single try wraps the whole loop, so an exception on one purlin skips every purlin
            // after it.
            try
            {
                foreach (RayXYZ purlin in purlins.Rays)
                {
                    // Despite its name, this holds the ray's end point. It is tested against the
                    // start of the axis jointed at the end.
                    var purlinBegin = purlin.End;
                    var axle = purlin.Tag as ab.PurlinInfo;
                    var zChanged = false;
                    // The stored begin joint only counts if its end lies within 0.001 of this
                    // purlin's origin. Otherwise a replacement is searched among all purlins at
                    // that point.
                    var rectEdge = axle.jointedAxisBegin;
                    if (rectEdge != null)
                    {
                        if (purlin.Org.GetDistanceTo(rectEdge.End) > 0.001) // 允许测地误差存在。
                        {
                            rectEdge = FindAxisNearPoint(2, 0.001, purlin.Org, purlin, purlins);
                        }

                        if (rectEdge != null && purlin.Org.GetDistanceTo(rectEdge.End) < 0.001)
                        {
                            // The z component of the cross product of the two unit plan directions
                            // is the signed sine of the angle between them. Example: purlin
                            // (1,0,0) and joint (0,1,0) give z = 1, so a saw goes on the back page
                            // at end 0. Near-parallel pairs with |z| ≤ 0.001 get no saw.
                            var res = (Vector3.CrossProduct(purlin.Dir.Normalized(), rectEdge.Dir.Normalized()));
                            if (Math.Abs(res.z) > 0.001)
                            {
                                if (res.z > 0.001)
                                {
                                    PlaceSawOnPage(eRefPageTyp.eBack, purlin, 0, rectEdge, ref zChanged);
                                }
                                else
                                {
                                    PlaceSawOnPage(eRefPageTyp.eFront, purlin, 0, rectEdge, ref zChanged);
                                }
                            }
                        }
                    }
                    // At the end joint the page choice is mirrored: a positive z picks the front
                    // page at end 1, where the begin joint picked the back page.
                    rectEdge = axle.jointedAxisEnd;
                    if (rectEdge != null)
                    {
                        if (purlinBegin.GetDistanceTo(rectEdge.Org) > 0.001) // 允许测地误差存在。
                        {
                            rectEdge = FindAxisNearPoint(1, 0.001, purlinBegin, purlin, purlins);
                        }

                        if (rectEdge != null && purlinBegin.GetDistanceTo(rectEdge.Org) < 0.001)
                        {
                            var res = (Vector3.CrossProduct(purlin.Dir.Normalized(), rectEdge.Dir.Normalized()));
                            if (Math.Abs(res.z) > 0.001)
                            {
                                if (res.z > 0.001)
                                {
                                    PlaceSawOnPage(eRefPageTyp.eFront, purlin, 1, rectEdge, ref zChanged);
                                }
                                else
                                {
                                    PlaceSawOnPage(eRefPageTyp.eBack, purlin, 1, rectEdge, ref zChanged);
                                }
                            }
                        }
                    }

                    // The solid is rebuilt once per purlin, after both ends are handled, and only
                    // when a saw reported a change through zChanged.
                    if (zChanged && axle.nodeElementRef != null)
                    {
                        axle.nodeElementRef.ConstructSolidGeometry();
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// fixing間柱架構的問題
        /// </summary>
        private void TrimRafterEndsWithBoarder(RayXYZArray purlins)
        {
            try
            {
                // Only purlins whose info tag is a CreasePieceRef and that already have a node
                // element are processed.
                foreach (RayXYZ purlin in purlins.Rays)
                {
                    var zChanged = false;
                    var axle = purlin.Tag as ab.PurlinInfo;
                    var edge = axle.tag as CreasePieceRef;
                    if (edge != null && axle.nodeElementRef != null)
                    {
                        // Only verge edges get a saw. Index 0 is the purlin's begin and 1 its end,
                        // matching the edge held on that side.
                        if (edge.mEdgeOnBegin != null && edge.mEdgeOnBegin.Info.TypeID == CyRoofEdgeInfo.EDGE_Verge)
                        {
                            PlaceSawOnEdge(purlin, 0, edge.mEdgeOnBegin, ref zChanged);
                        }
                        if (edge.mEdgeOnEnd != null && edge.mEdgeOnEnd.Info.TypeID == CyRoofEdgeInfo.EDGE_Verge)
                        {
                            PlaceSawOnEdge(purlin, 1, edge.mEdgeOnEnd, ref zChanged);
                        }

                        if (zChanged)
                        {
                            axle.nodeElementRef.ConstructSolidGeometry();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        internal bool FixPartPurlins()
        {
            try
            {
                var purlins = new RayXYZArray();

                // The true argument makes the search recursive, so nested sections contribute axes
                // too. CreateSectionAxes appends to the one shared purlins array.
                foreach (BaseRoofSection roofSection in roof.FindChildren(typeof (BaseRoofSection), true))
                {
                    var section = roofSection;
                    CreateSectionAxes(section, ref purlins);
                }
                // Overlapping axes are removed before any clipping, so each later step sees each
                // axis once.
                RemoveOverlappingAxes(purlins);

                // Every crease's projection rays are refreshed before the clipping and trimming
                // that follow.
                foreach (BaseRoofCrease crease in roof.FindChildren(typeof (BaseRoofCrease), true))
                {
                    crease.UpdateProjectRays();
                }

                // 裁剪 purlins 于 purlin holes。
                roof.ClippPurlins(purlins);

                // 截断 相关相交Collins rafter ends
                TrimRafterEndsInCrease(purlins);

                //fixing間柱架構的問題
                TrimRafterEndsWithBoarder(purlins);

                // Returns false only when one of these steps throws. The two trim methods log
                // their own exceptions and return normally.
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Uses a default collinearity tolerance of 0.001.
        /// </summary>
        internal RayXYZ FindJointedAxisOnCrease(RayXYZ joinedAxis, RayXYZArray raysToSelect)
        {
            return FindJointedAxisOnCrease(joinedAxis, raysToSelect, 1e-3);
        }

        /// <summary>
        /// Tests whether purlin lies on the infinite line of axle. It does not test whether the two
        /// segments overlap, so collinear but separate segments also match.
        /// </summary>
        internal bool _AxlAboutPurlin(RayXYZ axle, RayXYZ purlin, double delta)
        {
            // A ray equal to itself is never reported as its own joint.
            if (purlin.Equals(axle))
            {
                return false;
            }

            // Rejects non-parallel pairs. The directions are not normalized, so the 1e-4 bound on
            // the squared cross-product length scales with both ray lengths.
            var purlinXaxle = Vector3.CrossProduct(axle.Dir, purlin.Dir);
            if (Vector3.DotProduct(purlinXaxle, purlinXaxle) > 1e-4)
            {
                return false;
            }

            // Projects purlin.Org onto axle's line. Example: axle Org (0,0,0), Dir (2,0,0), purlin
            // Org (5,0.0005,0): dd = 10/4 = 2.5, the foot point is (5,0,0), the distance is
            // 0.0005, and this returns true for delta 0.001.
            var dd = Vector3.DotProduct(axle.Dir, (purlin.Org - axle.Org)) / axle.Dir.LengthSquared;
            var purlinSecPoint = axle.Org + (axle.Dir*dd);
            if (purlin.Org.GetDistanceTo(purlinSecPoint) < delta)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 通过此法可以找到和目标线段在一个空间线段上的线
        /// </summary>
        internal RayXYZ FindJointedAxisOnCrease(RayXYZ joinedAxis, RayXYZArray raysToSelect, double delta)
        {
            // With no candidates, or when none qualify, the result is null.
            if (raysToSelect == null)
            {
                return null;
            }

            // Returns the first collinear candidate in array order, not the nearest one.
            foreach (RayXYZ way in raysToSelect.Rays)
            {
                if (_AxlAboutPurlin(way, joinedAxis, delta))
                {
                    return way;
                }
            }
            return null;
        }

        /// <summary>
        /// Like FindJointedAxisOnCrease, but when lineAboutLine is true a candidate must also pass
        /// RayXYZ.LineAboutLine with the same tolerance.
        /// </summary>
        internal RayXYZ FindJointedAxisOnPurlin(RayXYZ joinedAxis, RayXYZArray raysToSelect, bool lineAboutLine,
                                                double delta)
        {
            if (raysToSelect == null)
            {
                return null;
            }

            foreach (RayXYZ rayAxis in raysToSelect.Rays)
            {
                if (_AxlAboutPurlin(rayAxis, joinedAxis, delta))
                {
                    if (!lineAboutLine || RayXYZ.LineAboutLine(rayAxis, joinedAxis, delta))
                    {
                        return rayAxis;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the highest z at which the plane through the origin, spanned by mat's X and Y
        /// directions, is met at the two side edges of a beam of this width centred on the origin.
        /// </summary>
        internal static double GetPurlinBevel(double width, Matrix34 mat, RayXYZ purlin)
        {
            Vector3 planeVy = mat.MultNormalNotNormalize(Vector3.unitY);
            Vector3 planeVx = mat.MultNormalNotNormalize(Vector3.unitX);
            Vector3 upDir = new Vector3(0, 0, 1);
            // When the purlin runs along the plane's Y direction, the plane has no cross slope
            // under it and the bevel is 0.
            if (Util.Abs(Util.Abs(Vector3.DotProduct(Vector3.Normalize(purlin.Dir), planeVy)) - 1.0) > 1e-5)
            {
                PlanePN plane = new PlanePN(new Vector3(), Vector3.CrossProduct(planeVy, planeVx));
                // Horizontal unit vector perpendicular to the purlin in plan. The two vertical
                // rays stand at plus and minus half the width along it.
                Vector3 axleVx = new Vector3(-purlin.Dir.y, purlin.Dir.x, 0);
                axleVx.Normalize();
                RayXYZ ray1 = new RayXYZ(false, axleVx * (0.5 * width), upDir);
                RayXYZ ray2 = new RayXYZ(false, axleVx * (-0.5 * width), upDir);
                Vector3 pt1 = ray1.InterSection(plane);
                Vector3 pt2 = ray2.InterSection(plane);
                if (pt1 != null)
                {
                    // Example: plane z = x·tan30°, purlin along y, width 0.1: the side rays at x =
                    // ±0.05 meet the plane at z = ±0.0289, so 0.0289 is returned.
                    return Util.Max(pt1.z, pt2.z);
                }
            }
            return 0.0;
        }

        /// <summary>
        /// For each purlin on this crease, raises its axis by the crease plane's cross slope over
        /// the beam width, as GetPurlinBevel does. It then creates a rafter beam node and, when the
        /// crease is cross-sloped, places a valley/hip/ridge saw on a plane parallel to the crease
        /// through the purlin origin.
        /// </summary>
        private void _Create_Purlin_Nodes(BaseRoofCrease crease, RayXYZArray purlins)
        {
            try
            {
                // CreaseMatrix must exist before its X and Y directions are read below.
                if (crease.CreaseMatrix == null)
                {
                    crease.UpdateCreaseMatrix();
                }

                var planeVy = crease.CreaseMatrix.MultNormalNotNormalize(new Vector3(0, 1, 0));
                var planeVx = crease.CreaseMatrix.MultNormalNotNormalize(new Vector3(1, 0, 0));
                var purlBevel = new Vector3(0, 0, 1);

                foreach (RayXYZ purlin in purlins.Rays)
                {
                    // The offset below is applied to beamAxis, and beamAxis, not purlin, defines
                    // the node's matrix and length.
                    var beamAxis = purlin.Clone() as RayXYZ;
                    var axle = purlin.Tag as ab.RafterBeamInfo;
                    var width = axle.parentBeam.CrossSectionWidth;
                    var height = axle.parentBeam.CrossSectionHeight;
                    PlanePN projPlane = null;
                    if (Util.Abs(Util.Abs(Vector3.DotProduct(Vector3.Normalize(purlin.Dir), planeVy)) - 1.0) > 1e-5)
                    {
                        PlanePN plane = new PlanePN(new Vector3(), Vector3.CrossProduct(planeVy, planeVx));

                        Vector3 axleVy = new Vector3(-purlin.Dir.y, purlin.Dir.x, 0);
                        axleVy.Normalize();

                        RayXYZ down = new RayXYZ(false, axleVy*(0.5*width), purlBevel);
                        RayXYZ up = new RayXYZ(false, axleVy*(-0.5*width), purlBevel);

                        Vector3 pt1 = down.InterSection(plane);
                        Vector3 pt2 = up.InterSection(plane);

                        if (pt1 != null)
                        {
                            double off = Util.Max(pt1.z, pt2.z);
                            // Lifts the axis origin by the higher side-edge intersection, so both
                            // top edges of the section reach the crease plane.
                            beamAxis.Org.z += off;
                        }
                        // Set only in the cross-sloped case. A null projPlane later means no saw
                        // is placed.
                        projPlane = new PlanePN(purlin.Org, plane.Normal);
                    }

                    // Axes no longer than the section height get no node.
                    if (beamAxis.Dir.Length > height)
                    {
                        Matrix34 mat2 = axle.parentBeam.GetMatrixFromAxis(beamAxis.Org, beamAxis.End);
                        axle.beamMat = mat2;

                        // A new NcTree is created for each node. The beam's length is the axis
                        // length.
                        NcNode node =
                            new NcTree().Root.CreateBeamNode(true,
                                ResourceHelper.GetString("strRafter"),
                                mat2, eAxisPosture.VERTICAL_SIDE, beamAxis.Dir.Length, width,
                                height, 1);
                        if (node != null)
                        {
                            node.Typ = 10006;
                            node.Tag = purlin;
                            axle.ncNode = node;

                            if (projPlane != null)
                            {
                                // The saw is placed at the raised origin against the plane through
                                // the unraised origin.
                                CncSaws.CNC_PlaceSawValleyHipRidge(node, beamAxis.Org, projPlane, null);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// 判断purlin首尾被collin截断情况，并保留非collin的部分
        /// </summary>
        private bool _UpdateWithCollins(RayXYZ purlin, ref Vector3List purlinPoints)
        {
            try
            {
                // Tags that are not RafterBeamInfo make the method return false, and the caller
                // then creates no rafter.
                var axle = purlin.Tag as ab.RafterBeamInfo;
                if (axle == null)
                    return false;
                // The crease edges are the lines that cut the profile. Each segment of the
                // polyline is tested against them in order.
                RayXYZArray collins = axle.parentSurface.Crease.GetEdges(false);


                int end = purlinPoints.Count - 1;
                int begin = -1;
                int lastend = -1;
                Vector3 beginPt = null;
                Vector3 endPt = null;
                // Each segment keeps only its first intersecting edge. The first hit becomes
                // beginPt and the second becomes endPt, so lastend is always greater than begin
                // when set. A third hit stops the scan.
                for (int i = 0; i < end; i++)
                {
                    RayXYZ purlinseg = new RayXYZ(true, purlinPoints[i], purlinPoints[i + 1]);

                    Vector3 p = null;
                    foreach (RayXYZ col in collins.Rays)
                    {
                        p = RayXYZ.InterSectionTwoLines(purlinseg, col, 0.0001, 1e-5);
                        if (p != null)
                        {
                            // The hit point remembers the crease edge it came from, and
                            // _Create_Rafter_Nodes reads it back through the Tag of the first and
                            // last points.
                            p.Tag = col;
                            break;
                        }
                    }
                    if (p != null)
                    {
                        if (beginPt == null)
                        {
                            beginPt = p;
                            begin = i;
                        }
                        else if (endPt == null)
                        {
                            endPt = p;
                            lastend = i;
                        }
                        else
                        {
                            break;
                        }
                    }
                }

                // With no intersection the points stay unchanged and the profile counts as usable.
                if (begin < 0)
                    return true;
                var newPoints = new Vector3List();
                // Example: points P0–P3, hits A on segment 0 and B on segment 2 give A, P1, P2, B.
                // With only one hit (lastend -1), every vertex after it is kept to the end.
                for (int i = begin; i < end; i++)
                {
                    if (i == begin)
                    {
                        // A hit within 0.0001 of the next vertex is dropped so the polyline gets
                        // no near-duplicate point. The kept list then starts at that vertex, which
                        // carries no edge Tag from this method.
                        if (beginPt.GetDistanceTo(purlinPoints[i + 1]) > 0.0001)
                            newPoints.Add(beginPt);
                    }
                    // At the segment of the second hit the far vertex is not added. The profile
                    // ends at endPt, or at vertex i when endPt coincides with it.
                    if (lastend > begin && i == lastend)
                    {
                        if (endPt.GetDistanceTo(purlinPoints[i]) > 0.0001)
                            newPoints.Add(endPt);
                        break;
                    }
                    newPoints.Add(purlinPoints[i + 1]);
                }

                // Replaces the caller's list through the ref parameter.
                purlinPoints = newPoints;

                // At least two points are needed to form a beam.
                return purlinPoints.Count > 1;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        private void _Create_Rafter_Nodes(BaseRoofCrease crease, RayXYZArray purlins)
        {
            try
            {
                // Forces the crease's rafter ridge type to Tan on the shared crease data before
                // any rafter is built.
                Crease creaseData = crease.CreaseProperties.Data;
                creaseData.RafterRidgeType = eRafterRidgeType.Tan;

                var mat = Matrix34.Invert(creaseData.GetMatrix());
                var dir = creaseData.CreaseReference.SweepVector.Normalized();
                var dirLocal = mat.MultNormalNotNormalize(dir);

                // projVOff picks which side face is used for the height correction, based on the
                // sign of the sweep direction's x in the crease's local frame.
                double projVOff = 1;
                if (dirLocal.x > 1e-5) {projVOff = -1;}
                RayXYZArray groudSections = new RayXYZArray();
                // One ray per crease curve point, running along the sweep direction. Cutting them
                // with a vertical plane gives the roof surface profile under a rafter.
                foreach (Vector3 p in creaseData.CreaseReference.CurvePoints)
                {
                    groudSections.Add(new RayXYZ(false, p, dir));
                }

                foreach (RayXYZ purlin in purlins.Rays)
                {
                    var axle = purlin.Tag as ab.RafterBeamInfo;
                    var width = axle.parentBeam.CrossSectionWidth;
                    var height = axle.parentBeam.CrossSectionHeight;
                    // A vertical plane containing the purlin: its normal is horizontal and
                    // perpendicular to the purlin in plan.
                    PlanePN projPlane = new PlanePN(purlin.Org, Vector3.Normalize(new Vector3(-purlin.Dir.y, purlin.Dir.x, 0)));
                    PlanePN projPlaneY = new PlanePN(projPlane);

                    // Shifted by half the width to one side face of the beam section.
                    projPlaneY.InParallelDisplace(0.5 * width * projVOff); // cross-section

                    var inter = new Vector3List();
                    foreach (RayXYZ ray in groudSections.Rays)
                    {
                        inter.Add(ray.InterSection(projPlane));
                    }

                    // Rafters whose profile is rejected by _UpdateWithCollins get no node.
                    if (_UpdateWithCollins(purlin, ref inter))
                    {
                        var purlinSec = groudSections.Item(0);
                        var groudSec = purlinSec.InterSection(projPlane);

                        // dy is the surface height at the side face minus the height at the centre
                        // plane, measured on the first section ray. Example: if the side face is
                        // 0.02 higher, dy = 0.02 and every profile point drops 0.02.
                        var dy = purlinSec.InterSection(projPlaneY).z - groudSec.z;


                        foreach (Vector3 pt in inter)
                        {
                            pt.z -= dy;
                        }
                        // The 0.3 threshold is checked against the purlin's direction length
                        // before the ray is rewritten below.
                        if (purlin.Dir.Length > 0.3)
                        {
                            var start = new Vector3(inter[0]);
                            var end = new Vector3(inter[inter.Count - 1]);
                            var mat2 = Matrix34.FromTwoPoints(start, end);
                            var w = start.GetDistanceTo(end);
                            NcNode node = new NcTree().Root.CreateBeamNode(true,
                                ResourceHelper.GetString("strRafter"),
                                mat2, w, inter, eAxisPosture.eTopMiddle, width, height, 0);
                            if (node != null)
                            {
                                // Each end point's Tag is the crease edge ray from
                                // _UpdateWithCollins, and that ray's Tag gives the roof edge at
                                // that end. Either edge may be null.
                                RayXYZ purlrx = inter[0].Tag as RayXYZ;
                                RayXYZ purlry = inter[inter.Count - 1].Tag as RayXYZ;
                                CyRoofEdge cx = null;
                                CyRoofEdge cy = null;
                                if (purlrx != null)
                                    cx = purlrx.Tag as CyRoofEdge;
                                if (purlry != null)
                                    cy = purlry.Tag as CyRoofEdge;

                                // The purlin ray is rewritten in place to span the trimmed,
                                // lowered profile from its first point to its last, so later steps
                                // see the rafter as built.
                                purlin.Org.CopyValuesFrom(start);
                                purlin.Dir.CopyValuesFrom(end - start);
                                axle.axisEdgeRefs = new CreasePieceRef(cx, cy);
                                axle.ncNode = node;
                                node.Tag = purlin;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        private void _Place_Saws_With_Normal_Height_On_Purlins(CyRoofEdge edge, NcBaseObjCollection nodes,
                                                               PlanePN projPlane, PlanePN projPlane2,
                                                               double height, double victHei)
        {
            RayXYZ axis = null;
            CreasePieceRef wallAxis = null;
            // Both cutting planes are copies raised by victHei, so the caller's planes are not
            // moved.
            PlanePN planeAdj = projPlane.Clone() as PlanePN;
            planeAdj.Point.z += victHei; //normal upward
            PlanePN planeAdj2 = null;
            if (projPlane2 != null)
            {
                planeAdj2 = projPlane2.Clone() as PlanePN;
                planeAdj2.Point.z += victHei; //normal upward
            }
            // Nodes that CreasePieceRef.FromNode cannot resolve are skipped.
            foreach (NcNode axleNode in nodes)
            {
                if (!CreasePieceRef.FromNode(axleNode, out axis, out wallAxis))
                    continue;

                Vector3 pt = null;
                // Only nodes whose begin or end edge is this edge are sawn. The reference point
                // lies 10 units beyond that end of the axis, outside the beam.
                if (edge == wallAxis.mEdgeOnBegin)
                {
                    pt = new Vector3(axis.Org - Vector3.Normalize(axis.Dir)*10.0);
                }
                else if (edge == wallAxis.mEdgeOnEnd)
                {
                    pt = new Vector3(axis.Org + axis.Dir + Vector3.Normalize(axis.Dir)*10.0);
                }
                else continue;
                // The reference point is raised by the same victHei as the planes.
                pt.z += victHei;
                CncSaws.CNC_PlaceSaw(axleNode, pt, planeAdj, planeAdj2, height, true);
            }
        }

        /// <summary>
        /// Finds the NC node attached to an edge. It checks the edge's own info first, then the
        /// neighbour edge's info, and returns null on any missing link or exception.
        /// </summary>
        internal static NcNode GetPitchFacedEdge(CyRoofEdge edge)
        {
            try
            {
                if (edge == null)
                {
                    return null;
                }

                CyRoofEdgeInfo info = edge.Info;
                if (info == null)
                {
                    return null;
                }

                if (info.NcComponent is NcNode tile)
                {
                    return tile;
                }

                var edgel = info.NeighbourEdge;
                if (edgel == null)
                {
                    return null;
                }
                info = edgel.Info;
                if (info == null)
                {
                    return null;
                }

                if (info.NcComponent is NcNode node)
                {
                    return node;
                }

                return null;
            }
            catch (Exception ex)
            {
                // Static, so the log gets no owner object.
                Logging.Log(null, ex);
                return null;
            }
        }

        private void _Place_Saws_With_PitchAngle_On_Purlins(Crease crease, CyRoofEdge edge, NcBaseObjCollection nodes, double victHei)
        {
            try
            {
                // Working copy of the nodes. Nodes that receive a ridge lap are removed, and those
                // left get a plain saw at the end.
                NcBaseObjCollection paraNodes = new NcBaseObjCollection();
                foreach (NcBaseObj axleNode in nodes)
                {
                    paraNodes.Add(axleNode);
                }
                var info = edge.Info;
                var surface = info.NeighbourSurface;
                // Without a neighbouring surface across this edge, no cut of either kind is made.
                if (surface == null) return;

                double distToCutJoint = 0;
                Crease opposCrease = surface.Crease.CreaseDataReference as Crease;
                var roofShape = this.roof as FenviVan.MelvaTix.Elements.Roof.BaseRoofShape;
                // Looks up the crease on the other side of the edge, whose rafter rays are the
                // candidates for opposing rafters.
                roofShape.FindRoofCrease(crease.BaseObjectReference);
                var cRayS = roofShape.FindRoofCrease(opposCrease.BaseObjectReference);

                // The cutting plane is the neighbouring surface's plane through its first point,
                // raised by victHei.
                var edgeNorm = new Vector3((info.NeighbourSurface as Poly3).GetPolygonPlane().Normal);
                PlanePN projPlane = new PlanePN(new Vector3((info.NeighbourSurface as Poly3).Points[0]), edgeNorm);
                projPlane.Point.z += victHei;

                // Both angles are turned from radians to degrees for the lap parameters. Example:
                // a pitch of 0.5236 rad gives 30°.
                double withPitchAngle = crease.Pitch * 180.0 / (Math.PI);
                double edgeAngle =
                    GeoMath.GetAngleToXYPlaneFromNormalVector(projPlane.Normal) * 180.0 / (Math.PI);

                // A copy of the opposite crease's rays, so removing matched rays here leaves the
                // crease's own list intact.
                var cRaysJoint = new RayXYZArray();
                cRaysJoint.Rays.AddRange(cRayS.cRays.Rays);

                var maxCutDist = 0.001;

                foreach (NcNode n in nodes)
                {
                    try
                    {
                        var wallLoc = n.Tag as RayXYZ;
                        RayXYZ joinRay = null;
                        // A vertical plane containing the rafter's plan direction. An opposing
                        // rafter matches when both of its ends lie within 0.001 of this plane,
                        // meaning it lies in the same vertical plane.
                        var wallProjPlane = new PlanePN(wallLoc.Org.Clone() as Vector3,
                            Vector3.Normalize(new Vector3(-wallLoc.Dir.y, wallLoc.Dir.x, 0)));
                        foreach (RayXYZ cRay in cRaysJoint.Rays)
                        {
                            if (wallProjPlane.DistanceToPointAbs(cRay.Org) < maxCutDist 
                                && wallProjPlane.DistanceToPointAbs(cRay.End) < maxCutDist)
                            {
                                joinRay = cRay;
                                // Removing the matched ray stops it from pairing with a second
                                // rafter. Breaking out right after the removal keeps the foreach
                                // valid.
                                cRaysJoint.Rays.Remove(cRay);
                                break;
                            }
                        }
                        if (joinRay == null) continue;

                        var hitP2D0 = (wallLoc.InterSection(projPlane));
                        // The saw is requested here, not placed. Its local position and side are
                        // reused as the lap's length and location.
                        var saw2D0 = n.CNC_RequestSaw(hitP2D0, projPlane, null, 0, CncSaws.eVCutTyp.automatic);

                        var paraSaw = saw2D0 as CncSaws.ParaBaseSaw;
                        // Nodes without a parametric saw stay in paraNodes and get the plain saw.
                        if (paraSaw == null) continue;
                        var parentBeam = (wallLoc.Tag as ab.RafterBeamInfo).parentBeam;
                        var otherParentBeam = (joinRay.Tag as ab.RafterBeamInfo).parentBeam;

                        // The house length comes from the opposing beam's height, the bevel from
                        // this crease's pitch, and the opposite pitch from the neighbouring
                        // surface's slope.
                        var ridgeArgs = new ParaRidgeLap();
                        ridgeArgs.Length = paraSaw.locPt.x;
                        ridgeArgs.dHouseLength = otherParentBeam.NcBeamProperties.Height;
                        ridgeArgs.dBevel = withPitchAngle;
                        ridgeArgs.dOppPitch = edgeAngle;
                        ridgeArgs.dBackCut = crease.RafterRidgeCutProjection;
                        ridgeArgs.dDrillDia = 0;
                        ridgeArgs.iLocation = paraSaw.RL;
                        ridgeArgs.refPage = eRefPageTyp.Top;

                        var mo = ridgeArgs.New_CNC();
                        // A node counts as lapped only when placement returns a handle. Failed
                        // nodes still get the plain saw below.
                        var nodeHdl = n.CNC_PlaceMachineOperation(mo, ridgeArgs.locPt);
                        if (nodeHdl != null)
                        {
                            paraNodes.Remove(n);
                        }
                    }
                    catch { System.Diagnostics.Trace.WriteLine("no rafter info !"); }
                }

                // The remaining nodes are sawn flat on the unraised plane with a height of 0,
                // since distToCutJoint stays 0.
                _Place_Saws_With_Normal_Height_On_Purlins(edge, paraNodes, projPlane, null,
                    distToCutJoint, 0);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        #endregion
    }
}
