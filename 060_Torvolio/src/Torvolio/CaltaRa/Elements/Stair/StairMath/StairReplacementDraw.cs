/*
 * Draws the simplified 2D plan symbol of a stair into a 2D view: the step outlines, the walking
 * line, a direction arrow and a circle at the start of the walking line. The constructor fixes the
 * stair, its geometry model, the view and the view's AEC display settings, and every drawing
 * method reads them. Insert2DRepReplacementViewTypes is the entry point. It asks
 * GetStairReplacementPolyByType for up to two partition regions split at a cut line across the
 * stair, then draws the walking line and the steps, clipped to those regions as the stair's
 * ReplacementViewType requires. The cut line's position comes from the height and length of the
 * walking line and the cut settings in the display properties. When no display properties are
 * found, hard-coded defaults are used throughout.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    /// <summary>
    /// Each instance serves one stair in one view. Every inserted segment and polygon is registered
    /// with cis as its owner object.
    /// </summary>
    public class StairReplacementDraw
    {

        /// <summary>
        /// Stair element: supplies ReplacementViewType, LevelStart/LevelEnd and the custom draw
        /// colors, and owns every inserted object.
        /// </summary>
        private readonly BaseStair cis;
        /// <summary>
        /// Geometry model: walking line and left/right border curves, all measured as distances
        /// along each curve from its start.
        /// </summary>
        private readonly StaircaseBase cit;
        /// <summary>
        /// View display settings; null when neither the view nor the active view map provides them,
        /// in which case each method falls back to its own literal default.
        /// </summary>
        private readonly ViewAECProperties ciu;
        /// <summary>
        /// Target view that receives every line segment and polygon.
        /// </summary>
        private readonly ViewMan2D civ;

        #region construction

        /// <summary>
        /// Sets the fields only; nothing is drawn here.
        /// </summary>
        public StairReplacementDraw(ViewMan2D viewMan, BaseStair stair, StaircaseBase stairModel)
        {
            civ = viewMan;

            //get the viewAecProps
            ViewMap2D viewMap = null;
            // Takes the first ViewMap2D the view manager enumerates and stops there, so any later
            // maps are ignored.
            foreach (var item in viewMan)
            {
                ViewMap2D viewMapTmp = item as ViewMap2D;
                if (viewMapTmp != null)
                {
                    viewMap = viewMapTmp;
                    break;
                }

            }

            cis = stair;
            cit = stairModel;
            ViewAECProperties viewAecProps = null;
            // The found map has priority; Application.ActiveViewMap is consulted only when the
            // view manager yields no ViewMap2D.
            if (viewMap != null)
            {
                viewAecProps = viewMap.ViewFoil.Properties.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;
            }
            else if (Application.ActiveViewMap != null)
            {
                viewAecProps = Application.ActiveViewMap.ViewFoil.Properties.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;
            }

            // When the lookup gives nothing, ciu keeps its default null.
            if (viewAecProps != null)
            {
                ciu = viewAecProps;
            }
        }

        #endregion construction

        #region public functions

        /// <summary>
        /// Order matters only in that the partitions must exist before the steps are clipped; the
        /// walking line, steps, arrow and start circle are then inserted one after another.
        /// polyPlan holds the full step outlines to be split. Any exception is logged and ends the
        /// drawing part-way, so objects already inserted stay in the view.
        /// </summary>
        internal void Insert2DRepReplacementViewTypes(Poly3List polyPlan)
        {
            try
            {
                //get flags
                eReplacementViewType replacementViewType = cis.Props.ReplacementViewType;

                //get the partition polys
                Poly3List polysPartitions = GetStairReplacementPolyByType(replacementViewType);

                //draw the curves
                Insert2DRepCurve(replacementViewType, cit.CurveWalkingLine);

                //draw the actual stairs
                Insert2DRepSteps(replacementViewType, polyPlan, polysPartitions);

                //draw the step directions
                LineProperties stepVisibleLineProps = (cis.DrawCustom == true) ? new LineProperties() : LineProperties.Default;
                // With DrawCustom a new instance is built from mInvisibleLp instead of using the
                // static field itself, so the color assignment below does not land on the object
                // every instance shares.
                LineProperties stepInvisibleLineProps = (cis.DrawCustom == true) ? new LineProperties(mInvisibleLp) : mInvisibleLp;
                HatchFillProperties stepArrowHatchFileProps = (cis.DrawCustom == true) ? new HatchFillProperties() : HatchFillProperties.Default;
                // View settings, when present, replace all three property objects, including the
                // freshly built ones.
                if (ciu != null)
                {
                    stepVisibleLineProps = ciu.StairWalkinglineVisibleLineProps;
                    stepInvisibleLineProps = ciu.StairInvisibleEdgesLineProps;
                    stepArrowHatchFileProps = ciu.StairArrowFillProps;
                }

                //set custom draw colors, if needed
                if (cis.DrawCustom == true)
                {
                    // The custom colors are written onto whichever property objects were chosen
                    // above, which are ciu's own objects when ciu is set.
                    stepVisibleLineProps.LineColor = cis.CustomDrawColor;
                    stepInvisibleLineProps.LineColor = cis.CustomDrawColor;
                    stepArrowHatchFileProps.FillColor = cis.CustomFillColor;
                    stepArrowHatchFileProps.FillStyle = cis.CustomFillStyle;
                    stepArrowHatchFileProps.HatchStyle = cis.CustomHatchStyle;
                }

                // Unknown values share the viewDefault branch. viewHalfHalf draws the arrow with
                // the dotted invisible pen, and viewOnlyHalf draws none.
                switch (replacementViewType)
                {
                    case eReplacementViewType.viewDefault:
                    default:
                        //draw the arrow visible
                        civ.InsertPoly3(cis, CreateArrowPoly3(cit), stepVisibleLineProps, stepArrowHatchFileProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable);
                        break;
                    case eReplacementViewType.viewHalfHalf:
                        //draw the arrow invisible
                        civ.InsertPoly3(cis, CreateArrowPoly3(cit), stepInvisibleLineProps, stepArrowHatchFileProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable);
                        break;
                    case eReplacementViewType.viewOnlyHalf:
                        //no arrow
                        break;
                    case eReplacementViewType.viewWithPartingLines:
                        //draw the arrow visible
                        civ.InsertPoly3(cis, CreateArrowPoly3(cit), stepVisibleLineProps, stepArrowHatchFileProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable);
                        break;
                }

                //draw the circle at the start of the walking line
                Vector2 mittelpunkt = new Vector2();
                // A negative return from GetStartPoint means there is no start point, and then no
                // circle is drawn.
                if (cit.CurveWalkingLine.GetStartPoint(0d, ref mittelpunkt) >= 0 && mittelpunkt != null)
                {
                    // Radius is 0.08 without view settings, otherwise StairCircleRadius. The
                    // circle is discretized to a polyline before insertion.
                    Circle2 cir = new Circle2(mittelpunkt, (ciu != null) ? ciu.StairCircleRadius : 0.08);
                    civ.InsertPoly2(cis, cir.Discretize(), stepVisibleLineProps, stepArrowHatchFileProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "Insert2DRepReplacementViewTypes", ex, LoggingType.Error);
            }
        }

        #endregion public functions

        #region functions that draw

        /// <summary>
        /// Splits the step outlines by view type. viewDefault and unknown types draw everything
        /// visible. viewHalfHalf draws the start part visible and the end part dotted. viewOnlyHalf
        /// draws only the start part. viewWithPartingLines draws both parts visible, with the
        /// undrawn gap between the partitions showing as the parting lines.
        /// </summary>
        private void Insert2DRepSteps(eReplacementViewType replacementViewType, Poly3List polys, Poly3List polysPartitions)
        {
            try
            {
                Poly3List polysVisible = new Poly3List();
                Poly3List polysInvisible = new Poly3List();
                // A partition that is missing makes its helper return an empty list, so that half
                // simply contributes nothing.
                switch (replacementViewType)
                {
                    case eReplacementViewType.viewDefault:
                    default:
                        polysVisible.AddRange(polys);
                        break;
                    case eReplacementViewType.viewHalfHalf:
                        polysVisible.AddRange(GetStairBottomPolys(polys, polysPartitions));
                        polysInvisible.AddRange(GetStairTopPolys(polys, polysPartitions));
                        break;
                    case eReplacementViewType.viewOnlyHalf:
                        polysVisible.AddRange(GetStairBottomPolys(polys, polysPartitions));
                        break;
                    case eReplacementViewType.viewWithPartingLines:
                        polysVisible.AddRange(GetStairBottomPolys(polys, polysPartitions));
                        polysVisible.AddRange(GetStairTopPolys(polys, polysPartitions));
                        break;
                }

                //get visibleLP
                LineProperties stepVisibleLineProps = (cis.DrawCustom == true) ? new LineProperties() : LineProperties.Default;
                // Same property selection as in Insert2DRepReplacementViewTypes, without the fill
                // properties.
                LineProperties stepInvisibleLineProps = (cis.DrawCustom == true) ? new LineProperties(mInvisibleLp) : mInvisibleLp;
                if (ciu != null)
                {
                    stepVisibleLineProps = ciu.StairWalkinglineVisibleLineProps;
                    stepInvisibleLineProps = ciu.StairInvisibleEdgesLineProps;
                }

                //set custom draw colors, if needed
                if (cis.DrawCustom == true)
                {
                    stepVisibleLineProps.LineColor = cis.CustomDrawColor;
                    stepInvisibleLineProps.LineColor = cis.CustomDrawColor;
                }

                //draw the visible step edges
                RayXYZArray rays = ConvertPolysToRaysAndRemoveDoubleLines(polysVisible);
                // Steps that share edges (adjacent treads) have them collapsed into one segment
                // first, so no line is inserted twice.
                if (rays != null)
                {
                    foreach (RayXYZ ray in rays.Rays)
                    {
                        civ.InsertLineSegment(cis, ray.Org, ray.End, stepVisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                    }
                }

                //draw the invisible step edges
                rays = ConvertPolysToRaysAndRemoveDoubleLines(polysInvisible);
                if (rays != null)
                {
                    foreach (RayXYZ ray in rays.Rays)
                    {
                        civ.InsertLineSegment(cis, ray.Org, ray.End, stepInvisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "Insert2DRepSteps", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Turns every polygon into its edge segments and merges near-identical edges across all
        /// polygons. Returns an empty array when the input is empty and after a logged exception.
        /// </summary>
        private RayXYZArray ConvertPolysToRaysAndRemoveDoubleLines(Poly3List polys)
        {
            try
            {
                RayXYZArray rays = new RayXYZArray();
                foreach (Poly3 poly in polys)
                {
                    // Every point starts one edge, so an n-point polygon yields n edges whatever
                    // its Closed flag. For 4 points these are 0-1, 1-2, 2-3 and 3-0.
                    for (int i = 0; i < poly.Points.Count; i++)
                    {
                        int ii = i + 1;
                        // Wraps the last point back to the first to produce the closing edge.
                        if (ii >= poly.Points.Count)
                        {
                            ii = 0;
                        }

                        RayXYZ rayTmp = new RayXYZ(true, poly.Points[i], poly.Points[ii]);
                        // Linear scan over all rays collected so far, so the total work grows with
                        // the square of the edge count.
                        RayXYZ rayExist = GetDoubleRayInRays(rayTmp, rays);

                        //the ray is not in the list, so add it
                        if (rayExist == null)
                        {
                            rays.Add(rayTmp);
                            continue;
                        }

                        //there is already a ray that is the same like the rayTmp in the list, so keep the longer one
                        double lenTmp = rayTmp.Org.GetDistanceTo(rayTmp.End);
                        double lenExist = rayExist.Org.GetDistanceTo(rayExist.End);
                        // On a match the stored ray takes the longer geometry in place, so the
                        // array keeps one ray per duplicate group. Lengths 0.30 and 0.32, for
                        // example, leave the 0.32 ray.
                        if (lenTmp > lenExist)
                        {
                            rayExist.CopyValuesFrom(rayTmp);
                        }
                    }

                }

                return rays;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "ConvertPolysToRaysAndRemoveDoubleLines", ex, LoggingType.Error);
                return new RayXYZArray();
            }

        }

        /// <summary>
        /// Returns the first stored ray that LineAboutLine treats as matching within 0.0001, or
        /// null when none does.
        /// </summary>
        private RayXYZ GetDoubleRayInRays(RayXYZ ray, RayXYZArray rays)
        {
            foreach (RayXYZ r in rays.Rays)
            {
                if (RayXYZ.LineAboutLine(r, ray, 0.0001))
                {
                    return r;
                }
            }
            return null;
        }

        /// <summary>
        /// Draws the walking line as straight segments between its XY sample points, split at the
        /// two shifted cut lines as the view type requires.
        /// </summary>
        private void Insert2DRepCurve(eReplacementViewType replacementViewType, StairCurve curveWalkingLine)
        {
            try
            {
                LineProperties stepVisibleLineProps = (cis.DrawCustom == true) ? new LineProperties() : LineProperties.Default;
                LineProperties stepInvisibleLineProps = (cis.DrawCustom == true) ? new LineProperties(mInvisibleLp) : mInvisibleLp;
                if (ciu != null)
                {
                    stepVisibleLineProps = ciu.StairWalkinglineVisibleLineProps;
                    stepInvisibleLineProps = ciu.StairInvisibleEdgesLineProps;
                }

                //set custom draw colors, if needed
                if (cis.DrawCustom == true)
                {
                    stepVisibleLineProps.LineColor = cis.CustomDrawColor;
                    stepInvisibleLineProps.LineColor = cis.CustomDrawColor;
                }

                // Unknown types fall to the full-curve branch. In viewHalfHalf the part past the
                // second cut line is dotted, while viewWithPartingLines draws both parts solid and
                // leaves the gap between the cut lines empty.
                switch (replacementViewType)
                {
                    case eReplacementViewType.viewDefault:
                    default:
                        {
                            //draw the curve
                            Poly2 curvePoints = curveWalkingLine.GetPointsXY();
                            for (int curvei = 1; curvei < curvePoints.Points.Count; curvei++)
                            {
                                Vector3 p0 = new Vector3(curvePoints.Points[curvei - 1]);
                                Vector3 p1 = new Vector3(curvePoints.Points[curvei]);
                                civ.InsertLineSegment(cis, p0, p1, stepVisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                            }
                            break;
                        }
                    case eReplacementViewType.viewHalfHalf:
                        //draw the curvebottom
                        foreach (Line2 line in GetStairBottomLines(curveWalkingLine))
                        {
                            civ.InsertLineSegment(cis, line.p1, line.p2, stepVisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                        }

                        //draw the curvetop
                        foreach (Line2 line in GetStairTopLines(curveWalkingLine))
                        {
                            civ.InsertLineSegment(cis, line.p1, line.p2, stepInvisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                        }
                        break;
                    case eReplacementViewType.viewOnlyHalf:
                        //draw the curvebottom
                        foreach (Line2 line in GetStairBottomLines(curveWalkingLine))
                        {
                            civ.InsertLineSegment(cis, line.p1, line.p2, stepVisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                        }
                        break;
                    case eReplacementViewType.viewWithPartingLines:
                        //draw the curvebottom
                        foreach (Line2 line in GetStairBottomLines(curveWalkingLine))
                        {
                            civ.InsertLineSegment(cis, line.p1, line.p2, stepVisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                        }

                        //draw the curvetop
                        foreach (Line2 line in GetStairTopLines(curveWalkingLine))
                        {
                            civ.InsertLineSegment(cis, line.p1, line.p2, stepVisibleLineProps, V2DObjectBehaviorFlags.VisibleChangable | V2DObjectBehaviorFlags.LayerChangable | V2DObjectBehaviorFlags.SelectByHatch);
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "Insert2DRepCurve", ex, LoggingType.Error);
            }
        }

        #endregion functions that draw

        #region line and poly based functions
        /// <summary>
        /// Get the half of the stairs polys that shows the stairs on the walkinng line
        /// </summary>
        /// <param name="polys"></param>
        /// <param name="polysPartitions"></param>
        /// <returns></returns>
        private Poly3List GetStairBottomPolys(Poly3List polys, Poly3List polysPartitions)
        {
            try
            {
                // Needs a first partition with at least three points; otherwise it returns an
                // empty list, which also covers viewDefault, where no partitions exist.
                if (polysPartitions != null && polysPartitions.Count > 0 && polysPartitions[0] != null && polysPartitions[0].PointCount > 2)
                {
                    //prepare the intersection poly
                    Poly3List polysIntersection = new Poly3List();
                    polysIntersection.Add(polysPartitions[0]);

                    //build the new poly 
                    Poly3List polysReturn = new Poly3List();
                    foreach (Poly3 poly in polys)
                    {
                        Poly3List polysTest = new Poly3List();
                        polysTest.Add(poly);
                        // Each step is intersected on its own with the start partition. A step
                        // that lies wholly outside produces nothing, and a step crossing the cut
                        // yields only its clipped part.
                        Poly3List polysStair = Poly3W.Intersection(polysTest, polysIntersection);
                        if (polysStair != null && polysStair.Count > 0)
                        {
                            //close the poly
                            foreach (Poly3 poly2 in polysStair)
                            {
                                // Marked closed because the intersection results are used as step
                                // outlines, and each is drawn as a loop of edges.
                                poly2.Closed = true;
                            }

                            polysReturn.AddRange(polysStair);
                        }
                    }

                    return polysReturn;
                }
                else
                {
                    return new Poly3List();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetStairBottomPolys", ex, LoggingType.Error);
                return new Poly3List();
            }

        }

        /// <summary>
        /// Get the half of the stais polys that shows the stairs not on the walking line
        /// </summary>
        /// <param name="polys"></param>
        /// <param name="polysPartitions"></param>
        /// <returns></returns>
        private Poly3List GetStairTopPolys(Poly3List polys, Poly3List polysPartitions)
        {
            try
            {
                // Needs a second partition. viewOnlyHalf builds only one, so this returns an empty
                // list there.
                if (polysPartitions != null && polysPartitions.Count > 1 && polysPartitions[1] != null && polysPartitions[1].PointCount > 2)
                {
                    //prepare the intersection poly
                    Poly3List polysIntersection = new Poly3List();
                    polysIntersection.Add(polysPartitions[1]);

                    //build the new poly 
                    Poly3List polysReturn = new Poly3List();
                    foreach (Poly3 poly in polys)
                    {
                        Poly3List polysTest = new Poly3List();
                        polysTest.Add(poly);
                        Poly3List polysStair = Poly3W.Intersection(polysTest, polysIntersection);
                        if (polysStair != null && polysStair.Count > 0)
                        {
                            //close the poly
                            foreach (Poly3 poly2 in polysStair)
                            {
                                poly2.Closed = true;
                            }

                            polysReturn.AddRange(polysStair);
                        }
                    }

                    return polysReturn;
                }
                else
                {
                    return new Poly3List();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetStairTopPolys", ex, LoggingType.Error);
                return new Poly3List();
            }
        }

        /// <summary>
        /// Distance along the walking line at which the stair has risen cutHeight, assuming a
        /// uniform rise along the walking line. The default cutHeight is 1.5; StairCutHeight
        /// replaces it when view settings exist.
        /// </summary>
        private double GetCutDistance
        {
            get
            {
                double dHeight = cis.Props.LevelEnd - cis.Props.LevelStart;
                double walkingLineLength = cit.CurveWalkingLine.Lenght;
                // Rise per unit of walking line length. For a 3.0 rise over a 5.0 walking line it
                // is 0.6.
                double fak = dHeight / walkingLineLength;

                double cutHeight = 1.5;
                if (ciu != null)
                {
                    cutHeight = ciu.StairCutHeight;
                }

                // Short stairs are cut at half their height. A 2.0 rise is below 1.5 * 1.5 = 2.25,
                // so cutHeight becomes 1.0.
                if (dHeight < cutHeight * 1.5)
                {
                    cutHeight = 0.5 * dHeight;
                }

                // Converts the height back to a length: 1.5 / 0.6 = 2.5 for the first example
                // above. For a 2.0 rise over 4.0 the result is 1.0 / 0.5 = 2.0, the middle of the
                // walking line.
                return cutHeight / fak;
            }
        }

        /// <summary>
        /// Get the cut line in the middle
        /// </summary>
        /// <param name="distance">the parallel distance</param>
        /// <returns></returns>
        private Line2 GetCutLine(double distance)
        {
            try
            {
                // The result is shifted sideways by distance. Positive and negative values give
                // the two boundaries of the gap around the cut.
                Line2 line = GetCutLine();
                // A missing or degenerate cut line (length 0.0001 or less) yields an empty Line2
                // instead of a shifted one.
                if (line != null && line.Length > 0.0001)
                {
                    return line.CreateParallel(distance);
                }
                else
                {
                    return new Line2();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetCutLine", ex, LoggingType.Error);
                return new Line2();
            }
        }

        /// <summary>
        /// Get the cut line
        /// </summary>
        /// <returns></returns>
        private Line2 GetCutLine()
        {
            try
            {
                // Default cut angle is 15 degrees. StairCutAngle is held in radians and converted,
                // because the projection call takes degrees.
                double dAngleDegree = 15d;
                if (ciu != null)
                {
                    dAngleDegree = Util.RadiansToDegrees(ciu.StairCutAngle);
                }

                int i = -1;
                Line2 line = new Line2();
                // Builds the cut line through the walking line at GetCutDistance, tilted by the
                // cut angle, writing its end points into line.p1/line.p2. The index comes back
                // negative when no line could be built.
                cit.CurveWalkingLine.GetProjectionLineFromDistance(GetCutDistance, dAngleDegree, 0.05, false, ref line.p1, ref line.p2, ref i);

                //no cut line exists
                if (i < 0)
                {
                    return new Line2();
                }

                return line;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetCutLine", ex, LoggingType.Error);
                return new Line2();
            }
        }

        private void GetDistanceOnBorders(Line2 line, ref double distLeft, ref double distRight)
        {
            try
            {
                //cutpoint 1
                Vector2 cutPoint = new Vector2();
                // Measures the distance along each border curve to the point where the line
                // crosses it. If the left border is not crossed, the method returns before the
                // right border is tried, so distRight keeps the caller's value (0 in this file).
                // cutPoint is reused for both borders and then discarded.
                if (cit.CurveBorderLeft.GetBorderCutPoint(line.p1, line.p2, ref distLeft, ref cutPoint, 1e-08) < 0)
                {
                    return;
                }

                //cutpoint 2
                cit.CurveBorderRight.GetBorderCutPoint(line.p1, line.p2, ref distRight, ref cutPoint, 1e-08);
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetDistanceOnBorders", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Partition [0] runs from the start of both borders to where the positively shifted cut
        /// line meets them. Partition [1] runs from where the negatively shifted cut line meets
        /// them to the border ends, then is clipped to the stair outline. Together they leave a gap
        /// of 2 * extraDistance between them. Returns null after an exception, and the
        /// GetStair*Polys helpers treat null as having no partitions.
        /// </summary>
        private Poly3List GetStairReplacementPolyByType(eReplacementViewType type)
        {
            try
            {
                //get distance
                double extraDistance = 0.05;
                if (ciu != null)
                {
                    // Half of StairCutDistance on each side of the cut line, so the full gap
                    // equals StairCutDistance; without view settings the gap is 2 * 0.05 = 0.1.
                    extraDistance = ciu.StairCutDistance / 2.0d;
                }

                //get cutline
                Line2 middleLine = GetCutLine(extraDistance);

                //get distance on border
                double middleLeft = 0;
                double middleRight = 0;
                // If the cut line misses the left border, both distances stay 0, and the partition
                // below collapses and is then rejected by the point-count check.
                GetDistanceOnBorders(middleLine, ref middleLeft, ref middleRight);

                Poly3List polys = new Poly3List();
                switch (type)
                {
                    // Empty partitions make the step and curve drawing show the whole stair
                    // unchanged.
                    case eReplacementViewType.viewDefault:
                        //nothing to do because viewDefault shows the original
                        return new Poly3List();
                    case eReplacementViewType.viewHalfHalf:
                        {
                            // Overhang 0 leaves the border points as sampled. The static GetPoly2
                            // walks the left border forward and the right border backward and
                            // returns null when the loop would have fewer than two points or would
                            // start and end at the same point.
                            Poly2 poly = StairStepBase.GetPoly2(0, 0, middleLeft, cit.CurveBorderLeft, 0, middleRight, cit.CurveBorderRight);
                            if (poly != null && poly.PointCount > 2)
                            {
                                poly.Closed = true;
                                polys.Add(new Poly3(poly));

                                //get the other half - when not curve the other can not be calculate by poly intersection - lack of xMin and xMax, did not works for partial polys (left, right missing)
                                Line2 middleLineBottom = GetCutLine(-extraDistance);
                                double middleLeftBottom = 0;
                                double middleRightBottom = 0;
                                GetDistanceOnBorders(middleLineBottom, ref middleLeftBottom, ref middleRightBottom);
                                // Runs from where the other shifted cut line meets each border
                                // to the border's end.
                                Poly2 polyBottom = StairStepBase.GetPoly2(0, middleLeftBottom, cit.CurveBorderLeft.Lenght, cit.CurveBorderLeft, middleRightBottom, cit.CurveBorderRight.Lenght, cit.CurveBorderRight);
                                if (polyBottom != null && polyBottom.PointCount > 2)
                                {
                                    // The end partition is clipped to the region between the
                                    // borders. It is added only when the clip leaves a usable
                                    // polygon, so the list can hold just one partition.
                                    Poly2 polyBottomLimited = GetIntersectionPoly(polyBottom);
                                    if (polyBottomLimited != null)
                                    {
                                        polys.Add(new Poly3(polyBottomLimited));
                                    }
                                }
                            }
                            return polys;
                        }
                    case eReplacementViewType.viewOnlyHalf:
                        {
                            // Only the start partition is built, so GetStairTopPolys and anything
                            // on the far side of the cut produce nothing.
                            Poly2 poly = StairStepBase.GetPoly2(0, 0, middleLeft, cit.CurveBorderLeft, 0, middleRight, cit.CurveBorderRight);
                            if (poly != null && poly.PointCount > 2)
                            {
                                poly.Closed = true;
                                polys.Add(new Poly3(poly));
                            }
                            return polys;
                        }
                    case eReplacementViewType.viewWithPartingLines:
                        {
                            // The geometry is identical to viewHalfHalf. The difference lies only
                            // in how the steps, curve and arrow are drawn.
                            Poly2 poly = StairStepBase.GetPoly2(0, 0, middleLeft, cit.CurveBorderLeft, 0, middleRight, cit.CurveBorderRight);
                            if (poly != null && poly.PointCount > 2)
                            {
                                poly.Closed = true;
                                polys.Add(new Poly3(poly));

                                //get the other half - when not curve the other can not be calculate by poly intersection - lack of xMin and xMax, did not works for partial polys (left, right missing)
                                Line2 middleLineBottom = GetCutLine(-extraDistance);
                                double middleLeftBottom = 0;
                                double middleRightBottom = 0;
                                GetDistanceOnBorders(middleLineBottom, ref middleLeftBottom, ref middleRightBottom);
                                Poly2 polyBottom = StairStepBase.GetPoly2(0, middleLeftBottom, cit.CurveBorderLeft.Lenght, cit.CurveBorderLeft, middleRightBottom, cit.CurveBorderRight.Lenght, cit.CurveBorderRight);
                                if (polyBottom != null && polyBottom.PointCount > 2)
                                {
                                    Poly2 polyBottomLimited = GetIntersectionPoly(polyBottom);
                                    if (polyBottomLimited != null)
                                    {
                                        polys.Add(new Poly3(polyBottomLimited));
                                    }
                                }
                            }
                            return polys;
                        }
                    default:
                        return new Poly3List();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetStairReplacementPolyByType", ex, LoggingType.Error);
                return null;
            }
        }

        /// <summary>
        /// Limit the poly by the walking line borders
        /// </summary>
        /// <param name="polyBorder"></param>
        /// <returns></returns>
        private Poly2 GetIntersectionPoly(Poly2 polyBorder)
        {
            try
            {
                //get left poly
                Poly2 polyLeft = new Poly2();
                // The outline is made of the left border points in order, followed by the right
                // border points in reverse, which closes it into the area between the two borders.
                polyLeft.Points.AddRange(cit.CurveBorderLeft.GetPointsXY().Points);

                //get right poly
                Poly2 polyRight = new Poly2();
                polyRight.Points.AddRange(cit.CurveBorderRight.GetPointsXY().Points);

                //build the intersection poly
                for (int i = polyRight.Points.Count - 1; i >= 0; i--)
                {
                    polyLeft.Points.Add(polyRight.Points[i]);
                }
                polyLeft.Closed = true;

                // Polygon clipping (intersection) between the stair outline and the partition.
                Poly2Ex intersection = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(polyLeft), new Poly2Ex(polyBorder));
                if (intersection != null && intersection.ContourCount > 0)
                {
                    // Only the first contour is kept. If the clip splits into several pieces, the
                    // others are dropped.
                    Poly2 intersectPoly = intersection.Contours[0];
                    intersectPoly.RemoveDuplicates();
                    intersectPoly.RemoveUnnecessaryPoints();
                    if (intersectPoly.PointCount > 2)
                    {
                        intersectPoly.Closed = true;
                        return intersectPoly;
                    }
                }

                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetIntersectionPoly", ex, LoggingType.Error);
                return null;
            }

        }

        /// <summary>
        /// Returns the walking line segments from its start up to the positively shifted cut line.
        /// Without view settings the shift is 0.05. Returns null after a logged exception.
        /// </summary>
        private Line2List GetStairBottomLines(StairCurve poly)
        {

            try
            {
                //get distance
                double extraDistance = 0.05;
                if (ciu != null)
                {
                    extraDistance = ciu.StairCutDistance / 2.0d;
                }

                //get the lines
                Line2List lines = new Line2List();

                // Ends of this line lie on the near side of the gap; GetStairTopLines uses the
                // opposite shift.
                Line2 middleLine = GetCutLine(extraDistance);

                Poly2 curvePoints = poly.GetPointsXY();
                for (int i = 1; i < curvePoints.Points.Count; i++)
                {
                    Line2 curveLine = new Line2(curvePoints.Points[i - 1], curvePoints.Points[i]);

                    //find intersection
                    Vector2 inter = new Vector2();
                    // The intersection is written into inter, a point on the infinite lines;
                    // OnLineSegment then decides whether it falls within this sample segment.
                    curveLine.IntersectLine(middleLine, inter);
                    if (curveLine.OnLineSegment(inter, 0.0001))
                    {
                        // The first crossed segment is cut at the intersection and the walk ends
                        // there. With points 0..4 and the crossing in segment 2-3, the result is
                        // 0-1, 1-2 and 2-inter. If nothing is crossed, the whole polyline is
                        // returned.
                        lines.Add(new Line2(curveLine.p1, inter));
                        break;
                    }
                    else
                    {
                        lines.Add(new Line2(curveLine.p1, curveLine.p2));
                    }
                }

                return lines;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetStairBottomLines", ex, LoggingType.Error);
                return null;
            }

        }

        /// <summary>
        /// Mirror of GetStairBottomLines: segments are skipped until the negatively shifted cut
        /// line is crossed, then collected to the end. If nothing is crossed, the list is empty.
        /// Returns null after a logged exception.
        /// </summary>
        private Line2List GetStairTopLines(StairCurve poly)
        {
            try
            {
                //get distance
                double extraDistance = 0.05;
                if (ciu != null)
                {
                    extraDistance = ciu.StairCutDistance / 2.0d;
                }

                //get the lines
                Line2List lines = new Line2List();

                // Becomes true at the first crossing, so later crossings of the same cut line are
                // treated as ordinary segments.
                bool start = false;

                Line2 middleLine = GetCutLine(-extraDistance);
                Poly2 curvePoints = poly.GetPointsXY();
                for (int i = 1; i < curvePoints.Points.Count; i++)
                {
                    Line2 curveLine = new Line2(curvePoints.Points[i - 1], curvePoints.Points[i]);

                    //find intersection
                    Vector2 inter = new Vector2();
                    curveLine.IntersectLine(middleLine, inter);
                    if (curveLine.OnLineSegment(inter, 0.0001) && start == false)
                    {
                        lines.Add(new Line2(inter, curveLine.p2));
                        start = true;
                    }
                    else if (start == true)
                    {
                        // Every segment after the crossing is taken whole.
                        lines.Add(new Line2(curveLine.p1, curveLine.p2));
                    }
                }

                return lines;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetStairTopLines", ex, LoggingType.Error);
                return null;
            }

        }

        /// <summary>
        /// Creates a poly3 with an arrow, which is shown on the walkingline
        /// </summary>
        /// <param name="stairModel"></param>
        /// <returns></returns>
        private Poly3 CreateArrowPoly3(StaircaseBase stairModel)
        {
            try
            {
                // The arrow follows the direction of the last segment of the walking line and has
                // its tip at the line's end point. A walking line with fewer than two points
                // yields an empty Poly3.
                Poly2 walkingLinePoints = stairModel.CurveWalkingLine.GetPointsXY();
                if (walkingLinePoints != null && walkingLinePoints.PointCount >= 2)
                {
                    int numPoints = walkingLinePoints.Points.Count - 1;
                    int numBeforePoints = walkingLinePoints.Points.Count - 2;
                    double xbefore = walkingLinePoints.Points[numBeforePoints].x;
                    double ybefore = walkingLinePoints.Points[numBeforePoints].y;
                    double xLast = walkingLinePoints.Points[numPoints].x;
                    double yLast = walkingLinePoints.Points[numPoints].y;

                    Vector3 pointA = new Vector3(xbefore, ybefore, 0);
                    Vector3 pointB = new Vector3(xLast, yLast, 0);

                    // Z is set to 0, so the arrow lies flat whatever the walking line's height.
                    return CreateArrowPoly3(pointA, pointB);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "CreateArrowPoly3", ex, LoggingType.Error);
            }

            return new Poly3();
        }

        /// <summary>
        /// Create an arrow from pointA to pointB
        /// </summary>
        /// <param name="pointA"></param>
        /// <param name="pointB"></param>
        /// <returns></returns>
        private Poly3 CreateArrowPoly3(Vector3 pointA, Vector3 pointB)
        {
            try
            {
                //get the properties
                double pointLength = 0.24;
                double width = 0.12;
                if (ciu != null)
                {
                    // pointLength is the half-width of the arrow head, taken from half of
                    // StairArrowWidth. width is the head's length along the line, taken from
                    // StairArrowLength.
                    pointLength = ciu.StairArrowWidth * 0.5;
                    width = ciu.StairArrowLength;
                }

                Poly3 p = new Poly3();
                // The local frame is built from the two points, and the x values below are
                // measured from pointA along the direction to pointB.
                Matrix34 directionStair = Matrix34.FromTwoPoints(pointA, pointB);
                double stairLength = pointA.GetDistanceTo(pointB);
                // The tip lies at x = stairLength, which is pointB.
                p.Points.Add(directionStair.MultPoint(new Vector3(stairLength, 0, 0)));
                // The two base corners sit width back from the tip, one pointLength to each side.
                // With the defaults and a segment length of 1.0 the triangle is (1, 0), (0.88,
                // 0.24) and (0.88, -0.24).
                p.Points.Add(directionStair.MultPoint(new Vector3(stairLength - width, pointLength, 0)));
                p.Points.Add(directionStair.MultPoint(new Vector3(stairLength - width, -pointLength, 0)));
                p.Closed = true;
                return p;
            }
            catch
            {
                // Any exception yields an empty polygon without being logged, unlike the other
                // methods.
                return new Poly3();
            }
        }

        #endregion line and poly based functions

        #region prop window functions

        /// <summary>
        /// A plain LineProperties with only the pen style changed, used as the dotted pen for
        /// hidden edges.
        /// </summary>
        private static LineProperties GetInvisibleLineProps()
        {
            LineProperties lp = new LineProperties();
            lp.PenStyle = PenStyle.Dotted;
            return lp;
        }


        /// <summary>
        /// Created once and shared by all instances, which is why the drawing methods build a new
        /// instance from it before changing colors.
        /// </summary>
        private static readonly LineProperties mInvisibleLp = GetInvisibleLineProps();

        #endregion prop window functions
    }
}
