/*
 * Previews a wall while it is being placed with the wall tool. Draw takes the tool's start point
 * and the cursor point, shifts that line half the wall thickness sideways in Left or Right mode,
 * and outlines the wall as six quads in Lines3D. It then looks for an existing wall that the start
 * point touches, trims the two face lines against that wall's sides, draws dimension lines and
 * stores the current side length on the tool. Draw3D applies the same shift and has CalcCursor
 * build a solid box, reusing one scene node kept in Cursor3D. In parallel or frozen input, Draw
 * also shows a snap line across the view before any point is placed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class WallCursor : Torvolio.CyCore.Cursors.Cursor
    {
        /// <summary>
        /// Wall axis ends as last computed by Draw; Initialize resets them to null, and Draw
        /// overwrites their x and y with the mode-shifted axis before building the outline.
        /// </summary>
        private Vector3 fromPoint;
        private Vector3 toPoint;
        /// <summary>
        /// GUID given to the geometry node that CalcCursor creates when Cursor3D is empty; each
        /// Initialize call draws a new one.
        /// </summary>
        private Guid cursorNodeId;
        /// <summary>
        /// Font for the length text beside the dimension lines.
        /// </summary>
        private Font font;

        public WallCursor(Torvolio.CyCore.Tools.Tool Tool)
          : base(Tool)
        {
            this.Initialize();
        }

        /// <summary>
        /// Puts the cursor back into its unplaced state; the constructor calls it, so the fields
        /// are set before the first Draw.
        /// </summary>
        public void Initialize()
        {
            this.fromPoint = (Vector3)null;
            this.toPoint = (Vector3)null;
            this.cursorNodeId = Guid.NewGuid();
            this.font = new Font("Arial", 10f);
        }

        /// <summary>
        /// Builds a solid box for the 3D preview between the two points, WallProps.Thickness wide,
        /// reaching from the start point's z up to StoryLevel + StoryHeight. An existing Cursor3D
        /// node is cleared and refilled rather than replaced on every frame, and a Cursor3D that is
        /// not a geometry node makes the method return without any change.
        /// </summary>
        private void CalcCursor(WallTool aWallTool, Vector3 aFromPoint, Vector3 aToPoint)
        {
            double Z = aFromPoint.z;
            // Height is measured to the story top, not from a fixed base: StoryLevel 0,
            // StoryHeight 2.5 and Z 0.5 give 2.0, so the top lies at 2.5.
            double blockHeight = (double)aWallTool.StoryLevel + aWallTool.StoryHeight - Z;
            Torvolio.CyVisu.Public.IGeometryNode geometryNode;
            if (this.Cursor3D == null)
            {
                geometryNode = SceneManager.CreateGeometryNode();
                geometryNode.GUID = this.cursorNodeId;
            }
            else
            {
                geometryNode = this.Cursor3D as Torvolio.CyVisu.Public.IGeometryNode;
                if (geometryNode == null)
                    return;
                geometryNode.ClearGeometry();
            }
            // A zero-length axis has no direction to build from, so the preview is dropped
            // instead.
            if (aFromPoint.NearEqual(aToPoint))
            {
                this.Cursor3D = (Torvolio.CyVisu.Public.ISceneNode)null;
            }
            else
            {
                Vector2 vector2 = new Vector2();
                Vector2 vector2_1 = new Vector2((Vector3)aFromPoint);
                Vector2 p = new Vector2((Vector3)aToPoint);
                // Unit direction of the axis; its two perpendiculars place the four footprint
                // corners half the thickness to either side of each end, so a 4-long axis with
                // thickness 0.2 gives a 4 by 0.2 footprint.
                Vector2 direction = p.SubtractNormalized(vector2_1);
                Vector2 vector2_2 = direction.Perpendiculared();
                Vector2 vector2_3 = direction.PerpendicularedRight();
                // Corners 4 and 6 lie on one side at the start and the end, 5 and 7 on the other
                // side.
                Vector2 vector2_4 = vector2_1.AddedToPoint(aWallTool.WallProps.Thickness / 2.0, vector2_2);
                Vector2 vector2_5 = vector2_1.AddedToPoint(aWallTool.WallProps.Thickness / 2.0, vector2_3);
                Vector2 vector2_6 = p.AddedToPoint(aWallTool.WallProps.Thickness / 2.0, vector2_2);
                Vector2 vector2_7 = p.AddedToPoint(aWallTool.WallProps.Thickness / 2.0, vector2_3);
                // Six quads follow, each four vertices closed by AddFace: the start cap, the side
                // through corners 5 and 7, the end cap, the side through 4 and 6, the bottom at Z
                // and the top at Z + blockHeight. Every vertex passes the same default Vector2 as
                // its last two values.
                geometryNode.AddVertex(vector2_5.x, vector2_5.y, Z, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_5.x, vector2_5.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_4.x, vector2_4.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_4.x, vector2_4.y, Z, vector2.x, vector2.y);
                geometryNode.AddFace();
                geometryNode.AddVertex(vector2_7.x, vector2_7.y, Z, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_7.x, vector2_7.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_5.x, vector2_5.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_5.x, vector2_5.y, Z, vector2.x, vector2.y);
                geometryNode.AddFace();
                geometryNode.AddVertex(vector2_6.x, vector2_6.y, Z, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_6.x, vector2_6.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_7.x, vector2_7.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_7.x, vector2_7.y, Z, vector2.x, vector2.y);
                geometryNode.AddFace();
                geometryNode.AddVertex(vector2_4.x, vector2_4.y, Z, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_4.x, vector2_4.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_6.x, vector2_6.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_6.x, vector2_6.y, Z, vector2.x, vector2.y);
                geometryNode.AddFace();
                geometryNode.AddVertex(vector2_5.x, vector2_5.y, Z, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_4.x, vector2_4.y, Z, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_6.x, vector2_6.y, Z, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_7.x, vector2_7.y, Z, vector2.x, vector2.y);
                geometryNode.AddFace();
                geometryNode.AddVertex(vector2_5.x, vector2_5.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_7.x, vector2_7.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_6.x, vector2_6.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddVertex(vector2_4.x, vector2_4.y, Z + blockHeight, vector2.x, vector2.y);
                geometryNode.AddFace();
                // Assigned after the geometry is filled, for a newly created node as well as a
                // reused one.
                this.Cursor3D = (Torvolio.CyVisu.Public.ISceneNode)geometryNode;
            }
        }

        /// <summary>
        /// Paints the 2D preview in this order: snap line, a gate on the point count, the choice of
        /// axis ends, the mode shift, the outline, the search for a touching wall with trimming,
        /// and finally the dimensions of the two faces.
        /// </summary>
        public override void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            WallTool tool = this.Tool as WallTool;
            if (tool == null)
                return;
            // With frozen input and two points placed, the preview sticks to the tool's last
            // transfer point instead of following the mouse; the passed point takes its values
            // from it.
            if (tool.FreezeInput && tool.Count == 2)
                point.CopyValuesFrom((IGeo3D)((Torvolio.CyCore.Tools.Tool)tool).LastTransferPoint);
            Torvolio.CyCore.ViewMap2D viewMap2D = viewMap as Torvolio.CyCore.ViewMap2D;
            // Before any point or direction exists in parallel mode, the first snap line is shown
            // across the whole view. Its half length is the diagonal of the view's client
            // rectangle in view coordinates, so the line reaches past every edge at any zoom.
            if (tool.Parallel && tool.Count == 0 && tool.InputDirection == null)
            {
                if (viewMap2D == null || ((ViewMapGeo)viewMap2D).ViewForm == null)
                    return;
                Rectangle clientRectangle = ((ViewMapGeo)viewMap2D).ViewForm.ClientRectangle;
                Vector2 vector2_2 = viewMap2D.DCtoViewManC(new Point(clientRectangle.Left, clientRectangle.Top));
                Vector2 p2 = viewMap2D.DCtoViewManC(new Point(clientRectangle.Right, clientRectangle.Bottom));
                double distanceTo = vector2_2.GetDistanceTo(p2);
                // Drawn only in the view where input started, and only when the first snap result
                // carries a line.
                if (((Torvolio.CyCore.Tools.Tool)tool).SnapInfo != null && ((Torvolio.CyCore.Tools.Tool)tool).SnapInfo.Count > 0 && ((Torvolio.CyCore.Tools.Tool)tool).SnapInfo[0].SnapLine != (Line2)null && (object)viewMap == (object)((Torvolio.CyCore.Tools.Tool)tool).StartViewMap)
                {
                    Vector2 vector2_3 = new Vector2(((Torvolio.CyCore.Tools.Tool)tool).SnapInfo[0].SnapLine.p1);
                    Vector2 v = new Vector2(((Torvolio.CyCore.Tools.Tool)tool).SnapInfo[0].SnapLine.p2).SubtractNormalized(vector2_3);
                    Vector2 vector2_4 = vector2_3.AddedToPoint(distanceTo, v);
                    Vector2 vector2_5 = vector2_3.AddedToPoint(distanceTo, v.Inverted());
                    Point p1 = viewMap2D.ViewManCtoDC(vector2_4);
                    Point p2_1 = viewMap2D.ViewManCtoDC(vector2_5);
                    // The line runs distanceTo both ways from the snap line's first point and is
                    // drawn one pixel wide with RGB(255,0,0).
                    using (Cursor.GdiXorDrawing gdiXorDrawing = new Cursor.GdiXorDrawing(graphics, 1, Cursor.GdiXorDrawing.RGB((int)byte.MaxValue, (int)byte.MinValue, (int)byte.MinValue)))
                        gdiXorDrawing.DrawLine(p1, p2_1);
                }
            }
            // Parallel mode, or frozen input past the first point, may continue with no point
            // placed once a distance is set; any other case needs at least one placed point.
            if (tool.Parallel || tool.FreezeInput && tool.Count > 1)
            {
                if (tool.Count <= 0 && !tool.DistanceSet)
                    return;
            }
            else if (tool.Count <= 0)
                return;
            // Half the wall thickness: the offset from the axis to each face.
            double d = tool.WallProps.Thickness / 2.0;
            double z = point.z;
            // The 2D outline uses the bare story height above the cursor z, unlike CalcCursor,
            // which reaches to the story top.
            double storyHeight = tool.StoryHeight;
            // The start point comes from tool.StartPoint; with none placed yet, nothing more is
            // drawn than the snap line.
            if (tool.StartPoint != (Vector3)null)
            {
                this.fromPoint = new Vector3(tool.StartPoint);
                this.toPoint = new Vector3(point);
            }
            else if (tool.FreezeInput || tool.Parallel)
            {
                // Without a start point, frozen or parallel input with a set direction and a set
                // distance previews where the wall would begin on the snap line.
                if (tool.InputDirection != (Vector2)null)
                {
                    if (viewMap2D == null)
                        return;
                    ViewMan2D viewMan2D = viewMap2D.ViewMan2D;
                    if (tool.StartPoint == (Vector3)null && tool.DistanceSet)
                    {
                        // The same view-wide line as above, but taken from tool.SnapLine.
                        Rectangle clientRectangle = ((ViewMapGeo)viewMap2D).ViewForm.ClientRectangle;
                        Vector2 vector2_2 = viewMap2D.DCtoViewManC(new Point(clientRectangle.Left, clientRectangle.Top));
                        Vector2 p2 = viewMap2D.DCtoViewManC(new Point(clientRectangle.Right, clientRectangle.Bottom));
                        double distanceTo = vector2_2.GetDistanceTo(p2);
                        Vector2 vector2_3 = new Vector2(tool.SnapLine.p1);
                        Vector2 v = new Vector2(tool.SnapLine.p2).SubtractNormalized(vector2_3);
                        Vector2 vector2_4 = vector2_3.AddedToPoint(distanceTo, v);
                        Vector2 vector2_5 = vector2_3.AddedToPoint(distanceTo, v.Inverted());
                        Point p1 = viewMap2D.ViewManCtoDC(vector2_4);
                        Point p2_1 = viewMap2D.ViewManCtoDC(vector2_5);
                        using (Cursor.GdiXorDrawing gdiXorDrawing = new Cursor.GdiXorDrawing(graphics, 1, Cursor.GdiXorDrawing.RGB((int)byte.MaxValue, (int)byte.MinValue, (int)byte.MinValue)))
                            gdiXorDrawing.DrawLine(p1, p2_1);
                        // A 10-unit perpendicular to the input direction through the cursor is cut
                        // with the snap line; the hit is where the wall would start. It is marked
                        // with DrawSnapLine and the method ends there, since no axis exists yet.
                        Vector2 point2_1 = new Vector2(viewMan2D.WCtoViewManC(point));
                        Vector2 p2_2 = point2_1.AddedToPoint(10.0, tool.InputDirection.Perpendiculared());
                        Intersection2.LineIntersectionResult intersectionResult = Intersection2.IntersectionTwoLines(new Line2(point2_1, p2_2), tool.SnapLine);
                        if (intersectionResult.Hit)
                        {
                            Point p = viewMap2D.ViewManCtoDC(intersectionResult.IntersectionPoint);
                            this.DrawSnapLine(graphics, p);
                            return;
                        }
                    }
                    if (tool.StartPoint == (Vector3)null)
                        return;
                    this.fromPoint = new Vector3(tool.StartPoint);
                    this.toPoint = new Vector3(point);
                    Vector2 point2 = new Vector2(viewMan2D.WCtoViewManC(tool.StartPoint));
                    Vector2 p2_3 = point2.AddedToPoint(10.0, tool.InputDirection);
                    Vector2 point2_2 = new Vector2(viewMan2D.WCtoViewManC(point));
                    Vector2 p2_4 = point2_2.AddedToPoint(10.0, tool.InputDirection.Perpendiculared());
                    Intersection2.LineIntersectionResult intersectionResult1 = Intersection2.IntersectionTwoLines(point2, p2_3, point2_2, p2_4);
                    if (intersectionResult1.Hit)
                    {
                        this.fromPoint = viewMan2D.ViewManCtoWC(new Vector3(point2));
                        this.toPoint = viewMan2D.ViewManCtoWC(new Vector3(intersectionResult1.IntersectionPoint));
                    }
                }
            }
            // Nothing to outline without a start, or when the cursor sits on the start.
            if (this.fromPoint == (Vector3)null || this.fromPoint.NearEqual(this.toPoint))
                return;
            Vector2 vector2_4_1 = new Vector2(this.fromPoint);
            Vector2 p1_1 = new Vector2(this.toPoint);
            // In Left and Right mode the input line is a face, so both ends move half the
            // thickness sideways to reach the axis; for example, thickness 0.24 moves them 0.12.
            // Other modes use the input line as the axis.
            switch (tool.Mode)
            {
                case WallTool.InputMode.Left:
                    Vector2 vector2_6 = p1_1.Subtracted(vector2_4_1).Normalized().PerpendicularedRight();
                    vector2_4_1.AddToPoint(d, vector2_6);
                    p1_1.AddToPoint(d, vector2_6);
                    break;
                case WallTool.InputMode.Right:
                    Vector2 vector2_7 = p1_1.Subtracted(vector2_4_1).Normalized().Perpendiculared();
                    vector2_4_1.AddToPoint(d, vector2_7);
                    p1_1.AddToPoint(d, vector2_7);
                    break;
            }
            // Only x and y are written back; z keeps the value the points were built with.
            this.fromPoint.x = vector2_4_1.x;
            this.fromPoint.y = vector2_4_1.y;
            this.toPoint.x = p1_1.x;
            this.toPoint.y = p1_1.y;
            // Corners as in CalcCursor: p2_5 and point2_3 lie on one side at the start and the
            // end, p2_6 and point2_4 on the other side.
            Vector2 p1_2 = p1_1.SubtractNormalized(vector2_4_1);
            Vector2 vector2_8 = p1_2.Perpendiculared();
            Vector2 vector2_9 = p1_2.PerpendicularedRight();
            Vector2 p2_5 = vector2_4_1.AddedToPoint(d, vector2_8);
            Vector2 p2_6 = vector2_4_1.AddedToPoint(d, vector2_9);
            Vector2 point2_3 = p1_1.AddedToPoint(d, vector2_8);
            Vector2 point2_4 = p1_1.AddedToPoint(d, vector2_9);
            // Cleared first so that quads from an earlier frame do not build up.
            this.Lines3D.Clear();
            CyMath.Geo3D.Poly3 poly3;
            poly3 = new CyMath.Geo3D.Poly3();
            // Six quads in the same order as in CalcCursor: start cap, side p2_6 to point2_4, end
            // cap, side p2_5 to point2_3, bottom, top.
            poly3.Points.Add(new Vector3(p2_6.x, p2_6.y, z));
            poly3.Points.Add(new Vector3(p2_6.x, p2_6.y, z + storyHeight));
            poly3.Points.Add(new Vector3(p2_5.x, p2_5.y, z + storyHeight));
            poly3.Points.Add(new Vector3(p2_5.x, p2_5.y, z));
            this.Lines3DAddPoly(poly3);
            poly3 = new CyMath.Geo3D.Poly3();
            poly3.Points.Add(new Vector3(point2_4.x, point2_4.y, z));
            poly3.Points.Add(new Vector3(point2_4.x, point2_4.y, z + storyHeight));
            poly3.Points.Add(new Vector3(p2_6.x, p2_6.y, z + storyHeight));
            poly3.Points.Add(new Vector3(p2_6.x, p2_6.y, z));
            this.Lines3DAddPoly(poly3);
            poly3 = new CyMath.Geo3D.Poly3();
            poly3.Points.Add(new Vector3(point2_3.x, point2_3.y, z));
            poly3.Points.Add(new Vector3(point2_3.x, point2_3.y, z + storyHeight));
            poly3.Points.Add(new Vector3(point2_4.x, point2_4.y, z + storyHeight));
            poly3.Points.Add(new Vector3(point2_4.x, point2_4.y, z));
            this.Lines3DAddPoly(poly3);
            poly3 = new CyMath.Geo3D.Poly3();
            poly3.Points.Add(new Vector3(p2_5.x, p2_5.y, z));
            poly3.Points.Add(new Vector3(p2_5.x, p2_5.y, z + storyHeight));
            poly3.Points.Add(new Vector3(point2_3.x, point2_3.y, z + storyHeight));
            poly3.Points.Add(new Vector3(point2_3.x, point2_3.y, z));
            this.Lines3DAddPoly(poly3);
            poly3 = new CyMath.Geo3D.Poly3();
            poly3.Points.Add(new Vector3(p2_6.x, p2_6.y, z));
            poly3.Points.Add(new Vector3(p2_5.x, p2_5.y, z));
            poly3.Points.Add(new Vector3(point2_3.x, point2_3.y, z));
            poly3.Points.Add(new Vector3(point2_4.x, point2_4.y, z));
            this.Lines3DAddPoly(poly3);
            poly3 = new CyMath.Geo3D.Poly3();
            poly3.Points.Add(new Vector3(p2_6.x, p2_6.y, z + storyHeight));
            poly3.Points.Add(new Vector3(point2_4.x, point2_4.y, z + storyHeight));
            poly3.Points.Add(new Vector3(point2_3.x, point2_3.y, z + storyHeight));
            poly3.Points.Add(new Vector3(p2_5.x, p2_5.y, z + storyHeight));
            this.Lines3DAddPoly(poly3);
            base.Draw(graphics, viewMap, new Vector3());
            // The two face lines, each running from start to end; they are trimmed to a touching
            // wall and then dimensioned.
            Line2 line2_1 = new Line2(p2_6, point2_4);
            Line2 line2_2 = new Line2(p2_5, point2_3);
            // Smallest accepted distance from the start point to a wall edge; it stays at MaxValue
            // when no edge is close enough.
            double a = double.MaxValue;
            bool touchingWallFound = false;
            // Walls on the tool's foil are searched. The first wall starts as AffectedWall, so
            // SwapAngle below is computed against it even when no wall touches.
            List<BaseWall> baseWallList = tool.Document.FindBaseObjectsByType<BaseWall>(false, ((Torvolio.CyCore.Tools.Tool)tool).Foil);
            if (baseWallList.Count > 0)
            {
                tool.AffectedWall = baseWallList[0];
                foreach (BaseWall baseWall in baseWallList)
                {
                    if (touchingWallFound)
                        break;
                    // Polygon in this view's coordinates, with redundant and duplicate points
                    // removed; edges still shorter than 1E-05 are skipped.
                    CyMath.Geo2D.Poly2 poly2 = ((BaseObject)baseWall).GetPoly2D(viewMap2D == null ? (ViewMan2D)null : viewMap2D.ViewMan2D);
                    if (poly2 != null)
                    {
                        poly2.RemoveUnnecessaryPoints();
                        poly2.RemoveDuplicates();
                        foreach (Line2 target in poly2.GetEdges())
                        {
                            Vector2 vector2_10 = new Vector2(tool.StartPoint);
                            if (Util.Abs(target.Length) >= 1E-05)
                            {
                                double distanceTo = vector2_10.GetDistanceTo(target);
                                // An edge counts as touched when the start point lies within one
                                // wall thickness of it, plus a 1E-05 tolerance; with thickness
                                // 0.24, a distance of 0.1 touches and 0.3 does not. The first hit
                                // fixes AffectedWall and ends the edge loop.
                                if (distanceTo < tool.WallProps.Thickness + 0.00001)
                                {
                                    a = distanceTo;
                                    tool.AffectedWall = baseWall;
                                    touchingWallFound = true;
                                    break;
                                }
                                if (touchingWallFound)
                                    break;
                            }
                        }
                        // Recomputed from a after each wall, so once a hit is stored the outer
                        // loop stops on its next pass.
                        touchingWallFound = a < tool.WallProps.Thickness + 0.00001;
                    }
                }
                if (Util.Abs(a) < tool.WallProps.Thickness + 0.00001)
                {
                    Line2List source1 = new Line2List();
                    Line2List source2 = new Line2List();
                    // Left and Right sides are each merged into one line from all their segments;
                    // other sides keep only their first segment, and sides without segments are
                    // skipped.
                    foreach (WallSide wallSide in tool.AffectedWall.WallSides)
                    {
                        if (wallSide.Segments.Count >= 1)
                        {
                            if (wallSide.Location != WallFaceLocation.Left && wallSide.Location != WallFaceLocation.Right)
                                source2.Add((Line2)wallSide.Segments[0]);
                            else
                            {
                                Line2 mergedLine = new Line2(((Line2)wallSide.Segments[0]).p1, ((Line2)wallSide.Segments[0]).p2);
                                // Merging starts at index 1, after the first segment.
                                for (int index = 1; index < wallSide.Segments.Count; ++index)
                                {
                                    Line2 segment = wallSide.Segments[index];
                                    mergedLine.Merge(segment, true);
                                }
                                source1.Add(mergedLine);
                            }
                        }
                    }
                    Line2 line2_2_1 = new Line2(line2_2);
                    Line2 line2_1_1 = new Line2(line2_1);
                    line2_2_1.Rotate(-line2_1.Angle);
                    line2_1_1.Rotate(-line2_1.Angle);
                    // Needs at least two merged Left or Right sides, since both source1[0] and
                    // source1[1] are read.
                    Line2 line2_3 = source1[0];
                    Line2 line2_4 = source1[1];
                    Line2 line2Object4 = new Line2(source1[0]);
                    Line2 line2Object3 = new Line2(source1[1]);
                    // Pairs each new face with a side of the touched wall: if line2_2 starts
                    // nearer source1[0].p1 than source1[0].p2, line2_1 is trimmed to source1[1]
                    // and line2_2 to source1[0]; otherwise the pairing flips.
                    bool nearFirstSide = line2_2.p1.GetDistanceTo((Vector2)source1[0].p1) < line2_2.p1.GetDistanceTo((Vector2)source1[0].p2);
                    line2Object4.Rotate(-line2_4.Angle);
                    line2Object3.Rotate(-line2_4.Angle);
                    if (nearFirstSide)
                    {
                        line2Object4 = line2_4;
                        line2Object3 = line2_3;
                    }
                    else
                    {
                        line2Object3 = line2_4;
                        line2Object4 = line2_3;
                    }
                    // TrimToIntersection moves each face's start onto its paired side, so the
                    // outline's faces and their dimensions end where the walls meet.
                    if (((BaseObject)tool.AffectedWall).GetPoly2D(viewMap2D.ViewMan2D) != null)
                    {
                        this.TrimToIntersection(line2_1, line2Object4);
                        this.TrimToIntersection(line2_2, line2Object3);
                    }
                }
                // Center line of AffectedWall, flipped when its direction is negative so that
                // either stored point order gives the same line.
                Line2 line2 = new Line2(tool.AffectedWall.CenterLine);
                if (line2.GetDirection().IsNegative())
                    line2.SwapPoints();
                Vector2 cursorPoint2 = new Vector2(point);
                // Picks the face the cursor lies on and the other face; if the cursor lies on
                // neither, both stay null and SwapAngle keeps its value.
                Line2 line2Object1 = line2_1.Contains(cursorPoint2) ? line2_1 : (line2_2.Contains(cursorPoint2) ? line2_2 : (Line2)null);
                Line2 line2Object2 = line2_1.Contains(cursorPoint2) ? line2_2 : (line2_2.Contains(cursorPoint2) ? line2_1 : (Line2)null);
                // SwapAngle is true when the cursor's face starts closer to the wall's center line
                // than the other face does.
                if (line2Object1 != (Line2)null)
                    tool.SwapAngle = line2Object1.p1.GetDistanceTo(line2) < line2Object2.p1.GetDistanceTo(line2);
            }
            // Cleared when no wall is touched, so the first wall set above does not remain.
            if (!touchingWallFound)
                tool.AffectedWall = (Torvolio.CaltaRa.Elements.BaseWall)null;
            // One pen serves both dimension lines.
            Pen window1LengthLinePen = new Pen(Color.DarkViolet);
            Line3 line3_1;
            // line2_2 gets its own dimension only when its length differs from line2_1 by more
            // than 1E-05, as it can after trimming; equal faces show just one dimension.
            if (line2_2.Length > 1E-05 && Util.Abs(line2_2.Length - line2_1.Length) > 1E-05)
            {
                line3_1 = new Line3(line2_2);
                // Offset 15 pixels to one side, converted to world units by the view's distance
                // per pixel; line2_1's dimension goes 15 pixels to the other side.
                line3_1 = line3_1.CreateParallel(-viewMap2D.GetDistancePerPixel() * 15.0);
                window1LengthLinePen.Width = 2f;
                Point point1 = viewMap.WCtoDC(line3_1.p1);
                Point point2 = viewMap.WCtoDC(line3_1.p2);
                graphics.DrawLine(window1LengthLinePen, point1, point2);
                this.DrawArrows2D(viewMap2D, graphics, line3_1, (Brush)Brushes.DarkViolet, 12, true, true);
                Cursor.DrawMeasureText(viewMap2D, graphics, line3_1, this.font, (Brush)Brushes.DarkViolet, false, true);
            }
            else
                line3_1 = new Line3();
            Line3 line3_2;
            if (line2_1.Length > 1E-05)
            {
                line3_2 = new Line3(line2_1.CreateParallel(viewMap2D.GetDistancePerPixel() * 15.0));
                Point point1 = viewMap.WCtoDC(line3_2.p1);
                Point point2 = viewMap.WCtoDC(line3_2.p2);
                graphics.DrawLine(window1LengthLinePen, point1, point2);
                this.DrawArrows2D(viewMap2D, graphics, line3_2, (Brush)Brushes.DarkViolet, 12, true, false);
                Cursor.DrawMeasureText(viewMap2D, graphics, line3_2, this.font, (Brush)Brushes.DarkViolet, false, false);
            }
            else
                line3_2 = new Line3();
            // Stores the length of the face under the cursor; when the cursor is off both faces,
            // the longer of the two dimension lines is stored.
            if (line2_2.Contains(new Vector2(point)))
                tool.CurrentWallSideLength = line2_2.Length;
            else if (line2_1.Contains(new Vector2(point)))
                tool.CurrentWallSideLength = line2_1.Length;
            else
                tool.CurrentWallSideLength = line3_1.Length > line3_2.Length ? line3_1.Length : line3_2.Length;
            // Rounded to six places, so 3.1234567 becomes 3.123457.
            tool.CurrentWallSideLength = Util.Round(tool.CurrentWallSideLength, 6);
            window1LengthLinePen.Dispose();
        }

        /// <summary>
        /// Moves line's p1 onto the point where it meets other, which changes the caller's line in
        /// place; with no intersection the line stays as it is.
        /// </summary>
        private void TrimToIntersection(Line2 line, Line2 other)
        {
            CyMath.IntersectionResult intResult = line.Intersection(other);
            if (intResult.Intersection2 == (Vector2)null)
                return;
            line.p1.CopyValuesFrom(intResult.Intersection2);
        }

        /// <summary>
        /// Builds the 3D preview from the tool's start point to the cursor, with both ends at the
        /// cursor z; at least one point must be placed.
        /// </summary>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            WallTool tool = this.Tool as WallTool;
            if (tool == null || tool.Count <= 0)
                return;
            Vector2 vector2_1 = new Vector2(tool.StartPoint);
            Vector2 point2 = new Vector2(point);
            // Same sideways shift as in Draw for Left and Right, while Axis passes the points
            // unchanged. Any other mode skips CalcCursor, so Cursor3D keeps the last box.
            switch (tool.Mode)
            {
                case WallTool.InputMode.Axis:
                    this.CalcCursor(tool, new Vector3(vector2_1.x, vector2_1.y, point.z), new Vector3(point2.x, point2.y, point.z));
                    break;
                case WallTool.InputMode.Left:
                    Vector2 vector2_2 = point2.Subtracted(vector2_1).Normalized().PerpendicularedRight();
                    vector2_1.AddToPoint(tool.WallProps.Thickness / 2.0, vector2_2);
                    point2.AddToPoint(tool.WallProps.Thickness / 2.0, vector2_2);
                    this.CalcCursor(tool, new Vector3(vector2_1.x, vector2_1.y, point.z), new Vector3(point2.x, point2.y, point.z));
                    break;
                case WallTool.InputMode.Right:
                    Vector2 vector2_3 = point2.Subtracted(vector2_1).Normalized().Perpendiculared();
                    vector2_1.AddToPoint(tool.WallProps.Thickness / 2.0, vector2_3);
                    point2.AddToPoint(tool.WallProps.Thickness / 2.0, vector2_3);
                    this.CalcCursor(tool, new Vector3(vector2_1.x, vector2_1.y, point.z), new Vector3(point2.x, point2.y, point.z));
                    break;
            }
            // CalcCursor sets Cursor3D to null for a zero-length axis, and then nothing is drawn.
            if (this.Cursor3D == null)
                return;
            // The node's position, with z taken from the cursor, goes to the base instead of the
            // raw cursor point.
            Vector3 worldPosition = this.Cursor3D.GetWorldPosition();
            worldPosition.z = point.z;
            base.Draw3D(viewMap, worldPosition);
        }
    }
}
