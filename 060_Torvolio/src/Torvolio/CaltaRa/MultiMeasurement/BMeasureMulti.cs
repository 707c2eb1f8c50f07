/*
 * Builds multi-segment dimension ("quote") objects along a storey's building outline, or a single
 * one along a given line. In outline mode, each contour edge is paired with the wall at the same
 * index. Edges are sorted into near-vertical, near-horizontal and oblique groups, and oblique
 * edges are split into a vertical and a horizontal part. Each part is assigned to one of four
 * dimension lines on the sides of the outline's bounding box; HasLineBetween and HasHLineBetween
 * decide whether another part blocks the view towards a side. After the properties dialog is
 * confirmed, the four resulting objects are inserted under one undo entry.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore.Measurement;

namespace Torvolio.CaltaRa.MultiMeasurement
{
    internal class BMeasureMulti
    {
        /// <summary>
        /// An edge whose absolute Slope exceeds 100 counts as near-vertical, and one below 0.01 as
        /// near-horizontal; anything between is treated as oblique and split into both directions.
        /// </summary>
        private const double VerticalSlopeLimit = 100.0;
        private const double HorizontalSlopeLimit = 0.01;

        internal BMeasureMulti()
        {
            this.AffectedWalls = new List<BaseWall>();
        }

        internal Poly2 Contour { get; set; }

        /// <summary>
        /// Filled per outline edge; CreateMultiMeasure reads it by edge index, so it needs at least
        /// as many entries as the contour has edges.
        /// </summary>
        internal List<BaseWall> AffectedWalls { get; }

        /// <summary>
        /// With newQuote null, dimensions the whole outline of the current storey on four sides;
        /// otherwise creates one dimension along newQuote for baseWall with the given inner
        /// distance and side. If baseWall is given but newQuote is null, the outline is skipped and
        /// the method returns without output at the null check below.
        /// </summary>
        internal static void CreateMultiMeasure(IView view, BFoil foil, double distance = 0, BaseWall baseWall = null, Line2 newQuote = null, bool qiIsInterior = false)
        {
            Document document = view.ViewMap.ViewMan.ViewManDoc;
            BStory currentStory = AECManager.GetEnvironment(document).CurrentBuilding?.CurrentStory;
            // Contour mode needs a current storey with rooms. A given baseWall skips the room
            // check, but a current storey is still required, as it is dereferenced further down.
            if (currentStory == null || (baseWall == null && currentStory.Rooms.Count == 0))
            {
                MessageBox.Show(Strings.msgNoBuildingContour);
                return;
            }
            BMeasureMulti buildingContour = null;
            if (baseWall == null)
                buildingContour = currentStory.GetBuildingContour();
            // In outline mode the wall list comes from the contour and is indexed like its edges;
            // in single-line mode it holds just baseWall.
            List<BaseWall> baseObjectsByType = newQuote == (Line2)null ? buildingContour?.AffectedWalls : new List<BaseWall>() { baseWall };
            document.FindBaseObjectsByType<BaseWall>(false, currentStory.CurrentFoil, true);
            document.FindBaseObjectsByType<BaseWall>(false, currentStory.CurrentFoil, true);
            if (baseObjectsByType == null)
                return;
            // The property template list for this dimension type is shared; both property objects
            // are created and added on first use, so later calls reuse the stored values.
            BasePropertiesCollList templateList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BMeasureMultiAEC), 8);
            MeasureMultiProperties typedObject1 = templateList.GetTypedObject(typeof(MeasureMultiProperties)) as MeasureMultiProperties;
            if (typedObject1 == null)
            {
                typedObject1 = new MeasureMultiProperties(typeof(BMeasureMultiAEC), 0);
                templateList.Add(typedObject1);
            }

            CyDialogDefaultsEventArgs defaultsEventArgs = new CyDialogDefaultsEventArgs(typedObject1, false);
            // Loads stored defaults into the template before it is used for creation or shown in
            // the dialog.
            typedObject1.ReadDefaults(defaultsEventArgs);

            MeasureProperties typedObject2 = templateList.GetTypedObject(typeof (MeasureProperties)) as MeasureProperties;
            if (typedObject2 == null)
            {
                typedObject2 = new MeasureProperties(typeof(BMeasureMultiAEC), MeasureType.Linear);
                templateList.Add(typedObject2);
            }

            defaultsEventArgs = new CyDialogDefaultsEventArgs(typedObject2, false);
            typedObject2.ReadDefaults(defaultsEventArgs);
            if (newQuote == (Line2)null)
            {
                // Uses the axis-aligned bounding box of the outline: x1/x2 are its left/right x
                // and y1/y2 its bottom/top y, which place the four dimension lines.
                Poly2 poly2 = buildingContour.Contour.GetBBox().CreatePolygon();
                double x1 = poly2.GetPointMin(CyMath.Util.AxisType.X).x;
                double x2 = poly2.GetPointMax(CyMath.Util.AxisType.X).x;
                double y1 = poly2.GetPointMin(CyMath.Util.AxisType.Y).y;
                double y2 = poly2.GetPointMax(CyMath.Util.AxisType.Y).y;
                List<WallMeasureInfo> wallMeasureInfoList1 = new List<WallMeasureInfo>();
                List<WallMeasureInfo> wallMeasureInfoList2 = new List<WallMeasureInfo>();
                List<WallMeasureInfo> wallMeasureInfoList3 = new List<WallMeasureInfo>();
                if (!buildingContour.Contour.IsValid)
                {
                    MessageBox.Show(Strings.strNoValidContour, Strings.strMultiMeasure, MessageBoxButtons.OK);
                }
                else
                {
                    Line2List edges = buildingContour.Contour.GetEdges();
                    for (int index = 0; index < edges.Count; ++index)
                    {
                        Line2 line2 = edges[index];
                        // Edges shorter than 0.002 are dropped, but the wall index still follows
                        // the edge index, so the pairing with AffectedWalls is kept.
                        if (line2.Length >= 2.0 / 1000.0)
                        {
                            // Flips edges with a negative direction so that every kept edge runs
                            // one consistent way before its p1 is compared against the box sides.
                            if (line2.GetDirection().IsNegative())
                                line2.SwapPoints();
                            // Worked example: an edge with Slope 0.005 goes to the horizontal
                            // list, Slope 250 to the vertical list, and Slope 1 to the oblique
                            // list.
                            if (CyMath.Util.Abs(line2.Slope) > VerticalSlopeLimit)
                                wallMeasureInfoList1.Add(new WallMeasureInfo(line2, baseObjectsByType[index], view.ViewMap.ViewMan as ViewMan2D, foil, line2));
                            else if (CyMath.Util.Abs(line2.Slope) < HorizontalSlopeLimit)
                                wallMeasureInfoList2.Add(new WallMeasureInfo(line2, baseObjectsByType[index], view.ViewMap.ViewMan as ViewMan2D, foil, line2));
                            else
                                wallMeasureInfoList3.Add(new WallMeasureInfo(line2, baseObjectsByType[index], view.ViewMap.ViewMan as ViewMan2D, foil, line2));
                        }
                    }
                    // mQuote1 runs along the box's left side (x1) and mQuote2 along its right side
                    // (x2), both from y1 to y2.
                    MultiWallMeasureInfo mQuote1 = new MultiWallMeasureInfo(new Line2(new Vector2(x1, y1), new Vector2(x1, y2)), false);
                    MultiWallMeasureInfo mQuote2 = new MultiWallMeasureInfo(new Line2(new Vector2(x2, y1), new Vector2(x2, y2)), false);
                    // Snapshot of all vertical parts, taken before edges on the box sides are
                    // removed; oblique parts are added to it later.
                    List<WallMeasureInfo> wallMeasureInfoList4 = new List<WallMeasureInfo>((IEnumerable<WallMeasureInfo>)wallMeasureInfoList1);
                    for (int index = 0; index < wallMeasureInfoList1.Count; ++index)
                    {
                        if (Math.Abs(wallMeasureInfoList1[index].MeasureLine.p1.x - x1) < 1E-05)
                        {
                            mQuote1.MeasureLines.Add(wallMeasureInfoList1[index]);
                            // After removing, the index steps back so the element that moved into
                            // this slot is not skipped.
                            wallMeasureInfoList1.Remove(wallMeasureInfoList1[index--]);
                        }
                        else
                        {
                            if (Math.Abs(wallMeasureInfoList1[index].MeasureLine.p1.x - x2) < 1E-05)
                            {
                                mQuote2.MeasureLines.Add(wallMeasureInfoList1[index]);
                                wallMeasureInfoList1.Remove(wallMeasureInfoList1[index--]);
                            }
                        }
                    }
                    // mQuote3 runs along the bottom side (y1) and mQuote4 along the top side (y2);
                    // the horizontal snapshot below plays the same role as the vertical one.
                    MultiWallMeasureInfo mQuote3 = new MultiWallMeasureInfo(new Line2(new Vector2(x1, y1), new Vector2(x2, y1)), false);
                    MultiWallMeasureInfo mQuote4 = new MultiWallMeasureInfo(new Line2(new Vector2(x1, y2), new Vector2(x2, y2)), false);
                    List<WallMeasureInfo> wallMeasureInfoList5 = new List<WallMeasureInfo>((IEnumerable<WallMeasureInfo>)wallMeasureInfoList2);
                    for (int index = 0; index < wallMeasureInfoList2.Count; ++index)
                    {
                        Line2 measureLine = wallMeasureInfoList2[index].MeasureLine;
                        if (Math.Abs(measureLine.p1.y - y1) < 1E-05)
                        {
                            mQuote3.MeasureLines.Add(wallMeasureInfoList2[index]);
                            wallMeasureInfoList2.Remove(wallMeasureInfoList2[index]);
                            --index;
                        }
                        if (Math.Abs(measureLine.p1.y - y2) < 1E-05)
                        {
                            mQuote4.MeasureLines.Add(wallMeasureInfoList2[index]);
                            wallMeasureInfoList2.Remove(wallMeasureInfoList2[index]);
                            --index;
                        }
                    }
                    // Each oblique edge becomes a vertical part at its larger x and a horizontal
                    // part at its smaller y. For example, edge (0,0)-(3,4) yields vertical
                    // (3,4)-(3,0) and horizontal (0,0)-(3,0), both keeping the parent wall and
                    // original edge.
                    foreach (WallMeasureInfo wallMeasureInfo in wallMeasureInfoList3)
                    {
                        Line2 line2;
                        if (wallMeasureInfo.MeasureLine.p1.x < wallMeasureInfo.MeasureLine.p2.x)
                            line2 = new Line2(new Vector2(wallMeasureInfo.MeasureLine.p2.x, wallMeasureInfo.MeasureLine.p2.y), new Vector2(wallMeasureInfo.MeasureLine.p2.x, wallMeasureInfo.MeasureLine.p1.y));
                        else
                            line2 = new Line2(new Vector2(wallMeasureInfo.MeasureLine.p1.x, wallMeasureInfo.MeasureLine.p1.y), new Vector2(wallMeasureInfo.MeasureLine.p1.x, wallMeasureInfo.MeasureLine.p2.y));
                        wallMeasureInfoList4.Add(new WallMeasureInfo(line2, wallMeasureInfo.ParentWall, view.ViewMap.ViewMan as ViewMan2D, foil, wallMeasureInfo.MeasureLine));
                        Line2 line2_1;
                        if (wallMeasureInfo.MeasureLine.p1.y < wallMeasureInfo.MeasureLine.p2.y)
                            line2_1 = new Line2(new Vector2(wallMeasureInfo.MeasureLine.p1.x, wallMeasureInfo.MeasureLine.p1.y), new Vector2(wallMeasureInfo.MeasureLine.p2.x, wallMeasureInfo.MeasureLine.p1.y));
                        else
                            line2_1 = new Line2(new Vector2(wallMeasureInfo.MeasureLine.p1.x, wallMeasureInfo.MeasureLine.p2.y), new Vector2(wallMeasureInfo.MeasureLine.p2.x, wallMeasureInfo.MeasureLine.p2.y));
                        wallMeasureInfoList5.Add(new WallMeasureInfo(line2_1, wallMeasureInfo.ParentWall, view.ViewMap.ViewMan as ViewMan2D, foil, wallMeasureInfo.MeasureLine));
                    }
                    // Vertical parts are handled left to right. A part not already on a side goes
                    // to the left dimension if nothing blocks it towards smaller x, else to the
                    // right one if nothing blocks it towards larger x. Parts blocked both ways
                    // stay unassigned.
                    List<WallMeasureInfo> itemsSortedByAscending1 = new List<WallMeasureInfo>((IEnumerable<WallMeasureInfo>)wallMeasureInfoList4.OrderBy(measureInfo => measureInfo.MeasureLine.p1.x));
                    List<WallMeasureInfo> overrideList1 = new List<WallMeasureInfo>();
                    for (int index = 0; index < itemsSortedByAscending1.Count; ++index)
                    {
                        Line2 measureLine = itemsSortedByAscending1[index].MeasureLine;
                        if (!mQuote2.MeasureLines.Contains(itemsSortedByAscending1[index]) && !mQuote1.MeasureLines.Contains(itemsSortedByAscending1[index]))
                        {
                            // HasLineBetween can shorten measureLine to the visible part while it
                            // searches, so the stored part may change even when this test fails.
                            if (BMeasureMulti.HasLineBetween(measureLine, itemsSortedByAscending1, true) < 2)
                            {
                                mQuote1.MeasureLines.Add(itemsSortedByAscending1[index]);
                                if (wallMeasureInfoList1.Contains(itemsSortedByAscending1[index]))
                                    overrideList1.Add(itemsSortedByAscending1[index]);
                            }
                            else if (BMeasureMulti.HasLineBetween(measureLine, itemsSortedByAscending1, false) < 2)
                            {
                                mQuote2.MeasureLines.Add(itemsSortedByAscending1[index]);
                                if (wallMeasureInfoList1.Contains(itemsSortedByAscending1[index]))
                                    overrideList1.Add(itemsSortedByAscending1[index]);
                            }
                        }
                    }

                    // Only genuine vertical edges that were assigned are removed from the
                    // remaining vertical list; oblique parts were never in it.
                    foreach (WallMeasureInfo mWallMeasure in overrideList1)
                        wallMeasureInfoList1.Remove(mWallMeasure);
                    // Starts as a copy of the remaining horizontal edges, so after the removal
                    // loop below wallMeasureInfoList2 holds none of them.
                    List<WallMeasureInfo> overrideList2 = new List<WallMeasureInfo>((IEnumerable<WallMeasureInfo>)wallMeasureInfoList2);
                    for (int index = 0; index < wallMeasureInfoList5.Count; ++index)
                    {
                        Line2 measureLine = wallMeasureInfoList5[index].MeasureLine;
                        if (!mQuote4.MeasureLines.Contains(wallMeasureInfoList5[index]) && !mQuote3.MeasureLines.Contains(wallMeasureInfoList5[index]))
                        {
                            // Same test as for vertical parts: the bottom dimension is tried first
                            // and the top one second.
                            if (BMeasureMulti.HasHLineBetween(measureLine, wallMeasureInfoList5, true) < 2)
                            {
                                mQuote3.MeasureLines.Add(wallMeasureInfoList5[index]);
                                overrideList2.Add(wallMeasureInfoList5[index]);
                            }
                            else if (BMeasureMulti.HasHLineBetween(measureLine, wallMeasureInfoList5, false) < 2)
                            {
                                mQuote4.MeasureLines.Add(wallMeasureInfoList5[index]);
                                overrideList2.Add(wallMeasureInfoList5[index]);
                            }
                        }
                    }
                    foreach (WallMeasureInfo mWallMeasure in overrideList2)
                        wallMeasureInfoList2.Remove(mWallMeasure);
                    // Cancelling the properties dialog returns before any undo entry is opened or
                    // object inserted.
                    if (templateList.ShowDialog((IWin32Window)(Torvolio.CyCore.Application.MDIParent as Form)) != DialogResult.OK)
                        return;

                    // All four dimensions are added to one undo entry, so a single undo removes
                    // them together; CloseEntry must follow the inserts.
                    document.DocUndoManager.OpenEntry(UndoManager.UndoType.CreateNewObjects, Strings.strMultiMeasure);
                    // The boolean passed per side is true for the left and top dimensions and
                    // false for the right and bottom ones.
                    BMeasureMultiAEC instance1 = new BMeasureMultiAEC(document, templateList, mQuote1, true);
                    document.Insert(instance1, currentStory.CurrentFoil, Document.UndoMode.AddToEntry);
                    BMeasureMultiAEC instance2 = new BMeasureMultiAEC(document, templateList, mQuote2, false);
                    document.Insert(instance2, currentStory.CurrentFoil, Document.UndoMode.AddToEntry);
                    BMeasureMultiAEC instance3 = new BMeasureMultiAEC(document, templateList, mQuote3, false);
                    document.Insert(instance3, currentStory.CurrentFoil, Document.UndoMode.AddToEntry);
                    BMeasureMultiAEC instance4 = new BMeasureMultiAEC(document, templateList, mQuote4, true);
                    document.Insert(instance4, currentStory.CurrentFoil, Document.UndoMode.AddToEntry);
                    document.DocUndoManager.CloseEntry();
                }
            }
            else
            {
                // Single-line mode: one dimension containing just the given line, with no dialog.
                MultiWallMeasureInfo mQuote = new MultiWallMeasureInfo(newQuote, true);
                mQuote.MeasureLines.Add(new WallMeasureInfo(newQuote, baseWall, view.ViewMap.ViewMan as ViewMan2D, foil, newQuote));
                typedObject1 = templateList.GetTypedObject(typeof(MeasureMultiProperties)) as MeasureMultiProperties;
                // The distance argument overrides the stored inner distance in the shared
                // template, so it persists for later uses of that template.
                typedObject1.InnerDistance = distance;
                BMeasureMultiAEC instance = new BMeasureMultiAEC(document, templateList, mQuote, qiIsInterior);
                // Inserted with the default undo mode, outside any entry opened by this method.
                document.Insert(instance, currentStory.CurrentFoil);
            }
        }

        /// <summary>
        /// Returns 2 if other vertical parts cover m1 on the searched side, otherwise 0. With
        /// greater true, only parts at x not above m1's are checked and the probe rays run towards
        /// smaller x; with false, the opposite. As a side effect, m1's endpoint y values may be
        /// moved to where a partial blocker ends.
        /// </summary>
        private static int HasLineBetween(Line2 m1, List<WallMeasureInfo> items, bool greater, Line2 exclFromSearch = null)
        {
            if (items.Count == 0)
                return 0;
            bool flag1 = false;
            bool flag2 = false;
            double num1 = items.Min(item => item.MeasureLine.p1.x);
            double num2 = items.Max(item => item.MeasureLine.p1.x);
            double num3 = items.Min(item => item.MeasureLine.p2.x);
            double num4 = items.Max(item => item.MeasureLine.p2.x);
            // num5 and num6 are the smallest and largest x over all endpoints; rays are cast 0.1
            // beyond them so they cross every part on that side.
            double num5 = num1 < num3 ? num1 : num3;
            double num6 = num2 > num4 ? num2 : num4;
            foreach (WallMeasureInfo wallMeasureInfo in items)
            {
                // m1 itself is in items, so it is skipped both by reference-style equality here
                // and by Equals below.
                if (!(wallMeasureInfo.MeasureLine == m1))
                {
                    bool flag3 = wallMeasureInfo.MeasureLine.p1.x > m1.p1.x;
                    if (greater && flag3)
                        continue;
                    bool flag4 = wallMeasureInfo.MeasureLine.p1.x < m1.p1.x;
                    if (!greater && flag4)
                        continue;
                    if (!wallMeasureInfo.MeasureLine.Equals((object)m1))
                    {
                        if (!(exclFromSearch != (Line2)null) || !exclFromSearch.Equals((object)wallMeasureInfo.MeasureLine))
                        {
                            // Projects the candidate's y-span onto m1's x, giving a vertical
                            // segment that can be compared with m1 directly.
                            Line2 line = new Line2(m1.p1.x, wallMeasureInfo.MeasureLine.p1.y, m1.p1.x, wallMeasureInfo.MeasureLine.p2.y);
                            bool flag5 = m1.OnLineSegmentEx(line.p1, true, 1E-05);
                            bool flag6 = m1.OnLineSegmentEx(line.p2, true, 1E-05);
                            // Example: m1 at x=5 from y=0 to 4 and a candidate at x=2 from y=1 to
                            // 3, searched with greater true, projects to x=5, y 1..3. Both ends
                            // lie on m1, so the method returns 2.
                            if (flag5 & flag6)
                                return 2;
                            // flag1 and flag2 persist across candidates, so two parts that each
                            // cover one end of m1 together count as blocking.
                            if (!flag1 && flag5)
                                flag1 = true;
                            if (!flag2 && flag6)
                                flag2 = true;
                            if (flag1 && flag2)
                                return 2;
                            // The reverse case also blocks: m1 lies entirely within the
                            // candidate's projected span.
                            bool flag7 = line.OnLineSegmentEx(m1.p1, true, 1E-05);
                            bool flag8 = line.OnLineSegmentEx(m1.p2, true, 1E-05);
                            if (flag7 & flag8)
                                return 2;
                            // Horizontal rays are cast from both ends of m1 towards the searched
                            // side and intersected with the candidate.
                            Line2 l2 = new Line2(new Vector2(m1.p1.x, m1.p1.y), new Vector2(greater ? num5 - 0.1 : num6 + 0.1, m1.p1.y));
                            Vector2 ip1 = new Vector2();
                            Line2.IntersectLineResult intersectLineResult1 = l2.IntersectLine(wallMeasureInfo.MeasureLine, ip1);
                            Line2 l3 = new Line2(new Vector2(m1.p1.x, m1.p2.y), new Vector2(greater ? num5 - 0.1 : num6 + 0.1, m1.p2.y));
                            Vector2 ip2 = new Vector2();
                            Line2.IntersectLineResult intersectLineResult2 = l3.IntersectLine(wallMeasureInfo.MeasureLine, ip2);
                            if (intersectLineResult1 != Line2.IntersectLineResult.Failed || intersectLineResult2 != Line2.IntersectLineResult.Failed)
                            {
                                if (intersectLineResult1 != Line2.IntersectLineResult.Completed || wallMeasureInfo.MeasureLine.OnLineSegment(ip1) || (intersectLineResult2 == Line2.IntersectLineResult.Failed || wallMeasureInfo.MeasureLine.OnLineSegment(ip2)))
                                {
                                    if (intersectLineResult1 == Line2.IntersectLineResult.Completed && intersectLineResult2 == Line2.IntersectLineResult.Completed)
                                        return 2;
                                    // If only one ray hits the candidate segment, that end of m1
                                    // is moved to the hit's y, trimming m1 to the part left
                                    // uncovered.
                                    if (intersectLineResult1 == Line2.IntersectLineResult.Completed && wallMeasureInfo.MeasureLine.OnLineSegment(ip1))
                                        m1.p1.y = ip1.y;
                                    if (intersectLineResult2 == Line2.IntersectLineResult.Completed && wallMeasureInfo.MeasureLine.OnLineSegment(ip2))
                                        m1.p2.y = ip2.y;
                                }
                            }
                        }
                    }
                }
            }
            // 0 means no checked part covers m1, so callers (which test < 2) place m1 on that
            // side.
            return 0;
        }

        /// <summary>
        /// Horizontal counterpart of HasLineBetween. It returns 2 if other parts cover m1 above or
        /// below it, otherwise 0, and may move m1's endpoint x values. With greater true, it checks
        /// parts at or below m1 (tolerance 1E-05) and casts rays downward; with false, upward.
        /// </summary>
        private static int HasHLineBetween(Line2 m1, List<WallMeasureInfo> items, bool greater, Line2 exclFromSearch = null)
        {
            if (items.Count == 0)
                return 0;
            bool flag1 = false;
            bool flag2 = false;
            // Smallest and largest p1.y over all parts; rays end 0.1 beyond them.
            double num1 = items.Min(item => item.MeasureLine.p1.y);
            double num2 = items.Max(item => item.MeasureLine.p1.y);
            foreach (WallMeasureInfo wallMeasureInfo in items)
            {
                if (!(wallMeasureInfo.MeasureLine == m1))
                {
                    bool flag3 = wallMeasureInfo.MeasureLine.p1.y < m1.p1.y - 1E-05;
                    if (!greater && flag3 || greater && wallMeasureInfo.MeasureLine.p1.y > m1.p1.y + 1E-05 || ((exclFromSearch != (Line2) null && exclFromSearch.Equals((object) wallMeasureInfo.MeasureLine))))
                        continue;
                    // Projects the candidate's x-span onto m1's height so the two can be compared
                    // as overlapping segments.
                    Line2 line = new Line2(wallMeasureInfo.MeasureLine.p1.x, m1.p1.y, wallMeasureInfo.MeasureLine.p2.x, m1.p2.y);
                    bool flag4 = m1.OnLineSegmentEx(line.p1, true, 1E-05);
                    bool flag5 = m1.OnLineSegmentEx(line.p2, true, 1E-05);
                    if (flag4 && flag5)
                        return 2;
                    flag4 = line.OnLineSegmentEx(m1.p1, true, 1E-05);
                    flag5 = line.OnLineSegmentEx(m1.p2, true, 1E-05);
                    if (flag4 && flag5)
                        return 2;
                    // Unlike the vertical version, the flags collected across candidates come from
                    // m1's own ends lying on a projected span.
                    if (!flag1 & flag4)
                        flag1 = true;
                    if (!flag2 & flag5)
                        flag2 = true;
                    if (flag1 && flag2)
                        return 2;
                    // Vertical rays are cast from both ends of m1 towards the searched side to
                    // find partial blockers.
                    Line2 l2 = new Line2(new Vector2(m1.p1.x, m1.p1.y), new Vector2(m1.p1.x, greater ? num1 - 0.1 : num2 + 0.1));
                    Vector2 ip1 = new Vector2();
                    Line2.IntersectLineResult intersectLineResult1 = l2.IntersectLine(wallMeasureInfo.MeasureLine, ip1);
                    Line2 l3 = new Line2(new Vector2(m1.p2.x, m1.p2.y), new Vector2(m1.p2.x, greater ? num1 - 0.1 : num2 + 0.1));
                    Vector2 ip2 = new Vector2();
                    Line2.IntersectLineResult intersectLineResult2 = l3.IntersectLine(wallMeasureInfo.MeasureLine, ip2);
                    if (intersectLineResult1 == Line2.IntersectLineResult.Completed || intersectLineResult2 != Line2.IntersectLineResult.Completed)
                    {
                        if (intersectLineResult1 == Line2.IntersectLineResult.Completed || wallMeasureInfo.MeasureLine.OnLineSegment(ip1) || (intersectLineResult2 == Line2.IntersectLineResult.Failed || wallMeasureInfo.MeasureLine.OnLineSegment(ip2)))
                        {
                            if (intersectLineResult1 == Line2.IntersectLineResult.Completed && intersectLineResult2 == Line2.IntersectLineResult.Completed)
                                return 2;
                            // A single hit moves that end of m1 to the hit's x, narrowing it to
                            // the uncovered part.
                            if (intersectLineResult1 == Line2.IntersectLineResult.Completed && wallMeasureInfo.MeasureLine.OnLineSegment(ip1))
                                m1.p1.x = ip1.x;
                            if (intersectLineResult2 == Line2.IntersectLineResult.Completed && wallMeasureInfo.MeasureLine.OnLineSegment(ip2))
                                m1.p2.x = ip2.x;
                        }
                    }
                }
            }
            return 0;
        }
    }
}
