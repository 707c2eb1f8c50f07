/*
 * Draws a contour polygon as the cursor, with its centre placed on the mouse point and a small XOR
 * crosshair drawn over it. Without a contour it falls back to the base cursor drawing. The objects
 * are copied into a new list before being handed to the base.
 */
using System.Drawing;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.ConstructionalParts.Cursors
{
    internal class ContourCursor : CursorBaseObject
    {
        public ContourCursor(Tool tool, BaseObjectCollList objects, Vector3 startPoint, Poly2 contour, double offsetZ) : base(tool, new BaseObjectCollList(objects), startPoint)
        {
            OffsetZ = offsetZ;
            if (contour != null)
            {
                contourPoly = new Poly3(contour);
            }
        }

        /// <summary>
        /// Stored at construction and exposed read-only.
        /// </summary>
        public double OffsetZ { get; }

        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            var point2 = viewMap.WCtoDC(point);
            if (contourPoly == null)
            {
                base.Draw(graphics, viewMap, point);
            }
            else
            {
                contourPoly.Closed = true;
                Lines3D.Clear();
                var poly = new Poly3(contourPoly);
                // The drawn copy is recentred on the point each time, so the stored contour never
                // moves.
                poly.Translate(point - poly.GetCenter());
                // This turns off the base cursor shape so that only the contour and the crosshair
                // appear.
                cursorType = CursorType.ccrNone;
                Lines3DAddPoly(poly);
                base.Draw(graphics, viewMap, new Vector3());
                // The crosshair arms reach 10 device units on each side of the mouse point.
                using (var gdixorDrawing = new GdiXorDrawing(graphics, lineWidth, lineColor))
                {
                    var point3 = new Point(point2.X, point2.Y - 10);
                    var point4 = new Point(point2.X, point2.Y + 10);
                    gdixorDrawing.DrawLine(point3, point4);
                    point3.X = point2.X - 10;
                    point3.Y = point2.Y;
                    point4.X = point2.X + 10;
                    point4.Y = point2.Y;
                    gdixorDrawing.DrawLine(point3, point4);
                }
            }
        }

        /// <summary>
        /// Left empty so that no base 2D lines are drawn for this cursor.
        /// </summary>
        public override void DrawLines2D(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
        }

        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            base.Draw3D(viewMap, point);
        }

        private readonly Poly3 contourPoly;
    }
}
