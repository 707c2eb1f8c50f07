/*
 * Roof-hole tool that collects a free polygon click by click and inserts it as a hole into the
 * current roof surface. From click step 1 onward, each click appends the snapped target point. The
 * hole is inserted through CreateAndInsertIntoRoof in any of three ways: clicking again on the
 * first or last point of a polygon with more than two points, pressing Return, or choosing Done.
 * While the polygon is being drawn, the cursor preview is the polygon so far plus the live target
 * point.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using System.Windows.Forms;

namespace DortaRo.Common.Tools.Roof
{
    public class ToolRoofHolePoly : ToolRoofHolesBase
    {
        public ToolRoofHolePoly(Document doc, BFoil foil, string undoText) : base(doc, foil, undoText)
        {
        }

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);
            // The preview is built on a clone so the rubber-band point never enters Poly itself.
            // Only clicks handled in TransferPoint add points to Poly.
            if (ClickStep >= 1 && Poly.Points.Count > 0)
            {
                SetTargetPoint(CurrentViewMap as ViewMapGeo);

                Poly3 currentPoly = Poly.Clone() as Poly3;
                currentPoly.Points.Add(targetPoint);
                CursorPolyList.Add(currentPoly);

            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            try
            {
                // The point passed in is not used; the tool's target point, computed from the
                // current view, is taken instead.
                SetTargetPoint(CurrentViewMap as ViewMapGeo);

                if (this.ClickStep >= 1)
                {
                    // Closing requires at least three points already taken, and the target must
                    // lie within 0.0001 of the first or the last point. For example, a click
                    // 0.00005 from the first point of a triangle inserts the hole instead of
                    // adding a fourth point.
                    if (Poly.Points.Count > 2)
                    {
                        Vector3 point1 = Poly.Points[0];
                        Vector3 point2 = Poly.Points[Poly.Points.Count - 1];
                        if (targetPoint.GetDistanceTo(point1) < 0.0001 || targetPoint.GetDistanceTo(point2) < 0.0001)
                        {
                            CreateAndInsertIntoRoof(currRoofSurfaceEle, holeProperties, Poly);
                            return Result.ThreeClicksAreClosed;
                        }
                    }
                    // A clone of the target point is appended, not the targetPoint object itself.
                    Poly.Points.Add(targetPoint.Clone() as Vector3);
                }
                return Result.None;
            }
            catch { return Result.Error; }
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            // Return inserts the polygon made from the points taken so far, skipping the
            // closing-click check.
            if (e.KeyData == Keys.Return)
            {
                CreateAndInsertIntoRoof(currRoofSurfaceEle, holeProperties, Poly);
                return Result.ThreeClicksAreClosed;
            }

            return base.OnKeyDown(sender, e, viewMap);
        }

        public override void Menu_DoneClick(object sender, System.EventArgs e)
        {
            // The hole is inserted before the base Done handler runs.
            CreateAndInsertIntoRoof(currRoofSurfaceEle, holeProperties, Poly);
            base.Menu_DoneClick(sender, e);
        }
    }
}
