/*
 * Static 2D helpers for stair geometry. They cover point-on-segment and point-on-line tests, a
 * signed point-to-line distance, an angle normalised to 0 to 2π, parallel offsets of lines,
 * classification of edge crossings, and polygon cleanup. The class has no fields, so each method
 * depends only on its arguments. PolyCleanUp ties most of the helpers together. It classifies edge
 * pairs with AreEdge2CrossingEdge1, which relies on IsOnLine and IsOnLineSegment, and it moves
 * vertices to points found by Intersection. GetDistanePointLine drives its optional thinning of
 * near-collinear points.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using CyMath = Torvolio.CyMath;
using Torvolio.CaltaRa.Elements.Stair.StairMath;

namespace ab
{
    internal class UsefulFormulas
    {
        /// <summary>
        /// This is only a bounding-box test. It returns true when P lies inside the box spanned by
        /// P1 and P2, widened by dTol on every side, and it never checks the line itself. For P1
        /// (0,0), P2 (2,2) and dTol 0.01, P (1,0) gives true, while P (3,0) fails the x bound and
        /// gives false.
        /// </summary>
        public static bool IsOnLineSegment(Vector2 P, Vector2 P1, Vector2 P2,
            double dTol)
        {
            if (P.x < Math.Min(P1.x, P2.x) - dTol) return false;
            if (P.y < Math.Min(P1.y, P2.y) - dTol) return false;
            if (P.x > Math.Max(P1.x, P2.x) + dTol) return false;
            if (P.y > Math.Max(P1.y, P2.y) + dTol) return false;

            return true;
        }

        /// <summary>
        /// Adds the real line test to the box check: P must also lie within dTol of its
        /// perpendicular foot on l. A null foot counts as not on the line.
        /// </summary>
        public static bool IsOnLine(Vector2 P, Line2 l, double dTol)
        {
            if (IsOnLineSegment(P, l.p1, l.p2, dTol))
            {
                // Calculate intersection point
                Vector2 Pi = l.PerpendicularPoint(P);
                if (Pi != null)
                {
                    if (Pi.GetDistanceTo(P) < dTol)
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the signed distance from P to the infinite line LP1→LP2, computed as the 2D
        /// cross product divided by the line's length. The value is positive on the left of the
        /// direction when y points up. For LP1 (0,0), LP2 (2,0) and P (1,3) the result is (2·3 −
        /// 0·1)/2 = 3, and P (1,−3) gives −3. When both direction components are below 1e-8, the
        /// unsigned distance to LP1 is returned instead.
        /// </summary>
        public static double GetDistanePointLine(Vector2 LP1, Vector2 LP2, Vector2 P)
        {
            Vector2 vL = LP2 - LP1;
            Vector2 vP = P - LP1;
            if (Util.Abs(vL.x) < 1.0e-8 && Util.Abs(vL.y) < 1.0e-8) return vP.Length;
            return (vL.x * vP.y - vL.y * vP.x) / vL.Length;
        }

        /// <summary>
        /// Maps Util.Atan2 into 0 to 2π. A result below −1e-8 gets 2π added, so y −1 and x 0 give
        /// 3π/2 instead of −π/2. Small negatives between −1e-8 and 0 are kept unchanged.
        /// </summary>
        public static double atan2(double y, double x)
        {
            double PIx2 = Math.PI * 2.0;

            double angle;
            angle = Util.Atan2(y, x); // -Pi ... Pi

            if (Util.Abs(angle - PIx2) < 1.0e-08 ) angle = 0.0;

            if (angle < -1.0e-08)
                angle += PIx2;

            return angle;
        }

        /// <summary>
        /// Offsets S1 by dis along its unit right-hand normal (dy, −dx)/len and returns the result
        /// through S2. For S1 from (0,0) to (1,0) and dis 0.2 the shift is (0, −0.2), so a positive
        /// dis moves the line to the right of its direction. A line shorter than 1e-8 returns false
        /// and leaves S2 as it was.
        /// </summary>
        public static bool MoveParallel(Line2Dl S1, double dis, ref Line2Dl S2)
        {
            double dx = S1.p2.x - S1.p1.x;
            double dy = S1.p2.y - S1.p1.y;
            double len = Util.Sqrt(dx * dx + dy * dy);
            if (len > 1.0e-8)
            {
                Line2Dl S3 = new Line2Dl(S1);
                double udy = dy / len;
                double udx = dx / len;

                double dx1 = dis * udy;
                double dy1 = dis * -udx;
                S3.p1.x = S1.p1.x + dx1;
                S3.p1.y = S1.p1.y + dy1;
                S3.p2.x = S1.p2.x + dx1;
                S3.p2.y = S1.p2.y + dy1;
                S2 = S3;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Uses the same offset as the Line2Dl overload. For a line shorter than 1e-8 it returns
        /// false and leaves l unchanged.
        /// </summary>
        public static bool MoveParallel(Line2 l, double dis)
        {
            double dx = l.p2.x - l.p1.x;
            double dy = l.p2.y - l.p1.y;
            double len = Util.Sqrt(dx * dx + dy * dy);
            if (len > 1.0e-8)
            {
                double udy = dy / len;
                double udx = dx / len;

                double dx1 = dis * udy;
                double dy1 = dis * -udx;
                // Unlike the Line2Dl overload, this one changes l's endpoints in place.
                l.p1.x = l.p1.x + dx1;
                l.p1.y = l.p1.y + dy1;
                l.p2.x = l.p2.x + dx1;
                l.p2.y = l.p2.y + dy1;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Intersects the two lines at S and classifies the result. If IntersectLine reports no
        /// intersection, it returns 2 when l2's start lies on l1 within dTol, and −1 otherwise.
        /// Otherwise S must fall inside both edges' boxes widened by dTol, or the result is 0. Even
        /// then, 1 comes only when S is more than 2·dTol from both ends of l2. For l1 (0,0)-(2,0)
        /// and l2 (1,−1)-(1,1), S is (1,0) and the result is 1. For l2 (1,0)-(1,1), S sits on l2's
        /// start, so the result is 0.
        /// </summary>
        public static int AreEdge2CrossingEdge1(Line2 l1, Line2 l2, double dTol)
        {
            //
            // return 0 wenn Kanta 2 keine gemeinsame Punkt mit Kante 1 im Bereich äußere Kante_1 hat
            // return 1 wenn Kante 2 die Kante 1 schneiden
            // return 2 wenn Kante 2 die Kante 1 verlängert
            // return -1 wenn Kante 2 parallel zu Kante 1 ist
            double d, d1, dx, dy, xx, yy, uU;
            Vector2 S = new Vector2();

            Line2.IntersectLineResult result = l1.IntersectLine(l2, S);

            if (result == Line2.IntersectLineResult.NoIntersection)
            {
                if (IsOnLine(l2.p1, l1, dTol))
                    return 2;
                else
                    return -1;
            }

            // Calculate xx, yy
            xx = Util.Min(l1.p1.x, l1.p2.x) - dTol;
            yy = Util.Min(l1.p1.y, l1.p2.y) - dTol;
            uU = Util.Max(l1.p1.x, l1.p2.x) + dTol;
            d1 = Util.Max(l1.p1.y, l1.p2.y) + dTol;

            // Test eighter intersection point is on line e
            if (S.x < xx || S.x > uU || S.y < yy || S.y > d1)
                return 0;

            // Calculate xx, yy
            xx = Util.Min(l2.p1.x, l2.p2.x) - dTol;
            yy = Util.Min(l2.p1.y, l2.p2.y) - dTol;
            uU = Util.Max(l2.p1.x, l2.p2.x) + dTol;
            d1 = Util.Max(l2.p1.y, l2.p2.y) + dTol;

            // Test eighter intersection point is on line e1
            if (S.x < xx || S.x > uU || S.y < yy || S.y > d1)
                return 0;

            // Calculate distance between point and start point of second line
            dx = S.x - l2.p1.x;
            dy = S.y - l2.p1.y;
            d = Util.Sqrt(dx * dx + dy * dy);

            // Calculate distance between point and end point of second line
            dx = S.x - l2.p2.x;
            dy = S.y - l2.p2.y;
            d1 = Util.Sqrt(dx * dx + dy * dy);

            // At this point d1 holds the distance from S to l2's end, no longer a box bound, and
            // both distances must exceed twice the tolerance.
            if (d > dTol * 2.0 && d1 > dTol * 2.0)
                return 1;

            return 0;
        }

        /// <summary>
        /// Returns true unless IntersectLine reports no intersection. ss is the point that receives
        /// the intersection, so callers pass an existing vector, as PolyCleanUp does with p.
        /// </summary>
        public static bool Intersection(Line2 l1, Line2 l2, ref Vector2 ss)
        {
            return l1.IntersectLine(l2, ss) != Line2.IntersectLineResult.NoIntersection;
        }

        /// <summary>
        /// Returns a segment near indexPt whose two ends are more than eps apart, after clamping
        /// indexPt into the list. At index 0 the segment runs from the first point to the next
        /// distinct one. At the last index it runs from the nearest distinct earlier point to the
        /// last point. Elsewhere it runs from the point before indexPt to the first distinct point
        /// at or after it. For (0,0), (0,0), (1,0) with index 0 and eps 1e-6, the result is
        /// (0,0)-(1,0). If no point is farther than eps from the anchor, as in a single-point list,
        /// the result is null.
        /// </summary>
        public static Line2 GetLineFromSpline(CyMath.Collections.Vector2List spline, int indexPt, double eps)
        {
            if (indexPt < 0) indexPt = 0;
            if (indexPt > spline.Count - 1) indexPt = spline.Count - 1;

            CyMath.Vector2 p = null;

            if (indexPt == 0)
            {
                CyMath.Vector2 pp = spline[0];
                for (int i = 1; i < spline.Count && p == null; i++)
                    if (pp.GetDistanceTo(spline[i]) > eps)
                        p = spline[i];

                if (p != null)
                {
                    return new Line2(pp, p);
                }
            }
            else if (indexPt == spline.Count - 1)
            {
                CyMath.Vector2 pp = spline[indexPt];
                for (int i = indexPt - 1; i >= 0 && p == null; i--)
                    if (pp.GetDistanceTo(spline[i]) > eps)
                        p = spline[i];

                if (p != null)
                {
                    return new Line2(p, pp);
                }
            }
            else
            {
                CyMath.Vector2 pp = spline[indexPt - 1];
                for (int i = indexPt; i < spline.Count && p == null; i++)
                    if (pp.GetDistanceTo(spline[i]) > eps)
                        p = spline[i];

                if (p!= null)
                {
                    return new Line2(pp, p);
                }
            }
            
            return null;
        }

        /// <summary>
        /// Runs the cleanup without the thinning pass, because 0 does not exceed the 1e-200
        /// threshold.
        /// </summary>
        public static CyMath.Collections.Vector2List PolyCleanUp(int lKen, CyMath.Collections.Vector2List xy,
                                                     double dMinLen)
        {
            return PolyCleanUp(lKen, xy, dMinLen, 0);
        }

        /// <summary>
        /// Drops points that end edges shorter than dMinLen, cuts out loops between crossing edges
        /// and merges collinear runs, then optionally thins near-collinear points. Edge i runs from
        /// DP[i] to TDP[i], which starts as DP[i+1], and the last edge closes back to DP[0].
        /// cleanInfo marks each point as kept (1) or dropped (0). With lKen 2 the crossing scan
        /// stops three points before the end. With lKen 1 a crossing is accepted only at least
        /// halfway along edge i.
        /// </summary>
        public static CyMath.Collections.Vector2List PolyCleanUp(int lKen, CyMath.Collections.Vector2List xy, double dMinLen, double dEpsUnnecessaryPoints)
        {
            // With fewer than two points, the input list itself is returned.
            if (xy.Count < 2)
                return xy;

            CyMath.Vector2 p = new CyMath.Vector2();
            int start, ende;
            int i, dmb, l_ret, j, j1, ii;
            double dx, dy;
            int[] cleanInfo;
            int DimNr;
            int DimNr3;
            CyMath.Collections.Vector2List DP;
            CyMath.Collections.Vector2List TDP;
            CyMath.Collections.Vector2List resDP;

            ii = 0; dmb = 0;
            DimNr = xy.Count;
            DimNr3 = DimNr - 1;

            if (lKen == 2)
                start = DimNr - 3;
            else
                start = DimNr3;

            cleanInfo = new int[DimNr];
            for (i = 0; i < DimNr; i++)
                cleanInfo[i] = 1;

            DP = new CyMath.Collections.Vector2List(DimNr);
            TDP = new CyMath.Collections.Vector2List(DimNr);

            for (int ijk = 0; ijk < xy.Count; ijk++)
            {
                DP.Add(new CyMath.Vector2(xy[ijk]));
                TDP.Add(new CyMath.Vector2(xy[ijk]));
            }

            // This loop points each TDP[i−1] at DP[i]. It drops point i when the edge ending there
            // is shorter than dMinLen. With dMinLen 0.01 and points (0,0), (0.005,0), (1,0), point
            // 1 is dropped. The check after the loop drops the last point when it lies within
            // dMinLen of the first.
            for (i = 1; i <= DimNr3; i++)
            {
                l_ret = i - 1;
                cleanInfo[i] = 1;
                TDP[l_ret].x = DP[i].x;
                TDP[l_ret].y = DP[i].y;
                dx = TDP[l_ret].x - DP[l_ret].x;
                dy = TDP[l_ret].y - DP[l_ret].y;

                if (Util.Sqrt(dx * dx + dy * dy) < dMinLen)
                    cleanInfo[i] = 0;

            }

            TDP[DimNr3].x = DP[0].x;
            TDP[DimNr3].y = DP[0].y;
            dx = TDP[DimNr3].x - DP[DimNr3].x;
            dy = TDP[DimNr3].y - DP[DimNr3].y;

            if (Util.Sqrt(dx * dx + dy * dy) < dMinLen)
                cleanInfo[DimNr3] = 0;


            // Each kept edge i is tested, with a fixed tolerance of 1e-8, against the edges j1
            // from i+1 up to i+4, but not past start+1, wrapping to 0 after the last. The scan
            // stops at the first positive result. The adjacent edge starts where edge i ends, so
            // it gives 0 unless IntersectLine reports no intersection, in which case it gives 2.
            for (i = 0; i <= start; i++)
            {
                if (cleanInfo[i] == 1)
                {
                    ii = 0; dmb = i + 3;
                    if (dmb > start)
                        dmb = start;

                    j1 = i + 1;
                    for (j = i; j <= dmb; j++)
                    {
                        j1 = j + 1;
                        if (j >= DimNr3)
                            j1 = 0;

                        if (i != j1)
                        {
                            if (cleanInfo[j1] == 1)
                            {
                                ii = AreEdge2CrossingEdge1(new Line2(DP[i], TDP[i]),
                                                            new Line2(DP[j1], TDP[j1]), 1.0e-8);
                                if (ii > 0)
                                    break;

                            }
                        }

                    }

                    if (ii >= 0)
                    {
                        // For a crossing at p: if accepted, edge i now ends at p, edge j1 starts
                        // at p and the points between them are dropped. When j1 wrapped to 0,
                        // points i+1 to dmb are dropped instead. If rejected under lKen 1, edge i
                        // starts at p and edge j1 ends there. Edge i is dropped when p lies within
                        // dMinLen of its start.
                        if (ii == 1)
                        {
                            // Accept intersection point
                            bool bAccept = false;
                            int iii = i + 1;
                            if (iii >= DimNr)
                                iii = 0;

                            dx = DP[iii].x - DP[i].x;
                            dy = DP[iii].y - DP[i].y;
                            double orLen = Util.Sqrt(dx * dx + dy * dy);
                            if (Intersection(new Line2(DP[i], TDP[i]),
                                new Line2(DP[j1], TDP[j1]), ref p))
                            {
                                dx = p.x - DP[i].x;
                                dy = p.y - DP[i].y;
                                double curLen = Util.Sqrt(dx * dx + dy * dy);
                                if (curLen < dMinLen)
                                    cleanInfo[i] = 0;

                                bAccept = true;
                                if (lKen == 1)
                                {
                                    if (curLen < (0.5 * orLen - 1.0e-8))
                                        bAccept = false;
                                }

                                if (bAccept)
                                {
                                    TDP[i].x = DP[j1].x = p.x;
                                    TDP[i].y = DP[j1].y = p.y;
                                    if (j1 > 0)
                                    {
                                        for (j = i + 1; j < j1; j++)
                                            cleanInfo[j] = 0;

                                    }
                                    else
                                    {
                                        for (j = i + 1; j <= dmb; j++)
                                            cleanInfo[j] = 0;

                                    }
                                }
                                else
                                {
                                    DP[i].x = TDP[j1].x = p.x;
                                    DP[i].y = TDP[j1].y = p.y;
                                }

                            }
                        }
                        else if (ii == 2)
                        {
                            // Line1 along Line2
                            ende = j1;
                            if (j1 == 0)
                            {
                                ende = DimNr3;
                                cleanInfo[0] = 0;
                            }
                            // Points i+1 through ende are dropped, and so is point 0 when j1
                            // wrapped. Edge i is then extended to where it meets the edge after
                            // j1, and that edge's start moves to the same point. i then jumps to
                            // ende, so the dropped points are not visited again.
                            for (j = i + 1; j <= ende; j++)
                                cleanInfo[j] = 0;

                            j1++;

                            if (j1 > DimNr3)
                                j1 = 0;

                            if (i == j1)
                            {
                                // Clean up failed
                                return null;
                            }

                            if (Intersection(new Line2(DP[i], TDP[i]),
                                new Line2(DP[j1], TDP[j1]), ref p))
                            {
                                TDP[i].x = p.x;
                                TDP[i].y = p.y;
                                dx = TDP[i].x - DP[i].x;
                                dy = TDP[i].y - DP[i].y;
                                if (Util.Sqrt(dx * dx + dy * dy) < dMinLen)
                                    cleanInfo[i] = 0;

                                DP[j1].x = p.x;
                                DP[j1].y = p.y;
                            }
                            i = ende;
                            if (i == 0)
                                i = DimNr3;
                        }
                    }
                }

            }

            resDP = new CyMath.Collections.Vector2List();

            // Thinning starts with the first kept point. A later kept point is kept only when it
            // lies more than dEpsUnnecessaryPoints from the line through the current reference
            // pair, which starts as the first two kept points. Each point kept this way becomes
            // the new end of the pair, and the first one also brings in the second kept point.
            // With lKen 2, a last point on the line is still added if it is more than 1e-5 from
            // the pair's end. If no point leaves the line, the last stored point is appended.
            if (dEpsUnnecessaryPoints > 1e-200)
            {
                int i1 = -1;
                int j2 = -1;
                int it2 = -1;
                for (int ii1 = 0; ii1 < DP.Count; ii1++)
                {
                    if (cleanInfo[ii1] == 1)
                    {
                        i1 = ii1;
                        break;
                    }
                }

                if (i1 < 0)
                    return null;


                resDP.Add(new CyMath.Vector2(DP[i1]));

                for (int ii1 = i1 + 1; ii1 < DP.Count; ii1++)
                {
                    if (cleanInfo[ii1] == 1)
                    {
                        j2 = ii1;
                        break;
                    }
                }

                // There is only 1 element
                if (j2 < 0)
                    return resDP;

                for (int ii1 = j2 + 1; ii1 < DP.Count; ii1++)
                {
                    if (cleanInfo[ii1] == 1)
                    {
                        if (Math.Abs(GetDistanePointLine(DP[i1], DP[j2], DP[ii1])) > dEpsUnnecessaryPoints)
                        {
                            if (it2 < 0)
                                resDP.Add(new CyMath.Vector2(DP[j2]));
                            i1 = j2;
                            j2 = ii1;
                            it2 = ii1;
                            resDP.Add(new CyMath.Vector2(DP[ii1]));
                        }
                        else if (lKen == 2)
                        {
                            if (ii1 + 1 == DP.Count)
                            {
                                if (DP[j2].GetDistanceTo(DP[ii1]) > 1e-5)
                                {
                                    resDP.Add(new CyMath.Vector2(DP[ii1]));
                                }
                            }
                        }
                    }
                }

                if (it2 < 0)
                    resDP.Add(new CyMath.Vector2(DP[DP.Count - 1]));
            }
            else
            {
                // Without thinning, every kept point is returned. These are the working copies
                // built from xy, so the caller's own points are not changed by the cleanup.
                for (int ii1 = 0; ii1 < DP.Count; ii1++)
                {
                    if (cleanInfo[ii1] == 1)
                    {
                        resDP.Add(DP[ii1]);
                    }
                }
            }

            return resDP;
        }

        /// <summary>
        /// Measures p2's distance from the line through p1 and p3 in the x-y plane, ignoring z. It
        /// returns true only when that distance is below dTol yet above 1e-200, so a point lying
        /// exactly on the line gives false. Any exception also gives false.
        /// </summary>
        public static bool TestAligningEdge(CyMath.Vector3 p1, CyMath.Vector3 p2, CyMath.Vector3 p3, double dTol)
        {
            try
            {
                double d = Util.Abs(new CyMath.Geo2D.Line2(p1.x, p1.y, p3.x, p3.y).GetDistanceTo(new CyMath.Vector2(p2.x, p2.y)));
                if (d < dTol && d > 1e-200)
                    return true;

                return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Swaps the two values when dStart is greater, so that afterwards dStart ≤ dEnd. For
        /// example, 5 and 2 become 2 and 5, and equal values stay as they are.
        /// </summary>
        public static void ChangeWhenStartLowerEnd(ref double dStart, ref double dEnd)
        {
            if (dStart > dEnd)
            {
                double t = dEnd;
                dEnd = dStart;
                dStart = t;
            }
        }
    }
}
