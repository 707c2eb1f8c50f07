/*
 * Draws a guide line through the cursor along the wall tool's input direction and stores on the
 * tool how far that line lies from the start point. Draw first lets the base cursor paint, then
 * calls DrawGuideLine only in a view that shares the start view map's ViewMan. DrawGuideLine also
 * needs the start view map itself and a 2D map whose view is a Form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class WallGuideLineCursor : Torvolio.CyCore.Cursors.Cursor
    {
        public WallGuideLineCursor(Torvolio.CyCore.Tools.Tool tool)
          : base(tool)
        {
        }

        /// <summary>
        /// The guide line runs the viewport diagonal both ways from the cursor, so it crosses the
        /// whole view.
        /// </summary>
        private void DrawGuideLine(Graphics graphics, IViewMapGeo viewMap, Vector3 point, WallTool wallTool)
        {
            if (viewMap != ((Torvolio.CyCore.Tools.Tool)wallTool).StartViewMap)
                return;
            ViewMap2D viewMap2D = viewMap as ViewMap2D;
            if (viewMap2D == null)
                return;
            ViewMan2D viewMan2D = viewMap2D.ViewMan2D;
            Torvolio.CyCore.Cursors.Cursor.GdiXorDrawing gdiXorDrawing = new Torvolio.CyCore.Cursors.Cursor.GdiXorDrawing(graphics);
            try
            {
                if (((IViewMap)viewMap).View is Form)
                {
                    Rectangle clientRectangle = (((IViewMap)viewMap).View as Form).ClientRectangle;
                    Vector2 vector2_1 = new Vector2();
                    Vector2 p1 = new Vector2();
                    viewMap2D.ViewPortViewManC(out vector2_1, out p1);
                    double distanceTo = vector2_1.GetDistanceTo(p1);
                    Vector2 point2_1 = new Vector2(viewMan2D.WCtoViewManC(point));
                    Vector2 p2_1 = point2_1.AddedToPoint(distanceTo, wallTool.InputDirection.Inverted());
                    Vector2 p2_2 = point2_1.AddedToPoint(distanceTo, wallTool.InputDirection);
                    Vector2 point2_2 = new Vector2(viewMan2D.WCtoViewManC(wallTool.StartPoint));
                    // A 10-unit perpendicular through the start point meets the guide line at the
                    // foot of the perpendicular, and the distance to it is the gap between point
                    // and line. For example, direction (1,0), start (0,0) and cursor (3,2) give
                    // the guide line y = 2, the foot (0,2) and a DistanceToRefLine of 2.
                    Vector2 p2_3 = point2_2.AddedToPoint(10.0, wallTool.InputDirection.Perpendiculared());
                    Intersection2.LineIntersectionResult intersectionResult = Intersection2.IntersectionTwoLines(p2_1, p2_2, point2_2, p2_3);
                    if (intersectionResult.Hit)
                        wallTool.DistanceToRefLine = point2_2.GetDistanceTo(intersectionResult.IntersectionPoint);
                    Point p = ((CyCore.ViewMapGeo)viewMap2D).WCtoDC(new Vector3(p2_1));
                    Point p2 = ((CyCore.ViewMapGeo)viewMap2D).WCtoDC(new Vector3(p2_2));
                    gdiXorDrawing.DrawLine(p, p2);
                }
            }
            finally
            {
                // Disposed in finally so the drawing helper is released even if a geometry call
                // throws.
                if (gdiXorDrawing != null)
                    ((IDisposable)gdiXorDrawing).Dispose();
            }
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
        {
            base.Draw(graphics, viewMap, point);
            WallTool tool = this.Tool as WallTool;
            if (tool == null || ((IViewMap)viewMap).ViewMan != ((Torvolio.CyCore.Tools.Tool)tool).StartViewMap.ViewMan)
                return;
            this.DrawGuideLine(graphics, viewMap, point, tool);
        }
    }
}
