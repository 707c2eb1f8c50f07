/*
 * Roof-hole tool that takes two opposite corners and inserts the rectangle between them as a hole
 * into the current roof surface. ClickStep moves from 1 to 2 to 0 as the two corners are clicked.
 * While at step 2, the cursor preview is the rectangle from P1 to the live target point.
 * RectToPoly makes the rectangle axis-aligned in the reference plane rather than in world XY.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using System.Windows.Forms;

namespace DortaRo.Common.Tools.Roof
{
    public class ToolRoofHoleRect : ToolRoofHolesBase
    {
        public ToolRoofHoleRect(Document doc, BFoil foil, string undoText) : base(doc, foil, undoText)
        {
        }

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);
            if (ClickStep == 2)
            {
                SetTargetPoint(CurrentViewMap as ViewMapGeo);
                // P2 is overwritten with the live target point on each cursor update, so the
                // preview rectangle follows the mouse until the second click.
                P2.CopyValuesFrom(targetPoint);
                Poly3 poly = RectToPoly();
                CursorPolyList.Add(poly);
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            try
            {
                SetTargetPoint(CurrentViewMap as ViewMapGeo);

                if (this.ClickStep == 1)
                {
                    // The first corner is stored as a new vector, and the tool then waits for the
                    // second corner.
                    this.P1 = new Vector3(targetPoint);
                    this.ClickStep = 2;
                }
                else if (this.ClickStep == 2)
                {
                    this.P2 = new Vector3(targetPoint);
                    // ClickStep is reset to 0 before the rectangle is built and inserted, which
                    // ends this rectangle.
                    this.ClickStep = 0;
                    var theShape = RectToPoly();
                    CreateAndInsertIntoRoof(currRoofSurfaceEle, holeProperties, theShape);
                    return Result.ThreeClicksAreClosed;
                }
                else
                {
                    // At any other step, ClickStep is reset to 0 without taking a point.
                    this.ClickStep = 0;
                }
                return Result.None;
            }
            catch { return Result.Error; }
        }

        private Poly3 RectToPoly()
        {
            // The corners are mapped into reference-plane coordinates so the box edges follow that
            // plane's axes. For example, corners (3,1) and (1,4) there give the rectangle (1,1),
            // (3,1), (3,4), (1,4).
            Vector3 refPoint1 = this.ReferenceplaneMatrixInvers.MultPoint(P1);
            Vector3 refPoint2 = this.ReferenceplaneMatrixInvers.MultPoint(P2);
            BBox3 bbox = new BBox3(refPoint1, refPoint2);

            Poly3 theShape = new Poly3();
            // Setting z to 0 puts every corner in the plane before the shape is transformed.
            theShape.Points.Add(new Vector3(bbox.min.x, bbox.min.y, 0));
            theShape.Points.Add(new Vector3(bbox.max.x, bbox.min.y, 0));
            theShape.Points.Add(new Vector3(bbox.max.x, bbox.max.y, 0));
            theShape.Points.Add(new Vector3(bbox.min.x, bbox.max.y, 0));
            theShape.Closed = true;
            // The forward reference-plane matrix moves the rectangle out of plane coordinates into
            // the space of P1 and P2.
            theShape.Transform(new Matrix4(ReferenceplaneMatrix));
            return theShape;
        }
    }
}
