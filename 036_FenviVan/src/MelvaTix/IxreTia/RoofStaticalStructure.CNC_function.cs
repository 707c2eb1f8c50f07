/*
 * Places automatic CNC work on a roof's valley beams, tie pieces and purlins. Most operations fill
 * a parameter object, wrap it in AECEventArgs marked eRoofStyleCncJointsAutomatic and fire
 * AECEvents.FireOnPlaceCnc; the valley saw cut calls CncSaws.CNC_PlaceSaw directly.
 * CNCTie_PlacePurlinCuts drives the valley path: CNCEvent_PlaceCnc handles each valley, and for
 * upper valleys RafterValleyCutting uses FindPlanPairOfValleyBlockettes for the saw planes.
 * CNCTieBeam_PlaceCncEvent drives the tie path, with rafter drillings first and tie-to-purlin cuts
 * second. Elements that receive work are appended to the shared constuctAgainList, and every
 * method logs caught exceptions and returns false or nothing.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.CAM;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa;
using FenviVan.MiviLio.NcStruct.CAM.Birdmouths;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MiviLio.NcStruct.CAM.Drilling;
using Torvolio.CyRoof;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MiviLio.NcStruct.CAM.Marking;

namespace FenviVan.MelvaTix.IxreTia
{
    public partial class RoofStaticalStructure
    {
        /// <summary>
        /// Bough.Typ value that marks a valley as an upper valley: such valleys get purlin pairing
        /// in CNCEvent_PlaceCnc and the valley cut, all others go to the lower group.
        /// </summary>
        private const int UpperValleyProfTyp = 10019;
        /// <summary>
        /// Roof edges for which IsTyp(SkippedRoofEdgeTyp) holds get no valley cut in
        /// RafterValleyCutting.
        /// </summary>
        private const int SkippedRoofEdgeTyp = 7;

        #region private void CNCEvent_PlaceCnc(AECNcNodeElement magnet, BaseObjectCollList otherMagnets, BaseObjectCollList otherMagnetsSort)

        /// <summary>
        /// Requests one valley-to-purlin birdmouth for each purlin the valley collides with,
        /// pairing two purlins for upper valleys, then tries the valley cut. Every otherMagnets
        /// entry is cast to BeamPurlin, so an entry of another type throws and the catch ends the
        /// whole call after logging. A null otherMagnetsSort, as passed for lower valleys, skips
        /// RafterValleyCutting.
        /// </summary>
        private void CNCEvent_PlaceCnc(AECNcNodeElement magnet, BaseObjectCollList otherMagnets,
            BaseObjectCollList otherMagnetsSort)
        {
            try
            {
                // Tolerance that widens the height-band overlap test below.
                double sd = 0.0001;

                // One parameter object and one event argument are reused for every purlin; its
                // fields are overwritten before each fire, so after the loop it holds the last
                // purlin's values.
                ParaBirdmouthEvent tagCnc = new ParaBirdmouthEvent(null, null, null, true);
                AECEventArgs aec = new AECEventArgs(tagCnc,
                    eAECEventArgsDescription.eRoofStyleCncJointsAutomatic);
                tagCnc.isAutoCnc = true;
                //*************** marking
                bool makeMarking = false;
                // Four parallel lists with one entry per colliding purlin, all at the same index.
                var listMount = new List<BeamPurlin>();
                var listPageX = new List<Vector3>();
                var listPageZ = new List<Vector3>();
                var listRayXYZ = new List<RayXYZ>();


                foreach (IBaseObject lo in otherMagnets)
                {
                    BeamPurlin magMount = (BeamPurlin) lo;
                    if (!TestCollisonOfTwoElements(magnet, magMount)) continue;
                    // Frame of the purlin's top face; the page matrix maps local axes into world
                    // space.
                    NcPage p = new NcPage(magMount.Bough, eRefPageTyp.eTop, false);
                    Matrix34 cm = p.matrix;
                    // listPageX holds the page's mapped local Y axis and listPageZ its Z axis,
                    // both not normalized; their z parts are tested against 0.001 and 0.1 later.
                    listPageX.Add(cm.MultNormalNotNormalize(new Vector3(0, 1, 0)));
                    listPageZ.Add(cm.MultNormalNotNormalize(new Vector3(0, 0, 1)));
                    // Unit-length ray along the page's local X, tagged with the page; a null Tag
                    // later marks a purlin consumed as a partner or replaced.
                    var reyTest = new RayXYZ(true, cm.Origin, cm.MultPointX(1), p);
                    listRayXYZ.Add(reyTest);
                    listMount.Add(magMount);
                }


                for (int n = 0; n < listMount.Count; n++)
                {
                    // Entries cleared in an earlier pass are not handled again.
                    if (listRayXYZ[n].Tag == null) continue;
                    BeamPurlin magMount = listMount[n];
                    BeamPurlin magMount2 = null;
                    // For an upper valley, look for a second purlin that supports the same
                    // birdmouth; only purlins whose page Y axis and ray direction do not rise (z
                    // at most 0.001) qualify.
                    if (magnet.Bough.Typ == UpperValleyProfTyp)
                    {
                        for (int nn = 0; nn < listMount.Count; nn++)
                        {
                            if (nn == n)continue;
                            if (listRayXYZ[nn].Tag == null)continue;
                            if(listPageX[n].z>0.001)continue;
                            if(listPageX[nn].z > 0.001) continue;
                            if (listRayXYZ[n].Dir.z > 0.001) continue;
                            if (listRayXYZ[nn].Dir.z > 0.001) continue;
                            // A quarter of the beam height (0.5 * Height * 0.5) above the ray
                            // origin, e.g. origin z 3.00 and height 0.20 give 3.05. Equal values
                            // within 0.001 mean both purlins sit at one level, so the other one
                            // becomes supportingElement2 and its own entry is cleared.
                            double ysetup = listRayXYZ[n].Org.z + 0.5 * listMount[n].NcBeamProperties.Height * 0.5;
                            double ysetup2 = listRayXYZ[nn].Org.z + 0.5 * listMount[nn].NcBeamProperties.Height * 0.5;
                            if (Math.Abs(ysetup - ysetup2) < 0.001)
                            {
                                magMount2 = listMount[nn];
                                listRayXYZ[nn].Tag = null;
                                break;
                            }
                            // Matching quarter-height value below the origin, so each purlin spans
                            // a band from ynew to ysetup.
                            double ynew1b = listRayXYZ[n].Org.z - 0.5 * listMount[n].NcBeamProperties.Height * 0.5;
                            double ynew2b = listRayXYZ[nn].Org.z - 0.5 * listMount[nn].NcBeamProperties.Height * 0.5;
                            // Bands are compared only when both top faces point mostly upward;
                            // parallel purlins, with a cross product length of at most 0.0001, are
                            // skipped.
                            if (listPageZ[n].z > 0.1 && listPageZ[nn].z > 0.1)
                            {
                                var r1 = Vector3.Normalize(listRayXYZ[n].Dir);
                                var r2 = Vector3.Normalize(listRayXYZ[nn].Dir);
                                if (Vector3.CrossProduct(r1, r2).Length <= 0.0001) continue;
                                // Bands overlap when any end of one lies inside the other, widened
                                // by sd. Example: bands 2.95 to 3.05 and 2.97 to 3.07 overlap, and
                                // since 3.05 < 3.07 the second purlin replaces the first as the
                                // only support.
                                bool overlap = (ynew1b > ynew2b - sd && ynew1b < ysetup2 + sd)
                                               || (ysetup > ynew2b - sd && ysetup < ysetup2 + sd)
                                               || (ynew2b > ynew1b - sd && ynew2b < ysetup + sd)
                                               || (ysetup2 > ynew1b - sd && ysetup2 < ysetup + sd);
                                if (!overlap) continue;
                                // The higher band wins. If the current purlin is higher, the other
                                // is dropped; otherwise both entries are cleared and the other
                                // purlin becomes the only support for this birdmouth.
                                if (ysetup > ysetup2)
                                {
                                    listRayXYZ[nn].Tag = null;
                                }
                                else
                                {
                                    listRayXYZ[n].Tag = null;
                                    listRayXYZ[nn].Tag = null;
                                    magMount = listMount[nn];
                                    magMount2 = null;
                                }
                            }
                        }
                    }
                    if (magMount == null) continue;
                    tagCnc.birdMouthElement = magnet;
                    tagCnc.supportingElement1 = magMount;
                    tagCnc.supportingElement2 = magMount2;
                    tagCnc.withMarkingOnSupportingElement = true;
                    tagCnc.placeType = eBirdmouthPlaceType.eHipValleyRafterToPurlin;
                    // Fired once per remaining purlin; makeMarking is set whatever the handlers
                    // return.
                    AECEvents.FireOnPlaceCnc(this, aec);
                    makeMarking = true;
                }
                // Only upper valleys receive a non-null sort list, and the cut needs a
                // BeamAngleValley.
                if (otherMagnetsSort != null)
                {
                    BeamAngleValley beam = magnet as BeamAngleValley;
                    if (beam != null)
                        RafterValleyCutting(beam, otherMagnetsSort, ref makeMarking);
                }
                // The valley is queued once per call, even when several purlins were handled; this
                // add has no Contains check.
                if (makeMarking)
                    constuctAgainList.Add(magnet);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }


        /// <summary>
        /// Computes two vertical planes through the upper end p2 of the second beam's roof edge.
        /// They are anchored where the second beam's side edges meet a face of the first beam. Both
        /// ref arguments are replaced by new PlanePN objects, and the result is false only when an
        /// exception was logged.
        /// </summary>
        private bool FindPlanPairOfValleyBlockettes(BeamAngleValley firstBeam,
            BeamAngleValley secondBeam, ref PlanePN firstPlane, ref PlanePN secondPlane)
        {
            try
            {
                // Endpoints are ordered so p1 has the lower z, which makes p2 the upper end that
                // both planes refer to.
                CyRoofEdge secondEdge = secondBeam.roofEdgeReference as CyRoofEdge;
                Vector3 p1 = (secondEdge as Vector3).Clone() as Vector3;
                Vector3 p2 = secondEdge.P2.Clone() as Vector3;
                if (p1.z > p2.z)
                {
                    Vector3 tupel = p1;
                    p1 = p2;
                    p2 = tupel;
                }
                RayXYZ rayXYZ1 = new RayXYZ(true, p1, p2);
                eRefPageTyp pageDescFirst = NcPage.GetBottomPage(firstBeam.Bough);
                eRefPageTyp pageDescSecond = NcPage.GetBottomPage(secondBeam.Bough);
                NcPage roofBeamPageFirst = new NcPage(firstBeam.Bough, pageDescFirst, true);
                NcPage roofBeamPageSecond = new NcPage(secondBeam.Bough, pageDescSecond, true);
                PlanePN TopEdgeSimpelPlane = roofBeamPageFirst.GetPlaneXZ(0.5 * roofBeamPageFirst.sizeY);
                PlanePN bottomEdgeSimpelPlane = roofBeamPageFirst.GetPlaneXZ((-0.5) * roofBeamPageFirst.sizeY);
                rayXYZ1.InterSection(TopEdgeSimpelPlane);
                rayXYZ1.InterSection(bottomEdgeSimpelPlane);
                PlanePN bottomPlane = null;
                // Edge endpoints in the first beam's page coordinates. The sign of p1New.y chooses
                // which face of the first beam, at +sizeY/2 or -sizeY/2, serves as bottomPlane.
                Vector3 p1New = roofBeamPageFirst.matrixInvers.MultPoint(p1);
                Vector3 p2New = roofBeamPageFirst.matrixInvers.MultPoint(p2);
                if (p1New.y > 0)
                {
                    bottomPlane = TopEdgeSimpelPlane * roofBeamPageFirst.matrixInvers;
                }
                else
                {
                    bottomPlane = bottomEdgeSimpelPlane * roofBeamPageFirst.matrixInvers;
                }
                // Side edges of the second beam's page at plus and minus half its sizeY, expressed
                // in the first page's frame so they can be cut with bottomPlane there.
                RayXYZ topEdgeOfMountingSimpel =
                    roofBeamPageSecond.GetRay(0.5 * roofBeamPageSecond.sizeY, 0) * roofBeamPageFirst.matrixInvers;
                RayXYZ bottomEdgeOfMountingSimpel =
                    roofBeamPageSecond.GetRay((-0.5) * roofBeamPageSecond.sizeY, 0) * roofBeamPageFirst.matrixInvers;
                RayXYZ rayXYZ = rayXYZ1 * roofBeamPageFirst.matrixInvers;
                Vector3 dp1 = topEdgeOfMountingSimpel.InterSection(bottomPlane);
                Vector3 dp2 = bottomEdgeOfMountingSimpel.InterSection(bottomPlane);
                // Back to world coordinates before the planes are built.
                dp1 = roofBeamPageFirst.matrix.MultPoint(dp1);
                dp2 = roofBeamPageFirst.matrix.MultPoint(dp2);
                Vector3 dv1 = p2 - dp2;
                Vector3 dv2 = p2 - dp1;
                // Turning the horizontal part (x, y) of a direction by 90 degrees to (-y, x) gives
                // the normal of a vertical plane containing the line from the face point to p2;
                // e.g. dv1 = (1, 0, z) yields normal (0, 1, 0).
                firstPlane = new PlanePN(dp2, Vector3.Normalize(new Vector3(-dv1.y, dv1.x, 0)));
                secondPlane = new PlanePN(dp1, Vector3.Normalize(new Vector3(-dv2.y, dv2.x, 0)));
                // When the lower endpoint lies off the first beam's local X axis, one plane is
                // rebuilt at right angles to the other. The sign of p1New.x times the sign of
                // p1New.y decides which plane is kept.
                if (Util.Abs(p1New.x) > 0.001)
                {
                    if (p1New.x * Math.Sign(p1New.y) < 0)
                    {
                        // secondPlane is kept and its normal is turned by 90 degrees for
                        // firstPlane, e.g. (0.6, 0.8, 0) becomes (-0.8, 0.6, 0). The new point is
                        // where a line from p2 along secondPlane's normal meets the face plane in
                        // world coordinates.
                        RayXYZ rayPlum = new RayXYZ(false, p2, secondPlane.Normal);
                        firstPlane.Normal.x = -secondPlane.Normal.y;
                        firstPlane.Normal.y = secondPlane.Normal.x;
                        firstPlane.Point = rayPlum.InterSection(bottomPlane * roofBeamPageFirst.matrix);
                    }
                    else
                    {
                        // Mirror case: firstPlane is kept and secondPlane gets its normal turned
                        // the other way, (x, y) to (y, -x).
                        RayXYZ rayPlum = new RayXYZ(false, p2, firstPlane.Normal);
                        secondPlane.Normal.x = firstPlane.Normal.y;
                        secondPlane.Normal.y = -firstPlane.Normal.x;
                        secondPlane.Point = rayPlum.InterSection(bottomPlane * roofBeamPageFirst.matrix);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Finds the valley beam whose roof edge touches the lower end of this beam's edge. It
        /// places a saw cut on that partner and requests a birdmouth on this beam with the same two
        /// planes. It returns without work when the edge is missing or of the skipped type, or when
        /// no partner is found; makeMarking is not changed here.
        /// </summary>
        private void RafterValleyCutting(BeamAngleValley betam, BaseObjectCollList secondBeamsList, ref bool makeMarking)
        {
            try
            {
                if (betam == null) return;
                CyRoofEdge roofEdge = betam.roofEdgeReference as CyRoofEdge;
                if (roofEdge == null) return;
                if (roofEdge.IsTyp(SkippedRoofEdgeTyp)) return;
                Vector3 p1 = (roofEdge as Vector3).Clone() as Vector3;
                Vector3 p2 = roofEdge.P2.Clone() as Vector3;
                if (p1.z > p2.z)
                {
                    Vector3 tupel = p1;
                    p1 = p2;
                    p2 = tupel;
                }
                BeamAngleValley secondBeam = null;
                // The first entry whose edge start or end lies within 0.001 of p1 is taken.
                // Entries that are not BeamAngleValley or have no edge reference are skipped, but
                // an entry that is not an AECNcNodeElement throws and ends the method through the
                // catch.
                foreach (IBaseObject lo in secondBeamsList)
                {
                    BeamAngleValley tmp = (AECNcNodeElement) lo as BeamAngleValley;
                    if (tmp == null || tmp.roofEdgeReference == null)
                        continue;
                    CyRoofEdge sEdge = tmp.roofEdgeReference as CyRoofEdge;
                    if ((sEdge as Vector3).GetDistanceTo(p1) < 0.001 || sEdge.P2.GetDistanceTo(p1) < 0.001)
                    {
                        secondBeam = tmp;
                        break;
                    }
                }
                if (secondBeam == null)
                    return;
                // From here p1 and p2 are the partner's edge endpoints, again ordered by z.
                CyRoofEdge secondEdge = secondBeam.roofEdgeReference as CyRoofEdge;
                p1 = (secondEdge as Vector3).Clone() as Vector3;
                p2 = secondEdge.P2.Clone() as Vector3;
                if (p1.z > p2.z)
                {
                    Vector3 tupel = p1;
                    p1 = p2;
                    p2 = tupel;
                }
                PlanePN firstPlane = new PlanePN();
                PlanePN secondPlane = new PlanePN();
                if (!FindPlanPairOfValleyBlockettes(betam, secondBeam, ref firstPlane, ref secondPlane))
                    return;
                // The plane points and p2 are raised by the roof's level z before the cut is
                // placed.
                double yZero = roof.GetLevelZ();
                firstPlane.Point.z += yZero;
                secondPlane.Point.z += yZero;
                p2.z += yZero;
                // Copies whose normals are turned to have a non-negative dot product with the
                // direction from p1 to p2 go to the birdmouth; the saw keeps the planes as
                // computed.
                PlanePN plane1 = firstPlane.Clone() as PlanePN;
                PlanePN plane2 = secondPlane.Clone() as PlanePN;
                var n1 = Vector3.Normalize(p2 - p1);
                if (Vector3.DotProduct(n1, plane1.Normal) < 0)
                {
                    plane1.Normal *= -1.0;
                }
                if (Vector3.DotProduct(n1, plane2.Normal) < 0)
                {
                    plane2.Normal *= -1.0;
                }
                // Saw cut on the partner beam at its upper edge end.
                CncSaws.CNC_PlaceSaw(secondBeam.Bough, p2, firstPlane, secondPlane, 0.0, false);
                AECEventArgs aec = new AECEventArgs(
                    new ParaBirdmouthEvent(betam, plane1, plane2, null, true) {isAutoCnc = true},
                    eAECEventArgsDescription.eRoofStyleCncJointsAutomatic);
                AECEvents.FireOnPlaceCnc(this, aec);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        #endregion

        #region All Luek

        /// <summary>
        /// Entry point for valley CNC work. It splits all valley beams of the roof into an upper
        /// and a lower group and runs CNCEvent_PlaceCnc for each one not flagged removed_CNC.
        /// secondBeamsList is the purlin list for every valley, so an entry that is not a
        /// BeamPurlin throws inside that call.
        /// </summary>
        private void CNCTie_PlacePurlinCuts(BaseObjectCollList secondBeamsList)
        {
            try
            {

                // Runs before any valley is collected or handled.
                AngelAndValleySetReferences();

                BaseObjectCollList angelValleys = roof.FindChildren(typeof (BeamAngleValley), true);
                BaseObjectCollList colAllValleysTop = new BaseObjectCollList();
                BaseObjectCollList colAllValleysBottom = new BaseObjectCollList();
                foreach (IBaseObject o in angelValleys)
                {
                    BeamAngleValley baseVall = (BeamAngleValley) o;
                    if (baseVall.Bough.Typ == UpperValleyProfTyp)
                    {
                        colAllValleysTop.Add(baseVall);
                    }
                    else
                    {
                        colAllValleysBottom.Add(baseVall);
                    }
                }
                // BeamValleyBoard elements join the lower group and are handled like lower
                // valleys.
                colAllValleysBottom.AddRange(roof.FindChildren(typeof (BeamValleyBoard), true));



                // Upper valleys get the lower group so RafterValleyCutting can look for a partner
                // there; lower valleys get null and skip that step.
                foreach (IBaseObject o in colAllValleysTop)
                {
                    AECNcNodeElement valley = (AECNcNodeElement) o;
                    if (!valley.IsManuel(ComponentManuelFlags.removed_CNC))
                    {
                        CNCEvent_PlaceCnc(valley, secondBeamsList, colAllValleysBottom);
                    }
                }

                foreach (IBaseObject o in colAllValleysBottom)
                {
                    AECNcNodeElement valley = (AECNcNodeElement) o;
                    if (!valley.IsManuel(ComponentManuelFlags.removed_CNC))
                    {
                        CNCEvent_PlaceCnc(valley, secondBeamsList, null);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Requests a cross drilling through a tie piece, a rafter and, when given, a neighbouring
        /// tie piece, along the common perpendicular of their half-height edge lines. It returns
        /// false without firing when the diameter is below 0.001 or the lines give no
        /// perpendicular. It also returns false when the perpendicular's foot lies outside either
        /// segment or the perpendicular is not horizontal.
        /// </summary>
        private bool FindMomentXZDescription(double crossLenIst, double drillDiaTraverse, NcNode frameStudNodeIst,
            NcNode secondFrameStudNode, NcNode frameStudNode)
        {
            try
            {
                if (drillDiaTraverse < 0.001)
                {
                    return false;
                }

                NcPage frameStudPage = new NcPage(frameStudNodeIst, eRefPageTyp.eLeft, false);
                NcPage setTransomPictureDescription = new NcPage(frameStudNode, eRefPageTyp.eLeft, false);
                NcPage secondFrameStudPage = null;

                // Lines along the middle height (sizeY/2) of each left page at depth 0.
                RayXYZ rFrameStud = frameStudPage.GetRay(frameStudPage.sizeY * 0.5, 0);
                RayXYZ rSetTransom = setTransomPictureDescription.GetRay(setTransomPictureDescription.sizeY * 0.5, 0);
                RayXYZ rPlumb = RayXYZ.GetPlumbLine(rFrameStud, rSetTransom);
                if (rPlumb == null)
                {
                    return false;
                }
                // The foot of the perpendicular must fall within each segment, from 0 up to the
                // direction length; otherwise the members do not cross and no drill is placed.
                double lambdaSetTransom = RayXYZ.GetLambdaPlumb(rSetTransom, rPlumb.Org);
                if (lambdaSetTransom < 0 || lambdaSetTransom > rSetTransom.Dir.Length)
                {
                    return false;
                }
                double lambdaFrameStud = RayXYZ.GetLambdaPlumb(rFrameStud, rPlumb.Org);
                if (lambdaFrameStud < 0 || lambdaFrameStud > rFrameStud.Dir.Length)
                {
                    return false;
                }
                // A zero-length perpendicular means the two lines meet, so the first member's line
                // is moved to its page's far side (z = sizeZ) to get a usable perpendicular.
                if (rPlumb.Dir.Length < 0.0001)
                {
                    rFrameStud = frameStudPage.GetRay(frameStudPage.sizeY * 0.5, frameStudPage.sizeZ);
                    rPlumb = RayXYZ.GetPlumbLine(rFrameStud, rSetTransom);
                    if (rPlumb == null)
                    {
                        return false;
                    }
                    if (rPlumb.Dir.Length < 0.0001)
                    {
                        return false;
                    }
                }
                Vector3 dirPlumb = Vector3.Normalize(rPlumb.Dir);
                // Only horizontal drill axes are accepted.
                if (Util.Abs(dirPlumb.z) > 0.00001)
                {
                    return false;
                }
                if (secondFrameStudNode != null)
                {
                    secondFrameStudPage = new NcPage(secondFrameStudNode, eRefPageTyp.eLeft, false);
                }
                // Points where the drill axis crosses both side faces (z = 0 and z = sizeZ) of the
                // first member, and of either the other member or the second frame stud when one
                // is given.
                Vector3[] v = new Vector3[4];
                PlanePN pFrameStudL = frameStudPage.GetPlaneXY(0);
                PlanePN pFrameStudR = frameStudPage.GetPlaneXY(frameStudPage.sizeZ);
                v[0] = rPlumb.InterSection(pFrameStudL);
                v[1] = rPlumb.InterSection(pFrameStudR);
                if (secondFrameStudPage == null)
                {
                    PlanePN pSetTransomL = setTransomPictureDescription.GetPlaneXY(0);
                    PlanePN pSetTransomR = setTransomPictureDescription.GetPlaneXY(setTransomPictureDescription.sizeZ);
                    v[2] = rPlumb.InterSection(pSetTransomL);
                    v[3] = rPlumb.InterSection(pSetTransomR);
                }
                else
                {
                    PlanePN pSecondFrameStudL = secondFrameStudPage.GetPlaneXY(0);
                    PlanePN pSecondFrameStudR = secondFrameStudPage.GetPlaneXY(secondFrameStudPage.sizeZ);
                    v[2] = rPlumb.InterSection(pSecondFrameStudL);
                    v[3] = rPlumb.InterSection(pSecondFrameStudR);
                }

                // Smallest and largest positions of the four points along the axis. If both lie
                // within plus or minus 100, the axis is trimmed to run from the first face to the
                // last; otherwise it stays as GetPlumbLine returned it.
                double dPara, dPara1 = +1.0e+99, dPara2 = -1.0e+99;
                for (long i = 0; i < 4; i++)
                {
                    dPara = RayXYZ.GetLambdaPlumb(rPlumb, v[i]);
                    if (dPara < dPara1)
                    {
                        dPara1 = dPara;
                    }
                    if (dPara > dPara2)
                    {
                        dPara2 = dPara;
                    }
                }
                if (dPara1 > -100.0 && dPara2 < 100.0)
                {
                    rPlumb = new RayXYZ(true, rPlumb.Org + (dirPlumb * dPara1), rPlumb.Org + (dirPlumb * dPara2));
                }
                // One drilling event is fired per member page by changing ncPage on the same
                // object between fires.
                ParaDrillingEvent paraDrilling = new ParaDrillingEvent(null, rPlumb, drillDiaTraverse);
                paraDrilling.isAutoCnc = true;
                AECEventArgs aec = new AECEventArgs(paraDrilling,
                    eAECEventArgsDescription.eRoofStyleCncJointsAutomatic);

                paraDrilling.ncPage = setTransomPictureDescription;
                AECEvents.FireOnPlaceCnc(this, aec);

                paraDrilling.ncPage = frameStudPage;
                AECEvents.FireOnPlaceCnc(this, aec);

                if (secondFrameStudPage != null)
                {
                    paraDrilling.ncPage = secondFrameStudPage;
                    AECEvents.FireOnPlaceCnc(this, aec);
                }

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Requests rafter drillings for one tie piece and its neighbour through
        /// FindMomentXZDescription, once for each of up to two rafters found in the tie's cut
        /// planes. drillRafterPlaced keeps a tie pair from being done twice, because the neighbour
        /// is marked as well. The result is true once drillings were tried, whether or not any was
        /// placed.
        /// </summary>
        private bool CNCTieBeam_PlaceDrillingPlacing(BeamTiePiece tie, BaseObjectCollList secondBeamsList)
        {
            try
            {
                // The tie data is reached through its node's Tag ray and then that ray's Tag; if
                // either is missing, no drilling is done.
                RayXYZ rTie = tie.Bough.Tag as RayXYZ;
                if (rTie == null)
                {
                    return false;
                }
                ab.TiePieceInfo relTie = rTie.Tag as ab.TiePieceInfo;
                if (relTie == null)
                {
                    return false;
                }
                if (relTie.drillRafterPlaced)
                {
                    return false;
                }
                if (tie.IsManuel(ComponentManuelFlags.removed_CNC))
                {
                    return false;
                }
                // Set before the template check, so a tie whose template turns rafter drilling off
                // is also marked done and skipped on later calls.
                relTie.drillRafterPlaced = true;
                if (!relTie.tiePieceTemplate.CreateDrillRafter)
                {
                    return false;
                }
                ClipPlanePair cutInfo = relTie.cutInfo;
                if (cutInfo == null)
                {
                    return false;
                }

                NcNode ncFrameStudNode = null;
                NcNode ncFrameStudNodeFirst = relTie.parentTiePice.Bough;
                NcNode ncSecondFrameStudNode = null;
                // The tie's parent is queued before the neighbour check, so it stays queued even
                // if the method returns false below.
                if (!constuctAgainList.Contains(relTie.parentTiePice))
                {
                    constuctAgainList.Add(relTie.parentTiePice);
                }

                // A neighbour's node becomes the extra member drilled through, and the neighbour
                // is marked done so it is not handled again on its own.
                if (relTie.neighBour != null && relTie.neighBour.parentTiePice != null)
                {
                    if (relTie.neighBour.parentTiePice.IsManuel(ComponentManuelFlags.removed_CNC))
                    {
                        return false;
                    }
                    ncSecondFrameStudNode = relTie.neighBour.parentTiePice.Bough;
                    relTie.neighBour.drillRafterPlaced = true;
                    if (!constuctAgainList.Contains(relTie.neighBour.parentTiePice))
                    {
                        constuctAgainList.Add(relTie.neighBour.parentTiePice);
                    }
                }

                double crossLenIst = relTie.tiePieceTemplate.CutProjection;
                double drillDiaTraverse = relTie.tiePieceTemplate.DrillDiameterRafter;

                // iSet 0 reads the rafter from mPlane1 and iSet 1 from mPlane2; a missing or
                // removed rafter is skipped.
                for (int iSet = 0; iSet < 2; iSet++)
                {
                    ab.RafterBeamInfo relation = null;
                    if (iSet == 0 && cutInfo.mPlane1 != null)
                    {
                        relation = cutInfo.mPlane1.Tag as ab.RafterBeamInfo;
                    }
                    if (iSet == 1 && cutInfo.mPlane2 != null)
                    {
                        relation = cutInfo.mPlane2.Tag as ab.RafterBeamInfo;
                    }
                    if (relation == null || relation.parentBeam.IsManuel(ComponentManuelFlags.removed_CNC))
                    {
                        continue;
                    }
                    ncFrameStudNode = relation.parentBeam.Bough;

                    if (FindMomentXZDescription(crossLenIst, drillDiaTraverse, ncFrameStudNodeFirst,
                        ncSecondFrameStudNode, ncFrameStudNode))
                    {
                        // Only rafters that actually got a drilling are queued.
                        if (!constuctAgainList.Contains(relation.parentBeam))
                        {
                            constuctAgainList.Add(relation.parentBeam);
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Tests each purlin line against the tie's height band. It requests a birdmouth where they
        /// overlap, a marking where they only touch, and a purlin drilling if the template asks for
        /// one. The result is true when any check after a fired event found returnedData set.
        /// </summary>
        private bool CNCTieBeam_PlaceBirdmouth(BeamTiePiece tie, RayXYZArray purlinLineSet)
        {
            try
            {
                if (tie.IsManuel(ComponentManuelFlags.removed_CNC))
                {
                    return false;
                }
                RayXYZ rTie = tie.Bough.Tag as RayXYZ;
                if (rTie == null)
                {
                    return false;
                }
                ab.TiePieceInfo relTie = rTie.Tag as ab.TiePieceInfo;
                if (relTie == null)
                {
                    return false;
                }
                double dtol = 1e-3;
                // The tie top is the ray origin z and its bottom is one cross-section height
                // lower; purlins are measured the same way.
                double posZ = rTie.Org.z;
                double posz2 = rTie.Org.z - tie.CrossSectionHeight;
                bool s = false;
                AECEventArgs aec = new AECEventArgs(null, eAECEventArgsDescription.eRoofStyleCncJointsAutomatic);
                foreach (RayXYZ r2 in purlinLineSet.Rays)
                {
                    BeamPurlin mount = r2.Tag as BeamPurlin;
                    // Each ray's Tag is expected to be a BeamPurlin; a null Tag makes this call
                    // throw, and the catch returns false for the whole tie.
                    if (mount.IsManuel(ComponentManuelFlags.removed_CNC))
                    {
                        continue;
                    }
                    double posPurlinZ = r2.Org.z;
                    double posPurlinZ2 = r2.Org.z - mount.CrossSectionHeight;
                    bool predNeed = false;
                    double setUpValue = 0;
                    // Case one: the tie top is inside the purlin band, and setUpValue is how far
                    // it reaches above the purlin bottom. Example: purlin top 3.00 with height
                    // 0.20 gives bottom 2.80, so a tie top of 2.90 gives 0.10 and a birdmouth.
                    if (posZ > posPurlinZ2 - dtol && posZ < posPurlinZ - dtol)
                    {
                        setUpValue = posZ - posPurlinZ2;
                        predNeed = true;
                    }
                    // Case two, tried only when case one failed: the tie bottom is inside the
                    // band, and setUpValue is the purlin top minus the tie bottom.
                    if ((!predNeed && posz2 < posPurlinZ + dtol) && posz2 > posPurlinZ2 + dtol)
                    {
                        setUpValue = posPurlinZ - posz2;
                        predNeed = true;
                    }
                    if (predNeed == true)
                    {

                        // The two lines count as crossing only if they pass within 1.01 times the
                        // larger cross-section height of each other.
                        double dMinAvs = Util.Max(tie.CrossSectionHeight, mount.CrossSectionHeight) * 1.01;
                        Vector3 schnittPoint = RayXYZ.InterSectionTwoLines(rTie, r2, dMinAvs, 0.001);
                        if (schnittPoint == null) continue;
                        // Above 0.001 the members overlap and get a birdmouth; within 0.001 of
                        // zero they only touch, so the purlin gets a marking instead.
                        if (setUpValue > 0.001)
                        {
                            aec.data = new ParaBirdmouthEvent(tie, mount, true) {isAutoCnc = true};
                            AECEvents.FireOnPlaceCnc(this, aec);
                            if (aec.returnedData != null) s = true;
                        }
                        else if (Util.Abs(setUpValue) < 0.001)
                        {
                            aec.data = new ParaMarkingEvent(mount, tie) {isAutoCnc = true};
                            AECEvents.FireOnPlaceCnc(this, aec);
                            if (aec.returnedData != null) s = true;
                        }
                        // A purlin drilling is requested after the cut or marking, with the
                        // diameter taken from the tie template.
                        if (relTie.tiePieceTemplate.CreateDrillPurlin)
                        {
                            aec.data = new ParaDrillingEvent(tie, mount, relTie.tiePieceTemplate.DrillDiameterPurlin)
                            {
                                isAutoCnc = true
                            };
                            AECEvents.FireOnPlaceCnc(this, aec);
                            if (aec.returnedData != null) s = true;
                        }
                    }
                }
                return s;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Builds lines for the horizontal purlins, then for each roof section with tie pieces runs
        /// CNCTieBeam_PlaceBirdmouth on the purlins parallel to the section's reference edge. Tie
        /// pieces that got work are queued, and if any did, all of that section's parallel purlins
        /// are queued too.
        /// </summary>
        private bool CNCTieBeam_PlacePurlinCuts(BaseObjectCollList magnetSet)
        {
            try
            {
                RayXYZArray rayArray = new RayXYZArray();
                foreach (IBaseObject lo in magnetSet)
                {
                    BeamPurlin mount = (BeamPurlin) lo;
                    Matrix34 matrix = mount.Bough.ComputeGlobalMatrix();
                    // Line along the purlin's global X over its full length, tagged with the
                    // purlin; only lines with an absolute dir.z below 0.0001 are kept.
                    RayXYZ ray = new RayXYZ(true, matrix.Origin, matrix.MultPointX(mount.NcBeamProperties.Length),
                        mount);
                    if (Util.Abs(ray.Dir.z) < 0.0001)
                    {
                        rayArray.Add(ray);
                    }
                }
                BaseObjectCollList secRows = roof.FindChildren(typeof (BaseRoofSection), true);
                foreach (IBaseObject lo in secRows)
                {
                    BaseRoofSection sectionRow = (BaseRoofSection) lo;
                    BaseObjectCollList beamTieSet = sectionRow.FindChildren(typeof (BeamTiePiece), true);
                    if (beamTieSet.Count < 1)
                        continue;
                    Vector3 refEdgeRay = Vector3.Normalize(new RayXYZ(sectionRow.SectionProperties.Data.ReferenceEdge, null)
                        .Dir);
                    RayXYZArray rayArray2 = new RayXYZArray();
                    foreach (RayXYZ ray in rayArray.Rays)
                    {
                        // Parallel or antiparallel lines qualify: the absolute cosine must be
                        // within 1e-5 of 1.
                        if ((Util.Abs(Util.Abs(Vector3.DotProduct(refEdgeRay, Vector3.Normalize(ray.Dir))) - 1.0) <
                             0.00001)) rayArray2.Add(ray);
                    }
                    bool extraPurlinCut = false;
                    foreach (IBaseObject tieObj in beamTieSet)
                    {
                        BeamTiePiece tie = (BeamTiePiece) tieObj;
                        if (CNCTieBeam_PlaceBirdmouth(tie, rayArray2))
                        {
                            if (!constuctAgainList.Contains(tie))
                            {
                                constuctAgainList.Add(tie);
                            }
                            extraPurlinCut = true;
                        }
                    }
                    if (extraPurlinCut)
                    {
                        foreach (RayXYZ r in rayArray2.Rays)
                        {
                            if (!constuctAgainList.Contains(r.Tag as BaseObject))
                            {
                                constuctAgainList.Add(r.Tag as BaseObject);
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Runs the tie piece path: rafter drillings for every tie piece of the roof first, then
        /// tie-to-purlin cuts for the purlins in magnetSet.
        /// </summary>
        private void CNCTieBeam_PlaceCncEvent(BaseObjectCollList magnetSet)
        {
            try
            {
                BaseObjectCollList tieList = roof.FindChildren(typeof (BeamTiePiece), true);
                BaseObjectCollList frameRowList = new BaseObjectCollList();
                foreach (IBaseObject lo in tieList)
                {
                    BeamTiePiece tie = (BeamTiePiece) lo;
                    CNCTieBeam_PlaceDrillingPlacing(tie, frameRowList);
                }
                CNCTieBeam_PlacePurlinCuts(magnetSet);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        #endregion

        /// <summary>
        /// Collects roof descendants that are AECNcNodeElement objects marked geometrical, not
        /// flagged removed_CNC, and for which RemoveAutoCncClients(node, null) returns true.
        /// Because &amp;&amp; short-circuits, RemoveAutoCncClients is called only for elements that
        /// pass both flag tests.
        /// </summary>
        internal BaseObjectCollList FindBeamNcNodeElementsAtDependentOfRoof()
        {
            BaseObjectCollList retValue = new BaseObjectCollList();
            foreach (IBaseObject lo in roof.FindChildren(null, true))
            {
                BaseObject bo = (BaseObject) lo;
                if (!(bo is AECNcNodeElement)) continue;
                AECNcNodeElement beamObject = bo as AECNcNodeElement;
                NcNode node = beamObject.Bough;
                if (beamObject.IsManuel(ComponentManuelFlags.geometrical)
                    && !beamObject.IsManuel(ComponentManuelFlags.removed_CNC)
                    && RemoveAutoCncClients(node, null))
                {
                    retValue.Add(beamObject);
                }
            }
            return retValue;
        }
    }
}
