/*
 * Builds facade grid elements over facade walls: each FacadeWall in the document is grouped with
 * the walls whose side face lies in the same plane, and each group gets one grid element. For a
 * group, CreateWallsInPlanePolys unites the side faces into outline polygons with their openings,
 * and GetContours shifts them toward the opposite side face. AdjustBorder then stretches their
 * left and right edges to the lines of walls meeting at the ends. DrawFacadeElement creates or
 * updates the element and inserts it with one undo entry, and each wall's GridGuid links it to the
 * element. Geometry steps rotate contours about the Z axis by the wall direction angle and rotate
 * them back, so each step hands on document coordinates.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using BBox3 = Torvolio.CyMath.Geo3D.BBox3;

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
    public class FacadeManager
    {
        /// <summary>
        /// Runs in two passes: all facade walls are grouped first, then each group becomes one grid
        /// element. Grouping first lets a wall already found in an earlier group be skipped instead
        /// of starting a second element. onlyCreated is passed on, so groups whose walls already
        /// point to a grid element can be left as they are.
        /// </summary>
        public static void BuildFacadeElements(Document doc, bool onlyCreated)
        {
            var facadeWalls = AECManager.GetEnvironment(doc).GetObjects(Model.ObjectSearchScope.Document, null, typeof(FacadeWall));
            var facadeItems = new List<List<WallSideData>>();
            foreach (var wall in facadeWalls)
            {
                // Objects that are not FacadeWall are skipped before the cast.
                if (wall is FacadeWall)
                    GetFacadeFront(facadeItems, (FacadeWall)wall, doc);
            }
            for (int wIndex = 0; wIndex < facadeItems.Count; wIndex++)
            {
                double distance;
                Poly3ExList contours = GetContours(facadeItems[wIndex], out distance);

                DrawFacadeElement(contours, facadeItems[wIndex], doc, onlyCreated);
            }
        }

        /// <summary>
        /// Expects a non-empty group with a FacadeWall first, and non-empty merged contours and
        /// opposite face, since index 0 is read from each. The first wall decides the face: side 2
        /// when side 0 is outside, otherwise side 0, while cfgw takes the other of the two sides.
        /// </summary>
        public static Poly3ExList GetContours(List<WallSideData> facadeItems, out Double distance)
        {
            FacadeWall wall = (FacadeWall)facadeItems[0].Wall;
            Poly3ExList contours = CreateWallsInPlanePolys(facadeItems, (wall.WallSides[0].IsOutside() ? 2 : 0));
            Poly3ExList cfgw = wall.GetWallSideFacePolys(wall.WallSides[0].IsOutside() ? 0 : 2, 0, false);

            #region rotate_to_new_direction

            // Both polygon lists are rotated about the Z axis through the origin by the wall
            // direction angle, and the gap between the faces is then measured along y in that
            // frame.
            contours.Rotate(new Vector3(0.0, 0.0, 0.0), new Vector3(0.0, 0.0, 1.0), wall.Direction.Angle);
            cfgw.Rotate(new Vector3(0.0, 0.0, 0.0), new Vector3(0.0, 0.0, 1.0), wall.Direction.Angle);

            #endregion

            #region adjust_for_no_parent_inside

            BBox3 bounds = contours[0].GetBBox();
            // yDiff is the offset between the lowest y of the opposite face and of the first
            // contour; e.g. a minimum y of 2.0 for the face and 1.7 for the contour gives 0.3, and
            // every contour moves up by 0.3.
            Double yDiff = cfgw[0].GetBBox().min.y - bounds.min.y;
            contours.Translate(new Vector3(0.0, yDiff, 0.0));

            #endregion

            #region adjust_for_wall_center_line_position

            // Only contours are rotated back, because cfgw is needed only for the shift above.
            contours.Rotate(new Vector3(0.0, 0.0, 0.0), new Vector3(0.0, 0.0, 1.0), (-wall.Direction.Angle));
            Line2 wallCenterLine = new Line2(wall.CenterLine);
            BBox3 bbox3 = contours.GetBBox();
            distance = wallCenterLine.GetDistanceTo(new Vector2(bbox3.min));
            // The out distance ends as half the face offset, so a yDiff of 0.3 returns 0.15.
            distance = yDiff / 2;

            #endregion

            return contours;
        }

        public static void GetFacadeFront(List<List<WallSideData>> facadeItems, FacadeWall facadeWall, Document doc)
        {
            // A wall already in a group is skipped, so each coplanar group is built only once,
            // from the first of its walls found. A wall without solids (of zero length) has no
            // faces and joins no group, as in GetWallsInPlane.
            bool listed = false;
            foreach (var items in facadeItems)
            {
                if (isWallListed(items, facadeWall.ObjectGuid))
                {
                    listed = true;
                    break;
                }
            }
            if (listed || facadeWall.Solids.Count == 0)
                return;

            // The face compared is side 2 when side 0 is outside, otherwise side 0, the same
            // choice GetContours makes; the plane of its first polygon becomes the reference for
            // the group.
            Poly3ExList sidePolys = facadeWall.GetWallSideFacePolys(facadeWall.WallSides[0].IsOutside() ? 2 : 0, 0, false);
            if (sidePolys.Count > 0)
            {
                var wallsInPlane = new List<WallSideData>();
                // ignoreOpposite is true, so every wall added here is recorded with front false;
                // facadeWall is the reference wall, so it and the walls it intersects join on a
                // plane match alone.
                GetWallsInPlane(wallsInPlane, doc, sidePolys[0].GetPolygonPlane(), typeof(FacadeWall), true, facadeWall);
                // Only groups holding at least one wall are kept.
                if (wallsInPlane.Count > 0)
                    facadeItems.Add(wallsInPlane);
            }
        }

        /// <summary>
        /// Expects a non-empty group; data[0] supplies the properties, the thickness and the wall
        /// the element is inserted with. The existing element is taken from the first wall whose
        /// GridGuid resolves to a BaseGridElement, so a group whose walls point to several elements
        /// reuses just that one.
        /// </summary>
        private static void DrawFacadeElement(Poly3ExList contours, List<WallSideData> data,
            Document doc, bool onlyCreated)
        {
            List<Guid> wallGuids = new List<Guid>();

            BaseGridElement bge = null;

            foreach (var w in data)
            {
                FacadeWall gw = (FacadeWall) w.Wall;
                if (bge == null)
                    bge = doc.FindBaseObjectByGuid(gw.GridGuid) as BaseGridElement;
                wallGuids.Add(w.Wall.ObjectGuid);
            }

            BasePropertiesCollList propsList =
                Application.BaseProps.FindBasePropertiesList(typeof(FacadeWallGridElement), 0);
            // When no stored properties exist for the grid type, the first wall's grid properties
            // (the field sizes of the facade wall tool's dialog) or a default set are added, so
            // GetTypedObject below has something to return.
            if (propsList.Count == 0)
                propsList.Add(((FacadeWall) data[0].Wall).FacadeProps ?? new FacadeWallGridProperties(typeof(FacadeWallGridElement), 0));

            // ParentDepth takes the layout thickness of the first wall only, even when the group
            // holds walls of other thicknesses.
            FacadeWallGridProperties wallGridProp = (FacadeWallGridProperties) propsList.GetTypedObject(typeof(FacadeWallGridProperties));
            wallGridProp.ParentDepth = data[0].Wall.LayoutProps.Thickness;

            FacadeWall wall = (FacadeWall) data[0].Wall;

            // AdjustBorder changes the contours in place, so the element is built from the
            // stretched outlines; it reads ElementDepth from these same properties.
            AdjustBorder(wall, wallGridProp, contours, doc);


            if (bge == null)
            {
                // A new element is given the contour list, the properties list, the guids of all
                // walls in the group and the plane of its first contour; each wall is then pointed
                // at it through GridGuid.
                bge = new FacadeWallGridElement(doc, contours, propsList, wallGuids, contours[0].GetPolygonPlane());

                foreach (var w in data)
                {
                    FacadeWall gw = (FacadeWall) w.Wall;
                    gw.GridGuid = bge.ObjectGuid;
                }
            }
            else
            {
                // With onlyCreated, an element that already exists is left as it is: its contours,
                // wall links and document entry do not change.
                if (onlyCreated) return;
                // Existing contours are replaced by copies of the new ones rather than merged, so
                // no outline from an earlier build is kept.
                bge.Contours.Clear();
                foreach (Poly3Ex facadepoly in contours)
                {
                    bge.Contours.Add(new Poly3Ex(facadepoly));
                }

                foreach (var w in data)
                {
                    FacadeWall gw = (FacadeWall) w.Wall;
                    gw.GridGuid = bge.ObjectGuid;
                }
            }

            // Both paths end here, so a reused element also goes through BuildCrossGrid and a new
            // undo entry.
            InsertToDocument(bge, wall, doc);
            bge.ChangeRowVisibility(false);
        }

        /// <summary>
        /// For each record in facadeWall.intersectedWalls, diff is how much the facade line, offset
        /// by ElementDepth, changes in length when extended to the other wall's line. At the
        /// Beginning the points on the minimum-x edge move by minus diff, at the End those on the
        /// maximum-x edge move by plus diff, in the frame rotated by the wall angle; a negative
        /// diff pulls the edge inward. The final rotation by the negated angle hands the contours
        /// back in document coordinates.
        /// </summary>
        public static void AdjustBorder(FacadeWall facadeWall, BaseGridProperties facadeProps, Poly3ExList contours,
            Document doc)
        {

            #region rotate_to_zero_angle

            contours.Rotate(new Vector3(0.0, 0.0, 0.0),
                new Vector3(0.0, 0.0, 1.0), facadeWall.Direction.Angle);

            #endregion

            var facadeLine = GetWallCenterLine(facadeWall, facadeProps.ElementDepth);
            foreach (IntersectionWall intersection in facadeWall.intersectedWalls)
            {
                BaseWall intersectedWall =
                    doc.FindBaseObjectByGuid(intersection.WallGuid) as BaseWall;
                // Each intersected wall is expected to resolve to a BaseWall, and its line is
                // offset with the same ElementDepth as the facade line.
                var otherLine = GetWallCenterLine(intersectedWall,facadeProps.ElementDepth);
                var diff = GetParrellelLineExpandData(facadeLine, otherLine);


                if (intersection.Location == IntersectionLocation.Beginning)
                {
                    BaseWall intersectingBaseWall =
                        (BaseWall) doc.FindBaseObjectByGuid(intersection.WallGuid);

                    
                    // Borders are extended only where the meeting wall is neither parallel nor
                    // reversed (its angle differs from the facade angle by pi), because parallel
                    // centre lines give no usable intersection.
                    if (!intersectingBaseWall.Direction.NearEqual(facadeWall.Direction) &&
                        Math.Abs(Math.Abs(intersectingBaseWall.Direction.Angle - facadeWall.Direction.Angle) - Math.PI) > 0.00001)
                    {
                        foreach (var poly in contours)
                        {
                            var bbox = poly.GetBBox();
                            foreach (var point in poly[0].Points)
                            {
                                // Only points of the outer contour poly[0] lying on that polygon's
                                // own minimum-x edge within 1e-5 move, so openings and inner
                                // vertices stay put; e.g. with diff 0.2 a point at x 4.0 on that
                                // edge goes to 3.8.
                                if (Math.Abs(point.x - bbox.min.x) < 0.00001)
                                {
                                    point.x = point.x - diff;
                                }
                            }
                        }
                    }
                }

                // The End case mirrors the Beginning case on the maximum-x edge, with the same
                // test against parallel and reversed walls.
                if (intersection.Location == IntersectionLocation.End)
                {
                    var ttt = facadeWall.GetWallSideFacePolys(facadeWall.WallSides[0].IsOutside() ? 2 : 0, 0, false);
                    BaseWall intersectingBaseWall =
                        (BaseWall) doc.FindBaseObjectByGuid(intersection.WallGuid);
                    if (!intersectingBaseWall.Direction.NearEqual(facadeWall.Direction) &&
                        Math.Abs(Math.Abs(intersectingBaseWall.Direction.Angle - facadeWall.Direction.Angle) - Math.PI) > 0.00001)
                    {
                        foreach (var poly in contours)
                        {
                            var bbox = poly.GetBBox();
                            foreach (var point in poly[0].Points)
                            {
                                if (Math.Abs(point.x - bbox.max.x) < 0.00001)
                                {
                                    point.x = point.x + diff;
                                }
                            }
                        }
                    }
                }
            }

            contours.Rotate(new Vector3(0.0, 0.0, 0.0),
                new Vector3(0.0, 0.0, 1.0), -facadeWall.Direction.Angle);
        }

        /// <summary>
        /// Returns the signed change in length of line when its endpoint nearer the crossing is
        /// moved onto the crossing. Both lines are first lengthened by 1000 at each end so a
        /// crossing beyond the segments is still found, then shortened again before origLength is
        /// read. Example: line (0,0) to (10,0) with a crossing at (-0.2,0): p1 is nearer, the line
        /// becomes 10.2 long and 0.2 is returned; a crossing at (0.3,0) gives 9.7 and -0.3.
        /// </summary>
        private static Double GetParrellelLineExpandData(Line2 line, Line2 otherLine)
        {
            line.Extend(1000, 1000);
            otherLine.Extend(1000, 1000);
            var iss = line.Intersection(otherLine);
            var io = iss.Intersection2;
            line.Extend(-1000, -1000);
            otherLine.Extend(-1000, -1000);
            var origLength = line.Length;
            // On equal distances p2 is the endpoint replaced.
            if (line.p1.GetDistanceTo(io) < line.p2.GetDistanceTo(io))
            {
                line.p1.CopyValuesFrom(io);
            }
            else
            {
                line.p2.CopyValuesFrom(io);
            }
            return line.Length - origLength;
        }

        //center line of the wall according to building material thickness
        private static Line2 GetWallCenterLine(BaseWall wall, double depth)
        {
            // polys holds one side face and ppolys the other, the side GetFacadeFront and
            // GetContours use for contours, flattened to 2D; only the first contour of the first
            // polygon of each is read.
            Poly3ExList polys = wall.GetWallSideFacePolys(wall.WallSides[0].IsOutside() ? 0 : 2, 0, false);
            Poly2ExList ppolys = wall.GetWallSideFacePolys(wall.WallSides[0].IsOutside() ? 2 : 0, 0, false).Flatten();


            var bbox = ppolys[0].GetBBox();
            var pointMax = ppolys[0][0].GetPointMax(AxisType.X);
            var pointMin = ppolys[0][0].GetPointMin(AxisType.X);

            // Endpoints are taken along X unless the face's x extent is under 1e-5, where it runs
            // along Y and the min and max x points would not give two distinct ends.
            var cond = Math.Abs(pointMax.x - pointMin.x) < 0.00001 ? AxisType.Y : AxisType.X;
            var l = new Line2(ppolys[0][0].GetPointMin(cond), ppolys[0][0].GetPointMax(cond));

            var pls = polys.Flatten();
            Line2 it = new Line2(pls[0][0].GetPointMin(cond), pls[0][0].GetPointMax(cond));

            Line2 l1 = new Line2(l);


            // Copies of both lines are rotated by minus the angle of l, and comparing their first
            // y values sets the sign of dist, telling on which side of l the other face lies.
            l1.Rotate(-l.Angle);
            Line2 l3 = new Line2(it);
            l3.Rotate(-l.Angle);

            var ip = it.PerpendicularPoint(l.p1);

            // dist is the perpendicular gap from l's first point to the other face's line, the
            // distance between the two faces.
            Double dist = l.p1.GetDistanceTo(ip);
            if (!(l1.p1.y < l3.p1.y))
            {
                dist = -dist;
            }

            // Depth is taken off the gap's size while its sign is kept: a gap of 0.3 with depth
            // 0.1 gives 0.2, or -0.2 on the other side, and the result is a parallel to l at that
            // offset; if depth exceeds the gap, as 0.5 against 0.3, the sign flips and the line
            // lies on l's other side at 0.2.
            if (dist < 0)
            {
                dist += depth;
            }
            else
            {
                dist -= depth;
            }
            return l.CreateParallel(-dist);
        }

        /// <summary>
        /// Each face is mapped into the local frame of the first wall's plane and flattened; the
        /// first contour of each face joins a union with the others, and the remaining contours
        /// become openings attached to the outlines that contain them. Results go back to document
        /// coordinates. wallSideIndex is used for every wall, while layer index and front flag come
        /// from each WallSideData. An empty group returns an empty list.
        /// </summary>
        public static Poly3ExList CreateWallsInPlanePolys(List<WallSideData> wallsInPlane, int wallSideIndex)
        {
            #region for_empty_collection
            
            if (wallsInPlane.Count == 0)
            {
                return new Poly3ExList();
            }
            #endregion
            
            #region prepare_side_polys
            
            // The inverse of the first wall's plane matrix maps faces lying in that plane to a
            // frame where they can be reduced to 2D; inverting it again maps results back.
            Matrix4 inverseMatrix = wallsInPlane[0].Plane.CreateInverseMatrix();

            Poly3Ex outerPoly = new Poly3Ex();
            Poly2List polys = new Poly2List();
            Poly2Ex innerPoly = new Poly2Ex();
            Poly2ExList innerPolys = new Poly2ExList();
            double _height = 0;
            foreach (WallSideData data in wallsInPlane)
            {
                if (_height < data.Wall.ParentStory.Props.Level)
                {
                    _height = data.Wall.ParentStory.Props.Level;
                }
                Poly3ExList wallSideFacePolys = data.Wall.GetWallSideFacePolys(wallSideIndex, data.LayerIndex, data.Front);
                data.Wall.WallSides[data.WallSideIndex].GetNormal();
                foreach (var p in new Poly3ExList(wallSideFacePolys))
                {
                    var newPoly = new Poly3Ex(p);
                    newPoly.Transform(inverseMatrix);
                    if (newPoly.ContourCount > 0)
                    {
                        innerPoly = new Poly2Ex();
                        foreach (var contour in newPoly.Contours)
                        {
                            var poly = new Poly2(contour, AxisType.Z);
                            innerPoly.Contours.Add(poly);
                        }
                    }
                    innerPolys.Add(innerPoly);
                }
            }
            Poly2List innerContourPolys = new Poly2List();
            if (innerPolys.Count > 0)
            {
                foreach (var p in innerPolys)
                {
                    for (int i = 0; i < p.Contours.Count; i++)
                    {
                        // The first contour of each face counts as its outline and goes into the
                        // union; further contours, the openings, are kept apart so the union does
                        // not absorb them.
                        if (i == 0)
                        {
                            polys.Add(p[i]);
                        }
                        else
                        {
                            innerContourPolys.Add(p[i]);
                        }
                    }
                }

                #region wrong_end_fix

                // The loop body runs polys.Count minus one times, so with a single outline nothing
                // is cleaned here; the cleanup after the union still applies.
                for (int index = 1; index < polys.Count; index++)
                {
                    foreach (var p in polys)
                    {
                        p.RemoveUnnecessaryPoints();
                    }
                }                    

                #endregion
            }
            #endregion

            Poly3ExList facadeContours = new Poly3ExList();

            #region unify

            // Outlines of neighbouring walls that touch or overlap merge into one polygon, while
            // separate outlines stay separate and each becomes its own facade contour.
            polys = Poly2Clipper.UnifyPolygons(polys);

            foreach (var p in polys)
            {
                p.RemoveUnnecessaryPoints();
                p.RemoveDuplicates();
            }

            #endregion

            #region create_contours

            // Each united polygon is lifted to z 0 in the plane frame and mapped back with the
            // inverted matrix, becoming the first contour of a new Poly3Ex.
            for (int pIndex = 0; pIndex < polys.Count; pIndex++)
            {
                Poly3Ex facadeContour = new Poly3Ex();
                Poly2 poly2 = polys[pIndex];
                Poly3 poly = new Poly3();
                foreach (var p in poly2.Points)
                {
                    poly.Points.Add(new Vector3(p.x, p.y, 0.0));
                }
                poly.RemoveUnnecessaryPoints();
                poly.Transform(inverseMatrix.Inverse());
                facadeContour.Contours.Add(poly);
                facadeContours.Add(facadeContour);
            }
            #endregion

            #region add_inner_contours
            // Openings go back to document coordinates the same way; outerPoly only gathers them.
            foreach (var p1 in innerContourPolys)
            {
                Poly3 poly = new Poly3();
                foreach (var p in p1.Points)
                {
                    poly.Points.Add(new Vector3(p.x, p.y, 0.0));
                }
                poly.RemoveUnnecessaryPoints();
                poly.Transform(inverseMatrix.Inverse());
                outerPoly.Contours.Add(poly);
            }
            // An opening is added to each outline whose first contour contains at least one of its
            // points; the break ends the point scan for that outline only, so an opening inside
            // two outlines joins both and one inside none is dropped.
            if (outerPoly.Contours.Count > 0)
            {
                foreach (var poly1 in outerPoly.Contours)
                {
                    foreach (var outer in facadeContours)
                    {
                        foreach (var point in poly1.Points)
                        {
                            if (outer[0].IsPointInside(point, false, false))
                            {
                                outer.Contours.Add(poly1);
                                break;
                            }
                        }
                    }
                }
            }

            #endregion

            #region search_walls_calculated

            var walls = new List<Guid>();
            if (facadeContours.Area > 0)
            {
                foreach (var data in wallsInPlane)
                {
                    walls.Add(data.Wall.ObjectGuid);
                }
            }

            #endregion

            return facadeContours;
        }

        /// <summary>
        /// Find returns null when no entry matches, so the result is true only if a wall with that
        /// guid is in the group.
        /// </summary>
        private static bool isWallListed(List<WallSideData> data, Guid wallGuid)
        {
            return (data.Find(delegate(WallSideData d) { return d.Wall.ObjectGuid == wallGuid; })) != null;
        }

        /// <summary>
        /// Adds every wall whose side 0 or side 2 face lies in plane within 0.001 and that is
        /// linked to the group: it is referenceWall, appears in referenceWall.intersectedWalls, or
        /// has a face intersecting the same-side face of a wall already listed. The scan is one
        /// pass over buildings, stories and foils, so a wall touching the group only through a wall
        /// visited later is not added. Accepted walls get TransparentVisualization set; a listed
        /// wall without solids is removed and unset.
        /// </summary>
        public static void GetWallsInPlane(List<WallSideData> wallsInPlane, Document doc, Plane plane,
            Type wallType, bool ignoreOpposite, BaseWall referenceWall)
        {
            BEnvironment environment = AECManager.GetEnvironment(doc);
            if (environment != null)
            {
                foreach (BBuilding building in environment.Buildings)
                {
                    foreach (BStory story in building.Stories)
                    {
                        foreach (IBaseObject obj2 in story.Foils.BaseObjectList)
                        {
                            foreach (IBaseObject obj3 in ((BGroup)((BFoil)obj2)).BaseObjectList)
                            {
                                environment.GetObjects(Model.ObjectSearchScope.GivenObject, (BaseObject)((BFoil)obj2), wallType);
                                BaseWall wall = obj3 as BaseWall;
                                if (wall != null)
                                {
                                    // j takes 0 and 2, the two side faces; the loop stops at the
                                    // first side whose plane matches, so a wall joins with at most
                                    // one side.
                                    for (int j = 0; j < 4; j += 2)
                                    {
                                        bool flag = false;
                                        bool flag2 = false;
                                        Plane plane2 = null;
                                        Poly3ExList list2 = null;
                                        if (wall.Solids.Count > 0)
                                        {
                                            bool flag3 = false;
                                            list2 = wall.GetWallSideFacePolys(j, 0, false);
                                            foreach (Poly3Ex ex in list2)
                                            {
                                                plane2 = ex.GetPolygonPlane();
                                                // A face off the plane at the strict 1e-5 tolerance
                                                // makes the wall switch to its faces read with the
                                                // front flag true, and flag2 records the switch;
                                                // plane2 stays as the plane of the first differing
                                                // face, or of the last face when all match.
                                                if (!plane2.EqualsEx(plane, 1E-05))
                                                {
                                                    flag3 = true;
                                                    break;
                                                }
                                            }
                                            if (flag3)
                                            {
                                                flag2 = true;
                                                list2 = wall.GetWallSideFacePolys(j, 0, true);
                                                foreach (Poly3Ex ex2 in list2)
                                                {
                                                    plane2 = ex2.GetPolygonPlane();
                                                    if (!plane2.EqualsEx(plane, 1E-05))
                                                    {
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                        // list2 stays null only for a wall without solids: it is
                                        // taken out of the group if present and its other side is
                                        // not checked.
                                        if (list2 == null)
                                        {
                                            for (int i = 0; i < wallsInPlane.Count; i++)
                                            {
                                                if (wallsInPlane[i].Wall.ObjectGuid == wall.ObjectGuid)
                                                {
                                                    wall.TransparentVisualization = false;
                                                    wallsInPlane.RemoveAt(i);
                                                    break;
                                                }
                                            }
                                            break;
                                        }
                                        // Acceptance uses the looser 0.001 tolerance, so a face
                                        // that differed at 1e-5 above can still match here.
                                        if ((plane2 != null) && plane2.EqualsEx(plane, 0.001))
                                        {
                                            bool flag4 = false;
                                            foreach (WallSideData data7 in wallsInPlane)
                                            {
                                                if (wall.ObjectGuid == data7.Wall.ObjectGuid)
                                                {
                                                    flag4 = true;
                                                    break;
                                                }
                                            }
                                            if (!flag4)
                                            {
                                                bool flag5 = referenceWall.ObjectGuid == wall.ObjectGuid;
                                                if (!flag5)
                                                {
                                                    foreach (IntersectionWall wall2 in referenceWall.intersectedWalls)
                                                    {
                                                        if (wall.ObjectGuid == wall2.WallGuid)
                                                        {
                                                            flag5 = true;
                                                            break;
                                                        }
                                                    }
                                                }
                                                if (!flag5)
                                                {
                                                    foreach (WallSideData data8 in wallsInPlane)
                                                    {
                                                        // Listed walls' faces are read at side j, not at the
                                                        // side they were added with, and with the front flag
                                                        // true only when opposites are not ignored and this
                                                        // wall needed the switch.
                                                        Poly3ExList list3 = data8.Wall.GetWallSideFacePolys(j, 0, !ignoreOpposite && flag2);
                                                        if (list2.IsInstersecting(list3, true))
                                                        {
                                                            flag5 = true;
                                                            break;
                                                        }
                                                    }
                                                }
                                                if (flag5)
                                                {
                                                    wallsInPlane.Add(new WallSideData(wall, j, 0, !ignoreOpposite && flag2,plane2));
                                                    wall.TransparentVisualization = true;
                                                }
                                            }
                                            // Once a side's plane matches, the wall is settled for
                                            // this scan whether or not it was accepted, so side 2
                                            // is not tried.
                                            flag = true;
                                        }
                                        if (flag)
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// BuildCrossGrid runs on the element's properties before insertion. The element and then
        /// its children are inserted with AddToUndo between OpenEntry and CloseEntry, so both
        /// insertions fall in the same undo entry. View managers are disabled for the insert and
        /// re-enabled only when DisableAllViewMans returned true.
        /// </summary>
        public static void InsertToDocument(BaseGridElement facadeElem, FacadeWall facadeWall, Document doc)
        {
            ((BaseGridProperties)facadeElem.Props).BuildCrossGrid();

            // Links facadeWall to the element, matching what DrawFacadeElement sets for every wall
            // of the group.
            facadeWall.GridGuid = facadeElem.ObjectGuid;
            bool flag = doc.DisableAllViewMans(ViewManEnableToggleFlags.Insert);
            doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted,
                ResourceHelper.GetString("strInsertFacade"));

            doc.Insert(facadeElem, facadeWall.Foil, Document.UndoMode.AddToUndo);
            facadeElem.InsertChildrenToDocument(Document.UndoMode.AddToUndo, true);

            facadeElem.IsSelected = false;

            if (flag)
            {
                doc.EnableAllViewMans(true);
            }

            doc.DocUndoManager.CloseEntry();
        }
    }
}
