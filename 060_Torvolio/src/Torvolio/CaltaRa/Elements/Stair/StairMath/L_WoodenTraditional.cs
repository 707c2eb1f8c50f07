/*
 * Builds the 3D model of a landing staircase with wooden flights. Each wooden flight prepares its
 * steps and then returns its solids, and each landing becomes a single slab of step thickness
 * whose top lies at the landing level. The landing handrails are added in their wooden form, and
 * all solids are then raised by the start level. On any exception the error is logged and null is
 * returned.
 */
using System;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    public class L_WoodenTraditional : LandingStaircaseBase
    {
        public L_WoodenTraditional(BaseStairProperties props) : base(props, eStairType.WoodenStaircase) { }

        public override CySolid.Collections.SolidCollList CreateSolids()
        {
            try
            {
                // Copies the material ids into the flights before any of them builds solids; the
                // null result is ignored.
                base.CreateSolids();

                CySolid.Collections.SolidCollList solids =
                    new CySolid.Collections.SolidCollList();

                var walkingLine = CurveWalkingLine;

                CurveBaseEleCollection curves = CurveWalkingLine.Elements;

                int cnt = curves.Count;

                // Following Next skips the elements that EliminateShortLandings unlinked.
                for (CurveBaseEle ele = curves[0]; ele != null; ele = ele.Next)
                {
                    var flight = ele as ab.LineCurveEle;
                    if (flight != null)
                    {
                        var prevEle = flight.Prev;
                        var nextEle = flight.Next;
                        var scs = flight.Content as StaircaseBase;
                        WoodenFlightStaircase scsx = scs as WoodenFlightStaircase;

                        if (scsx != null)
                        {
                            // Only WoodenFlightStaircase flights get this preparation before
                            // CreateSolids; other flight objects go straight to CreateSolids.
                            scsx.PrepareWoodenSteps();
                        }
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
                                // The landing slab spans from StepThickness below mLevelZ up to
                                // mLevelZ and uses the stair material id on all faces. Unlike the
                                // solid variant, there is no panel layer and no flight is cut.
                                CyMath.Geo3D.Poly3 pol3 = new CyMath.Geo3D.Poly3(ply2,
                                    element.mLevelZ - mProps.StepThickness);
                                pol3.Revert();
                                CyMath.Vector3 vec = new CyMath.Vector3(0, 0, mProps.StepThickness);
                                CyMath.Vector3 s = new CyMath.Vector3(ply2.Points[0]);
                                CyMath.Vector3 e = new CyMath.Vector3(ply2.Points[ply2.Points.Count - 1]);
                                CySolid.Solid s2 = new CySolid.Solid();
                                pol3.Closed = true;
                                s2.Sweep(pol3, vec, mProps._idStair,
                                    mProps._idStair, mProps._idStair);
                                CyMath.Matrix34 m = CyMath.Matrix34.FromTwoPointsInvers(s, e);
                                s2.TextureMatrixInverted = m;
                                solids.Add(s2);
                            }
                        }
                    }
                }

                // true makes the rails wooden, which suppresses the foodrail on both sides.
                solids.AddRange(CreateLandingHandrails(true));

                double levelStart = mProps.LevelStart;
                foreach (CySolid.Solid sss in solids)
                {
                    sss.Translate(0, 0, levelStart);
                }
                return solids;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }
    }
}
