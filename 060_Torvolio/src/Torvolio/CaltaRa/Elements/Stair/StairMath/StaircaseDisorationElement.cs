using System;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CySolid;
using Torvolio.CaltaRa.Elements.Stair.StairMath;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath {

    /// <summary>
    /// One winder zone on the left boundary line; StepDisoration rewrites the left curve's step
    /// distances and goings around mCenterStepNum, working in walking-line units of the first
    /// going.
    /// </summary>
    internal class StaircaseDisorationElement {
        private const double TOLERANCE = 1E-08;
        private const double CURVE_TOLERANCE = 0.05;
        /// <summary>
        /// Stays -1 until InitParameter assigns the element's index; StepDisoration copies it into
        /// each step it touches.
        /// </summary>
        public int mNumOfDisEle = -1;
        public int mCenterStepNum;
        public int mFirstStepNumBottom; // Anfangstufe
        public int mLastStepNumTop; // Endstufe
        public double mdStartPos; // Anfang der Verziehung
        public double mdEndDistance; // Ende der Verziehung
        public double mdLimStart; // Anfang des Verziehungsbereichs
        public double mdLimEnd; // Ende des Verziehungsbereichs
        public int mCntDisoration; // Anzahl Verziehungsstufen
        public int mCntDisorationPlus; // Anzahl zusaetzlicher Verziehungsstufen
        public double mMinStepWidth; // Mindeststufenbreite im Bereich verzogener Stufen.
        public double mMinGoing; // Minimale Stufetiefe im Bereich verzogener Stufen.
        public double mDeltaGoing; // Verziehung in m im Aut in Aut_BreitenverziehungAusbreitenMath.
        private StaircaseDisoration mParent;
        public StaircaseDisorationElement(StaircaseDisoration parent) {
            this.mParent = parent;
        }
        public StairMath.StairCurve Walk {
            get {
                return mParent.mCurveWalk;
            }
        } // Zentrumslinie
        public StairMath.StairCurve Left {
            get {
                return mParent.mCurveLeft;
            }
        } // Linke Begrenzungslinie von StepnArt
        public StairMath.StairCurve Right {
            get {
                return mParent.mCurveRight;
            }
        } // Rechte Begrenzungslinie von StepnArt
        /// <summary>
        /// Returns false when a walking-line position cannot be mapped onto the left curve or no
        /// undivided edge remains. Any exception also yields false, so partial edits to the left
        /// steps may remain.
        /// </summary>
        public bool StepDisoration() { /* Realisierung z.B:für Steigleitungsverzug*/
            try {
                StairMath.StairCurve pRW = Walk;
                StairMath.StairCurve pRL = Left;
                StairMath.StairCurve pRR = Right;
                StairMath.StepPointCollection pSW = pRW.Stairs; // Liste _der Stufeninformation.
                StairMath.StepPointCollection pSL = pRL.Stairs;
                StairMath.StepPointCollection pSR = pRR.Stairs;
                int item = mNumOfDisEle;
                int cntDis = mCntDisoration + mCntDisorationPlus;
                int iCenter = mCenterStepNum;
                int iFirst = mFirstStepNumBottom; // Anfangstufe
                int iLast = mLastStepNumTop; // Endstufe
                double r = mMinStepWidth;
                Vector2 A = new Vector2();
                Vector2 B = new Vector2();
                Vector2 P = new Vector2();
                int iW = -1;
                int i = 0;
                int cL = -1;
                int cW = pRW.CntSteps;// Gesamt Anzahl Stufen.
                int D; // Anzahl _Verziehungsstufen.
                D = cntDis;
                double d, eV, v, dCnt, dL;
                // When the remaining fraction eV is below this, the crossing counts as lying at
                // the end of the center step, and one fewer step is spread before it.
                double eps = 0.075;
                double fT = 0.5;
                double dRL, eP, dRR, cL_, cP, eR;
                dRL = eP = dRR = cL_ = cP = eR = 0.0;
                int jW, jL, jR, jS, jE, nZ, k;
                // Every step on the walking line is assumed to share this going; positions below
                // are multiples of it. Example: going 0.26, step 4 starts at 1.04.
                double eL = pRW.cic(0);
                /*-----------------------------------------------
                  finden die Position des Kreuzungsspunktes.
                -----------------------------------------------*/
                if (iFirst == iCenter) {
                    fT = 0.0; // Bugfix Steigleitung
                    eV = 1.0 - fT; // Bugfix Steigleitung
                    eP = eL * (iCenter + fT);
                }
                else if (iLast == iCenter) {
                    fT = 1.0; // Bugfix Steigleitung
                    eV = 1.0 - fT; // Bugfix Steigleitung
                    eP = eL * (iCenter + fT);
                }
                else
                {
                    // Midpoint of the center step on the walking line; the loop picks the
                    // walking-line element boundary nearest to it. The tolerance lets a later
                    // equal hit win.
                    v = pSW[iCenter].mDistance + pSW[iCenter].mGoing / 2.0;
                    i = 0;
                    iW = -1;
                    double e, e0 = 1E30;
                    while (i < pRW.Elements.Count) { // nach Position finden
                        e = Util.Abs(v - pRW.cid(i));
                        if (e < (e0 + TOLERANCE)) {
                            e0 = e;
                            iW = i;
                        }
                        i++;
                    }
                    if (iW < 0) {
                        return false;
                    }
                    if (iW >= pRW.Elements.Count) {
                        return false;
                    }
                    double T1 = pSW[iCenter].mDistance + pSW[iCenter].mGoing / 2.0;
                    double T2 = pRW.cid(iW) - T1;
                    // fT is the crossing position inside the center step as a fraction of the
                    // going. Example: going 0.26 and boundary 0.05 past the midpoint gives
                    // (0.13+0.05)/0.26 ≈ 0.69.
                    fT = (eL / 2.0 + T2) / eL; // Bugfix Steigleitung
                    eV = 1.0 - fT; // Bugfix Steigleitung
                    eP = eL * (iCenter + fT);
                }
                /* -------------------------------------------------------------- */
                jL = iCenter - D;
                if (eV < eps) {
                    jL++;
                } // Bugfix Steigleitung
                // The spread never starts below the first step of the allowed range.
                if (jL < iFirst) { // Die Anfangsstufe soll niedriger als bzw. gleich wie erste Stufe sein.
                    jL = iFirst; // Anfangsstufen.
                }

                /* Die Unveraend. Stufen werden vor der Anfangs. erzeugt */
                i = 1;
                while (i <= jL) {
                    if (!pSL[i].mIsDiv) { // Bugfix1
                        pSL[i].mDistance = pSL[i - 1].mDistance + pSL[i - 1].mGoing;
                        if (i < jL) {
                            pSL[i].mIsDiv = true; // Bugfix1
                        }
                    }
                    i++;
                }
                /*-----------------------------------------------
                  finden die Position des ersten unveraend. kante
                -----------------------------------------------*/
                jW = -1;
                i = 0;
                // jW only confirms that an unmarked step exists; without one nothing can be spread
                // and the method fails.
                while (i < cW && jW < 0) {
                    if (!pSL[i].mIsDiv) {
                        jW = i;
                    } // Bugfix1
                    i++;
                }
                if (jW < 0) {
                    return false;
                }
                nZ = 1; // Index im Warzel

                // Lower part: steps jL to iCenter narrow on the left side towards the crossing.
                if (iCenter > jL) {/* Es wird D1 erzeugt, Anfgangstufe nach jL */
                    double aL = 0.0, aW = 0.0;
                    jR = iCenter - jL; // Anzahl zu verz. Stufe

                    if (!pSL[jL].mIsDiv) { // A1
                        dRL = eL * jL; // Anfangsposition
                        pRW.cie(dRL, 0.0, CURVE_TOLERANCE, ref A, ref B, ref cL);
                        if (cL < 0) {
                            return false;
                        }
                        cL = pRL.cif(A, B, ref cL_, ref P, TOLERANCE);
                        if (cL < 0) {
                            return false;
                        }
                        aL = cL_;
                        aW = eL;
                    }
                    else { // so ist es auch fuer nicht Gerade.
                        dRL = eL * jL;
                        pRW.cie(dRL, 0.0, CURVE_TOLERANCE, ref A, ref B, ref cL);
                        if (cL < 0) {
                            return false;
                        }
                        cL = pRL.cif(A, B, ref cL_, ref P, TOLERANCE);
                        if (cL < 0) {
                            return false;
                        }
                        aL = cL_;
                        aW = eL;
                    }

                    eP = eL * (iCenter + fT); // Endposition
                    pRW.cie(eP, 0.0, CURVE_TOLERANCE, ref A, ref B, ref cL);
                    if (cL < 0) {
                        return false;
                    }
                    cL = pRL.cif(A, B, ref cP, ref P, TOLERANCE);
                    if (cL < 0) {
                        return false;
                    }

                    if (r < TOLERANCE) {
                        // Keine Angabe Mindeststufenbreite, aber Randbedingung _Stufenbreite muss eingehalten werden.
                        dL = eP - dRL - (cP - cL_); // Schritt 1: zu verziehende Laenge
                        i = 1;
                        nZ = 1;
                        // Triangular count 1+1+2+…+jR: step i loses i shares, so the left goings
                        // shrink evenly towards the turn. Example: jR 3 gives 7, plus 3·fT.
                        while (i <= jR) {
                            nZ += i;
                            i++;
                        }
                        dCnt = nZ + (jR + 0.0) * fT; // Schritt 2: Anzahl Verz.Stufen
                    }
                    else {
                        double mb;
                        mb = r;
                        if (eP - dRL - (cP - cL_) < -TOLERANCE) {
                            // When the left side is already longer than the walking line, the
                            // minimum width is mirrored around the going.
                            mb = eL + (eL - r);
                        }
                        if (eV < eps) {
                            dL = eP - dRL - eL * 1.0 - (cP - cL_ - mb * 1.0);
                            i = 1;
                            nZ = 0;
                            while (i <= jR) {
                                nZ += i;
                                i++;
                            }
                            dCnt = nZ;
                        }
                        else {
                            dL = eP - dRL - (eL * fT) - (cP - cL_ - mb * fT);
                            i = 1;
                            nZ = 0;
                            while (i <= jR) {
                                nZ += i;
                                i++;
                            }
                            dCnt = nZ;
                        }
                    }

                    // One share of the reduction. The loop subtracts it cumulatively, so the k-th
                    // step loses k shares.
                    dL = dL / dCnt; // Schritt 3: mittlere Stufenbreite
                    v = aL;
                    d = aW;
                    i = 1;
                    while (i <= jR) { // Distanz neu berechnen.
                        k = jL + i - 1;
                        if (!pSL[k].mIsDiv) {
                            d -= dL;
                            pSL[k].mDistance = v;
                            pSL[k].mGoing = d;
                            v = pSL[k].mDistance + pSL[k].mGoing;
                            pSL[k].mIsDiv = true; //Bugfix1
                        }
                        else {
                            d -= dL;
                            pSL[k].mGoing = d;
                            v = pSL[k].mDistance + pSL[k].mGoing;
                        }
                        i++;
                    }
                    // The center step closes the sequence; at a near-end crossing it runs exactly
                    // to the crossing cP.
                    pSL[iCenter].mDistance = v;
                    if (eV < eps) {
                        pSL[iCenter].mGoing = cP - v;
                    }
                    else {
                        pSL[iCenter].mGoing = d - dL;
                    }
                    pSL[iCenter].mIsDiv = true; // Bugfix1
                }

                /*------------------------------------------------------------------
                  Die Steigleitung wird nach den Endstufe verstellt bzw. D2 erzeugen.
                  ------------------------------------------------------------------*/
                jS = iCenter + 1;
                // Upper part: mirrors the lower part from the step after the center up to jE.
                jE = jS + D - 1; // Diese Stufe ist stets unveraendert.

                if (jE > iLast) {
                    jE = iLast;
                }
                if (jS <= jE) {
                    jR = jE - iCenter; // Anzahl zu verz. Stufe
                    pRW.cie(eP, 0.0, CURVE_TOLERANCE, ref A, ref B, ref cL);
                    if (cL < 0) {
                        return false;
                    }
                    cL = pRL.cif(A, B, ref cP, ref P, TOLERANCE);
                    if (cL < 0) {
                        return false;
                    }
                    dRR = eL * (jE + 1.0);
                    pRW.cie(dRR, 0.0, CURVE_TOLERANCE, ref A, ref B, ref cL);
                    if (cL < 0) {
                        return false;
                    }
                    cL = pRL.cif(A, B, ref eR, ref P, TOLERANCE);
                    if (cL < 0) {
                        return false;
                    }

                    if (r < TOLERANCE) {
                        nZ = 1;
                        if (eV < eps) {
                            nZ = 0;
                        } // Bugfix Verziehung
                        dL = dRR - eP - (eR - cP); // Schritt 1: zu verziehende Laenge.
                        i = 1;
                        while (i <= jR) {
                            nZ += i;
                            i++;
                        }
                        // Same triangular spreading, weighted by the share eV left above the
                        // crossing.
                        dCnt = nZ + (jR + 0.0) * eV; // Schritt 2: Anzahl Verz.Stufen
                    }
                    else {
                        double mb;
                        mb = r;
                        if (eP - dRL - (cP - cL_) < -TOLERANCE) {
                            mb = eL + (eL - r);
                        }
                        if (eV < eps) {
                            dL = dRR - eP - (eL * 1.0) - (eR - cP - mb * 1.0);
                            i = 1;
                            nZ = 0;
                            // Uses < here, so jR itself is not added, unlike the matching
                            // lower-part loop.
                            while (i < jR) {
                                nZ += i;
                                i++;
                            }
                            dCnt = nZ;
                        }
                        else {
                            dL = dRR - eP - (eL * eV) - (eR - cP - mb * eV);
                            i = 1;
                            nZ = 0;
                            while (i <= jR) {
                                nZ += i;
                                i++;
                            }
                            dCnt = nZ;
                        }
                    }

                    dL = dL / dCnt; // Schritt 3: mittlere Stufenbreite.
                    // Walks back from the zone end on the left curve, so the last step of the zone
                    // keeps a full going.
                    v = eL * (jE + 1.0); // Position jE verz.
                    pRW.cie(v, 0.0, CURVE_TOLERANCE, ref A, ref B, ref cL);
                    if (cL < 0) {
                        return false;
                    }
                    cL = pRL.cif(A, B, ref v, ref P, TOLERANCE);
                    if (cL < 0) {
                        return false;
                    }
                    d = eL;
                    i = 1;
                    while (i <= jR) {
                        k = jE - i + 1;
                        d -= dL;
                        v -= d;
                        pSL[k].mDistance = v;
                        pSL[k].mGoing = d;
                        pSL[k].mIsDiv = true; //Bugfix1
                        i++;
                    }

                    if (eV < eps) {
                        pSL[jS].mDistance = cP;
                        pSL[jS].mGoing = pSL[jS + 1].mDistance - pSL[jS].mDistance;
                    }
                    else {
                        pSL[iCenter].mGoing = pSL[iCenter + 1].mDistance - pSL[iCenter].mDistance;
                    }
                }
                // Die nicht veraendert Stufen am Ende:
                v = pSL[jE].mDistance + pSL[jE].mGoing; // Bugfix1
                i = jE + 1;
                while (i < cW) {
                    pSL[i].mDistance = v;
                    v += eL;
                    i++;
                }

                i = 0;
                while (i <= jE) {
                    pSL[i].mIsDiv = true;
                    i++;
                }
                // Only steps jL to jE belong to this element; dGetMinGoing selects them by this
                // index.
                i = jL;
                while (i <= jE) {
                    pSL[i].mNumOfDisEle = item;
                    i++;
                }

                return true;
            }
            catch {
                return false;
            }
        } // Step Disoration

        /// <summary>
        /// Sets the center step and step count from a start and end position on the walking line.
        /// Fails when the first going is zero.
        /// </summary>
        public bool SetElement(double dStartPos, double dEndDistance) {
            try {
                double eT = Walk.cic(0); // Tiefe=Going
                if (eT < TOLERANCE) {
                    return false;
                }
                // Moves slightly below the midpoint so a midpoint exactly on a step edge counts
                // with the lower step.
                double pos = (dStartPos + dEndDistance) / 2.0 - 0.0001 * eT;

                // Half the span in goings, rounded up when only slightly short. Example: span
                // 1.04, going 0.26 gives 2.
                int n = (int)((0.5 * (double)Util.Abs(dEndDistance - dStartPos) / eT) + 0.0051); // Anz.Verz.St.	Wird aber erst beim Disoration berechnet.
                mCenterStepNum = (int)((pos / eT) - TOLERANCE);
                mFirstStepNumBottom = 0;
                mLastStepNumTop = Walk.CntSteps;
                mCntDisoration = n;
                mdStartPos = dStartPos;
                mdEndDistance = dEndDistance;
                return true;
            }
            catch {
                return false;
            }
        } // Set Element

        /// <summary>
        /// Sets the allowed step range, unless the center is the last step, which keeps its range.
        /// </summary>
        public bool SetElementLimits(double dLimStart, double dLimEnd) {
            try {
                double eT = Walk.cic(0); // Tiefe = Going
                if (eT < TOLERANCE) {
                    return false;
                }
                mdLimStart = dLimStart;
                mdLimEnd = dLimEnd;
                if (mCenterStepNum == Walk.CntSteps - 1) { // laesst den letzten welche Step zu wie im Handlauf vorkommt.
                    return true;
                }
                mFirstStepNumBottom = (int)((dLimStart / eT) + TOLERANCE);
                mLastStepNumTop = (int)((dLimEnd / eT) + TOLERANCE);
                mCntDisorationPlus = 0;
                // A center fewer than two steps from a limit is moved to, or widened against, that
                // limit so the winders still fit.
                if ((mCenterStepNum - mFirstStepNumBottom) < 2) {
                    mCntDisorationPlus = mCenterStepNum - mFirstStepNumBottom + 1;
                    mCenterStepNum = mFirstStepNumBottom;
                }
                else if ((mLastStepNumTop - mCenterStepNum) < 2) {
                    mCntDisorationPlus = mLastStepNumTop - mCenterStepNum + 1;
                }
                return true;

            }
            catch {
                return false;
            }
        } // set element limits
    } // A_SteigLVerziehungsElement


    internal class StaircaseDisorationElementCollection : System.Collections.CollectionBase {
        public int Add(StaircaseDisorationElement p) { return List.Add(p); }
        public void AddRange(StaircaseDisorationElementCollection pcol) {
            foreach (StaircaseDisorationElement element in pcol) {
                List.Add(element);
            }
        }
        public StaircaseDisorationElement this[int i] {
            get {
                // Returns null out of range instead of throwing; the setter ignores such indexes.
                if (i >= List.Count) {
                    return null;
                }
                return (StaircaseDisorationElement)List[i];
            }
            set {
                if (i < List.Count) {
                    List[i] = value;
                }
            }
        }
    } // A_SteigLVerziehungsElements
}
