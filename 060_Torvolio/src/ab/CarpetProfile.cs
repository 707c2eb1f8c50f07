/*
 * Builds the 3D solid of a stair flight from the parent staircase's border curves and step
 * polygons, and adds helpers for a side profile, a base block and a list of free corners.
 * CreateStairSolid is the public entry point. For a walking line with one element whose border
 * yields a single polygon, it sweeps that polygon across the stair width. Otherwise it gathers
 * start, riser, end, bottom, top and side faces into one list and passes it to Construct. Most
 * private helpers return null on an exception, while CreateStairSolid turns any exception into a
 * BaseArgumentException.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using System;
using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

namespace ab
{
    /// <summary>
    /// Keeps the parent staircase, its properties and its steps. Every method works from these
    /// fields or from its own arguments and keeps no other state.
    /// </summary>
    internal class CarpetProfile
    {
        /// <summary>
        /// Both public fields stay null when the constructor gets a null parent, and mProps is read
        /// from the parent only once, in the constructor.
        /// </summary>
        public StaircaseBase mParent;
        public BaseStairProperties mProps;

        /// <summary>
        /// Read once in the constructor and walked by GetStepPolys. When it is null, that method
        /// fails on Count and returns null.
        /// </summary>
        private StairStepBaseCollection mSteps;

        public CarpetProfile(StaircaseBase parent)
        {
            if (parent != null)
            {
                mParent = parent;
                mProps = mParent.mProps;

                mSteps = mParent.GetSteps(new StairStepBase(null, 0));
            }
        }

        /// <summary>
        /// Turns the step points of a stair curve into a 2D side profile. Each x is a point's
        /// mDistance, and each y is its height above the first point.
        /// </summary>
        private Vector2List CreateProfile(StairCurve cus)
        {
            StepPointCollection points = cus.Stairs;
            Vector2List vl = new Vector2List();
            // Each point except the last adds its own vertex. The last point only supplies the
            // height of a closing vertex placed one going beyond the second-to-last point. With
            // two points at z 0 and 0.18 and a first going of 0.28, vl becomes (0, 0), (0.28,
            // 0.18). With fewer than two points it stays empty.
            for (int i = 0; i < points.Count - 1; i++)
            {
                StepPoint step = points[i];

                double dZ0 = points[0].mKoord.z;

                vl.Add(new Vector2(step.mDistance, step.mKoord.z - dZ0));

                if (i == (points.Count - 2))
                {
                    StepPoint stepEnd = points[i + 1];
                    vl.Add(new Vector2(step.mDistance + step.mGoing, stepEnd.mKoord.z - dZ0));
                }
            }

            // Each segment is passed through CreateParallel with 0.2, and its p1 is taken, plus p2
            // of the final segment. So vll ends up with as many points as vl, and it stays empty
            // when vl has fewer than two.
            Vector2List vll = new Vector2List();
            for (int i = 1; i < vl.Count; i++)
            {
                Line2 l = new Line2(vl[i - 1], vl[i]);
                l.CreateParallel(0.2, l);
                if (i == (vl.Count - 1))
                {
                    vll.Add(l.p1);
                    vll.Add(l.p2);
                }
                else
                    vll.Add(l.p1);
            }

            return StairCurve.chb(vll);
        }

        /// <summary>
        /// Lifts each step's 2D outline to its ZLevel. It skips the last step and any outline that
        /// is null or has fewer than three points. Outlines with a negative signed area are
        /// reversed, so all returned polygons share one winding. Any exception yields null rather
        /// than a partial list.
        /// </summary>
        private Poly3List GetStepPolys()
        {
            try
            {
                Poly3List plTotalArea = new Poly3List();
                int lLault = this.mSteps.Count - 1;

                for (int i = 0; i < this.mSteps.Count; i++)
                {
                    StairStepBase ssNew = this.mSteps[i];

                    if (i != lLault)
                    {
                        Poly2 p2 = ssNew.GetPoly2();
                        if (p2 != null && p2.Points.Count > 2)
                        {
                            Poly3 p3 = new Poly3(p2, ssNew.ZLevel);
                            if (p2.SignedArea < 0)
                                p3.Revert();

                            plTotalArea.Add(p3);
                        }
                    }
                }

                return plTotalArea;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Builds one vertical riser quad for each polygon after the first. The quad hangs
        /// StepHeight below the edge that runs from the polygon's last point to its first. With a
        /// first point at z 0.36 and a StepHeight of 0.18, both ends run down to z 0.18 before the
        /// order is reversed. Only the first and last points are read, so the order of each
        /// polygon's points decides the riser's direction.
        /// </summary>
        private Poly3List CreateRiserPolys(Poly3List innerPoly)
        {
            try
            {
                Poly3List ret = new Poly3List();

                double dHeight = mParent.mProps.StepHeight;
                for (int i = 1; i < innerPoly.Count; i++)
                {
                    Poly3 pl = innerPoly[i];
                    Vector3 v1 = pl.Points[0];
                    Vector3 v2 = pl.Points[pl.Points.Count - 1];

                    Poly3 plNew = new Poly3();
                    plNew.Points.Add(new Vector3(v2.x, v2.y, v2.z));
                    plNew.Points.Add(new Vector3(v2.x, v2.y, v2.z - dHeight));
                    plNew.Points.Add(new Vector3(v1.x, v1.y, v1.z - dHeight));
                    plNew.Points.Add(new Vector3(v1.x, v1.y, v1.z));
                    plNew.Revert();

                    ret.Add(plNew);
                }

                return ret;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Closes the start of the flight with a quad from the first polygon of each list: the
        /// first and last points of the first list's polygon, then the last and first points of the
        /// second list's. An empty list throws inside the try and yields null.
        /// </summary>
        private Poly3 CreateStartPoly(Poly3List innerPoly, Poly3List outerPoly)
        {
            try
            {
                Poly3 ret = new Poly3();
                double dZ1 = innerPoly[0].Points[0].z;

                Vector3 v1 = new Vector3(innerPoly[0].Points[0]);
                Vector3 v3 = new Vector3(outerPoly[0].Points[0]);
                int iCounter1 = innerPoly[0].Points.Count - 1;
                int iCounter3 = outerPoly[0].Points.Count - 1;

                ret.Points.Add(v1);
                ret.Points.Add(innerPoly[0].Points[iCounter1]);
                ret.Points.Add(outerPoly[0].Points[iCounter3]);
                ret.Points.Add(v3);

                return ret;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Builds the far-end quad from the last polygon of each list. In each polygon it takes
        /// cloned copies of the first point tagged with a Vector2List and of the point just before
        /// it. A corner stays null when the tagged point is the polygon's first point or when no
        /// point is tagged. The corners are added as preceding, tagged, tagged, preceding; then the
        /// polygon is closed and reversed.
        /// </summary>
        private Poly3 CreateEndBottomPoly(Poly3List innerPoly, Poly3List outerPoly, Poly3List nBottomPoly)
        {
            try
            {
                Poly3 ret = new Poly3();

                int iCount1 = innerPoly.Count - 1;
                int iCount3 = outerPoly.Count - 1;

                Vector3 pnt1 = null;
                Vector3 pnt2 = null;
                Vector3 pnt3 = null;
                Vector3 pnt4 = null;

                Poly3 pl1 = innerPoly[iCount1];
                Poly3 pl2 = outerPoly[iCount3];

                foreach (Vector3 vs in pl1.Points)
                {
                    if (vs.Tag is Vector2List)
                    {
                        pnt1 = vs.Clone() as Vector3;
                        int iPos = pl1.Points.IndexOf(vs) - 1;
                        if (iPos <= -1)
                            break;

                        pnt2 = pl1.Points[iPos].Clone() as Vector3;

                        break;
                    }
                }

                foreach (Vector3 vs in pl2.Points)
                {
                    if (vs.Tag is Vector2List)
                    {
                        pnt3 = vs.Clone() as Vector3;
                        int iPos = pl2.Points.IndexOf(vs) - 1;
                        if (iPos <= -1)
                            break;

                        pnt4 = pl2.Points[iPos].Clone() as Vector3;

                        break;
                    }
                }

                ret.Points.Add(pnt2);
                ret.Points.Add(pnt1);
                ret.Points.Add(pnt3);
                ret.Points.Add(pnt4);

                ret.Closed = true;
                ret.Revert();

                return ret;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Collects cloned copies of every Vector2List-tagged point into one polygon, walking the
        /// polygons from last to first but each polygon's points in stored order. Unlike the other
        /// null-returning helpers here, it logs the exception through Logging.Log.
        /// </summary>
        private Poly3 CreateBottomOuterPoly(Poly3List bottomOuterPoly)
        {
            try
            {
                Poly3 ret = new Poly3();
                Vector3List tP7Full = new Vector3List();

                for (int i = bottomOuterPoly.Count - 1; i >= 0; i--)
                {
                    foreach (Vector3 vs in bottomOuterPoly[i].Points)
                    {
                        if (vs.Tag is Vector2List)
                        {
                            Vector3 pnt = vs.Clone() as Vector3;
                            tP7Full.Add(pnt);
                        }
                    }
                }

                ret.Points.AddRange(tP7Full);

                return ret;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Extrudes a closed outline straight down to a flat bottom one unit below dZ, so for dZ
        /// 2.0 the bottom lies at z 1.0. The solid is built from a top cap, a bottom cap and one
        /// side quad per edge. It returns null when two neighbouring points, including the last and
        /// the first, are closer than 0.0001. It also returns null when RemoveDuplicates shortens
        /// the x-y projection.
        /// </summary>
        private Solid CreateBaseSolid(double dZ, Poly3 outerPoly)
        {
            try
            {
                Poly3List barrier = new Poly3List();
                Solid ret = new Solid();

                dZ = dZ - 1;

                Poly3 poly = new Poly3();
                poly.Closed = true;
                // The top cap is copied in reverse order, while the bottom cap made from poly2
                // keeps the original order, so the two caps have opposite windings.
                for (int i = outerPoly.Points.Count - 1; i >= 0; i--)
                {
                    int iPos = i - 1;
                    if (iPos < 0)
                        iPos = outerPoly.Points.Count - 1;

                    if (outerPoly.Points[i].GetDistanceTo(outerPoly.Points[iPos]) < 0.0001)
                    {
                        return null;
                    }
                    poly.Points.Add(outerPoly.Points[i].Clone() as Vector3);
                }

                Poly2 poly2 = new Poly2();
                foreach (Vector3 v in outerPoly.Points)
                {
                    poly2.Points.Add(new Vector2(v.x, v.y));
                }
                poly2.RemoveDuplicates();

                if (poly2.Points.Count < outerPoly.Points.Count)
                {
                    return null;
                }

                Poly3 poly3 = new Poly3(poly2, dZ);

                barrier.Add(poly);
                barrier.Add(poly3);

                // Each side quad runs bottom v1, bottom v2, top v2, top v1 along one edge of the
                // reversed top cap. The last edge wraps from the final point back to the first.
                int iCount = poly.Points.Count;
                for (int i = 0; i < iCount; i++)
                {
                    int iPos = i + 1;
                    if (iPos >= iCount)
                        iPos = 0;

                    Vector3 v1 = poly.Points[i];
                    Vector3 v2 = poly.Points[iPos];

                    Vector3 v2Neu = new Vector3(v2.x, v2.y, dZ);
                    Vector3 v1Neu = new Vector3(v1.x, v1.y, dZ);

                    Poly3 poly4 = new Poly3();

                    poly4.Points.Add(v1Neu);
                    poly4.Points.Add(v2Neu);
                    poly4.Points.Add(v2);
                    poly4.Points.Add(v1);

                    barrier.Add(poly4);
                }

                ret.Construct(barrier);
                return ret;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Returns cloned copies of the corners that lie on at most two of the given polygons, with
        /// positions matched within 1e-6. It returns null when no such corner exists. Every point's
        /// Tag is overwritten and some tags are set to null, so Vector2List tags that other helpers
        /// look for are lost afterwards.
        /// </summary>
        private Vector3List GetFreePoints(Poly3List totalList)
        {
            Vector3List vlFinal = new Vector3List();

            //Reset tags
            foreach (Poly3 p3 in totalList)
            {
                foreach (Vector3 vs in p3.Points)
                {
                    vs.Tag = new Vector3List();
                }
            }

            // The first point seen at a location collects matching points from other polygons and
            // clears their tags, so that location is counted only once. A location shared by two
            // polygons ends with one entry, and one shared by three polygons ends with two.
            // Repeats within the same polygon are never compared.
            foreach (Poly3 p3 in totalList)
            {
                foreach (Vector3 vs in p3.Points)
                {
                    if (vs.Tag != null)
                    {
                        foreach (Poly3 p4 in totalList)
                        {
                            if (!p3.Equals(p4))
                            {
                                foreach (Vector3 vs1 in p4.Points)
                                {
                                    if (vs1.Tag != null)
                                    {
                                        double dDist = vs.GetDistanceTo(vs1);

                                        if (dDist < 1e-6)
                                        {
                                            (vs.Tag as Vector3List).Add(vs1);
                                            vs1.Tag = null;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }


            // A surviving point with zero or one match is returned, while a location found on
            // three or more polygons is dropped.
            foreach (Poly3 p3 in totalList)
            {
                foreach (Vector3 vs in p3.Points)
                {
                    if (vs.Tag != null)
                    {
                        if ((vs.Tag as Vector3List).Count < 2)
                            vlFinal.Add(vs.Clone() as Vector3);

                    }
                }
            }

            if (vlFinal.Count < 1)
                return null;

            return vlFinal;
        }

        /// <summary>
        /// Uses matID for every face. The texture matrix comes from the first two points of
        /// mProps.InputPolygon, which therefore needs at least two points. tPoints is set to null
        /// first and is not assigned again. A false result from the parent's GetStepPolys gives
        /// null, and any exception becomes a BaseArgumentException with the
        /// ErrCantCreateSolidFlight text.
        /// </summary>
        public Solid CreateStairSolid(int matID, out SolidCollList tPoints)
        {
            tPoints = null;
            try
            {
                Vector3 v1 = null;
                Vector3 v2 = null;

                Poly3List inner = null;
                Poly3List outter = null;

                Vector2List lbr = null;
                Vector2List lbl = null;

                // Shortcut for a walking line with one element. If the right border spline, offset
                // by FlightpanelThickness, together with the left border curve yields exactly one
                // polygon, that polygon is swept along its plane normal scaled to StairWidth. The
                // body is then shifted back by the same vector. If more than one polygon comes
                // back, the general path below runs instead.
                if (mParent.CurveWalkingLine.Elements.Count == 1)
                {
                    lbr = this.mParent.CurveBorderRight.CreateSpline(
                        mProps.FlightpanelThickness, false);
                    inner = this.mParent.GetBorderPoly(false, eBorderPolyType.eSolidFlight, lbr, mParent.CurveBorderLeft);

                    if (inner.Count == 1)
                    {
                        Poly3 p1 = inner[0];
                        p1.RemoveUnnecessaryPoints();

                        Vector3 pa = p1.GetPolygonPlane().Normal * mParent.mProps.StairWidth;

                        Solid ret1 = new Solid();
                        ret1.Sweep(p1, pa, matID, matID, matID);
                        ret1.Translate(pa * -1);

                        v1 = mProps.InputPolygon.Points[0] as Vector3;
                        v2 = mProps.InputPolygon.Points[1] as Vector3;

                        ret1.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(v1, v2);

                        return ret1;
                    }
                }

                // General path: the left and right border splines, each offset by
                // FlightpanelThickness, give the outer side polygons (left) and the inner side
                // polygons (right).
                lbl = this.mParent.CurveBorderLeft.CreateSpline(
                    mProps.FlightpanelThickness, false);
                lbr = this.mParent.CurveBorderRight.CreateSpline(
                    mProps.FlightpanelThickness, false);

                outter = this.mParent.GetBorderPoly(false, eBorderPolyType.eSolidFlight, lbl, mParent.CurveBorderLeft);
                inner = this.mParent.GetBorderPoly(false, eBorderPolyType.eSolidFlight, lbr, mParent.CurveBorderRight);


                Solid ret = new Solid();

                Poly3List barrier = new Poly3List();

                Poly3List nTop, nBottom;
                if (!mParent.GetStepPolys(mParent.CurveBorderLeft, mParent.CurveBorderRight, out nTop, out nBottom))
                    return null;

                // The end quad and the start quad read the side polygons in their original point
                // order, so they are built before the inner list is reversed in place further
                // down.
                Poly3 nPolyOuterBottom = CreateEndBottomPoly(outter, inner, nBottom);

                barrier.Add(CreateStartPoly(outter, inner));
                // The risers take the first and last point of each bottom polygon, so they must be
                // built before the loop below reverses those polygons in place.
                barrier.AddRange(CreateRiserPolys(nBottom));
                barrier.Add(nPolyOuterBottom);

                foreach (Poly3 p2 in nBottom)
                {
                    p2.Revert();
                    barrier.Add(p2);
                }
                barrier.AddRange(nTop);

                // Both sides are marked closed, and the inner side is also reversed, so the two
                // sides are added with opposite point order.
                foreach (Poly3 p1 in outter)
                {
                    p1.Closed = true;
                    barrier.Add(p1);
                }

                foreach (Poly3 p1 in inner)
                {
                    p1.Closed = true;
                    p1.Revert();
                    barrier.Add(p1);
                }

                ret.Construct(barrier, matID);

                v1 = mProps.InputPolygon.Points[0] as Vector3;
                v2 = mProps.InputPolygon.Points[1] as Vector3;

                ret.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(v1, v2);

                return ret;
            }
            catch
            {
                throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateSolidFlight"));
            }
        }
    }
}
