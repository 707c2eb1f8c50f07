/*
 * Builds the 3D solids of a straight stair flight: a flight body from CarpetProfile, a slab per
 * step extruded from its outline, and optional rails, staves and newels on each side. CreateSolids
 * checks both border curves, lowers the flight body by the step thickness, appends the step and
 * rail solids, then lifts every solid by LevelStart. mFlightSolid keeps the flight body so
 * CutStartAndEnd can later subtract board and wall solids from it. Within this class it is
 * assigned only in CreateSolids, so CutStartAndEnd relies on that having run.
 */
using ab;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Stair.StairMath;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using System;
using System.Collections.Generic;
namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    internal class StraightFlight : StaircaseBase
    {
        public const double Eps = 1e-06;

        public const double EpsSquer = 1E-12;

        /// <summary>
        /// Below this length the step edge, going or height count as degenerate in
        /// GetBottomEdgeOffset.
        /// </summary>
        public const double MinEdgeLen = 0.0001;

        /// <summary>
        /// The translated flight body from the last CreateSolids call, which is also the first
        /// entry of its returned list.
        /// </summary>
        public Solid mFlightSolid;

        public StraightFlight(BaseStairProperties props)
            : base(props)
        {
            // Every straight flight gets the horizontal-cut end type in the base class.
            base.mFlightEndTyp = eFlightEndTyp.eHorizCut;
        }

        /// <summary>
        /// Returns one swept slab per usable step outline, followed by rail, foodrail, stave and
        /// newel solids for each side whose CreateHandrail is set.
        /// </summary>
        private SolidCollList CreateStepAndRailSolids()
        {
            SolidCollList solidCollList = new SolidCollList();
            // A zero or negative step thickness skips the step slabs, but rails are still built.
            if (!(mProps.StepThickness <= 0.0))
            {
                Poly3List poly3List = new Poly3List();
                foreach (StairStepBase item in base.GetSteps(new StairStepBase(null, 0)))
                {
                    double num = mProps.StepShoulder * -1.0;
                    Poly2 poly = item.GetPoly2(num);
                    // Outlines with fewer than three points enclose no area and are dropped.
                    if (poly != null && poly.Points.Count > 2)
                    {
                        // The outline sits at ZLevel minus thickness, so sweeping up by the
                        // thickness ends at the step level, e.g. ZLevel 0.18 and thickness 0.04
                        // gives a slab from 0.14 to 0.18.
                        Poly3 poly2 = new Poly3(poly, item.ZLevel - mProps.StepThickness);
                        // Clockwise outlines are reversed so every swept outline has the same
                        // orientation.
                        if (poly.SignedArea < 0.0)
                        {
                            poly2.Revert();
                        }
                        poly3List.Add(poly2);
                    }
                }
                Vector3 motionVector = new Vector3(0.0, 0.0, mProps.StepThickness);
                foreach (Poly3 item2 in poly3List)
                {
                    Vector3 vector = new Vector3(item2.Points[0]);
                    Vector3 vector2 = new Vector3(item2.Points[item2.Points.Count - 1]);
                    Solid solid = new Solid();
                    item2.Closed = true;
                    solid.Sweep(item2, motionVector, mProps._idStep, mProps._idStep, mProps._idStep);
                    // The texture is aligned along the line from the outline's first to its last
                    // point.
                    solid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(vector, vector2);
                    solidCollList.Add(solid);
                }
            }
            if (mProps.HandrailLeft.CreateHandrail)
            {
                // Writes to the shared properties, so the flag stays false after this call.
                mProps.HandrailLeft.WoodenHandrail = false;
                if (mProps.HandrailLeft.Handrail)
                {
                    // The boolean picks the handrail (true) or the foodrail (false); each uses its
                    // own height.
                    solidCollList.AddRange(CreateRail(mProps.HandrailLeft, true, mProps.HandrailLeft.HandrailHeight));
                }
                if (mProps.HandrailLeft.Foodrail)
                {
                    solidCollList.AddRange(CreateRail(mProps.HandrailLeft, false, mProps.HandrailLeft.FoodrailHeight));
                }
                if (mProps.HandrailLeft.Staves)
                {
                    SolidCollList solidCollList2 = CreateStaves(mProps.HandrailLeft);
                    if (solidCollList2.Count > 0)
                    {
                        solidCollList.AddRange(solidCollList2);
                    }
                }
                if (mProps.HandrailLeft.Newel)
                {
                    SolidCollList solidCollList3 = CreateNewels(mProps.HandrailLeft);
                    if (solidCollList3.Count > 0)
                    {
                        solidCollList.AddRange(solidCollList3);
                    }
                }
            }
            if (mProps.HandrailRight.CreateHandrail)
            {
                mProps.HandrailRight.WoodenHandrail = false;
                if (mProps.HandrailRight.Handrail)
                {
                    solidCollList.AddRange(CreateRail(mProps.HandrailRight, true, mProps.HandrailRight.HandrailHeight));
                }
                if (mProps.HandrailRight.Foodrail)
                {
                    solidCollList.AddRange(CreateRail(mProps.HandrailRight, false, mProps.HandrailRight.FoodrailHeight));
                }
                if (mProps.HandrailRight.Staves)
                {
                    SolidCollList solidCollList4 = CreateStaves(mProps.HandrailRight);
                    if (solidCollList4.Count > 0)
                    {
                        solidCollList.AddRange(solidCollList4);
                    }
                }
                if (mProps.HandrailRight.Newel)
                {
                    SolidCollList solidCollList5 = CreateNewels(mProps.HandrailRight);
                    if (solidCollList5.Count > 0)
                    {
                        solidCollList.AddRange(solidCollList5);
                    }
                }
            }
            return solidCollList;
        }

        public override SolidCollList CreateSolids()
        {
            try
            {
                // Landing flights keep whatever materials are already set.
                if (!IsLandingFlight)
                {
                    mProps.SetMaterial();
                }
                SolidCollList solidCollList = new SolidCollList();
                // Missing borders give null, not an empty list, the same result as a caught
                // exception.
                if (CurveBorderLeft == null || CurveBorderRight == null)
                {
                    return null;
                }
                if (CurveBorderLeft.Stairs == null || CurveBorderRight.Stairs == null)
                {
                    return null;
                }
                CarpetProfile flightBuilder = new CarpetProfile(this);
                SolidCollList output;
                Solid solid = flightBuilder.CreateStairSolid(mProps._idIron1, out output);
                // The flight body is lowered by the step thickness, e.g. 0.04 moves it to z -
                // 0.04, before all solids share the LevelStart lift below.
                Vector3 motion_vec = new Vector3(0.0, 0.0, 0.0 - mProps.StepThickness);
                solid.Translate(motion_vec);
                mFlightSolid = solid;
                solidCollList.Add(solid);
                solidCollList.AddRange(CreateStepAndRailSolids());
                double num = mProps.LevelStart;
                foreach (Solid item in solidCollList)
                {
                    item.Translate(0.0, 0.0, num);
                }
                return solidCollList;
            }
            catch (Exception ex)
            {
                // Errors are logged and turned into null, so callers must handle a null result.
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Only onStart gives a nonzero result. Example: height 0.18, going 0.27, thickness 0.04
        /// gives edge 0.3245, cos 0.8321, hyp 0.0481, hyp_offset 0.1881, tg 0.6667, result 0.2821.
        /// </summary>
        public static double GetBottomEdgeOffset(bool onStart, double stepHeight, double going, double thickness)
        {
            // Calculate the angle of the edge between step and shade board.
            double edgeLength = Math.Sqrt(going * going + stepHeight * stepHeight);
            // Degenerate steps return 0, which also keeps the division by going away from zero.
            if (edgeLength < MinEdgeLen || going < MinEdgeLen || stepHeight < MinEdgeLen)
            {
                return 0;
            }
            double cos = going / edgeLength;
            double sin = stepHeight / edgeLength;
            double tg = stepHeight / going;
            double result = 0;
            if (onStart == true)
            {
                double hyp = thickness / cos; //length of the hypotenuse wit the angle going/edgeLength
                double hyp_offset = stepHeight + hyp - thickness; //offset of the hypotenuse, measuered from point of the step length
                // Offsets below 0.001 are treated as none.
                if (hyp_offset < 0.001)
                {
                    return 0;
                }
                result = hyp_offset / tg;
            }
            return result;
        }
        /// <summary>
        /// Subtracts the board and then the wall from the flight body in place, skipping whichever
        /// is null.
        /// </summary>
        internal override void CutStartAndEnd(Solid board, Solid wall)
        {
            if (board != null)
                mFlightSolid.Difference(board);
            if (wall != null)
                mFlightSolid.Difference(wall);
        }

    }
}
