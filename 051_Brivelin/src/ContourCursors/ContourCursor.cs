/*
 * Draws a cursor that outlines a stored contour centred on the pointer, with a small screen-space
 * cross marking the pointer itself. Without a contour it falls back to the base cursor drawing.
 * Draw rebuilds the outline from a fresh copy on every call, so the stored contour is never moved.
 */
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace ContourCursors
{
    internal class ContourCursor : CursorBaseObject
    {
        private readonly Poly3 contourPoly;
        public double OffsetZ { get; }
        public ContourCursor(Tool tool, BaseObjectCollList objects, Vector3 startPoint, Poly2 contour, double offsetZ) : base(tool, new BaseObjectCollList(objects), startPoint)
        {
            this.OffsetZ = offsetZ;
            if (contour != null)
            {
                this.contourPoly = new Poly3(contour);
            }
        }
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            Point center = viewMap.WCtoDC(point);
            if (this.contourPoly == null)
            {
                base.Draw(graphics, viewMap, point);
                return;
            }
            this.contourPoly.Closed = true;
            base.Lines3D.Clear();
            Poly3 movedContour = new Poly3(this.contourPoly);
            // Moving the copy by point minus its centre puts the centre on the pointer. For
            // example, centre (2,1,0) and point (5,5,0) shift every vertex by (3,4,0).
            movedContour.Translate(point - movedContour.GetCenter());
            this.cursorType = 0;
            this.Lines3DAddPoly(movedContour);
            // The lines already sit at the pointer, so the base draw gets a zero offset.
            base.Draw(graphics, viewMap, new Vector3());
            using (Cursor.GdiXorDrawing xorDrawing = new Cursor.GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
            {
                // Each cross arm reaches 10 device pixels either side of the pointer's screen
                // position.
                Point from = new Point(center.X, center.Y - 10);
                Point to = new Point(center.X, center.Y + 10);
                xorDrawing.DrawLine(from, to);
                from.X = center.X - 10;
                from.Y = center.Y;
                to.X = center.X + 10;
                to.Y = center.Y;
                xorDrawing.DrawLine(from, to);
            }
        }
        public override void DrawLines2D(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
        }
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw3D(viewMap, point);
        }
    }
}
