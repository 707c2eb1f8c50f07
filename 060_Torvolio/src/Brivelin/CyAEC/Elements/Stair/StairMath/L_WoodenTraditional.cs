/*
 * Builds the solids for a stair whose walking line is a chain of stair and landing segments. The
 * chain is walked twice: first each stair segment's attached staircase object supplies its own
 * solids, then each landing outline is extruded into a slab. Landing handrails are appended last,
 * so the list is ordered stairs, landings, then handrails.
 */
using Brivelin.CyCore.Memory;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CySolid;
using Brivelin.CySolid.Collections;
using Brivelin.PrilaZo;
using System;
using System.Collections.Generic;

namespace Brivelin.CyAEC.Elements.Stair.StairMath
{
    /// <summary>
    /// Handles the Stair's math depending on the user-defined walking-line and walking-style.
    /// </summary>
    public class L_WoodenTraditional : LandingStaircaseBase
    {
        public L_WoodenTraditional(BaseStairProperties props)
            : base(props, AecEnums.eStairType.WoodenStaircase)
        {

        }

        /// <summary>
        /// Creates the list of all relevant Solids.
        /// </summary>
        /// <returns></returns>
        public override SolidCollList CreateSolids()
        {
            SolidCollList solids = new SolidCollList();
            try
            {
                // The base step runs before the walking line is read, and its returned list is not
                // merged into solids.
                base.CreateSolids();


                #region Create Stair (AEC-Elements)
                CurveBaseEleCollection curve_list = this.CurveWalkingLine.Elements;

                // Walks the linked chain from its first element through Next until null, handling
                // only StairCurve elements in this pass.
                for (CurveBaseEle ele = curve_list[0]; ele != null; ele = ele.Next)
                {
                    StairCurve curveele = ele as StairCurve;
                    if (curveele != null)
                    {
                        StaircaseBase staircase = curveele.Tag as StaircaseBase;
                        // Wooden staircases raise a property change before CreateSolids, so the
                        // solids are built from their refreshed state.
                        WoodenGhost wood = staircase as WoodenGhost;
                        if (wood != null)
                        {
                            wood.RaisePropertyChanged();
                        }

                        SolidCollList stair_solids = staircase.CreateSolids();
                        if (stair_solids != null)
                        {
                            solids.AddRange(stair_solids);
                        }
                    }
                }
                #endregion

                #region Create Landing
                for (CurveBaseEle ele = curve_list[0]; ele != null; ele = ele.Next)
                {
                    LandingCurve curveele = ele as LandingCurve;
                    if (curveele != null)
                    {
                        LandingElement landing = curveele.Tag as LandingElement;
                        Poly2 p2 = landing.GetPoly2(this);
                        if (p2 != null)
                        {
                            // The outline is placed one step thickness below the landing level, so
                            // the upward sweep ends exactly at mLevelZ; for example, level 300 and
                            // thickness 4 give a slab from 296 to 300.
                            Poly3 p3 = new Poly3(p2, landing.mLevelZ - mProps.StepThickness);
                            p3.Revert();
                            Vector3 vec_t1 = new Vector3(0, 0, mProps.StepThickness);

                            // Start and end are the outline's first and last points, and they
                            // orient the slab's texture through the matrix built below.
                            Vector3 start = new Vector3(p2.Points[0]);
                            Vector3 end = new Vector3(p2.Points[p2.Points.Count - 1]);

                            Solid s1 = new Solid();
                            p3.Closed = true;
                            s1.Sweep(p3, vec_t1, mProps.mMatStepsID, mProps.mMatStepsID, mProps.mMatStepsID);
                            Matrix34 mtx = Matrix34.FromTwoPointsInvers(start, end);
                            s1.TextureMatrixInverted = mtx;
                            solids.Add(s1);
                        }
                    }
                }
                #endregion

                // The argument true is passed as is, after every stair and landing solid has been
                // added.
                solids.AddRange(CreateLandingHandrails(true));
                return solids;
            }
            catch (Exception ex)
            {
                // The full exception is logged; callers receive the solids built so far.
                Logging.Log(this, ex.ToString(), LoggingType.Error);
                return solids;
            }
        }
    }
}
