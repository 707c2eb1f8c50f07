/*
 * Extends the standard cursor for the tool that picks a start or end point on a construction line.
 * In the 2D view where the tool started, it draws a snap line in red and the tool's constraint
 * line in green. Both lines are stretched across the whole window. While a constraint line exists,
 * drawing, 3D drawing and 3D clearing are also passed on to the parent tool's cursor. The snap
 * line is set from outside through CurrentSnapLine.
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
    ///<summary>english Cursor Tool Start or End Point of construction Line ></summary>
    ///<summary>deutsch Cursor Werkzeug Start- oder Endpunkt einer Konstruktionslinie ></summary>
    /// </summary>
    public class CursorConstraintLinePoint : CursorStandard
    {
        /// <summary>
        /// Snap line in view-manager coordinates: its endpoints go to ViewManCtoDC without prior
        /// conversion.
        /// </summary>
        private Line2 snapLine;
        public CursorConstraintLinePoint(Tool tool, CursorType cursorType): base(tool, cursorType)
        {
            cursorCrossWireAlways = true;
        }
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw(graphics, viewMap, point);
            ToolConstraintLinePoint tool = this.tool as ToolConstraintLinePoint;
            if (tool == null)
                return;
            // The cross wire from the standard cursor is always drawn first; the rest needs at
            // least one of the two lines.
            if(snapLine != null || tool.ConstraintLine != null)
            {
                ViewMap2D viewMap2D = viewMap as ViewMap2D;
                // Without a 2D view and a form, this returns before the parent cursor is drawn.
                if (viewMap2D == null || viewMap2D.ViewForm == null)
                    return;
                Rectangle rectFormCl = viewMap2D.ViewForm.ClientRectangle;
                Vector2 ptCornerLT = viewMap2D.DCtoViewManC(new Point(rectFormCl.Left, rectFormCl.Top));
                Vector2 ptCornerRB = viewMap2D.DCtoViewManC(new Point(rectFormCl.Right, rectFormCl.Bottom));
                // The window diagonal in view-manager units. Extending a line by this length both
                // ways from a point inside the window carries it past every edge; for example, an
                // 800 x 600 pixel window at one unit per pixel gives 1000.
                double length = ptCornerLT.GetDistanceTo(ptCornerRB);
                if(snapLine != null)
                {
                    if (viewMap == tool.StartViewMap)
                    {
                        Vector2 p1v = new Vector2(snapLine.p1);
                        Vector2 p2v = new Vector2(snapLine.p2);
                        // Unit direction from the first to the second endpoint; the drawn segment
                        // runs from p1 - length*dir to p1 + length*dir.
                        Vector2 dir = p2v.SubtractNormalized(p1v);
                        Vector2 pa1 = p1v.AddedToPoint(length, dir);
                        Vector2 pa2 = p1v.AddedToPoint(length, dir.Inverted());
                        Point pointPa1 = viewMap2D.ViewManCtoDC(pa1);
                        Point pointPa2 = viewMap2D.ViewManCtoDC(pa2);
                        // Snap line drawn one pixel wide in red.
                        using (GdiXorDrawing gdixorLine = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(255, 000, 000)))
                        {
                            gdixorLine.DrawLine(pointPa1, pointPa2);
                        }
                    }
                }
                if (tool.ConstraintLine != null)
                {
                    if (viewMap == tool.StartViewMap)
                    {
                        // Unlike the snap line, the constraint line's endpoints are first
                        // converted with L.
                        Vector2 p1v = viewMap2D.L(tool.ConstraintLine.p1);
                        Vector2 p2v = viewMap2D.L(tool.ConstraintLine.p2);
                        Vector2 dir = p2v.SubtractNormalized(p1v);
                        Vector2 pa1 = p1v.AddedToPoint(length, dir);
                        Vector2 pa2 = p1v.AddedToPoint(length, dir.Inverted());
                        Point pointPa1 = viewMap2D.ViewManCtoDC(pa1);
                        Point pointPa2 = viewMap2D.ViewManCtoDC(pa2);
                        // Constraint line drawn one pixel wide in green.
                        using (GdiXorDrawing gdixorLine = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(000, 255, 000)))
                        {
                            gdixorLine.DrawLine(pointPa1, pointPa2);
                        }
                    }
                    // The parent tool's cursor is drawn in any 2D view with a form, not only in
                    // the start view, as long as a constraint line exists.
                    tool.ParentTool.Cursor.Draw(graphics, viewMap, point);
                }
            }
        }

    ///<summary>english Draw a 3D cursor ></summary>
    ///<summary>deutsch Zeichnen eines 3D-Cursors ></summary>
    /// </summary>
    public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            // Forwards 3D drawing to the parent tool's cursor under the same constraint-line
            // condition as Draw.
            base.Draw3D(viewMap, point);
            ToolConstraintLinePoint tool = this.tool as ToolConstraintLinePoint;
            if (tool != null)
            {
                   if (tool.ConstraintLine != null)
                    {
                    tool.ParentTool.Cursor.Draw3D(viewMap, point);
                }
            }
        }

        public override void Clear3D(IViewMapGeo viewMap)
        {
            // Clears the parent cursor's 3D drawing under the same condition that Draw3D used to
            // draw it.
            base.Clear3D(viewMap);
            ToolConstraintLinePoint tool = this.tool as ToolConstraintLinePoint;
            if (tool != null)
            {
                if (tool.ConstraintLine != null)
                {
                    tool.ParentTool.Cursor.Clear3D(viewMap);
                }
            }
        }

        public Line2 CurrentSnapLine { get => snapLine; set => snapLine = value; }
    }

}
