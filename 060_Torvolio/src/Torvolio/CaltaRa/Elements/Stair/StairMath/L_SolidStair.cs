/*
 * Builds the 3D model of a landing staircase with solid flights. CreateSolids lets the base class
 * hand the material ids to the flights and collects each flight's own solids. It then adds two
 * stacked slabs per landing, cuts the adjoining flight solids at each landing, appends the landing
 * handrails and lifts everything by the start level. CutStartAndEnd subtracts caller-supplied
 * cutters from the first and last flight solids, and GetLandingMinOffset passes the straight
 * flight's bottom-edge offset to the step distribution in LandingStaircaseBase.
 */
using System;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    public class L_SolidStair : LandingStaircaseBase
    {
        public L_SolidStair(BaseStairProperties props) : base(props, eStairType.SolidStaircase) { }

        /// <summary>
        /// GetSlopedCutHeightStart calls this with onStart true and the flight panel thickness. If
        /// a flight would leave less than this value minus 0.01 before a following landing, the
        /// flight's length is shortened by it and the goings are counted again.
        /// </summary>
        protected override double GetLandingMinOffset(bool onStart, double stepHeight, double going, double thickness)
        {
            return StraightFlight.GetBottomEdgeOffset(onStart, stepHeight, going, thickness);
        }

        public override CySolid.Collections.SolidCollList CreateSolids()
        {
            try
            {
                // Sets the materials and copies their ids into every flight's properties. Its null
                // result is ignored, and it runs before any flight builds its solids below.
                base.CreateSolids();

                CySolid.Collections.SolidCollList solids =
                    new CySolid.Collections.SolidCollList();

                var walkingLine = CurveWalkingLine;

                CurveBaseEleCollection curves = CurveWalkingLine.Elements;

                int cnt = curves.Count;

                // Follows the Next chain rather than the collection, because
                // EliminateShortLandings relinks Next around merged flights and landings while
                // leaving them in Elements.
                for (CurveBaseEle ele = curves[0]; ele != null; ele = ele.Next)
                {
                    var flight = ele as ab.LineCurveEle;
                    if (flight != null)
                    {
                        var prevEle = flight.Prev;
                        var nextEle = flight.Next;
                        // Compute stores the flight object built for each straight element in
                        // Content.
                        var scs = flight.Content as StaircaseBase;
                        CySolid.Collections.SolidCollList sle = null;
                        if (scs != null)
                        {
                            sle = scs.CreateSolids();
                        }

                        if (sle != null)
                        {
                            solids.AddRange(sle);
                        }
                    }
                }
                // Landings are handled only after the first pass has asked every flight for its
                // solids, since the cuts below act on the flights' mFlightSolid.
                for (CurveBaseEle ele = curves[0]; ele != null; ele = ele.Next)
                {
                    var landing = ele as ab.ArcCurveEle;
                    if (landing != null)
                    {
                        LandingElement element = landing.Tag as LandingElement;
                        if (element != null)
                        {
                            CyMath.Geo2D.Poly2 ply2 = element.GetPoly2(this);
                            if (ply2 != null)
                            {
                                // Top slab: it starts StepThickness below the landing level and is
                                // swept up by StepThickness, so its upper face lies at mLevelZ.
                                // With mLevelZ 1.05 and StepThickness 0.04 it spans 1.01 to 1.05.
                                CyMath.Geo3D.Poly3 pol3 = new CyMath.Geo3D.Poly3(ply2,
                                    element.mLevelZ - mProps.StepThickness);
                                pol3.Revert();
                                CyMath.Vector3 vec = new CyMath.Vector3(0, 0, mProps.StepThickness);
                                CyMath.Vector3 s = new CyMath.Vector3(ply2.Points[0]);
                                CyMath.Vector3 e = new CyMath.Vector3(ply2.Points[ply2.Points.Count - 1]);
                                CySolid.Solid s2 = new CySolid.Solid();
                                pol3.Closed = true;
                                s2.Sweep(pol3, vec, mProps._idStep, mProps._idStep, mProps._idStep);
                                // The texture mapping comes from the outline's first and last
                                // point, and the lower slab gets a copy of the same matrix.
                                CyMath.Matrix34 m = CyMath.Matrix34.FromTwoPointsInvers(s, e);
                                s2.TextureMatrixInverted = m;
                                solids.Add(s2);

                                // Second slab, directly under the first: it runs from mLevelZ -
                                // FlightpanelThickness - StepThickness up to the first slab's
                                // underside. With a 0.2 panel it spans 0.81 to 1.01 in the example
                                // above.
                                pol3 = new CyMath.Geo3D.Poly3(ply2,
                                    element.mLevelZ - mProps.FlightpanelThickness - mProps.StepThickness);
                                pol3.Revert();
                                vec = new CyMath.Vector3(0, 0, mProps.FlightpanelThickness);
                                s2 = new CySolid.Solid();
                                pol3.Closed = true;
                                s2.Sweep(pol3, vec, mProps._idStep, mProps._idIron1, mProps._idIron1);
                                s2.TextureMatrixInverted = new CyMath.Matrix34(m);
                                solids.Add(s2);

                                // For the flight leaving this landing, a 1.0-high box of side
                                // StairWidth + 1 is centred on that flight's start point, with its
                                // top at the lower slab's underside, and then subtracted. With
                                // StairWidth 1.0, the box reaches 1.0 to each side of that point.
                                var nextElem = ele.Next as ab.LineCurveEle;
                                if (nextElem != null)
                                {
                                    var nextStair = nextElem.Tag as StraightFlight;
                                    if (nextStair != null && nextStair.mFlightSolid != null)
                                    {
                                        var z = 1.0;
                                        var l = mProps.StairWidth + 1.0;
                                        CySolid.Solid border = new CySolid.Solid();
                                        border.Box(new CyMath.Vector3(l, l, z), mProps._idIron1,
                                            mProps._idIron1, mProps._idIron1);
                                        CyMath.Vector2 v1 = new CyMath.Vector2();
                                        nextElem.GetPositionXY(nextElem.StartX, ref v1);
                                        double levelZ = element.mLevelZ - mProps.FlightpanelThickness -
                                            mProps.StepThickness - z;

                                        border.Translate(v1.x - 0.5 * l, v1.y - 0.5 * l, levelZ);
                                        nextStair.mFlightSolid.Difference(border);
                                    }
                                }

                                // For the flight arriving at this landing, a 1.0-high prism over
                                // CreateDiffPoly2, starting at mLevelZ - FlightpanelThickness, is
                                // subtracted from that flight's solid.
                                var previousElem = ele.Prev as ab.LineCurveEle;
                                if (previousElem != null)
                                {
                                    var previousStair = previousElem.Tag as StraightFlight;
                                    if (previousStair != null && previousStair.mFlightSolid != null)
                                    {
                                        pol3 = new CyMath.Geo3D.Poly3(element.CreateDiffPoly2(this),
                                            element.mLevelZ - mProps.FlightpanelThickness);
                                        vec = new CyMath.Vector3(0, 0, 1.0);
                                        CySolid.Solid border = new CySolid.Solid();
                                        pol3.Closed = true;
                                        border.Sweep(pol3, vec, mProps._idIron1,
                                            mProps._idIron1, mProps._idIron1);
                                        previousStair.mFlightSolid.Difference(border);
                                    }
                                }
                            }
                        }
                    }
                }

                // false marks the rails as not wooden, so foodrails are built as well where they
                // are enabled.
                solids.AddRange(CreateLandingHandrails(false));

                // Flights, landings and handrails were all built from level zero; the shift to
                // LevelStart is applied once to each solid here.
                double levelStart = mProps.LevelStart;
                foreach (CySolid.Solid sss in solids)
                {
                    sss.Translate(0, 0, levelStart);
                }
                return solids;
            }
            catch (Exception ex)
            {
                // Any failure is logged and yields null, not a partial list.
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Only StraightFlight entries that already have a solid are cut, and a null cutter leaves
        /// its end untouched. With a single flight both cutters act on the same solid, and errors
        /// such as a null Flights array are only logged.
        /// </summary>
        internal override void CutStartAndEnd(CySolid.Solid startCut, CySolid.Solid endCut)
        {
            try
            {
                if (startCut != null)
                {
                    var firstStair = Flights[0] as StraightFlight;
                    if (firstStair != null && firstStair.mFlightSolid != null)
                    {
                        firstStair.mFlightSolid.Difference(startCut);
                    }
                }
                if (endCut != null)
                {
                    var lastSection = Flights[Flights.Length - 1] as StraightFlight;
                    if (lastSection != null && lastSection.mFlightSolid != null)
                    {
                        lastSection.mFlightSolid.Difference(endCut);
                    }
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
            }
        }
    }
}
