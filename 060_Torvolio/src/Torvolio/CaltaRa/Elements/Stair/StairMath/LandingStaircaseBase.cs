/*
 * Compute drives the model: it builds the walking line, turns its arc elements into landings and
 * its straight elements into flight objects, and removes flights that are too short. It then runs
 * GetSlopedCutHeightStart repeatedly until the steps fit the flights, gives each flight its own
 * two-point input polygon and start level, and keeps the flight in mFlightStairs. Flights,
 * ArcElements, GetSteps, GetDistanceOfStep, AperturePoly, CreateSolids and ReplacementSolid all
 * read the state Compute leaves behind. Subclasses build the solids and may override
 * GetLandingMinOffset, while ChangeGoing searches on a cloned model for the length change that
 * gives a requested going.
 */
using System;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    // Orchestrates a staircase made of several flights joined by landings:
    // distributes the steps over the flights and computes the opening.
    public class LandingStaircaseBase : StaircaseBase
    {
        /// <summary>
        /// One flight per straight walking-line element, in walking-line order. It is assigned near
        /// the end of Compute, and GetDistanceOfStep walks it together with mArcElements.
        /// </summary>
        private StaircaseBase[] mFlightStairs;
        /// <summary>
        /// mStepHeight, mStepCount and mGoing are reset and refilled on every
        /// GetSlopedCutHeightStart call, and Compute copies the values from the last call into
        /// mProps.
        /// </summary>
        private double mStepHeight;
        private int mStepCount;
        private double mGoing;
        /// <summary>
        /// Selects the flight class Compute creates: the wooden types give WoodenFlightStaircase,
        /// and every other value gives StraightFlight.
        /// </summary>
        private eStairType mFlightType = eStairType.SolidStaircase;
        /// <summary>
        /// The arc elements met on the Next chain during the last Compute pass, in order.
        /// GetDistanceOfStep takes entry i as the landing that follows flight i.
        /// </summary>
        private CurveBaseEleCollection mArcElements = new CurveBaseEleCollection();

        public LandingStaircaseBase(BaseStairProperties props, eStairType flightType) : base(props)
        {
            mFlightType = flightType;
        }

        /// <summary>
        /// Minimum length a flight must leave before a following landing. The default of 0 accepts
        /// any leftover.
        /// </summary>
        protected virtual double GetLandingMinOffset(bool onStart, double stepHeight, double going, double thickness)
        {
            return 0.0;
        }

        /// <summary>
        /// Each flight gets one step more than it has goings, so the goings equal the steps minus
        /// the flight count; for example, 16 steps in 2 flights give 14 goings.
        /// </summary>
        public override int GetCntGoings()
        {
            return mProps.StairSteps - Flights.Length;
        }

        /// <summary>
        /// Trial length changes go to a separate model built from cloned properties. The change is
        /// estimated as the going difference times the goings: from 0.26 to 0.28 with 14 goings,
        /// that is 0.28. After each successful change, the clone's resulting Going is compared with
        /// the target, and the estimate is redone from the remaining difference.
        /// </summary>
        public override bool ChangeGoing(double newGoing, int index)
        {
            double eps = 0.00001;
            var prop = mProps.Clone() as BaseStairProperties;
            var stair = BaseStair.NewStairModel(prop) as LandingStaircaseBase;

            if (prop == null || stair == null)
                return false;
            stair.Compute();
            Compute();
            double diff = newGoing - prop.Going;
            int cntGoings = prop.StairSteps - stair.Flights.Length;
            var changeLength = diff * cntGoings;
            // At most 100 rounds are tried; the method returns false if the going never comes
            // within eps.
            for (int i = 0; i < 100; i++)
            {
                if (stair.ChangeStairLenght(changeLength, index))
                {
                    double d = newGoing - stair.mProps.Going;
                    if (Math.Abs(d) < eps)
                    {
                        // Once the clone is close enough, its properties are copied here and this
                        // model gets a change of 0.00001 through ChangeStairLenght. Only if that
                        // succeeds is Going set to the exact requested value.
                        mProps.CopyValuesFrom(stair.mProps);
                        var res = ChangeStairLenght(0.00001, index);
                        if (res)
                            mProps.Going = newGoing;
                        return res;
                    }
                    cntGoings = prop.StairSteps - stair.Flights.Length;
                    changeLength = d * cntGoings;
                    // When the going moved by less than 0.001 since the previous round, the next
                    // change grows by one more d.
                    if (Math.Abs(d - diff) < 0.001)
                        changeLength += d;
                    diff = d;
                }
            }
            return false;
        }
        /// <summary>
        /// Builds rails and staves along every landing. The left rail curve lies half the left rail
        /// width on the negative side of CurveBorderLeft, and the right one half the right width on
        /// the positive side of CurveBorderRight.
        /// </summary>
        protected CySolid.Collections.SolidCollList CreateLandingHandrails(bool isWooden)
        {
            double hWidthL = mProps.HandrailLeft.HandrailWidth / 2.0;
            double hWidthR = mProps.HandrailRight.HandrailWidth / 2.0;

            StairCurve pLeft = CreateHandrailCurve(-hWidthL, 0.1, CurveBorderLeft);
            StairCurve pRight = CreateHandrailCurve(hWidthR, 0.1, CurveBorderRight);

            CySolid.Collections.SolidCollList solids = new CySolid.Collections.SolidCollList();

            for (CurveBaseEle ele = CurveWalkingLine.Elements[0]; ele != null; ele = ele.Next)
            {
                var landing = ele as ab.ArcCurveEle;
                if (landing != null)
                {
                    LandingElement element = landing.Tag as LandingElement;

                    double startLeft = 0;
                    double endLeft = 0;
                    double startRight = 0;
                    double endRight = 0;
                    // Returns the distances on the two rail curves where this landing starts and
                    // ends; they bound every rail and stave segment of that landing.
                    element.GetAbsBorderValues(pLeft, pRight,
                        out startLeft, out endLeft,
                        out startRight, out endRight);
                    // Writes isWooden into the shared handrail properties, so the value stays set
                    // after this call. When it is true, the foodrail below is skipped.
                    mProps.HandrailLeft.WoodenHandrail = isWooden;
                    if (mProps.HandrailLeft.CreateHandrail)
                    {
                        if (mProps.HandrailLeft.Handrail)
                        {
                            CySolid.Collections.SolidCollList temp =
                                element.CreateHandOrFoodrailSolid(startLeft, endLeft, pLeft,
                                mProps.HandrailLeft, true);
                            solids.AddRange(temp);
                        }
                        if (!mProps.HandrailLeft.WoodenHandrail && mProps.HandrailLeft.Foodrail)
                        {
                            CySolid.Collections.SolidCollList temp =
                                element.CreateHandOrFoodrailSolid(startLeft, endLeft, pLeft,
                                mProps.HandrailLeft, false);
                            solids.AddRange(temp);
                        }

                        // The staves follow a flat two-point path at the landing level, from the
                        // start distance to the end distance.
                        CyMath.Collections.Vector2List points = new CyMath.Collections.Vector2List();

                        double levelZ = element.mLevelZ;
                        points.Add(new CyMath.Vector2(startLeft, levelZ));
                        points.Add(new CyMath.Vector2(endLeft, levelZ));
                        CySolid.Collections.SolidCollList temp1 =
                            CreateStaves(true, mProps.HandrailLeft, pLeft, points);
                        solids.AddRange(temp1);
                    }

                    mProps.HandrailRight.WoodenHandrail = isWooden;
                    if (mProps.HandrailRight.CreateHandrail)
                    {
                        if (mProps.HandrailRight.Handrail)
                        {
                            CySolid.Collections.SolidCollList temp =
                                element.CreateHandOrFoodrailSolid(startRight, endRight, pRight,
                                mProps.HandrailRight, true);
                            solids.AddRange(temp);
                        }
                        if (!mProps.HandrailRight.WoodenHandrail && mProps.HandrailRight.Foodrail)
                        {
                            CySolid.Collections.SolidCollList temp =
                                element.CreateHandOrFoodrailSolid(startRight, endRight, pRight,
                                mProps.HandrailRight, false);
                            solids.AddRange(temp);
                        }

                        CyMath.Collections.Vector2List points = new CyMath.Collections.Vector2List();

                        double levelZ = element.mLevelZ;
                        points.Add(new CyMath.Vector2(startRight, levelZ));
                        points.Add(new CyMath.Vector2(endRight, levelZ));
                        CySolid.Collections.SolidCollList temp1 =
                            CreateStaves(false, mProps.HandrailRight, pRight, points);
                        solids.AddRange(temp1);
                    }
                }
            }
            return solids;
        }

        /// <summary>
        /// Distributes the steps over the flights for a given total horizontal length. It returns
        /// how far the last flight's goings miss the end of its element: negative when they stop
        /// short, positive when they run past it, and 0 when the layout can't be distributed.
        /// </summary>
        private double GetSlopedCutHeightStart(double going)
        {
            mStepHeight = 0;
            mStepCount = 0;
            mGoing = 0;

            // Without a fixed step count, the count, step height and going come from
            // ComputeOptimumRiseToRunRatio. Otherwise the height is split evenly and the length is
            // spread over count - 1 goings: 2.8 over 16 steps gives a step height of 0.175, and a
            // length of 3.9 gives a going of 0.26.
            if (mProps.StairSteps < 1)
            {
                if (!ComputeOptimumRiseToRunRatio(mProps.StairHeight, going,
                    out mStepCount, out mStepHeight, out mGoing))
                    return 0.0;
            }
            else
            {
                mStepCount = mProps.StairSteps;
                mStepHeight = mProps.StairHeight / mStepCount;
                mGoing = going / (mStepCount - 1);
            }

            CurveBaseEleCollection walkingLine = CurveWalkingLine.Elements;
            // Index of the last element, so index < cntWalkingLine means another element follows.
            int cntWalkingLine = walkingLine.Count - 1;
            int num = 0;
            double curveOffset = 0;

            double minOffSet = GetLandingMinOffset(true, mStepHeight, mGoing, mProps.FlightpanelThickness);

            for (CurveBaseEle element = walkingLine[0]; element != null; element = element.Next)
            {
                var flight = element as ab.LineCurveEle;

                if (flight != null)
                {
                    var prevElement = flight.Prev as ab.ArcCurveEle;
                    var nextElement = flight.Next as ab.ArcCurveEle;
                    int index = walkingLine.IndexOf(element);

                    // A flight that isn't last must be followed by a landing, and one that isn't
                    // first must follow one; otherwise 0 is returned with the distribution
                    // unfinished.
                    if (index < cntWalkingLine && nextElement == null)
                    {
                        return 0.0;
                    }
                    if (index > 0 && prevElement == null)
                    {
                        return 0.0;
                    }

                    // Goings that fit the element: 1.5 with a going of 0.26 gives 5, leaving 0.2.
                    // If a landing follows and that rest is below minOffSet - 0.01, the length is
                    // cut by minOffSet and the goings are recounted: with minOffSet 0.25 the
                    // length becomes 1.25, giving 4 goings and a rest of 0.46.
                    double height = flight.GetElemLenght();
                    int staircaseSteps = (int)(height / mGoing);

                    if (index < cntWalkingLine &&
                        height - staircaseSteps * mGoing < minOffSet - 0.01)
                    {
                        height -= minOffSet;
                        staircaseSteps = (int)(height / mGoing);
                    }

                    // num counts the steps up to the end of this flight, one more than its goings,
                    // so a landing after 5 goings lies 6 steps up.
                    num += staircaseSteps + 1;

                    double remaining = flight.GetElemLenght() - staircaseSteps * mGoing;

                    StaircaseBase stair = flight.Tag as StaircaseBase;

                    stair.mProps.StairHeight = (staircaseSteps + 1) * mStepHeight;
                    stair.mProps.StairSteps = staircaseSteps + 1;
                    stair.mProps.Going = mGoing;
                    stair.mProps.StepHeight = mStepHeight;

                    // The next landing begins at this flight's leftover length, and its level is
                    // num steps high: 6 steps of 0.175 put it at 1.05.
                    if (nextElement != null)
                    {
                        LandingElement nextLanding = nextElement.Tag as LandingElement;

                        nextLanding.mOffsetStart = remaining;
                        nextLanding.mLevelZ = mStepHeight * num;
                        stair.mFlightEndTyp = eFlightEndTyp.eHorizCut;
                    }
                    else
                    {
                        // For the last flight, the steps counted beyond mStepCount are taken off,
                        // and a negative rest adds steps. The offset then measures how far the
                        // goings miss the element length: 7 goings, a rest of 2 and 5 × 0.26 on an
                        // element of 2.0 give -0.7.
                        int rest = num - mStepCount;
                        staircaseSteps -= rest;
                        curveOffset = staircaseSteps * mGoing -
                            flight.GetElemLenght();
                        stair.mProps.StairSteps -= rest;
                    }
                }
            }

            return curveOffset;
        }

        /// <summary>
        /// Handles any straight element between two neighbours that is marked toBeEliminate or is
        /// no longer than MinDistanceToNextLanding. The first LandingElement after it is found, and
        /// the previous landing takes that landing's end. The chain is then relinked so that the
        /// previous landing's Next is the element after that landing; the flight and the second
        /// landing drop out of every Next walk but stay in Elements.
        /// </summary>
        private void EliminateShortLandings()
        {
            try
            {
                for (CurveBaseEle ele = CurveWalkingLine.Elements[0]; ele != null; ele = ele.Next)
                {
                    if (ele is ab.LineCurveEle && ele.Prev != null && ele.Next != null &&
                        (ele.toBeEliminate || !(ele.GetElemLenght() > mProps.MinDistanceToNextLanding)))
                    {
                        LandingElement prev = ele.Prev.Tag as LandingElement;
                        LandingElement next = null;

                        // The increment reads Tag before moving on, so the search stops at the
                        // first following element whose Tag is a LandingElement.
                        for (CurveBaseEle temp = ele.Next; temp != null && next == null;
                            next = temp.Tag as LandingElement, temp = temp.Next)
                        { }

                        if (next != null)
                        {
                            CurveBaseEle pele = ele.Prev;
                            CurveBaseEle nele = next.mParent.Next;

                            prev.mEndX = next.mEndX;
                            // Pointing the removed flight's Next at nele makes the outer loop
                            // continue right after the merged landing.
                            ele.Next = nele;

                            pele.Next = nele;
                            nele.Prev = pele;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Returns false when the curves can't be built, when a flight ends up with fewer than one
        /// step, when a flight's edge projection fails, or on any exception.
        /// </summary>
        public override bool Compute()
        {
            try
            {
                if (!CreateCurves(true, false))
                    return false;

                double height = 0;
                StairCurve walkingLine = CurveWalkingLine;
                CurveBaseEleCollection stairs;

                foreach (CurveBaseEle ele in walkingLine.Elements)
                {
                    // The flags are cleared once before the loop; inside it they are set only for
                    // flights with fewer than 2 steps.
                    ele.toBeEliminate = false;
                }
                int loopCount = 0;
                // The loop runs at most two passes: flights are marked only while loopCount < 2,
                // and a pass without marks ends the loop.
                do
                {
                    loopCount++;

                    walkingLine.ComputePosition();

                    foreach (CurveBaseEle ele in walkingLine.Elements)
                    {
                        if (ele is ab.ArcCurveEle)
                        {
                            // Each pass builds new landing objects before short landings are
                            // merged.
                            ele.Content = new LandingElement(ele, this);
                        }
                        else
                        {
                            ele.Content = null;
                        }
                    }
                    EliminateShortLandings();

                    stairs = new CurveBaseEleCollection();
                    mArcElements.Clear();

                    for (CurveBaseEle ele = walkingLine.Elements[0]; ele != null; ele = ele.Next)
                    {
                        System.Diagnostics.Trace.WriteLine(ele.ToString());
                        if (ele is ab.LineCurveEle)
                        {
                            // Each flight gets its own clone of the properties with an empty input
                            // polygon, which is later filled with the flight's start and end
                            // point.
                            var props = (BaseStairProperties)mProps.Clone();
                            props.InputPolygon.Points.Clear();
                            switch (mFlightType)
                            {
                                case eStairType.WoodenStaircase:
                                    {
                                        var sc = new WoodenFlightStaircase(props);
                                        sc.IsLandingFlight = true;
                                        ele.Content = sc;
                                    }
                                    break;
                                case eStairType.SolidStaircase:
                                    {
                                        var sc = new StraightFlight(props);
                                        sc.IsLandingFlight = true;
                                        ele.Content = sc;
                                    }
                                    break;
                                case eStairType.WoodenLanding:
                                    {
                                        var sc = new WoodenFlightStaircase(props);
                                        sc.IsLandingFlight = true;
                                        ele.Content = sc;
                                    }
                                    break;
                                case eStairType.SolidLanding:
                                    {
                                        var sc = new StraightFlight(props);
                                        sc.IsLandingFlight = true;
                                        ele.Content = sc;
                                    }
                                    break;
                                default:
                                    {
                                        var sc = new StraightFlight(props);
                                        sc.IsLandingFlight = true;
                                        ele.Content = sc;
                                    }
                                    break;
                            }

                            stairs.Add(ele);
                            // height sums the lengths of the straight elements only.
                            height += ele.GetElemLenght();
                        }
                        else
                        {
                            mArcElements.Add(ele);
                        }
                    }

                    double offset = 0.0;
                    // The search starts from the flight lengths plus 0.4 per landing, so 5.0 of
                    // flights with two landings starts at 5.8.
                    double optHight = height + mArcElements.Count * 0.4;

                    // Up to 20 tries. A negative offset means the steps now stop short of the last
                    // flight's element end, and that gap becomes the last landing's mOffsetEnd,
                    // which moves the start of the flight after it. Otherwise the length is
                    // reduced by half the offset for the first 10 tries and by 0.1 after that.
                    for (int i = 0; i < 20; i++)
                    {
                        offset = GetSlopedCutHeightStart(optHight);

                        if (offset < 0)
                        {
                            double d = -offset;
                            if (mArcElements.Count > 0)
                            {
                                var last = mArcElements[mArcElements.Count - 1] as ab.ArcCurveEle;
                                LandingElement lele = last.Tag as LandingElement;
                                lele.mOffsetEnd = d;
                            }
                            break;
                        }
                        if (i < 10)
                            optHight -= 0.5 * offset;
                        else
                            optHight -= 0.1;
                    }

                    bool hasMinSteps = false;

                    foreach (CurveBaseEle ele in stairs)
                    {
                        StaircaseBase stair = ele.Content as StaircaseBase;
                        if (stair != null && stair.mProps.StairSteps < 2 && loopCount < 2)
                        {
                            ele.toBeEliminate = true; // eliminate very short flights
                            hasMinSteps = true;
                        }
                    }
                    if (!hasMinSteps)
                        break;
                } while (true);

                // A stored step count below 1 adopts the computed one, while the computed going
                // and step height always replace the stored ones.
                if (mProps.StairSteps < 1)
                    mProps.StairSteps = mStepCount;
                mProps.Going = mGoing;
                mProps.StepHeight = mStepHeight;

                mProps.StairLength = CurveWalkingLine.Lenght;

                int eleCount = walkingLine.Elements.Count;

                // For each flight, the start moves forward by the previous landing's mOffsetEnd
                // and takes that landing's level, and the end is pulled back by the next landing's
                // mOffsetStart. Both points become the flight's input polygon, while StairLength
                // keeps the full element length.
                mFlightStairs = new StaircaseBase[stairs.Count];

                for (int stairCnt = 0; stairCnt < mFlightStairs.Length; stairCnt++)
                {
                    CyMath.Vector2 startP = new CyMath.Vector2();
                    CyMath.Vector2 endP = new CyMath.Vector2();

                    CurveBaseEle ele = stairs[stairCnt];
                    int idxFlight = walkingLine.Elements.IndexOf(ele);

                    StaircaseBase stair = ele.Content as StaircaseBase;
                    BaseStairProperties mp = stair.mProps;

                    mp.InputMode = eStairSide.Center;

                    ab.ArcCurveEle eleStart = ele.Prev as ab.ArcCurveEle;
                    ab.ArcCurveEle eleEnd = ele.Next as ab.ArcCurveEle;

                    if (stair.mProps.StairSteps < 1)
                        return false;

                    double startx = ele.StartX;
                    double endx = ele.EndX;
                    double startz = 0.0;
                    if (eleStart != null)
                    {
                        LandingElement landing = eleStart.Tag as LandingElement;
                        if (landing != null)
                        {
                            startx += landing.mOffsetEnd;
                            startz = landing.mLevelZ;

                            stair.mStartOffset = startx;
                        }
                    }

                    if (eleEnd != null)
                    {
                        LandingElement landing = eleEnd.Tag as LandingElement;
                        if (landing != null)
                        {
                            endx -= landing.mOffsetStart;
                        }
                    }

                    ele.GetPositionXY(startx, ref startP);
                    ele.GetPositionXY(endx, ref endP);

                    double length = stairs[stairCnt].GetElemLenght();

                    mp.StairLength = length;
                    mp.LevelStart = startz;

                    mp.InputPolygon.Points.Add(new CyMath.Vector3(startP));
                    mp.InputPolygon.Points.Add(new CyMath.Vector3(endP));

                    // The steps are divided and the edges projected only when the flight's own
                    // curves are built; a failed projection fails the whole Compute, but a flight
                    // is stored even if its curves fail.
                    if (stair.CreateCurves(true, true))
                    {
                        stair.ComputeDivision();
                        if (!stair.ProjectingTheDisorationEdgesToTheBorder())
                            return false;
                    }
                    mFlightStairs[stairCnt] = stair;
                }
                return true;
            }
            catch
            {
                // Any exception ends Compute with false, leaving whatever state was reached so
                // far.
                return false;
            }
        }

        /// <summary>
        /// Runs a full Compute. On success it returns the summed steps of all flights together with
        /// the first flight's step height and going; on failure it returns false with 0 steps, 0.16
        /// and 0.26.
        /// </summary>
        public override bool ComputeRiseToRunRatio(double height,
double len, out int cntSteps, out double heightStep, out double going)
        {
            cntSteps = 0;
            heightStep = 0.16;
            going = 0.26;
            if (Compute())
            {
                int cnt = 0;
                foreach (StaircaseBase staircase in Flights)
                {
                    cnt += staircase.mProps.StairSteps;
                }
                heightStep = Flights[0].mProps.StepHeight;
                going = Flights[0].mProps.Going;
                cntSteps = cnt;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Only sets the materials and pushes their ids into each flight, then returns null.
        /// Subclasses call it before building their own solids, and it needs mFlightStairs from
        /// Compute.
        /// </summary>
        public override CySolid.Collections.SolidCollList CreateSolids()
        {
            mProps.SetMaterial();
            for (int i = 0; i < mFlightStairs.Length; i++)
            {
                mFlightStairs[i].mProps.CopyMatIDsFrom(mProps);
            }
            return null;
        }

        /// <summary>
        /// Concatenates the steps of all flights in order. It returns null when Compute hasn't
        /// filled mFlightStairs, or when any flight lacks its border curves or their step lists.
        /// </summary>
        public override StairStepBaseCollection GetSteps(StairStepBase stepTemplate)
        {
            try
            {
                StairStepBaseCollection allSteps = new StairStepBaseCollection();
                if (mFlightStairs == null)
                    return null;
                foreach (StaircaseBase stair in mFlightStairs)
                {
                    if (stair == null)
                        return null;
                    if (stair.CurveBorderLeft == null ||
                        stair.CurveBorderRight == null)
                        return null;
                    if (stair.CurveBorderLeft.Stairs == null ||
                        stair.CurveBorderRight.Stairs == null)
                        return null;
                    allSteps.AddRange(GetSteps(stepTemplate, stair));
                }
                return allSteps;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// The opening runs along both border curves from 0 up to the distances found by
        /// GetDistanceOfStep, or uses zero distances when no step or landing gets too close to
        /// roomheight. The result is given positive signed area and closed.
        /// </summary>
        public override CyMath.Geo2D.Poly2 AperturePoly(double roomheight)
        {
            CyMath.Geo2D.Poly2 cr = null;
            CyMath.Vector2 end = GetDistanceOfStep(roomheight);
            if (end != null)
            {
                cr = StairStepBase.GetPoly2(0, end.x, CurveBorderLeft.Lenght, CurveBorderLeft,
                    end.y, CurveBorderRight.Lenght, CurveBorderRight);
            }
            else
            {
                cr = StairStepBase.GetPoly2(0, 0, CurveBorderLeft.Lenght, CurveBorderLeft,
                    0, CurveBorderRight.Lenght, CurveBorderRight);
            }

            if (cr == null)
                return null;

            if (cr.SignedArea < 0.0)
                cr.Revert();

            cr.Closed = true;
            return cr;
        }

        /// <summary>
        /// Climbing through the flights, finds the first step or landing whose height leaves less
        /// than Headway below roomheight, and returns its distances on CurveBorderLeft and
        /// CurveBorderRight. It returns null if there is none or an intersection fails; for
        /// example, with roomheight 2.6 and Headway 2.0, the first item above 0.6 is taken.
        /// </summary>
        public override CyMath.Vector2 GetDistanceOfStep(double roomheight)
        {
            StairStepBaseCollection allSteps = new StairStepBaseCollection();
            CyMath.Collections.Poly3List cr = new CyMath.Collections.Poly3List();

            int hearingCnt = 0;
            int arcCnt = 0;
            double heightBefore = 0;

            foreach (StaircaseBase stair in mFlightStairs)
            {
                // Step heights are taken as ZLevel plus heightBefore, the level of the last
                // landing passed. allSteps is cleared after each flight, so cnt indexes this
                // flight's border steps.
                allSteps.AddRange(GetSteps(new StairStepBase(null, 0), stair));

                int cnt = 0;

                foreach (StairStepBase staircase in allSteps)
                {
                    double height = staircase.ZLevel + heightBefore;

                    if (roomheight - height < mProps.Headway)
                    {
                        double dCLeft = 0;
                        double dCRight = 0;

                        CyMath.Vector2 tempLeft = new CyMath.Vector2();
                        CyMath.Vector2 tempRight = new CyMath.Vector2();

                        staircase.BorderLeft.GetPositionXY(staircase.BorderLeft.Stairs[cnt].mDistance, ref tempLeft);
                        staircase.BorderRight.GetPositionXY(
                            staircase.BorderRight.Stairs[cnt].mDistance, ref tempRight);

                        CyMath.Vector2 intersectRef = new CyMath.Vector2();

                        // The line between the step's two border points is cut with each staircase
                        // border to get the distance along it.
                        if (CurveBorderLeft.Cut(tempLeft, tempRight,
                            ref dCLeft, ref intersectRef, 1e-08) < 0)
                        {
                            return null;
                        }
                        if (CurveBorderRight.Cut(tempLeft, tempRight,
                            ref dCRight, ref intersectRef, 1e-08) < 0)
                        {
                            return null;
                        }
                        return new CyMath.Vector2(dCLeft, dCRight);
                    }
                    cnt++;
                }
                allSteps.Clear();

                // A landing is checked after every flight except the last, taking the landings
                // from mArcElements in order.
                if (hearingCnt < mFlightStairs.Length - 1)
                {
                    LandingElement ele = mArcElements[arcCnt].Tag as LandingElement;

                    double height = ele.mLevelZ;

                    if (roomheight - height < mProps.Headway)
                    {
                        double dCLeft = 0;
                        double dCRight = 0;
                        double start = 0;
                        double end = 0;

                        // The first and third out values are the landing's start on the left and
                        // right curve, and those two are returned.
                        if (ele.GetAbsBorderValues(CurveBorderLeft, CurveBorderRight,
                            out dCLeft, out dCRight, out start, out end))
                        {
                            return new CyMath.Vector2(dCLeft, start);
                        }
                        return null;
                    }
                    else
                    {
                        heightBefore = ele.mLevelZ;
                        arcCnt++;
                    }
                }
                hearingCnt++;
            }
            return null;
        }
        /// <summary>
        /// Null until Compute assigns it.
        /// </summary>
        public override StaircaseBase[] Flights
        {
            get
            {
                return mFlightStairs;
            }
        }

        public override CurveBaseEleCollection ArcElements
        {
            get
            {
                return mArcElements;
            }
        }
        /// <summary>
        /// Builds one volume that stands in for the whole staircase. Each flight's replacement
        /// block is placed at its running level. Each landing block is cut out of all blocks added
        /// before it and then added itself, and the union of all blocks is returned. When
        /// aboveStair is false, the rest of the prism over the stair outline is returned instead.
        /// </summary>
        public override CySolid.Solid ReplacementSolid(double offset, double addHeight,
                                                       bool aboveStair,
                                                       out CySolid.Collections.SolidCollList tPoints)
        {
            tPoints = null;
            try

            {
                CySolid.Solid replacement = new CySolid.Solid();

                CySolid.Collections.SolidCollList ssList =
                    new CySolid.Collections.SolidCollList();

                CySolid.Collections.SolidCollList landingListA =
                    new CySolid.Collections.SolidCollList();

                var curves = CurveWalkingLine.Elements;

                double reflevelZ = Flights[Flights.Length - 1].
                    mProps.LevelEnd + addHeight;

                int cnt = 0;

                // offset is measured across the slope, so its vertical share is offset /
                // cos(angle): a step of 0.175, a going of 0.26 and an offset of 0.1 give about
                // 0.12.
                double angle = CyMath.Util.Atan2(mProps.StepHeight, mProps.Going);

                double offsetG = offset / CyMath.Util.Cos(angle);
                // zLevel climbs by each flight's StairHeight, and every block is moved to zLevel +
                // offsetG, so the first one starts at LevelStart.
                double zLevel = mProps.LevelStart - offsetG;

                for (CurveBaseEle ele = curves[0]; ele != null; ele = ele.Next)
                {
                    var flight = ele as ab.LineCurveEle;
                    if (flight != null)
                    {
                        var fl = flight.Content as StaircaseBase;

                        // gap is how far the block reaches from the flight's top toward reflevelZ,
                        // less offset; the last flight instead gets addHeight + offsetG - offset.
                        double gap = reflevelZ - (zLevel + fl.mProps.StairHeight) - offset;
                        if (cnt >= Flights.Length - 1) // last flight
                            gap = addHeight + offsetG - offset;

                        CySolid.Solid sle = fl.ReplacementSolid(offset, gap, true, out tPoints);
                        sle.Translate(0, 0, zLevel + offsetG);

                        ssList.Add(sle);

                        zLevel += fl.mProps.StairHeight;

                        cnt++;
                    }
                }

                for (CurveBaseEle ele = curves[0]; ele != null; ele = ele.Next)

                {
                    var landing = ele as ab.ArcCurveEle;
                    if (landing != null)
                    {
                        var elem = landing.Tag as LandingElement;
                        var ply2 = elem.GetPoly2(this);
                        if (ply2 != null)
                        {
                            // Landing blocks start offset plus StepThickness below the landing
                            // level and end the same distance below reflevelZ.
                            var levelZ = elem.mLevelZ - offset - mProps.StepThickness;

                            var pol3 = new CyMath.Geo3D.Poly3(ply2, levelZ);
                            pol3.Revert();

                            var height = (reflevelZ - levelZ) - offset - mProps.StepThickness;
                            var vec = new CyMath.Vector3(0, 0, height);

                            CySolid.Solid solidLanding = new CySolid.Solid();
                            pol3.Closed = true;
                            solidLanding.Sweep(pol3, vec, -1, -1, -1);

                            // The copy is added only after the subtraction, so this landing's
                            // block isn't cut by itself; later landings still cut it.
                            var scsNew = new CySolid.Solid(solidLanding);

                            foreach (CySolid.Solid sss in ssList)
                            {
                                sss.Difference(solidLanding);
                            }
                            ssList.Add(scsNew);

                            var nextElem = ele.Next as ab.LineCurveEle;
                            if (nextElem != null)
                            {
                                var nextStair = nextElem.Tag as StraightFlight;
                                if (nextStair != null && nextStair.mFlightSolid != null)
                                {
                                    var h = 1.0;
                                    var l = mProps.StairWidth + 1.0;
                                    CySolid.Solid border = new CySolid.Solid();
                                    border.Box(new CyMath.Vector3(l, l, h), -1, -1, -1);
                                    CyMath.Vector2 v1 = new CyMath.Vector2();
                                    nextElem.GetPositionXY(nextElem.StartX, ref v1);

                                    // A 1.0 high box just below the landing trims the next
                                    // flight where it starts below the landing.
                                    border.Translate(v1.x - 0.5 * l, v1.y - 0.5 * l, levelZ - h);
                                    // The flights lead ssList in the order of Flights.
                                    ssList[Array.IndexOf(Flights, nextStair)].Difference(border);
                                }
                            }
                        }
                    }
                }

                foreach (CySolid.Solid sss in ssList)
                {
                    replacement.Union(sss);
                }

                // The outline is the left border followed by the reversed right border, turned to
                // positive area. It is swept up from LevelStart by reflevelZ and lowered by
                // addHeight, and removing the stair volume leaves the rest of that prism.
                if (!aboveStair)
                {
                    var ply1 = new CyMath.Geo2D.Poly2();
                    ply1.Points.AddRange(CurveBorderLeft.GetPointsXY().Points);
                    var ply2 = new CyMath.Geo2D.Poly2();
                    ply2.Points.AddRange(CurveBorderRight.GetPointsXY().Points);

                    for (int i = ply2.Points.Count - 1; i >= 0; i--)
                    {
                        ply1.Points.Add(ply2.Points[i]);
                    }
                    ply1.Closed = true;
                    if (ply1.SignedArea < 0.0)
                        ply1.Revert();

                    CySolid.Solid allSle = new CySolid.Solid();

                    CyMath.Vector3 HVec = new CyMath.Vector3(0, 0, reflevelZ);
                    allSle.Sweep(new CyMath.Geo3D.Poly3(ply1, mProps.LevelStart), HVec, -1, -1, -1);

                    allSle.Translate(0, 0, -addHeight);
                    allSle.Difference(replacement);

                    replacement = allSle;
                }
                return replacement;
            }
            catch
            {
                // Any failure, such as a null flight or landing, is reported as a
                // BaseArgumentException with the ErrCantCreateReplacementSolid text.
                throw new Torvolio.PrilaZo.BaseArgumentException(
                    ResourceHelper.GetString("ErrCantCreateReplacementSolid"));
            }
        }
    }
}
