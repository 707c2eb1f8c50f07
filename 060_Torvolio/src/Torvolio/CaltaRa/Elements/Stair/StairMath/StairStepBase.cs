using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    public class StairStepBase
    {
        private StaircaseBase stairSim;
        internal object mUserData;
        private int mIndex = -1;

        /// <summary>
        /// creates a new StairStepBase under the given parent and the given step (level) index
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="item"></param>
        public StairStepBase(StaircaseBase parent, int item)
        {
            stairSim = parent;
            mIndex = item;
        }

        public virtual StairStepBase newStep(StaircaseBase parent, int item)
        {
            return new StairStepBase(parent, item);
        }

        public Poly2 GetPoly2()
        {
            return GetPoly2(0);
        }

        /// <summary>
        /// gets the 2d Poly of the step
        /// </summary>
        /// <param name="overhang">an overhang of the step (positive value will expand the step, negative value shrinks the step, when > 0.0001</param>
        /// <returns></returns>
        public Poly2 GetPoly2(double overhang)
        {
            StairCurve left = stairSim.CurveBorderLeft;
            StairCurve right = stairSim.CurveBorderRight;
            return GetPoly2(overhang, left, right);
        }

        public static Poly2 GetPoly2(double overhang, double dStartPosLeft, double dEndDistanceLeft, StairCurve left, double dStartPosRight, double dEndDistanceRight, StairCurve right)
        {
            try
            {
                // Swaps start and end when they are given in descending order, so both borders are
                // walked forward.
                ab.UsefulFormulas.ChangeWhenStartLowerEnd(ref dStartPosLeft, ref dEndDistanceLeft);
                ab.UsefulFormulas.ChangeWhenStartLowerEnd(ref dStartPosRight, ref dEndDistanceRight);

                Poly2 newPoly = new Poly2();

                Vector2 point = null;
                for (int i = 0; left.NextPosition(i, dStartPosLeft, dEndDistanceLeft, ref point); i++)
                {
                    newPoly.Points.Add(point);
                }
                Poly2 newPolyOnRight = new Poly2();
                for (int i = 0; right.NextPosition(i, dStartPosRight, dEndDistanceRight, ref point); i++)
                {
                    newPolyOnRight.Points.Add(point);
                }
                // The right border is added in reverse so the polygon runs along the left border
                // and back along the right one.
                for (int i = newPolyOnRight.Points.Count - 1; i >= 0; i--)
                {
                    newPoly.Points.Add(newPolyOnRight.Points[i]);
                }

                //when the signed area of the poly is < 0 then the overhang must be reverted otherwise the overhang does not work in the right way
                double overhangTmp = overhang;
                if (newPoly.SignedArea < 0)
                {
                    overhangTmp *= -1;
                }

                int newPolyPointCount = newPoly.Points.Count - 1;
                // Needs at least two points; zero or one point gives null.
                if (newPolyPointCount <= 0)
                {
                    return null;
                }

                if (newPoly.Points[0].NearEqual(newPoly.Points[newPolyPointCount], 0.0001))
                {
                    //the start and the endpoint are the same so there will not be enough points for the later line intersctions
                    return null;
                }

                // The overhang is applied only beyond 0.0001: the chord from the first to the last
                // point is shifted in parallel, and both end points are moved to where it meets
                // the first and last edges.
                if (Util.Abs(overhang) > 0.0001)
                {
                    //if there is an angle only create polys with more points that the xmin, xmax are not violated
                    Line2 curveFoot = new Line2(newPoly.Points[0].Clone() as Vector2, newPoly.Points[newPolyPointCount].Clone() as Vector2);
                    curveFoot.CreateParallel(overhangTmp, curveFoot);

                    if (newPoly.Points[0].NearEqual(newPoly.Points[1], 0.0001))
                    {
                        //the first and the seecond point are nearly equal. This is caused by a to big overhang and would cause an invalid intersection
                        return null;
                    }

                    if (newPoly.Points[newPolyPointCount].NearEqual(newPoly.Points[newPolyPointCount - 1], 0.0001))
                    {
                        //the last and the second last point are nearly equal. This is caused by a to big overhang and would cause an invalid intersection
                        return null;
                    }

                    // Both edges run from an end point inward, so each meets the shifted chord at
                    // its own side.
                    Line2 firstST = new Line2(newPoly.Points[0], newPoly.Points[1]);
                    Line2 lastST = new Line2(newPoly.Points[newPolyPointCount], newPoly.Points[newPolyPointCount - 1]);
                    double epsilon = 1e-12;
                    Vector2 vSegOffsetFirst = new Vector2();
                    Vector2 vSegOffsetSecond = new Vector2();

                    curveFoot.IntersectLine(firstST, epsilon, vSegOffsetFirst);
                    curveFoot.IntersectLine(lastST, epsilon, vSegOffsetSecond);
                    newPoly.Points[0].CopyValuesFrom(vSegOffsetFirst);

                    //the last point is modifed is at index newPoly.Points.Count -1 otherwise there is an error in a polygon with two points
                    newPoly.Points[newPolyPointCount].CopyValuesFrom(vSegOffsetSecond);
                }

                newPoly.RemoveDuplicates();
                return newPoly;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        /// <summary>
        /// gets the 2d Poly of the step
        /// </summary>
        /// <param name="overhang">an overhang of the step (positive value will expand the step, negative value shrinks the step, when > 0.0001</param>
        /// <returns></returns>
        public Poly2 GetPoly2(double overhang, StairCurve left, StairCurve right)
        {
            try
            {
                // The step index must be valid for both borders; an index outside either list ends
                // in the catch and gives null.
                StepPoint stepLeft = left.Stairs[mIndex];
                StepPoint stepRight = right.Stairs[mIndex];

                double from = stepLeft.mDistance;
                double to = from + stepLeft.mGoing;

                double fromRight = stepRight.mDistance;
                double toRight = fromRight + stepRight.mGoing;


                return GetPoly2(overhang, from, to, left, fromRight, toRight, right);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        public double ZLevel
        {
            get
            {
                try
                {
                    // Height of the top of this step: index 0 is one step height up, e.g. index 4
                    // with a 0.18 step height gives 0.9.
                    return stairSim.mProps.StepHeight * (mIndex + 1);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                    return 0;
                }
            }
        }

        public StairCurve BorderLeft
        {
            get { return stairSim.CurveBorderLeft; }
        }

        public StairCurve BorderRight
        {
            get { return stairSim.CurveBorderRight; }
        }

        /// <summary>
        /// gets the parent - the model
        /// </summary>
        public StaircaseBase Parent
        {
            get
            {
                try
                {
                    return stairSim;
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                    return null;
                }
            }
        }
    }
}
