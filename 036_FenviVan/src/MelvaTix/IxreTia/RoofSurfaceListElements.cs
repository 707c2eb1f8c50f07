/*
 * Builds, for a collection of roof elements, a list of stories, each holding its roofs and dormers
 * with per-surface areas and small preview bitmaps. The public GetRoofSurfaceList walks every roof
 * and the dormers found under it, turns each into a ValueSurRoof, then groups the results by story
 * name. For each element the model roof polygons are read, and each polygon that is not a verge
 * becomes one entry. Inside and outside areas come from projecting each polygon to XY,
 * intersecting it with or subtracting the story's outline contours, and lifting the pieces back
 * onto the roof plane. Holes are carried along with an index tag so per-opening areas can be
 * summed later, and most steps log exceptions and fall back to empty, zero or null results.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using FenviVan.MelvaTix.Elements.Roof;


namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// Keeps the roof collection and the last grouped result between calls, so a new instance is
    /// needed per collection.
    /// </summary>
    public class RoofSurfaceListElements
    {
        /// <summary>
        /// Read on each GetRoofSurfaceList call, and each item is cast to BaseRoofShape by the
        /// foreach.
        /// </summary>
        private BaseObjectCollList roof;
        /// <summary>
        /// Holds the result of the most recent GetRoofSurfaceList call, and the same list instance
        /// is returned to the caller.
        /// </summary>
        private List<ValueSurStory> surfaces = new List<ValueSurStory>();

        public RoofSurfaceListElements(BaseObjectCollList roofCollection)
        {
            roof = roofCollection;
        }

        /// <summary>
        /// Returns one ValueSurStory per distinct story name, in the order the stories are first
        /// met, each filled with the roof and dormer values on that story. Any exception is logged
        /// and an empty list is returned instead of a partial one.
        /// </summary>
        public List<ValueSurStory> GetRoofSurfaceList()
        {
            try
            {
                // Collects ValueSurRoof objects for all roofs and dormers before grouping, because
                // the grouping needs the full set.
                ArrayList values = new ArrayList();
                surfaces = new List<ValueSurStory>();

                // jj counts every roof in the collection, including ones whose value comes back
                // null, so "Roof N" follows the position in the collection: the third roof gets
                // count 2 and the label suffix 3.
                int jj = 0;
                // The foreach casts each item to BaseRoofShape, so an item of another type throws,
                // and the outer catch then returns an empty list.
                foreach (BaseRoofShape aecRoof in roof)
                {
                    ValueSurRoof roofValue = GetRoofSurfaceList(aecRoof, jj);
                    if (roofValue != null)
                    {
                        values.Add(roofValue);
                    }

                    //Dormer
                    BaseObjectCollList dormers = aecRoof.FindChildren(typeof(BaseDormerShape), true);
                    // ii restarts for every roof, so dormer numbers are per roof: two roofs with
                    // one dormer each both produce "Dormer 1".
                    int ii = 0;
                    foreach (BaseDormerShape dormer in dormers)
                    {
                        // A failing element returns null and is left out of the list.
                        ValueSurRoof dormerValue = GetRoofSurfaceList(dormer, ii);
                        if (dormerValue != null)
                        {
                            values.Add(dormerValue);
                        }
                        ii++;
                    }
                    jj++;
                }

                //Group roofs by story
                foreach (ValueSurRoof roof in values)
                {
                    // A story value is made for each roof value, but it is kept only when no story
                    // with the same name is already in the list.
                    ValueSurStory story = new ValueSurStory(roof.story);
                    // The check keeps story names unique. For values on stories A, B, A the list
                    // becomes [A, B].
                    if (!StoryExist(surfaces, story.name))
                    {
                        surfaces.Add(story);
                    }
                }
                
                // surfaces is a field and is rebuilt at the start of each call.
                foreach (ValueSurStory story in surfaces)
                {
                    // Second pass over all values: every roof whose story string equals the story
                    // name is attached. In the A, B, A example, story A receives the first and
                    // third values and B the second.
                    foreach (ValueSurRoof roof in values)
                    {
                        if (story.name == roof.story)
                        {
                            story.roofs.Add(roof);
                        }
                    }
                }
                return surfaces;
            }
            catch (Exception ex)
            {
                // Only the stack trace is logged, with a null first argument, and the caller
                // cannot tell a failure from a model without roofs.
                Logging.Log(null, ex.StackTrace, LoggingType.Fatal);
                return new List<ValueSurStory>();
            }
            
        }

        /// <summary>
        /// Check if story exists
        /// </summary>
        /// <param name="story">stories</param>
        /// <param name="name">name</param>
        /// <returns>TRUE if exist and FALSE if not</returns>
        private bool StoryExist(List<ValueSurStory> story, string name)
        {
            // Linear scan using string == (ordinal, case-sensitive). Two stories differing only in
            // case count as different.
            foreach (ValueSurStory sto in story)
            {
                if (sto.name == name)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Builds the value for one roof or dormer, where count is its zero-based position used
        /// only for the display name. Returns null when anything throws, and GetRoofSurfaceList
        /// then leaves the element out.
        /// </summary>
        private ValueSurRoof GetRoofSurfaceList(AECRoofElement roofElement, int count)
        {
            try
            {
                // The as-cast is the only thing that tells a dormer from a roof here. It picks
                // both the element label and the surface labels below.
                BaseDormerShape dormerShape = roofElement as BaseDormerShape;
                string nameRoofDormer = "";

                if (dormerShape != null)
                {
                    // Example: count 0 gives the resource text for "strDormer" followed by " 1".
                    nameRoofDormer = ResourceHelper.GetString("strDormer") + " " + (count + 1);
                }
                else
                {
                    nameRoofDormer = ResourceHelper.GetString("strRoof") + " " + (count + 1);
                }

                // The story's outline contours in 2D are the clip region for the living-area
                // (inside) and outside-area computations.
                Poly2List polygonsStory = roofElement.ParentStory.GetOutlineContours();


                // The story's DialogTitle becomes the roof's story string, which
                // GetRoofSurfaceList later uses as the grouping key.
                ValueSurRoof roof = new ValueSurRoof(nameRoofDormer, ((BaseObject)roofElement.ParentStory).DialogTitle);

                // With claddingArea the result is a one-element ArrayList whose entry 0 is the
                // element's complete list of model roof polygons.
                var polyList = ComputeInsideOutsideLivKocArea(roofElement, polygonsStory, eFinishRoofSurfaceTyp.claddingArea);

                // surface counts only non-verge polygons and numbers the labels. polyIndex counts
                // all polygons and indexes AInside and AOutside. For polygons [verge, A, B], A has
                // polyIndex 1 and label number 1.
                int surface = 0;
                int polyIndex = -1;
                // Each polygon is cast to CyRoofSurface, so Crease and Holes are available.
                foreach (CyRoofSurface side in (Poly3List)polyList[0])
                {
                    polyIndex++;
                    // Verge polygons produce no entry at all, but they still advance polyIndex so
                    // the indexing stays aligned.
                    if (!side.Crease.IsVerge)
                    {
                        // Both lists are computed again for each non-verge side. If either
                        // computation fails it returns null, the indexing below throws, and the
                        // whole element is dropped through the catch.
                        ArrayList AInside = ComputeInsideOutsideLivKocArea(roofElement, polygonsStory, eFinishRoofSurfaceTyp.livingArea);
                        ArrayList AOutside = ComputeInsideOutsideLivKocArea(roofElement, polygonsStory, eFinishRoofSurfaceTyp.outsideArea);

                        string name = "";
                        if (dormerShape != null)
                        {
                            name = ResourceHelper.GetString("strDormerSurface") + " " + (surface + 1);
                        }
                        else
                        {
                            name = ResourceHelper.GetString("strRoofSurface") + " " + (surface + 1);
                        }

                        ValueSurCommon value = new ValueSurCommon(name);
                        // The computed area is the full 3D area of the roof polygon, independent
                        // of the story outline.
                        value.valCompArea = ((Poly3)side).Area;
                        // AInside and AOutside hold one Poly3List per model roof polygon, verges
                        // included, so they are indexed by the polygon's position in polyList[0].
                        value.valInnrArea = GetInsideOutsideLivKocArea((Poly3List)AInside[polyIndex]);
                        value.valOutrArea = GetInsideOutsideLivKocArea((Poly3List)AOutside[polyIndex]);
                        value.parent = nameRoofDormer;

                        // The main view draws all of the element's polygons in gray with this side
                        // added on top. Colors travel in point Tags: the first point's Tag here,
                        // and the second one when ConvertPoly2ListToColor is given a second color.
                        Poly2List sideMainView2D = ConvertPoly2ListToColor(ConvertPoly3ListToPoly2List((Poly3List)polyList[0]), Color.LightGray, Color.Gray);
                        Poly2 roofSide2 = new Poly2((Poly3)side, AxisType.Z);
                        roofSide2.Points[0].Tag = Color.Red;
                        sideMainView2D.Add(roofSide2);
                        // Every preview is rendered at 64 by 64 pixels.
                        Bitmap MainView = RoofSurfaceListData.DrawIt(sideMainView2D, Color.Transparent, 64, 64);
                        value.BitmapMainView(MainView);

                        Poly2List surface2D = new Poly2List();
                        surface2D.Add(new Poly2((Poly3)side, AxisType.Z));
                        Bitmap CompArea = RoofSurfaceListData.DrawIt(surface2D, Color.Red, 64, 64);
                        value.BitmapCompArea(CompArea);

                        Poly2List areaInside2D = ConvertPoly3ListToPoly2List((Poly3List)AInside[polyIndex]);
                        Poly2List areaOutside2D = ConvertPoly3ListToPoly2List((Poly3List)AOutside[polyIndex]);

                        // Outside-area preview: the inside pieces are shown as white and dark gray
                        // context, and the outside pieces in light sky blue.
                        Poly2List areaOut = ConvertPoly2ListToColor(areaInside2D, Color.White, Color.DarkGray);
                        areaOut.AddRange(ConvertPoly2ListToColor(areaOutside2D, Color.LightSkyBlue));
                        Bitmap OutrAreaViev = RoofSurfaceListData.DrawIt(areaOut, Color.Transparent, 64, 64);
                        value.BitmapOutrArea(OutrAreaViev);

                        // Inside-area preview is the mirror image: the outside pieces are context
                        // and the inside pieces are chartreuse.
                        Poly2List areaIn = ConvertPoly2ListToColor(areaOutside2D, Color.White, Color.DarkGray);
                        areaIn.AddRange(ConvertPoly2ListToColor(areaInside2D, Color.Chartreuse));
                        Bitmap InnrAreaViev = RoofSurfaceListData.DrawIt(areaIn, Color.Transparent, 64, 64);
                        value.BitmapInnrArea(InnrAreaViev);

                        if (side.Holes != null)
                        {
                            // skartch is the opening's index within this side. It is matched
                            // against the integer Tag that AreaGLiv3D and AreaGKoc3D store on each
                            // clipped hole. The indices line up while every opening has more than
                            // two points, because those functions skip smaller ones.
                            int skartch = 0;
                            foreach (CyRoofSurface holeSide in side.Holes)
                            {
                                ValueSurHole valueHole = new ValueSurHole(ResourceHelper.GetString("strRoofOpening") + " " + (skartch + 1).ToString());
                                valueHole.valCompArea = holeSide.Area;
                                // Sums the inside part of opening skartch over all clipped pieces
                                // of this polygon.
                                valueHole.valInnrArea = GetInsideOutsideLivKocArea((Poly3List)AInside[polyIndex], skartch);
                                valueHole.valOutrArea = GetInsideOutsideLivKocArea((Poly3List)AOutside[polyIndex], skartch);
                                valueHole.parent = name;

                                Poly2List hole2D = new Poly2List();
                                hole2D.Add(new Poly2((Poly3)holeSide, AxisType.Z));
                                // The main view is rebuilt for each opening: the side is shown in
                                // light coral and the opening is added in red.
                                Poly2List sideMainView22D = ConvertPoly2ListToColor(ConvertPoly3ListToPoly2List((Poly3List)polyList[0]), Color.LightGray, Color.Gray);
                                roofSide2 = new Poly2((Poly3)side, AxisType.Z);
                                roofSide2.Points[0].Tag = Color.LightCoral;
                                sideMainView22D.Add(roofSide2);
                                
                                // A new list is built from the view so the red opening is appended
                                // to it rather than to sideMainView22D.
                                Poly2List sideMainView2D2 = new Poly2List(sideMainView22D);
                                sideMainView2D2.AddRange(ConvertPoly2ListToColor(hole2D, Color.Red));
                                MainView = RoofSurfaceListData.DrawIt(sideMainView2D2, Color.Transparent, 64, 64);
                                valueHole.BitmapMainView(MainView);

                                Poly2List surface2D2 = new Poly2List();
                                surface2D2.AddRange(ConvertPoly2ListToColor(surface2D, Color.LightGray));
                                surface2D2.AddRange(ConvertPoly2ListToColor(hole2D, Color.Red));
                                CompArea = RoofSurfaceListData.DrawIt(surface2D2, Color.Transparent, 64, 64);
                                valueHole.BitmapCompArea(CompArea);
                                // The outside preview is made only when the side has outside
                                // pieces. Otherwise the opening's outside bitmap is left unset.
                                if (areaOutside2D != null && areaOutside2D.Count > 0)
                                {
                                    // Clips the opening to the outside pieces so only the part of
                                    // the opening lying outside the outline is drawn red.
                                    Poly2List Hole = Poly2Clipper.Clip(Poly2Clipper.OperationType.INTERSECT, new Poly2Ex(hole2D), areaOutside2D);
                                    Poly2List areaOut2 = new Poly2List(ConvertPoly2ListToColor(areaOutside2D, Color.White, Color.DarkGray));

                                    areaOut2.AddRange(ConvertPoly2ListToColor(Hole, Color.Red));
                                    OutrAreaViev = RoofSurfaceListData.DrawIt(areaOut2, Color.Transparent, 64, 64);
                                    valueHole.BitmapOutrArea(OutrAreaViev);
                                }

                                if (areaInside2D != null && areaInside2D.Count > 0)
                                {
                                    // Same as above for the inside pieces: only the part of the
                                    // opening inside the outline is highlighted.
                                    Poly2List Hole = Poly2Clipper.Clip(Poly2Clipper.OperationType.INTERSECT, new Poly2Ex(hole2D), areaInside2D);

                                    Poly2List areaIn2 = new Poly2List(ConvertPoly2ListToColor(areaInside2D, Color.White, Color.DarkGray));
                                    areaIn2.AddRange(ConvertPoly2ListToColor(Hole, Color.Red));
                                    InnrAreaViev = RoofSurfaceListData.DrawIt(areaIn2, Color.Transparent, 64, 64);
                                    valueHole.BitmapInnrArea(InnrAreaViev);
                                }
                                value.holes.Add(valueHole);
                                skartch++;
                            }
                        }
                        // Only non-verge sides reach this line, so roof.surfaces has as many
                        // entries as the side has non-verge polygons.
                        roof.surfaces.Add(value);
                        surface++;
                    }

                }
                return roof;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Fatal);
                return null;
            }
        }

        /// <summary>
        /// Total area of all pieces in one clipped list. A null list, which a failed clip step
        /// returns, counts as 0.
        /// </summary>
        private double GetInsideOutsideLivKocArea(Poly3List contours)
        {
            try
            {
                if (contours == null)
                {
                    return 0;
                }
                double area = 0;
                foreach (Poly3 points in contours)
                {
                    area += points.Area;
                }

                return area;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Fatal);
                return 0;
            }
        }

        /// <summary>
        /// Sums the areas of holes whose first point Tag prints as ii, across all pieces. Example:
        /// two pieces, each holding a hole tagged 0 with areas 1.5 and 0.5, give 2.0 for ii = 0.
        /// </summary>
        private double GetInsideOutsideLivKocArea(Poly3List contours, int ii)
        {
            try
            {
                if (contours == null)
                {
                    return 0;
                }

                double area = 0;
                foreach (CyRoofSurface points in contours)
                {
                    if (points.Holes != null)
                    {
                        foreach (CyRoofSurface holeS in points.Holes)
                        {
                            // Both sides are compared as strings, so the boxed int stored by
                            // AreaGLiv3D and AreaGKoc3D matches the int index passed in.
                            if (holeS[0].Tag.ToString() == ii.ToString())
                            {
                                area += holeS.Area;
                            }

                        }
                    }
                }
                return area;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Fatal);
                return 0;
            }
        }

        /// <summary>
        /// Null in gives null out. Each 3D polygon becomes a Poly2 built with AxisType.Z, and the
        /// order is kept.
        /// </summary>
        private Poly2List ConvertPoly3ListToPoly2List(Poly3List contours)
        {
            if (contours == null)
            {
                return null;
            }

            Poly2List poly2 = new Poly2List();
            foreach (Poly3 points in contours)
            {
                poly2.Add(new Poly2(points, AxisType.Z));
            }
            return poly2;
        }

        /// <summary>
        /// Passing Color.Black as the second color is the signal to leave the second point's Tag
        /// untouched.
        /// </summary>
        private Poly2List ConvertPoly2ListToColor(Poly2List pList, Color lColor)
        {
            return ConvertPoly2ListToColor(pList, lColor, Color.Black);
        }

        /// <summary>
        /// Returns a new list holding pList's polygons, with the first point of each tagged lColor
        /// and the second tagged pColor unless pColor is Black. A null list gives an empty list. A
        /// polygon too short to index makes the method log and return null.
        /// </summary>
        private Poly2List ConvertPoly2ListToColor(Poly2List pList, Color lColor, Color pColor)
        {
            try
            {
                if (pList == null)
                {
                    return new Poly2List();
                }

                // The tags are set on the polygons held in the new list.
                Poly2List poly2 = new Poly2List(pList);

                foreach (Poly2 points in poly2)
                {
                    points.Points[0].Tag = lColor;
                    if (pColor != Color.Black)
                    {
                        points.Points[1].Tag = pColor;
                    }
                }
                return poly2;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Fatal);
                return null;
            }
        }

        /// <summary>
        /// Returns an ArrayList whose shape depends on areaY. For claddingArea it holds one entry,
        /// the model polygon list. For livingArea and outsideArea it holds one Poly3List per model
        /// polygon, in model order and verges included, which is what lets callers index it by
        /// polyIndex. Other values and exceptions give null.
        /// </summary>
        private ArrayList ComputeInsideOutsideLivKocArea(AECRoofElement roofElement, Poly2List polygon2DL, eFinishRoofSurfaceTyp areaY)
        {
            try
            {
                ArrayList outsidePareaPoly3List = new ArrayList();
                // The polygons come from the element evaluated against its own Roof. Each call
                // reads them again.
                Poly3List ModelSurfaces = roofElement.GetRoofPolygons(roofElement.Roof);

                switch (areaY)
                {
                    case eFinishRoofSurfaceTyp.claddingArea:
                        outsidePareaPoly3List.Add(ModelSurfaces);
                        return outsidePareaPoly3List;

                    case eFinishRoofSurfaceTyp.livingArea:
                        foreach (Poly3 roofS in ModelSurfaces)
                        {
                            // An entry is null when AreaGLiv3D fails. ClearContour accepts that,
                            // and GetInsideOutsideLivKocArea turns it into 0.
                            Poly3List areaGLiv3D = AreaGLiv3D(polygon2DL, (CyRoofSurface)roofS);
                            ClearContour(areaGLiv3D);
                            outsidePareaPoly3List.Add(areaGLiv3D);

                        }
                        return outsidePareaPoly3List;

                    case eFinishRoofSurfaceTyp.outsideArea:
                            foreach (Poly3 roofS in ModelSurfaces)
                            {
                                Poly3List areaGKoc3D = AreaGKoc3D(polygon2DL, (CyRoofSurface)roofS);
                                ClearContour(areaGKoc3D);
                                outsidePareaPoly3List.Add(areaGKoc3D);
                            }

                        return outsidePareaPoly3List;

                    default:
                        return null;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Fatal);
                return null;
            }
        }

        /// <summary>
        /// Removes contours with fewer than three points, which have no area. They are collected
        /// first so the list is not changed while its foreach runs.
        /// </summary>
        private void ClearContour(Poly3List contours)
        {
            if (contours != null)
            {
                Poly3List remove = new Poly3List();

                foreach (Poly3 p in contours)
                {
                    if (p.PointCount < 3)
                    {
                        remove.Add(p);
                    }
                }

                foreach (Poly3 r in remove)
                {
                    contours.Remove(r);
                }
            }
        }

        /// <summary>
        /// Returns the pieces of one roof polygon that lie outside the story outline, as 3D
        /// polygons on the roof plane. Openings are clipped to each piece and attached as holes
        /// tagged with their index. Returns null if anything throws.
        /// </summary>
        private Poly3List AreaGKoc3D(Poly2List PolF2Clip, CyRoofSurface Surface)
        {
            try
            {
                Poly3List SurGKoc3DL = new Poly3List();

                // The roof plane is built from the crease matrix: its origin, and the image of the
                // local Z axis, which is not normalized, as the normal.
                Matrix34 matrix = Surface.Crease.ComputeMatrix();
                PlanePN pnRoof = new PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new Vector3(0, 0, 1)));

                // The roof polygon is flattened to XY by dropping z, in the same way as the
                // openings below.
                Poly2 SurGKoc2D = PolyLine2Poly2(Surface);

                Poly2List SergKoc2DL = SurfaceGClip2D(eFinishRoofSurfaceTyp.outsideArea, SurGKoc2D, PolF2Clip);
                foreach (Poly2 svp2Prj in SergKoc2DL)
                {
                    CyRoofSurface SurGKoc3D = new CyRoofSurface();

                    foreach (Vector2 sp2Prj in svp2Prj.Points)
                    {
                        // Each 2D point is turned back into 3D with PiercingVertialWidthPlane
                        // against the roof plane, so the piece keeps the roof's slope.
                        SurGKoc3D.Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(sp2Prj), pnRoof.Point, pnRoof.Normal));
                    }

                    if (Surface.Holes != null)
                    {
                        Poly2List holes2D = new Poly2List();
                        foreach (CyRoofSurface holeSurface3D in Surface.Holes)
                        {
                            Poly2 PolyP2Proj3D = PolyLine2Poly2(holeSurface3D);
                            if (PolyP2Proj3D != null)
                            {
                                // Openings with two points or fewer are skipped. From then on ii
                                // counts only the kept openings.
                                if (PolyP2Proj3D.Points.Count > 2)
                                {
                                    holes2D.Add(PolyP2Proj3D);
                                }
                            }
                        }
                        int ii = 0;
                        foreach (Poly2 hole2D in holes2D)
                        {
                            Poly2List difSurGKoc = Poly2Clipper.Clip(Poly2Clipper.OperationType.INTERSECT, svp2Prj, hole2D);
                            // A null clip still advances ii, so the tag of each later opening
                            // keeps its position.
                            if (difSurGKoc == null)
                            {
                                ii++;
                                continue;
                            }

                            CyRoofSurface GKocHole3D = new CyRoofSurface();
                            // When the intersection yields several polygons, their points are
                            // joined into one hole outline.
                            foreach (Poly2 difSurf in difSurGKoc)
                            {
                                foreach (Vector2 points in difSurf.Points)
                                {
                                    GKocHole3D.Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(points), pnRoof.Point, pnRoof.Normal));
                                }
                            }
                            // If the intersection is empty but not null, Points has no first
                            // element, and the whole surface's result becomes null through the
                            // catch.
                            GKocHole3D.Points[0].Tag = ii;
                            SurGKoc3D.AddHole(GKocHole3D);

                            ii++;
                        }
                    }

                    SurGKoc3DL.Add(SurGKoc3D);
                }
                return SurGKoc3DL;
            }
            catch (Exception ex)
            { Logging.Log(null, ex.StackTrace, LoggingType.Fatal); return null; }
        }


        /// <summary>
        /// Same steps as AreaGKoc3D, but it keeps the pieces inside the story outline, because
        /// SurfaceGClip2D intersects for livingArea.
        /// </summary>
        private Poly3List AreaGLiv3D(Poly2List PolF2Clip, CyRoofSurface Surface)
        {
            try
            {
                Poly3List SurGLiv3DL = new Poly3List();

                Matrix34 matrix = Surface.Crease.ComputeMatrix();
                PlanePN pnRoof = new PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new Vector3(0, 0, 1)));

                Poly2 SurGLiv2D = PolyLine2Poly2(Surface);

                Poly2List SergGLiv2DL = SurfaceGClip2D(eFinishRoofSurfaceTyp.livingArea, SurGLiv2D, PolF2Clip);
                foreach (Poly2 svp2Prj in SergGLiv2DL)
                {

                    CyRoofSurface SurGLiv3D = new CyRoofSurface();

                    foreach (Vector2 sp2Prj in svp2Prj.Points)
                    {
                        SurGLiv3D.Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(sp2Prj), pnRoof.Point, pnRoof.Normal));
                    }

                    if (Surface.Holes != null)
                    {
                        Poly2List holes2D = new Poly2List();
                        foreach (CyRoofSurface holeSurface3D in Surface.Holes)
                        {
                            Poly2 PolyP2Proj3D = PolyLine2Poly2(holeSurface3D);
                            if (PolyP2Proj3D != null)
                            {
                                if (PolyP2Proj3D.Points.Count > 2)
                                {
                                    holes2D.Add(PolyP2Proj3D);
                                }
                            }
                        }
                        int ii = 0;
                        foreach (Poly2 hole2D in holes2D)
                        {
                            Poly2List difSurGLiv = Poly2Clipper.Clip(Poly2Clipper.OperationType.INTERSECT, svp2Prj, hole2D);
                            if (difSurGLiv == null)
                            {
                                ii++;
                                continue;
                            }

                            CyRoofSurface GLivHole3D = new CyRoofSurface();
                            foreach (Poly2 difSurf in difSurGLiv)
                            {
                                foreach (Vector2 points in difSurf.Points)
                                {
                                    GLivHole3D.Points.Add(Vector3.PiercingVertialWidthPlane(new Vector3(points), pnRoof.Point, pnRoof.Normal));
                                }
                            }

                            GLivHole3D.Points[0].Tag = ii;
                            SurGLiv3D.AddHole(GLivHole3D);

                            ii++;
                        }
                    }

                    SurGLiv3DL.Add(SurGLiv3D);
                }

                return SurGLiv3DL;
            }
            catch (Exception ex) { Logging.Log(null, ex.StackTrace, LoggingType.Fatal); return null; }
        }
    

        /// <summary>
        /// Orthographic projection onto XY that keeps x and y of each point in order. A null
        /// surface throws.
        /// </summary>
        private Poly2 PolyLine2Poly2(Poly3 surface)
        {
            Poly2 poly2 = new Poly2();
            foreach (Vector3 point in surface.Points)
            {
                poly2.Points.Add(new Vector2(point.x, point.y));
            }
            return poly2;
        }

        /// <summary>
        /// outsideArea subtracts the outline from the surface (DIFFERENCE), and livingArea
        /// intersects them. Any other type gives an empty list. An empty surface or empty outline
        /// also gives an empty list, so with no outline contours both the inside and outside areas
        /// are 0.
        /// </summary>
        private Poly2List SurfaceGClip2D(eFinishRoofSurfaceTyp areaY, Poly2 Surface2D, Poly2List GarageCloseBussArea)
        {
            Poly2List argGK2D = new Poly2List();
            // The early return covers only the case where both are null. When just one is null,
            // the property access below throws and the catch returns the empty list.
            if (Surface2D == null && GarageCloseBussArea == null)
            {
                return argGK2D;
            }

            try
            {
                switch (areaY)
                {
                    case eFinishRoofSurfaceTyp.outsideArea:
                        if (Surface2D.PointCount > 0 && GarageCloseBussArea.Count > 0)
                        {
                            // The surface is wrapped in Poly2Ex and clipped against the whole
                            // outline list in one operation.
                            Poly2List SurfaceRoofRz = Poly2Clipper.Clip(Poly2Clipper.OperationType.DIFFERENCE, new Poly2Ex(Surface2D), GarageCloseBussArea);
                            if (SurfaceRoofRz != null)
                            {
                                argGK2D.AddRange(SurfaceRoofRz);
                            }
                        }
                        break;

                    case eFinishRoofSurfaceTyp.livingArea:
                        if (Surface2D.PointCount > 0 && GarageCloseBussArea.Count > 0)
                        {
                            //UsedAreaOfBuilding
                            Poly2List SurfaceRoofRz = Poly2Clipper.Clip(Poly2Clipper.OperationType.INTERSECT, new Poly2Ex(Surface2D), GarageCloseBussArea);
                            if (SurfaceRoofRz != null)
                            {
                                argGK2D.AddRange(SurfaceRoofRz);
                            }
                        }
                        break;

                    default:
                        break;
                }
                return argGK2D;
            }
            catch (Exception ex)
            { Logging.Log(null, ex.StackTrace, LoggingType.Fatal); return argGK2D; }
        }
    }
}
