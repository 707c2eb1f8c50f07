/*
 * Manages the disoration elements of one staircase together with three curves taken from the
 * parent: the walking line and its left and right boundary lines. Callers first call SetCountEle
 * to create the empty element list, then SetElement for indices 0, 1, 2 in order, then
 * InitParameter and Init. ProjectingTheDisorationEdgesToTheBorder and SetDisoStepnRight carry step
 * positions onto other curves and rebuild each step's mGoing from the stored distances.
 * dGetMinGoing and dGetDeltaGoing read those goings back per element. Failures mostly surface as
 * false, -1, 1E99 or 0.0 rather than as exceptions.
 */
using System;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CySolid;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CaltaRa.Elements.Stair;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath {
    // Wichtige Funktionen fuer ein, mehrere Steigverzuege.
    internal class StaircaseDisoration
    {
        private const double TOLERANCE = 1E-08;
        /// <summary>
        /// Null until SetCountEle runs; SetElement grows it one index at a time.
        /// </summary>
        private StaircaseDisorationElementCollection mElements;
        public StairMath.StairCurve mCurveWalk; // zentrumslinie
        public StairMath.StairCurve mCurveLeft; // Linke Begrenzungslinie von StepnArt
        public StairMath.StairCurve mCurveRight; // Rechte Begrenzungslinie von StepnArt

        public StaircaseBase mParent;

        /// <summary>
        /// The curves are read once here, so later changes to the parent's properties are not seen.
        /// </summary>
        public StaircaseDisoration(StaircaseBase parent) {
            mParent = parent;
            mCurveWalk = parent.CurveWalkingLine;
            mCurveLeft = parent.CurveWalkingLineLeft;
            mCurveRight = parent.CurveWalkingLineRight;
        }
        /// <summary>
        /// cnt is only checked to be at least 1; the list always starts empty, and any existing
        /// elements are dropped.
        /// </summary>
        public bool SetCountEle(int cnt) {
            if (cnt < 1) {
                return false;
            }
            mElements = new StaircaseDisorationElementCollection();
            return true;
        }
        /// <summary>
        /// An index equal to Count appends a new element bound to this object, so indices must be
        /// filled in order. A lower index re-sets an existing element. A higher index throws in the
        /// indexer and yields false.
        /// </summary>
        public bool SetElement(int item, double dStartPos, double dEndDistance) {
            try {
                if (item == mElements.Count) {
                    mElements.Add(new StaircaseDisorationElement(this));
                }
                return mElements[item].SetElement(dStartPos, dEndDistance);
            }
            catch {
                return false;
            }
        }

        /// <summary>
        /// Raises each element's count to at least cntDisorationh but never lowers it. For example,
        /// with 3, an element holding 5 keeps 5 and one holding 2 becomes 3. Elements are numbered
        /// 0, 1, 2 in list order.
        /// </summary>
        public bool InitParameter(int cntDisorationh, double MinStepWidth) { // Anz. verzogener Stufe
            int i = 0;
            foreach (StaircaseDisorationElement aa in mElements) {
                if (aa.mCntDisoration < cntDisorationh) {
                    aa.mCntDisoration = cntDisorationh;
                } // jeder.Elemt braucht verzogenes Stufen, auch wenn die Verziehung nur ein Element trifft.
                aa.mMinStepWidth = MinStepWidth;
                aa.mNumOfDisEle = i;
                i++;
            }
            return true;
        }

        /// <summary>
        /// The left and right curves get the walking line's step count, so all three stay aligned.
        /// The first false result or any exception returns false.
        /// </summary>
        public bool Init() /* notwendig */ {
            try {
                double t = this.mParent.mProps.Going;
                if (!mCurveWalk.cia(mCurveWalk.CntSteps, t, 0.0)) {
                    return false;
                }
                if (!mCurveLeft.cia(mCurveWalk.CntSteps, t, 0.0)) {
                    return false;
                }
                if (!mCurveRight.cia(mCurveWalk.CntSteps, t, 0.0)) {
                    return false;
                }
                return true;
            }
            catch {
                return false;
            }
        } // Init

        /// <summary>
        /// cif sets S and dDistance. On a non-negative index, the position from chj is tried first,
        /// then that position plus chy(iW). The first one whose point lies within catchRadius of S
        /// replaces S and dDistance. The index is returned whether or not a snap happened.
        /// </summary>
        public static int GetIntersectionPositionWithCatchOnCorner(StairMath.StairCurve pCurve, Vector2 P1, Vector2 P2, ref double dDistance, ref Vector2 S, double catchRadius) {
            try {
                int iW = -1;
                iW = pCurve.cif(P1, P2, ref dDistance, ref S, catchRadius);
                if (iW >= 0) {
                    double e2 = 0.0;
                    Vector2 Q = new Vector2();
                    if (pCurve.chj(iW, ref e2) && pCurve.chg(e2, ref Q) >= 0) {
                        if (Q.GetDistanceTo(S) < catchRadius) {
                            S.x = Q.x;
                            S.y = Q.y;
                            dDistance = e2;
                        }
                        else {
                            e2 = e2 + pCurve.chy(iW);
                            if (pCurve.chg(e2, ref Q) >= 0) {
                                if (Q.GetDistanceTo(S) < catchRadius) {
                                    S.x = Q.x;
                                    S.y = Q.y;
                                    dDistance = e2;
                                }
                            }
                        }
                    }
                }
                return iW;
            }
            catch {
                return -1;
            }
        }//End function

        /// <summary>
        /// For each walking-line step, intersects the segment from its walking point S1 to the
        /// matching left-curve point S2 with both borders, then writes the results into those
        /// borders' steps. withOnSegmentTest makes any missed intersection fail the whole call
        /// instead of using a fallback.
        /// </summary>
        public bool ProjectingTheDisorationEdgesToTheBorder(bool withOnSegmentTest, StairMath.StairCurve pRLeft, StairMath.StairCurve pRRight) {
            try {
                int i = 0;
                double p1 = 0.0, p2 = 0.0;
                double catchRadius1 = 0.020;
                double catchRadius2 = 0.010;
                int iSide = -1;
                Vector2 S1 = new Vector2(), S2 = new Vector2(), V1 = new Vector2(), V2 = new Vector2();
                BaseStairProperties pProps = mParent.mProps;
                // This exception is caught by the method's own catch, so callers only see false.
                if (!pRLeft.cia(pProps.StairSteps - 1, pProps.Going, pProps.StepHeight)) {
                    throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
                }
                if (!pRRight.cia(pProps.StairSteps - 1, pProps.Going, pProps.StepHeight)) {
                    throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));
                }
                StairMath.StepPoint pStep = null;
                StairMath.StepPoint pStep1 = null;
                StairMath.StepPoint pStep2 = null;
                for (i = 0; i < this.mCurveWalk.CntSteps; i++) {
                    pStep = this.mCurveWalk.cih(i);
                    pStep2 = this.mCurveLeft.cih(i);
                    if (this.mCurveWalk.chg(pStep.mDistance, ref S1) < 0) {
                        return false;
                    }
                    if (this.mCurveLeft.chg(pStep2.mDistance, ref S2) < 0) {
                        return false;
                    }
                    // Left
                    iSide = GetIntersectionPositionWithCatchOnCorner(pRLeft, S1, S2, ref p1, ref V1, catchRadius2);
                    // The search is retried with the wider 0.020 radius only when 0.010 found
                    // nothing.
                    if (iSide < 0) {
                        iSide = GetIntersectionPositionWithCatchOnCorner(pRLeft, S1, S2, ref p1, ref V1, catchRadius1);
                    }
                    if (iSide < 0) {
                        if (withOnSegmentTest) {
                            return false;
                        }
                        // The previous border step's point and distance are reused. At step 0
                        // there is nothing to reuse, so that step is skipped on both borders.
                        if (i > 0) {
                            StairMath.StepPoint pStep5 = pRLeft.cih(i - 1);
                            V1.x = pStep5.X;
                            V1.y = pStep5.Y;
                            p1 = pStep5.mDistance;
                        }
                        else {
                            continue;
                        }
                    }
                    // Right
                    iSide = GetIntersectionPositionWithCatchOnCorner(pRRight, S1, S2, ref p2, ref V2, catchRadius2);
                    if (iSide < 0) {
                        iSide = GetIntersectionPositionWithCatchOnCorner(pRRight, S1, S2, ref p2, ref V2, catchRadius1);
                    }
                    if (iSide < 0) {
                        if (withOnSegmentTest) {
                            return false;
                        }
                        if (i > 0) {
                            StairMath.StepPoint pStep6 = pRRight.cih(i - 1);
                            V2.x = pStep6.X;
                            V2.y = pStep6.Y;
                            p2 = pStep6.mDistance;
                        }
                        else {
                            continue;
                        }
                    }
                    pStep1 = pRLeft.cih(i);
                    StairMath.StepPoint pStep3 = pRRight.cih(i);
                    // From step 2 on, a distance that falls behind the previous step's distance on
                    // its border is pushed 0.005 past it. For example, a previous 2.40 and a new
                    // 2.38 give 2.405. S1 and S2 are only scratch here and are recomputed next
                    // iteration.
                    if (i > 1) {
                        StairMath.StepPoint pStep7 = pRLeft.cih(i - 1);
                        StairMath.StepPoint pStep8 = pRRight.cih(i - 1);
                        double C1 = pStep7.mDistance;
                        double C2 = pStep8.mDistance;
                        if (C1 > p1) {
                            double d = C1 + (0.005);
                            if (pRLeft.chg(d, ref S1) >= 0) {
                                p1 = d;
                                V1.CopyValuesFrom(S1);
                            }
                        } // macht die andere test nicht, wenn diese test funktioniert.
                        else {
                            if (C2 > p2) {
                                double d = C2 + (0.005);
                                if (pRRight.chg(d, ref S2) >= 0) {
                                    p2 = d;
                                    V2.CopyValuesFrom(S2);
                                }
                            }
                        }
                    }
                    pStep1.X = V1.x;
                    pStep1.Y = V1.y; // Projection => Start und Endepunkt der Linie
                    pStep3.X = V2.x;
                    pStep3.Y = V2.y;
                    pStep1.mDistance = p1;
                    pStep3.mDistance = p2;
                }// for i

                // Jede Stufebreite selber zu berechneten und setzen lien den funktion verursachen stehende Problemeen
                // (die Projektierte V1,2 stimmt mit dem Q,S nicht nochmal).
                int m = mCurveWalk.CntSteps - 1;
                // Each going is the gap to the next step's distance, and the last step runs to the
                // curve length. For example, distances 0.0, 0.27 and 0.55 on a curve 0.80 long
                // give 0.27, 0.28 and 0.25.
                for (i = 0; i < m; i++) {
                    pRLeft.Stairs[i].mGoing = pRLeft.Stairs[i + 1].mDistance - pRLeft.Stairs[i].mDistance;
                    pRRight.Stairs[i].mGoing = pRRight.Stairs[i + 1].mDistance - pRRight.Stairs[i].mDistance;
                }
                // After the loop, i equals m, the last step index.
                pRLeft.Stairs[i].mGoing = pRLeft.Lenght - pRLeft.Stairs[i].mDistance;
                pRRight.Stairs[i].mGoing = pRRight.Lenght - pRRight.Stairs[i].mDistance;
                return true;
            }
            catch {
                return false;
            }
        }//endfunction

        /// <summary>
        /// Stores only the distance along the right curve where it meets the line from the walking
        /// point to the left point. It copies the left step's element number so both sides of a
        /// step share it.
        /// </summary>
        public bool SetDisoStepnRight() {
            try {
                double a = 0.0;
                int i = 0;
                Vector2 P = new Vector2();
                Vector2 S = new Vector2();
                Vector2 V = new Vector2();
                StairMath.StepPoint pStep = null;
                StairMath.StepPoint pStep1 = null;
                StairMath.StepPoint pStep2 = null;
                for (i = 0; i < mCurveWalk.CntSteps; i++) {
                    pStep = mCurveWalk.cih(i);
                    pStep1 = mCurveLeft.cih(i);
                    pStep2 = mCurveRight.cih(i);
                    if (mCurveWalk.chg(pStep.mDistance, ref P) < 0) {
                        return false;
                    }
                    if (mCurveLeft.chg(pStep1.mDistance, ref S) < 0) {
                        return false;
                    }
                    // A negative index stops the pass with false, but steps already handled keep
                    // their new distances.
                    if (mCurveRight.cif(P, S, ref a, ref V, TOLERANCE) < 0) {
                        return false;
                    }
                    pStep2.mDistance = a;
                    pStep2.mNumOfDisEle = pStep1.mNumOfDisEle;
                }// for i
                int m = this.mCurveWalk.CntSteps - 1;
                StairMath.StepPoint pStep3 = null;
                StairMath.StepPoint pStep4 = null;
                // With a single step, the goings are left unchanged. After the loop, pStep4 is the
                // last step.
                if (m > 0) {
                    // SetGoing aller Stufen, hat keine Optik aber notwendig:
                    for (i = 0; i < m; i++) {
                        pStep3 = mCurveRight.cih(i);
                        pStep4 = mCurveRight.cih(i + 1);
                        pStep3.mGoing = pStep4.mDistance - pStep3.mDistance;
                    }
                    pStep4.mGoing = mCurveRight.Lenght - pStep4.mDistance;
                }
                return true;
            }
            catch {
                return false;
            }
        }

        /// <summary>
        /// Returns 1E99 when the list is empty.
        /// </summary>
        public double dGetMinGoing() {
            double d = 1E99;
            foreach (StaircaseDisorationElement aa in mElements) {
                d = Util.Min(d, aa.mMinGoing);
            }
            return d;
        }

        /// <summary>
        /// Takes the smaller going of the left and right step at every index whose left step
        /// carries item; the right step's own number is not checked. mDeltaGoing records the
        /// change, e.g. 0.20 to 0.18 gives -0.02. If no step matches, 1E99 is stored. An invalid
        /// item returns 1E99 and changes nothing.
        /// </summary>
        public double dGetMinGoing(int item) {
            try {
                double d = 1E99;
                StairMath.StepPoint pStep = null;
                StairMath.StepPoint pStep1 = null;
                for (int i = 0; i < mCurveWalk.CntSteps; i++) {
                    pStep = mCurveLeft.cih(i);
                    pStep1 = mCurveRight.cih(i);
                    if (pStep.mNumOfDisEle == item) {
                        d = Util.Min(d, pStep.mGoing);
                        d = Util.Min(d, pStep1.mGoing);
                    }
                }
                StaircaseDisorationElement pEle = mElements[item];
                if (pEle != null) {
                    pEle.mDeltaGoing = d - pEle.mMinGoing;
                    pEle.mMinGoing = d;
                }
                return d;
            }
            catch {
                return 1E99;
            }
        } // dGetMinGoing
        /// <summary>
        /// Exceptions are swallowed, so a failure leaves the counts as they are.
        /// </summary>
        public void SetCountVerziehungsStepnPlusPlus() {
            try {
                foreach (StaircaseDisorationElement aa in mElements) {
                    aa.mCntDisorationPlus++;
                }
            }
            catch {
            }
        }
        public void SetCountVerziehungsStepnPlusPlus(int item) {
            try {
                mElements[item].mCntDisorationPlus++;
            }
            catch {
            }
        }

        public bool SetMindestStepnBreite(int item, double Width) {
            try {
                mElements[item].mMinStepWidth = Width;
                return true;
            }
            catch {
                return false;
            }
        }

        /// <summary>
        /// Returns the first delta above 0.1 in index order, not the largest. For example, deltas
        /// 0.05, 0.3 and 0.5 give 0.3. It returns 0.0 when none qualifies.
        /// </summary>
        public double dGetDeltaGoing() {
            for (int i = 0; i < mElements.Count; i++) {
                double b = this.dGetDeltaGoing(i);
                if (b > 0.1) {
                    return b;
                }
            }
            return 0.0;
        }

        /// <summary>
        /// An invalid index gives 0.0, which looks the same as an element with no change.
        /// </summary>
        public double dGetDeltaGoing(int item) {
            try {
                return mElements[item].mDeltaGoing;
            }
            catch {
                return 0.0;
            }
        }

        public StaircaseDisorationElementCollection Elements {
            get {
                return mElements;
            }
        }

    }
}
