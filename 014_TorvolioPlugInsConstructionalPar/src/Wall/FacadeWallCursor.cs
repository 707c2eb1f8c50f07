/*
 * Shows a facade wall while FacadeWallTool places it. Draw reads the tool's state to pick what to
 * show. In parallel mode it can draw a long red XOR guide along a snap line, and it can constrain
 * the wall to a chosen input direction. Otherwise it builds a wireframe box of the wall's
 * thickness and story height, shifted sideways per InputMode. Draw stores the final start and end
 * in fields, and Draw3D turns them into a two-faced geometry node reaching the story top.
 */
using System;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using Size = System.Drawing.Size;


namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class FacadeWallCursor : Cursor
    {
        /// <summary>
        /// Start and end of the wall as last computed by Draw, after any projection and side
        /// offset. Draw3D reads them and fills them itself only while they are null.
        /// </summary>
        private Vector3 firstPoint;
        private Vector3 secondPoint;
        /// <summary>
        /// Fixed per cursor and given to each geometry node it creates.
        /// </summary>
        private readonly Guid wallGuid;

        public FacadeWallCursor(Tool wallTool)
            : base(wallTool)
        {
            firstPoint = null;
            secondPoint = null;
            wallGuid = Guid.NewGuid();
        }

        private void CreateWall3D(FacadeWallTool wallTool, Vector3 actPoint, Vector3 actPoint3)
        {
            double height = actPoint.z;
            // The faces reach from the base z up to StoryLevel + StoryHeight. With level 3, height
            // 2.8 and base 3, maxHeight is 2.8.
            double maxHeight = wallTool.StoryLevel + wallTool.StoryHeight - height;

            IGeometryNode geometry;
            if (Cursor3D == null)
            {
                geometry = SceneManager.CreateGeometryNode();
                geometry.GUID = wallGuid;
            }
            else
            {
                geometry = Cursor3D as IGeometryNode;
                // A Cursor3D that is not a geometry node is left as it is.
                if (geometry == null)
                {
                    return;
                }

                geometry.ClearGeometry();
            }

            // Coinciding ends clear the cursor geometry entirely.
            if (actPoint.NearEqual(actPoint3))
            {
                Cursor3D = null;
                return;
            }

            // Two quads over the same rectangle in reversed vertex order give one face per side.
            // The wall's thickness is not modeled in 3D.
            Vector2 texCoord = new Vector2();
            // Seitenwand 1
            geometry.AddVertex(actPoint.x, actPoint.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint3.x, actPoint3.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint3.x, actPoint3.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint.x, actPoint.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddFace();
            // Seitenwand 2
            geometry.AddVertex(actPoint3.x, actPoint3.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint.x, actPoint.y, height, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint.x, actPoint.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddVertex(actPoint3.x, actPoint3.y, height + maxHeight, texCoord.x, texCoord.y);
            geometry.AddFace();

            Cursor3D = geometry;
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            if (Tool is FacadeWallTool wallTool)
            {
                // This block handles parallel mode before any point or direction exists. Only a
                // guide along the currently snapped line is shown, and drawing then continues to
                // the gates below.
                if (wallTool.Parallel && wallTool.Count == 0 && wallTool.InputDirection == null)
                {
                    ViewMap2D parallelViewMap = viewMap as ViewMap2D;
                    if (parallelViewMap?.ViewForm == null)
                    {
                        return;
                    }

                    // dist is the diagonal of the visible area in view coordinates, so the guide
                    // runs that far to both sides of the snap line's first point. For example, an
                    // 800 by 600 pixel window at one unit per pixel gives 1000 each way.
                    Rectangle clientRect = parallelViewMap.ViewForm.ClientRectangle;
                    Vector2 topLeft = parallelViewMap.DCtoViewManC(new Point(clientRect.Left, clientRect.Top));
                    Vector2 bottomRight = parallelViewMap.DCtoViewManC(new Point(clientRect.Right, clientRect.Bottom));
                    double dist = topLeft.GetDistanceTo(bottomRight);
                    // The guide is drawn only in the view where the tool started, and only when
                    // the first snap carries a line.
                    if (Tool.SnapInfo != null && Tool.SnapInfo.Count > 0 && Tool.SnapInfo[0].SnapLine != null
                        && viewMap == Tool.StartViewMap)
                    {
                        Vector2 p1 = new Vector2(Tool.SnapInfo[0].SnapLine.p1);
                        Vector2 r = (new Vector2(Tool.SnapInfo[0].SnapLine.p2)).SubtractNormalized(p1);
                        Vector2 p2 = p1.AddedToPoint(dist, r);
                        Vector2 p3 = p1.AddedToPoint(dist, r.Inverted());
                        Point dp2 = parallelViewMap.ViewManCtoDC(p2);
                        Point dp3 = parallelViewMap.ViewManCtoDC(p3);
                        // XOR drawing with a one-pixel red pen, so drawing the same line again
                        // restores the pixels beneath.
                        using (Cursor.GdiXorDrawing xorDrawing = new Cursor.GdiXorDrawing(graphics, 1, Cursor.GdiXorDrawing.RGB(255, 0, 0)))
                            xorDrawing.DrawLine(dp2, dp3);
                    }
                }

                // Gate: parallel mode proceeds without points once a distance is set. Any other
                // case needs at least one point.
                if (wallTool.Parallel)
                {
                    if (wallTool.Count <= 0 && !wallTool.DistanceSet)
                    {
                        return;
                    }
                }
                else if (wallTool.Count <= 0)
                {
                    return;
                }

                // Half the wall thickness offsets the box sides from the center line. dz is the
                // base, and StoryHeight is the box height.
                double hWidth = wallTool.WallProps.Thickness / 2;
                double dz = point.z;
                double hHeight = wallTool.StoryHeight;

                // Without a start point, the stored points from earlier calls are kept.
                if (wallTool.StartPoint != null)
                {
                    firstPoint = new Vector3(wallTool.StartPoint);
                    secondPoint = new Vector3(point);
                }

                // With a chosen direction, the wall is constrained to it, working in the view
                // manager's coordinates.
                if (wallTool.Parallel && wallTool.InputDirection != null)
                {
                    ViewMap2D viewMap2D = viewMap as ViewMap2D;
                    if (viewMap2D == null)
                    {
                        return;
                    }

                    ViewMan2D vm = viewMap2D.ViewMan2D;
                    // With a distance set but no start point, this draws the guide along the
                    // tool's SnapLine. It then marks where a line through the mouse, perpendicular
                    // to the direction, meets it, and stops without a wireframe.
                    if (wallTool.StartPoint == null && wallTool.DistanceSet)
                    {
                        Rectangle clientRect = viewMap2D.ViewForm.ClientRectangle;
                        Vector2 topLeft = viewMap2D.DCtoViewManC(new Point(clientRect.Left, clientRect.Top));
                        Vector2 bottomRight = viewMap2D.DCtoViewManC(new Point(clientRect.Right, clientRect.Bottom));
                        double dist = topLeft.GetDistanceTo(bottomRight);
                        Vector2 p1 = new Vector2(wallTool.SnapLine.p1);
                        Vector2 r = (new Vector2(wallTool.SnapLine.p2)).SubtractNormalized(p1);
                        Vector2 p2 = p1.AddedToPoint(dist, r);
                        Vector2 p3 = p1.AddedToPoint(dist, r.Inverted());
                        Point dp2 = viewMap2D.ViewManCtoDC(p2);
                        Point dp3 = viewMap2D.ViewManCtoDC(p3);
                        using (Cursor.GdiXorDrawing xorDrawing = new Cursor.GdiXorDrawing(graphics, 1, Cursor.GdiXorDrawing.RGB(255, 0, 0)))
                            xorDrawing.DrawLine(dp2, dp3);
                        // The perpendicular is a 10-unit segment from the mouse point along the
                        // direction's perpendicular.
                        Vector2 posD = new Vector2(vm.WCtoViewManC(point));
                        Vector2 posD1 = posD.AddedToPoint(10, wallTool.InputDirection.Perpendiculared());
                        Intersection2.LineIntersectionResult inters = Intersection2.IntersectionTwoLines(new Line2(posD, posD1), wallTool.SnapLine);

                        if (inters.Hit)
                        {
                            Point dcs1 = viewMap2D.ViewManCtoDC(inters.IntersectionPoint);
                            DrawSnapLine(graphics, dcs1);
                        }
                        return;
                    }

                    // The start and mouse point are the result if the lines below do not
                    // intersect.
                    firstPoint = new Vector3(wallTool.StartPoint);
                    secondPoint = new Vector3(point);
                    // The line from the start along InputDirection meets the line through the
                    // mouse perpendicular to it at the mouse's foot on the direction line. For
                    // example, start (0,0), direction (1,0) and mouse (5,3) give end (5,0).
                    Vector2 pnt22 = new Vector2(vm.WCtoViewManC(wallTool.StartPoint));
                    Vector2 pnt23 = pnt22.AddedToPoint(10, wallTool.InputDirection);
                    Vector2 pnt321 = new Vector2(vm.WCtoViewManC(point));
                    Vector2 pnt31 = pnt321.AddedToPoint(10, wallTool.InputDirection.Perpendiculared());
                    Intersection2.LineIntersectionResult intersres = Intersection2.IntersectionTwoLines(pnt22, pnt23, pnt321, pnt31);
                    if (intersres.Hit)
                    {
                        // Both results are converted back to world coordinates.
                        firstPoint = vm.ViewManCtoWC(new Vector3(pnt22));
                        secondPoint = vm.ViewManCtoWC(new Vector3(intersres.IntersectionPoint));
                    }
                }

                // Zero-length input draws nothing.
                if (firstPoint.NearEqual(secondPoint))
                {
                    return;
                }

                Vector2 start = new Vector2(firstPoint);
                Vector2 end = new Vector2(secondPoint);
                // Left shifts both ends half a thickness to the right of the drawn direction, and
                // Right shifts them to the left, so the input line becomes the wall's left or
                // right face. Other modes keep it as the center line. For example, with thickness
                // 0.3, start (0,0) and end (4,0), both ends move 0.15 sideways.
                switch (wallTool.Mode)
                {
                    case FacadeWallTool.InputMode.Left:
                        Vector2 pnt = end.Subtracted(start).Normalized().PerpendicularedRight();
                        start.AddToPoint(hWidth, pnt);
                        end.AddToPoint(hWidth, pnt);
                        break;
                    case FacadeWallTool.InputMode.Right:
                        Vector2 pnt2 = end.Subtracted(start).Normalized().Perpendiculared();
                        start.AddToPoint(hWidth, pnt2);
                        end.AddToPoint(hWidth, pnt2);
                        break;
                }

                // The offset x and y go back into the stored points, so Draw3D uses the shifted
                // line. z stays as taken from the inputs.
                firstPoint.x = start.x;
                firstPoint.y = start.y;
                secondPoint.x = end.x;
                secondPoint.y = end.y;
                // Corners: pointL and pointR sit at the start, and point22 and point23 at the end,
                // on the left and right side respectively.
                Vector2 dir = end.SubtractNormalized(start);
                Vector2 perpL = dir.Perpendiculared();
                Vector2 perpR = dir.PerpendicularedRight();
                Vector2 pointL = start.AddedToPoint(hWidth, perpL);
                Vector2 pointR = start.AddedToPoint(hWidth, perpR);
                Vector2 point22 = end.AddedToPoint(hWidth, perpL);
                Vector2 point23 = end.AddedToPoint(hWidth, perpR);

                // Six quads in order: start cap, right side, end cap, left side, bottom at dz, and
                // top at dz + hHeight.
                Lines3D.Clear();
                Poly3 poly = new Poly3();
                poly.Points.Add(new Vector3(pointR.x, pointR.y, dz));
                poly.Points.Add(new Vector3(pointR.x, pointR.y, dz + hHeight));
                poly.Points.Add(new Vector3(pointL.x, pointL.y, dz + hHeight));
                poly.Points.Add(new Vector3(pointL.x, pointL.y, dz));
                Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(point23.x, point23.y, dz));
                poly.Points.Add(new Vector3(point23.x, point23.y, dz + hHeight));
                poly.Points.Add(new Vector3(pointR.x, pointR.y, dz + hHeight));
                poly.Points.Add(new Vector3(pointR.x, pointR.y, dz));
                Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(point22.x, point22.y, dz));
                poly.Points.Add(new Vector3(point22.x, point22.y, dz + hHeight));
                poly.Points.Add(new Vector3(point23.x, point23.y, dz + hHeight));
                poly.Points.Add(new Vector3(point23.x, point23.y, dz));
                Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(pointL.x, pointL.y, dz));
                poly.Points.Add(new Vector3(pointL.x, pointL.y, dz + hHeight));
                poly.Points.Add(new Vector3(point22.x, point22.y, dz + hHeight));
                poly.Points.Add(new Vector3(point22.x, point22.y, dz));
                Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(pointR.x, pointR.y, dz));
                poly.Points.Add(new Vector3(pointL.x, pointL.y, dz));
                poly.Points.Add(new Vector3(point22.x, point22.y, dz));
                poly.Points.Add(new Vector3(point23.x, point23.y, dz));
                Lines3DAddPoly(poly);

                poly = new Poly3();
                poly.Points.Add(new Vector3(pointR.x, pointR.y, dz + hHeight));
                poly.Points.Add(new Vector3(point23.x, point23.y, dz + hHeight));
                poly.Points.Add(new Vector3(point22.x, point22.y, dz + hHeight));
                poly.Points.Add(new Vector3(pointL.x, pointL.y, dz + hHeight));
                Lines3DAddPoly(poly);

                // The lines carry the real coordinates, and base.Draw gets a zero vector instead
                // of the mouse point.
                base.Draw(graphics, viewMap, new Vector3());
            }
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            if (Tool is FacadeWallTool wallTool && wallTool.Count > 0)
            {
                // These fallbacks cover a Draw3D call that comes before Draw has run.
                if (firstPoint == null)
                {
                    firstPoint = new Vector3(wallTool.StartPoint);
                }

                if (secondPoint == null)
                {
                    secondPoint = new Vector3(point);
                }

                Vector2 spStart = new Vector2(firstPoint);
                Vector2 spEnd = new Vector2(secondPoint);
                // The 3D wall uses the stored points, including Draw's offset and projection, at
                // the mouse point's height.
                CreateWall3D(wallTool, new Vector3(spStart.x, spStart.y, point.z), new Vector3(spEnd.x, spEnd.y, point.z));
                if (Cursor3D != null)
                {
                    // The base cursor is drawn at the node's world position, moved to the mouse
                    // point's height.
                    Vector3 newpnt = Cursor3D.GetWorldPosition();
                    newpnt.z = point.z;
                    base.Draw3D(viewMap, newpnt);
                }
            }
        }
    }
}
