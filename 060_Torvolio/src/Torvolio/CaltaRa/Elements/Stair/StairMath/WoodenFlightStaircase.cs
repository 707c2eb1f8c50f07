using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using System;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    /// <summary>
    /// Wooden stair flight: wooden treads lying between two stringboards that run along the left
    /// and right border, with wooden handrails. There is no flight panel, so nothing is cut at the
    /// start and end.
    /// </summary>
    internal class WoodenFlightStaircase : StaircaseBase
    {
        /// <summary>
        /// Tread outlines made by PrepareWoodenSteps, at the underside of each tread; used once by
        /// CreateSolids and then dropped, so the next build prepares them again.
        /// </summary>
        private Poly3List mWoodenSteps;

        public WoodenFlightStaircase(BaseStairProperties props)
            : base(props)
        {
        }

        /// <summary>
        /// Sets both railings to wooden handrails and lays out the treads between the borders, the
        /// inner faces of the stringboards. Must run after the curves and steps are computed.
        /// </summary>
        public void PrepareWoodenSteps()
        {
            mProps.HandrailLeft.WoodenHandrail = true;
            mProps.HandrailRight.WoodenHandrail = true;
            mWoodenSteps = new Poly3List();
            if (CurveBorderLeft == null || CurveBorderRight == null)
            {
                return;
            }
            foreach (StairStepBase item in GetSteps(new StairStepBase(null, 0)))
            {
                // The tread fits between the stringboards, so it neither juts out nor is shrunk.
                Poly2 poly = item.GetPoly2(0.0);
                if (poly != null && poly.Points.Count > 2)
                {
                    Poly3 tread = new Poly3(poly, item.ZLevel - mProps.StepThickness);
                    if (poly.SignedArea < 0.0)
                    {
                        tread.Revert();
                    }
                    mWoodenSteps.Add(tread);
                }
            }
        }

        public override SolidCollList CreateSolids()
        {
            try
            {
                if (CurveBorderLeft == null || CurveBorderRight == null)
                {
                    return null;
                }
                if (CurveBorderLeft.Stairs == null || CurveBorderRight.Stairs == null)
                {
                    return null;
                }
                if (mWoodenSteps == null)
                {
                    PrepareWoodenSteps();
                }
                SolidCollList solidCollList = new SolidCollList();
                if (mProps.StepThickness > 0.0)
                {
                    Vector3 motionVector = new Vector3(0.0, 0.0, mProps.StepThickness);
                    foreach (Poly3 tread in mWoodenSteps)
                    {
                        Vector3 start = new Vector3(tread.Points[0]);
                        Vector3 end = new Vector3(tread.Points[tread.Points.Count - 1]);
                        Solid solid = new Solid();
                        tread.Closed = true;
                        solid.Sweep(tread, motionVector, mProps._idStair, mProps._idStair, mProps._idStair);
                        // The grain runs along the tread from its first outline point to its last.
                        solid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(start, end);
                        solidCollList.Add(solid);
                    }
                }
                mWoodenSteps = null;
                solidCollList.AddRange(CreateStringboard(CurveBorderLeft, true));
                solidCollList.AddRange(CreateStringboard(CurveBorderRight, false));
                solidCollList.AddRange(CreateWoodenRailing(mProps.HandrailLeft));
                solidCollList.AddRange(CreateWoodenRailing(mProps.HandrailRight));
                // All parts are built from level zero and lifted to the start level at the end.
                double levelStart = mProps.LevelStart;
                foreach (Solid item in solidCollList)
                {
                    item.Translate(0.0, 0.0, levelStart);
                }
                return solidCollList;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Handrail, staves and newels of one side; a wooden railing has no foot rail.
        /// </summary>
        private SolidCollList CreateWoodenRailing(HandrailProperties railing)
        {
            SolidCollList solidCollList = new SolidCollList();
            if (!railing.CreateHandrail)
            {
                return solidCollList;
            }
            if (railing.Handrail)
            {
                solidCollList.AddRange(CreateRail(railing, true, railing.HandrailHeight));
            }
            if (railing.Staves)
            {
                solidCollList.AddRange(CreateStaves(railing));
            }
            if (railing.Newel)
            {
                solidCollList.AddRange(CreateNewels(railing));
            }
            return solidCollList;
        }

        /// <summary>
        /// One stringboard piece per element of the border curve. Its face runs in the unrolled
        /// side view from DistanceStepToStringboard above the step nosings down to
        /// FlightpanelThickness below them, and is swept outward by StringboardThickness.
        /// </summary>
        private SolidCollList CreateStringboard(StairCurve border, bool isLeft)
        {
            SolidCollList solidCollList = new SolidCollList();
            if (mProps.StringboardThickness <= 0.0)
            {
                return solidCollList;
            }
            Vector2List top = ExtendSpline(border.CreateSpline(-mProps.DistanceStepToStringboard, true));
            Vector2List bottom = ExtendSpline(border.CreateSpline(mProps.FlightpanelThickness, true));
            if (top == null || bottom == null)
            {
                return solidCollList;
            }
            double sign = isLeft ? 1.0 : -1.0;
            foreach (CurveBaseEle element in border.Elements)
            {
                Vector2List topPart = element.ClippSpline(top);
                Vector2List bottomPart = element.ClippSpline(bottom);
                if (topPart == null || bottomPart == null || topPart.Count < 2 || bottomPart.Count < 2)
                {
                    continue;
                }
                Vector2 startXY = new Vector2();
                Vector2 endXY = new Vector2();
                if (!element.GetPositionXY(element.StartX, ref startXY) || !element.GetPositionXY(element.EndX, ref endXY))
                {
                    continue;
                }
                // Maps the element's unrolled length and height into plan, between the start and
                // end point of the element.
                Matrix34 matrix = Matrix34.Translation(-element.StartX, 0.0, 0.0) * Matrix34.RotationX(0.0, -1.0) * Matrix34.FromTwoPoints(new Vector3(startXY), new Vector3(endXY));
                Poly3 face = new Poly3();
                foreach (Vector2 point in topPart)
                {
                    face.Points.Add(matrix.MultPoint(point.x, point.y, 0.0));
                }
                for (int i = bottomPart.Count - 1; i >= 0; i--)
                {
                    face.Points.Add(matrix.MultPoint(bottomPart[i].x, bottomPart[i].y, 0.0));
                }
                face.RemoveDuplicates();
                if (face.Points.Count < 3)
                {
                    continue;
                }
                // Left and right boards are swept in opposite directions; the left outline is
                // reversed so that both keep their faces outward.
                if (isLeft)
                {
                    face.Revert();
                }
                face.Closed = true;
                Vector3 thickness = matrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, mProps.StringboardThickness * sign));
                Solid solid = new Solid();
                solid.Sweep(face, thickness, mProps._idFlightpanel, mProps._idFlightpanel, mProps._idFlightpanel);
                solid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(new Vector3(startXY), new Vector3(endXY));
                solidCollList.Add(solid);
            }
            return solidCollList;
        }

        /// <summary>
        /// Pushes both spline ends outward by 2.0 along their end directions, so that clipping at
        /// the first and last curve element always reaches the ends.
        /// </summary>
        private static Vector2List ExtendSpline(Vector2List spline)
        {
            if (spline == null)
            {
                return null;
            }
            spline.RemoveDuplicates();
            int count = spline.Count;
            if (count < 2)
            {
                return null;
            }
            Vector2 dir = spline[0] - spline[1];
            dir.Normalize();
            spline[0] = spline[0] + dir * 2.0;
            dir = spline[count - 1] - spline[count - 2];
            dir.Normalize();
            spline[count - 1] = spline[count - 1] + dir * 2.0;
            return spline;
        }
    }
}
