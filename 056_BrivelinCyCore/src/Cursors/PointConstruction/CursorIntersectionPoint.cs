/*
 * Cursor for picking the intersection of two construction lines. In the 2D view that is the tool's
 * current view, it draws the candidate snap line in red and the first chosen line in green, each
 * stretched across the window. Once an intersection point is set and the tool has at least one
 * point, it draws the parent tool's cursor at that intersection instead of at the mouse. Draw3D
 * and Clear3D forward to the parent cursor under the same two conditions. All three values are set
 * from outside through the properties at the end.
 */
namespace Torvolio.CyCore.Cursors.PointConstruction
{
    using System.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyVisu.Public;
    using Torvolio.CyCore.Tools.PointConstruction;

    /// <summary>
    ///<summary>english Cursor Tool Intersection Point of two construction Line ></summary>
    ///<summary>deutsch Cursor Werkzeug Schnittpunkt zweier Konstruktionslinien ></summary>
    /// </summary>

    public class CursorIntersectionPoint : CursorStandard
    {
        /// <summary>
        /// Line under the cursor that could be chosen next, in view-manager coordinates.
        /// </summary>
        private Line2 snapLine;
        /// <summary>
        /// Line already chosen as the first of the two, in view-manager coordinates.
        /// </summary>
        private Line2 firstLine;
        /// <summary>
        /// Where the two lines meet. When set, it replaces the mouse point for the parent cursor.
        /// </summary>
        private Vector3 intersectionPoint;

    public CursorIntersectionPoint(Tool tool, CursorType cursorType): base(tool, cursorType)
    {
            cursorCrossWireAlways = true;
        }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);
            // If neither line is set, only the standard cursor is drawn, even when an intersection
            // point exists.
            if (snapLine!=null||firstLine!=null)
            {
                // Compared with the tool's current view, so lines show only in the view the tool
                // is working in.
                if (viewMap == tool.CurrentViewMap)
                {
                    ViewMap2D viewMap2D = viewMap as ViewMap2D;
                    if (viewMap2D == null || viewMap2D.ViewForm == null)
                        return;
                    Rectangle rectFormCl = viewMap2D.ViewForm.ClientRectangle;
                    Vector2 ptCornerLT = viewMap2D.DCtoViewManC(new Point(rectFormCl.Left, rectFormCl.Top));
                    Vector2 ptCornerRB = viewMap2D.DCtoViewManC(new Point(rectFormCl.Right, rectFormCl.Bottom));
                    // The window diagonal in view-manager units. Stretching each line by it in
                    // both directions from its first endpoint carries the line across the window
                    // when that point is visible.
                    double length = ptCornerLT.GetDistanceTo(ptCornerRB);
                    if (snapLine != null)
                    {
                        Vector2 p1v = new Vector2(snapLine.p1);
                        Vector2 p2v = new Vector2(snapLine.p2);
                        // Unit direction along the snap line, used to extend it both ways from p1.
                        Vector2 dir = p2v.SubtractNormalized(p1v);
                        Vector2 pa1 = p1v.AddedToPoint(length, dir);
                        Vector2 pa2 = p1v.AddedToPoint(length, dir.Inverted());
                        Point pointPa1 = viewMap2D.ViewManCtoDC(pa1);
                        Point pointPa2 = viewMap2D.ViewManCtoDC(pa2);
                        // Snap line in red, one pixel wide.
                        using (GdiXorDrawing gdixorLine = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(255, 000, 000)))
                        {
                            gdixorLine.DrawLine(pointPa1, pointPa2);
                        }
                    }
                    if (firstLine != null)
                    {
                        Vector2 p1v = new Vector2(firstLine.p1);
                        Vector2 p2v = new Vector2(firstLine.p2);
                        Vector2 dir = p2v.SubtractNormalized(p1v);
                        Vector2 pa1 = p1v.AddedToPoint(length, dir);
                        Vector2 pa2 = p1v.AddedToPoint(length, dir.Inverted());
                        Point pointPa1 = viewMap2D.ViewManCtoDC(pa1);
                        Point pointPa2 = viewMap2D.ViewManCtoDC(pa2);
                        // First line in green, one pixel wide, so the two lines can be told apart.
                        using (GdiXorDrawing gdixorLine = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(000, 255, 000)))
                        {
                            gdixorLine.DrawLine(pointPa1, pointPa2);
                        }
                    }

                    // In 2D, the intersection is shown only while at least one of the lines is set
                    // and the view matches, since this check is nested inside both conditions.
                    if (intersectionPoint!=null)
                    {
                        ToolIntersectionPoint tool = this.tool as ToolIntersectionPoint;
                        if (tool != null)
                        {
                            if (tool.Count > 0)
                            {
                                // The parent cursor is drawn at the intersection point, not at the
                                // mouse point, so the preview snaps there.
                                tool.ParentTool.Cursor.Draw(graphics, viewMap, intersectionPoint);
                            }
                        }
                    }
                }
            }
        }

    ///<summary>english Draw a 3D cursor ></summary>
    ///<summary>deutsch Zeichnen eines 3D-Cursors ></summary>
    /// </summary>
    public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw3D(viewMap, point);
            // Unlike Draw, 3D drawing needs no line to be set, only the intersection point and at
            // least one tool point.
            if (intersectionPoint!=null)
                {
                ToolIntersectionPoint tool = this.tool as ToolIntersectionPoint;
                if (tool != null && tool.Count > 0)
                {
                       tool.ParentTool.Cursor.Draw3D(viewMap, intersectionPoint);
                }
            }
        }

        public override void Clear3D(IViewMapGeo viewMap)
        {
            base.Clear3D(viewMap);
            // Uses the same conditions as Draw3D, so the parent cursor's 3D drawing is cleared
            // only when it would have been drawn.
            if (intersectionPoint != null)
            {
                ToolIntersectionPoint tool = this.tool as ToolIntersectionPoint;
                if (tool != null)
                {
                    if (tool.Count > 0)
                    {
                        tool.ParentTool.Cursor.Clear3D(viewMap);
                    }
                }
            }
        }

        /// <summary>
        /// Set by the tool as the line under the cursor changes; null hides the red line.
        /// </summary>
        public Line2 CurrentSnapLine { get => snapLine; set => snapLine = value; }
        /// <summary>
        /// Null hides the green line.
        /// </summary>
        public Line2 FirstIntersectionLine { get => firstLine; set => firstLine = value; }
        /// <summary>
        /// Null stops the parent cursor from being drawn or cleared through this cursor.
        /// </summary>
        public Vector3 IntersectionPoint { get => intersectionPoint; set => intersectionPoint = value; }
    }

}
