/*
 * Builds the interactive overlay that a single selected wall shows in a 2D view, and supplies the
 * wall's 3D and top-view representations. InsertMeasureButtons reads the fields bpx, bpb and bpt.
 * With bpx false it draws a drag arrow at the centre-line end and measure lines along wallSides[0]
 * and wallSides[2]. With bpx true it leaves out the arrow and draws measure lines to neighbouring
 * walls instead, with bpb steering which ones. Two click buttons tagged 0 and 1 go into
 * ChangeButtons beside the drag button, and each is drawn green only when bpx is set and bpb
 * equals its tag. IsMeasureSideSelected and LineFromSegments serve that method, Insert3DRep
 * rebuilds missing solids before handing off to the base class, and GetPoly2D returns the
 * intersected top-view outline for top views.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa.Elements
{
    public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider, IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable
    {
        /// <summary>
        /// Inserts the length arrow, the side buttons and the measure lines of the selected wall into the 2D view.
        /// </summary>
        /// <param name="viewMan"></param>
        private void InsertMeasureButtons(ViewMan2D viewMan)
        {
            // Nothing is inserted unless the view is a visible Form; in that case MeasureActive is
            // left as it was.
            Form form = viewMan.View as Form;
            if (form == null || !form.Visible)
            {
                return;
            }
            // When the view map's form is hidden, bpx falls back to false, so the arrow and the
            // wall's own side measure lines are drawn instead of the neighbour measurements.
            if (!viewMan.ViewMap.ViewForm.Visible)
            {
                bpx = false;
            }
            // The overlay appears only while this wall is selected and at most one object is
            // selected in the document.
            if (IsSelected && Document.SelectedObjects.Count < 2)
            {
                MeasureActive = true;
                ViewMap2D viewMap = (ViewMap2D)viewMan.ViewMap;
                Vector2 tip = new Vector2(centerLine.CreateCollinearPoint(centerLine.Length));
                double boxWidth = 0d;
                double boxHeight = 0d;
                // The label text is the centre-line length rounded to two decimals (3.14159 gives
                // "3.14"). It is measured only to get its box width, so the font and Graphics are
                // disposed right after measuring.
                Font font = new Font("Arial", 7f);
                string text = Torvolio.CyMath.Util.Round(centerLine.Length, 2).ToString("0.00");
                Graphics graphics = viewMap.ViewForm.CreateGraphics();
                V2DText.GetTextBoxDIN(graphics, font, text, ref boxHeight, ref boxWidth, false);
                graphics.Dispose();
                font.Dispose();
                double arrowLength = arrowSize;
                // On short walls the arrow shrinks so it still fits beside the label. Example:
                // length 1.0 and boxWidth 0.5 give 1.0 < 1.1, so arrowLength becomes 1.0 - 0.25 =
                // 0.75.
                if (centerLine.Length < 0.6 + boxWidth)
                {
                    arrowLength = centerLine.Length - boxWidth / 2d;
                }
                Vector2 buttonDirection = new Vector2(direction);
                // arrowBase lies arrowLength back from the tip, against the wall direction, and
                // forms the base of the arrowhead triangle.
                Vector2 arrowBase = tip.AddedToPoint(arrowLength, buttonDirection.Inverted());
                // Red marks an inactive button and green an active one; both are drawn at 0.8
                // transparency so the wall stays visible beneath them.
                HatchFillProperties inactiveFill = new HatchFillProperties();
                inactiveFill.FillStyle = FillStyle.Solid;
                inactiveFill.FillColor = Color.Red;
                inactiveFill.Transparency = 0.8;
                HatchFillProperties activeFill = new HatchFillProperties();
                activeFill.FillStyle = FillStyle.Solid;
                activeFill.FillColor = Color.Green;
                activeFill.Transparency = 0.8;
                // The shaft runs from the arrow's base point to 0.6 before the centre-line end.
                // With a 5.0 wall and arrowLength 0.3, it runs from 4.7 to 4.4 and has length 0.3.
                Line2 shaft = new Line2(new Vector2(centerLine.CreateCollinearPoint(centerLine.Length - arrowLength)), new Vector2(centerLine.CreateCollinearPoint(centerLine.Length - 0.6)));
                // The arrow and its drag button exist only in the non-bpx mode.
                if (!bpx)
                {
                    viewMan.InsertLineSegment(this, shaft.p1, shaft.p2, bpt, V2DObjectBehaviorFlags.Overlay | V2DObjectBehaviorFlags.NotPrintable);
                    Poly2 arrowHead = new Poly2();
                    arrowHead.Points.Add(tip);
                    // The two base corners of the arrowhead sit 0.1 to either side of arrowBase,
                    // perpendicular to the wall.
                    arrowHead.Points.Add(arrowBase.AddedToPoint(0.09999999999999999, buttonDirection.Perpendiculared()));
                    arrowHead.Points.Add(arrowBase.AddedToPoint(0.09999999999999999, buttonDirection.PerpendicularedRight()));
                    arrowHead.Closed = true;
                    viewMan.InsertPoly2(this, arrowHead, bpt, inactiveFill, V2DObjectBehaviorFlags.Overlay | V2DObjectBehaviorFlags.NotPrintable);
                    // The drag button is anchored at the triangle's centre and hit-tested against
                    // the arrowhead polygon itself.
                    ChangeButtons.Add(new ViewMapButton(this, new Vector3(arrowHead.GetCenter()), viewMap, arrowHead, (Image[])null, ObjectGuid, ButtonAction.Drag, null));
                }
                buttonDirection = new Vector2(new Vector2(direction).Perpendiculared());
                Poly2 leftButton = new Poly2();
                // The side buttons sit behind the shaft. Continuing the 5.0 example with
                // arrowLength 0.3 and shaft 0.3: tip = 5.0 - 0.3 - 0.15 - 0.3 = 4.25, the base
                // ends at 4.45, and each apex sits 0.2 sideways from 4.35.
                tip = new Vector2(centerLine.CreateCollinearPoint(centerLine.Length - arrowLength - arrowLength / 2d - shaft.Length));
                arrowBase = tip.AddedToPoint(arrowLength / 3d * 2d, new Vector2(direction));
                leftButton.Points.Add(tip);
                leftButton.Points.Add(arrowBase);
                Line2 buttonBaseLine = new Line2(tip, arrowBase);
                // rightApex is copied from the base midpoint before leftApex is moved, so both
                // apexes start at the same midpoint and are then pushed to opposite sides.
                Vector2 leftApex = new Line2(tip, arrowBase).CreateCollinearPoint(buttonBaseLine.Length / 2d);
                Vector2 rightApex = new Vector2(leftApex);
                leftApex.AddToPoint(arrowLength * 2d / 3d, buttonDirection);
                leftButton.Points.Add(leftApex);
                leftButton.Closed = true;
                // The active flags make a button selectable and highlightable and leave out
                // NotPrintable; the inactive flags only overlay it and keep it out of print.
                V2DObjectBehaviorFlags activeFlags = V2DObjectBehaviorFlags.Overlay | V2DObjectBehaviorFlags.HighlightableByDrawingLayer | V2DObjectBehaviorFlags.Selectable;
                V2DObjectBehaviorFlags inactiveFlags = V2DObjectBehaviorFlags.Overlay | V2DObjectBehaviorFlags.NotPrintable;
                // The left button is active only in bpx mode with bpb == 0; the right button below
                // needs bpb == 1.
                viewMan.InsertPoly2(this, leftButton, bpt, bpx && bpb == 0 ? activeFill : inactiveFill, bpx && bpb == 0 ? activeFlags : inactiveFlags);
                Poly2 rightButton = new Poly2();
                rightButton.Points.Add(tip);
                rightButton.Points.Add(arrowBase);
                rightApex.AddToPoint(arrowLength * 2d / 3d, -buttonDirection);
                rightButton.Points.Add(rightApex);
                rightButton.Closed = true;
                viewMan.InsertPoly2(this, rightButton, bpt, bpx && bpb == 1 ? activeFill : inactiveFill, bpx && bpb == 1 ? activeFlags : inactiveFlags);
                // The click tags 0 and 1 match the values that bpb is compared against throughout
                // this method.
                ChangeButtons.Add(new ViewMapButton(this, new Vector3(leftButton.GetCenter()), viewMap, leftButton, (Image[])null, ObjectGuid, ButtonAction.Click, 0));
                ChangeButtons.Add(new ViewMapButton(this, new Vector3(rightButton.GetCenter()), viewMap, rightButton, (Image[])null, ObjectGuid, ButtonAction.Click, 1));
                Line2 wallLine = new Line2(centerLine);
                // Every measure line drawn below shares these properties, built from bpt with flat
                // end caps.
                LineProperties measureLineProperties = new LineProperties(bpt);
                measureLineProperties.EndCap = LineCap.Flat;
                Line2 firstSideLine = null;
                Line2 secondSideLine = null;
                // The step of 2 visits only wallSides[0] and wallSides[2].
                for (int sideIndex = 0; sideIndex < 4; sideIndex += 2)
                {
                    Wall.WallSide side = wallSides[sideIndex];
                    double minDistance = double.MaxValue;
                    int nearestIndex = 0;
                    // The segment whose nearer endpoint lies closest to the centre-line end wins.
                    // On a tie the earlier index is kept, because the comparison is strict.
                    for (int segmentIndex = 0; segmentIndex < side.Segments.Count; segmentIndex++)
                    {
                        Wall.WallSegment segment = side.Segments[segmentIndex];
                        double distance = segment.p1.GetDistanceTo(wallLine.p2);
                        double distanceEnd = segment.p2.GetDistanceTo(wallLine.p2);
                        if (distance > distanceEnd)
                        {
                            distance = distanceEnd;
                        }
                        if (minDistance > distance)
                        {
                            nearestIndex = segmentIndex;
                            minDistance = distance;
                        }
                    }
                    Line2 nearestSegment = new Line2((Line2)side.Segments[nearestIndex]);
                    Line2 sideMeasureLine = new Line2(nearestSegment);
                    // A degenerate nearest segment ends the whole method: no further measure lines
                    // are drawn, but the buttons inserted above stay in the view.
                    if (sideMeasureLine.Length < 1e-05)
                    {
                        return;
                    }
                    Line2 extendedLine = new Line2(sideMeasureLine);
                    // The foot of the perpendicular from the wall end onto the segment replaces p2
                    // when the segment and the wall point the same way, and p1 otherwise.
                    Vector2 foot = sideMeasureLine.PerpendicularPoint(wallLine.p2);
                    if (extendedLine.GetDirection().IsNegative() == wallLine.GetDirection().IsNegative())
                    {
                        extendedLine.p2 = foot;
                    }
                    else
                    {
                        extendedLine.p1 = foot;
                    }
                    // The tag carries the segment together with how much longer the line becomes
                    // when stretched to the foot point.
                    KeyValuePair<Line2, double> sideTag = new KeyValuePair<Line2, double>(sideMeasureLine, extendedLine.Length - sideMeasureLine.Length);
                    if (!bpx)
                    {
                        DrawMeasureLine(sideMeasureLine, viewMan, measureLineProperties, bpt, sideTag, false, 0, -1d);
                    }
                    // Each side's segments are merged into one line. The first pass fills
                    // firstSideLine and the second fills secondSideLine; both are used by the
                    // axis-aligned branch below.
                    if (firstSideLine == null)
                    {
                        firstSideLine = new Line2((Line2)side.FirstSegment);
                        for (int segmentIndex = 1; segmentIndex < side.Segments.Count; segmentIndex++)
                        {
                            firstSideLine.Merge((Line2)side.Segments[segmentIndex], true);
                        }
                    }
                    else
                    {
                        secondSideLine = new Line2((Line2)side.FirstSegment);
                        for (int segmentIndex = 1; segmentIndex < side.Segments.Count; segmentIndex++)
                        {
                            secondSideLine.Merge((Line2)side.Segments[segmentIndex], true);
                        }
                    }
                }
                if (bpx)
                {
                    // A wall counts as axis-aligned when Direction.Angle is within 1e-08 of a
                    // multiple of pi/2 between -3pi/2 and 3pi/2. For example, pi/2 passes and pi/4
                    // does not.
                    bool isAxisAligned = new double[] { -Math.PI * 1.5, -Math.PI, -Math.PI / 2d, 0d, Math.PI / 2d, Math.PI, Math.PI * 1.5 }.Any(normalAlignedDirection => Math.Abs(Direction.Angle - normalAlignedDirection) < 1e-08);
                    // These walls on the same Foil are consulted only in the axis-aligned branch.
                    List<BaseWall> walls = Document.FindBaseObjectsByType<BaseWall>(false, Foil, true);
                    if (!isAxisAligned)
                    {
                        BaseWall beginningWall = null;
                        BaseWall endWall = null;
                        // If several intersections share a location, the last matching one in
                        // intersectedWalls wins.
                        foreach (Wall.IntersectionWall intersection in intersectedWalls)
                        {
                            BaseWall intersectingWall = Document.FindBaseObjectByGuid(intersection.WallGuid) as BaseWall;
                            if (intersectingWall != null)
                            {
                                if (intersection.Location == Wall.IntersectionLocation.Beginning)
                                {
                                    beginningWall = intersectingWall;
                                }
                                if (intersection.Location == Wall.IntersectionLocation.End)
                                {
                                    endWall = intersectingWall;
                                }
                            }
                        }
                        // Without a beginning wall this branch draws nothing, even when an end
                        // wall was found.
                        if (beginningWall != null)
                        {
                            bool endForward = endWall != null && !new Line2(endWall.CenterLine).GetDirection().IsNegative();
                            bool beginningSide = IsMeasureSideSelected(beginningWall, true, new Line2(beginningWall.CenterLine).GetDirection().IsNegative(), endForward);
                            Line2 beginningLine = GetWallOverlapLimits_Reverse(beginningWall, beginningSide);
                            Line2 beginningOtherLine = GetWallOverlapLimits_Reverse(beginningWall, !beginningSide);
                            // The beginning offset is +0.2 for a non-negative wall direction and
                            // -0.2 otherwise; the end offset below takes the opposite sign, so the
                            // two sets of lines shift in opposite directions.
                            double beginningOffset = 0.2 * (wallLine.GetDirection().IsNegative() ? -1 : 1);
                            // Lines with slope above 1e-05 are shifted in x, and flatter ones are
                            // shifted in y.
                            if (beginningLine.Slope > 1e-05)
                            {
                                beginningLine.Translate(beginningOffset, 0d);
                            }
                            else
                            {
                                beginningLine.Translate(0d, beginningOffset);
                            }
                            if (beginningOtherLine.Slope > 1e-05)
                            {
                                beginningOtherLine.Translate(beginningOffset, 0d);
                            }
                            else
                            {
                                beginningOtherLine.Translate(0d, beginningOffset);
                            }
                            KeyValuePair<ButtonAction, Line2> beginningTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, beginningLine);
                            DrawMeasureLine(beginningLine, viewMan, measureLineProperties, bpt, beginningTag, false, 0, 0d);
                            beginningTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, beginningOtherLine);
                            DrawMeasureLine(beginningOtherLine, viewMan, measureLineProperties, bpt, beginningTag, false, 0, 0d);
                            if (endWall != null)
                            {
                                bool beginningForward = beginningWall != null && !new Line2(beginningWall.CenterLine).GetDirection().IsNegative();
                                bool endSide = IsMeasureSideSelected(endWall, false, beginningForward, !new Line2(endWall.CenterLine).GetDirection().IsNegative());
                                Line2 endLine = GetWallOverlapLimits_Reverse(endWall, endSide);
                                Line2 endOtherLine = GetWallOverlapLimits_Reverse(endWall, !endSide);
                                double endOffset = 0.2 * (wallLine.GetDirection().IsNegative() ? 1 : -1);
                                if (endLine.Slope > 1e-05)
                                {
                                    endLine.Translate(endOffset, 0d);
                                }
                                else
                                {
                                    endLine.Translate(0d, endOffset);
                                }
                                if (endOtherLine.Slope > 1e-05)
                                {
                                    endOtherLine.Translate(endOffset, 0d);
                                }
                                else
                                {
                                    endOtherLine.Translate(0d, endOffset);
                                }
                                KeyValuePair<ButtonAction, Line2> endTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, endLine);
                                // At the end wall, the selected-side line is drawn only when bpb
                                // == 0, while the other line is always drawn.
                                if (bpb == 0)
                                {
                                    DrawMeasureLine(endLine, viewMan, measureLineProperties, bpt, endTag, false, 0, 0d);
                                }
                                endTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, endOtherLine);
                                DrawMeasureLine(endOtherLine, viewMan, measureLineProperties, bpt, endTag, false, 0, 0d);
                                // Once both intersecting walls are measured the method ends.
                                return;
                            }
                        }
                    }
                    else
                    {
                        // secondSideLine is turned to match firstSideLine, so both p2 points lie
                        // at the same end and the sampling below walks both sides in step.
                        if (!secondSideLine.GetDirection().NearEqual(firstSideLine.GetDirection()))
                        {
                            secondSideLine.SwapPoints();
                        }
                        Line2 firstRay = new Line2(firstSideLine);
                        Line2 secondRay = new Line2(secondSideLine);
                        // Each ray starts at its side's p2 and reaches 1000 units along the
                        // perpendicular. The first ray uses the negative perpendicular and the
                        // second the positive one, so the two rays point to opposite sides of the
                        // wall.
                        Vector2 firstRayEnd = firstRay.p2.AddedToPoint(1000d, -firstRay.GetDirection().Perpendiculared());
                        firstRay.p1.CopyValuesFrom(firstRay.p2);
                        firstRay.p2.CopyValuesFrom(firstRayEnd);
                        Vector2 secondRayEnd = secondRay.p2.AddedToPoint(1000d, secondRay.GetDirection().Perpendiculared());
                        secondRay.p1.CopyValuesFrom(secondRay.p2);
                        secondRay.p2.CopyValuesFrom(secondRayEnd);
                        // Rays of near-zero length are left unchanged; the others get the -0.001
                        // adjustment at both ends.
                        if (firstRay.Length > 1e-05)
                        {
                            firstRay.Extend(-0.001, -0.001);
                        }
                        if (secondRay.Length > 1e-05)
                        {
                            secondRay.Extend(-0.001, -0.001);
                        }
                        List<BaseWall> measuredWalls = new BaseList<BaseWall>();
                        Vector2 firstHit = new Vector2();
                        Vector2 secondHit = new Vector2();
                        // Positions are distances back from each side's p2, sampled every 0.5. A
                        // 1.2 side is therefore probed at 0, 0.5 and 1.0.
                        double step = 0.5;
                        double firstPosition = 0d;
                        Vector2 firstPrevious = new Vector2(firstSideLine.p2);
                        Vector2 firstCurrent = new Vector2(firstSideLine.p2);
                        double secondPosition = 0d;
                        Vector2 secondPrevious = new Vector2(secondSideLine.p2);
                        Vector2 secondCurrent = new Vector2(secondSideLine.p2);
                        // The loop runs while either side still has samples. A side that has run
                        // out keeps moving its ray, but the <= checks below skip its
                        // intersections.
                        while (firstPosition < firstSideLine.Length || secondPosition < secondSideLine.Length)
                        {
                            // At position 0 the ray stays at p2. After that it is translated by
                            // the step between successive sample points, so it keeps its length
                            // and direction.
                            if (firstPosition > 0d)
                            {
                                firstPrevious.CopyValuesFrom(firstCurrent);
                                firstCurrent = firstSideLine.CreateCollinearPoint(firstSideLine.Length - firstPosition);
                                firstRay.Translate(firstCurrent - firstPrevious);
                            }
                            if (secondPosition > 0d)
                            {
                                secondPrevious.CopyValuesFrom(secondCurrent);
                                secondCurrent = secondSideLine.CreateCollinearPoint(secondSideLine.Length - secondPosition);
                                secondRay.Translate(secondCurrent - secondPrevious);
                            }
                            BaseWall secondWall = null;
                            double secondDistance = double.MaxValue;
                            BaseWall firstWall = null;
                            double firstDistance = double.MaxValue;
                            bool firstDone, secondDone;
                            foreach (BaseWall other in walls)
                            {
                                // Only other walls on the same Foil whose vertical span overlaps
                                // this wall's span are tested, and touching spans count. Example:
                                // this wall spans 0 to 2.5, so a wall spanning 2.5 to 5 is kept
                                // and one starting at 2.6 is dropped.
                                if (other != this && other.Foil == Foil && !(other.LowerLevel + other.Height < lowerLevel) && !(other.LowerLevel > lowerLevel + Height))
                                {
                                    // wallLine is flipped to a non-negative direction before it is
                                    // used in the parallel tests further down.
                                    if (wallLine.GetDirection().IsNegative())
                                    {
                                        wallLine.SwapPoints();
                                    }
                                    Wall.WallSide otherFirstSide = other.WallSides[0];
                                    Wall.WallSide otherSecondSide = other.WallSides[2];
                                    // The other wall's two sides are merged into single lines, so
                                    // one intersection test per side covers all of its segments.
                                    Line2 otherFirstLine = LineFromSegments(otherFirstSide);
                                    Line2 otherSecondLine = LineFromSegments(otherSecondSide);
                                    Vector2 hit = new Vector2();
                                    if (firstPosition <= firstSideLine.Length)
                                    {
                                        // The ray is intersected with both sides of the other wall
                                        // and the nearer point is chosen; it counts only if that
                                        // nearer intersection reports Intersecting.
                                        Line2.IntersectLineResult firstSideResult = firstRay.IntersectLine(otherFirstLine, hit);
                                        Vector2 otherHit = new Vector2();
                                        Line2.IntersectLineResult secondSideResult = firstRay.IntersectLine(otherSecondLine, otherHit);
                                        bool isHit = true;
                                        double hitDistance = firstRay.p1.GetDistanceTo(hit);
                                        double otherHitDistance = firstRay.p1.GetDistanceTo(otherHit);
                                        if (hitDistance < otherHitDistance)
                                        {
                                            if (firstSideResult != Line2.IntersectLineResult.Intersecting)
                                            {
                                                isHit = false;
                                            }
                                        }
                                        else if (secondSideResult != Line2.IntersectLineResult.Intersecting)
                                        {
                                            isHit = false;
                                        }
                                        else
                                        {
                                            hit = otherHit;
                                        }
                                        if (isHit)
                                        {
                                            double distance = hit.GetDistanceTo(firstRay.p1);
                                            // Hits within 0.001 of the ray start are ignored, and
                                            // across all walls only the closest remaining hit is
                                            // kept for this sample.
                                            if (distance > 0.001 && distance < firstDistance)
                                            {
                                                firstDistance = distance;
                                                firstHit.CopyValuesFrom(hit);
                                                firstWall = other;
                                            }
                                        }
                                    }
                                    // The second ray repeats the same test and reuses hit as its
                                    // output vector.
                                    if (secondPosition <= secondSideLine.Length)
                                    {
                                        Line2.IntersectLineResult firstSideResult = secondRay.IntersectLine(otherFirstLine, hit);
                                        Vector2 otherHit = new Vector2();
                                        Line2.IntersectLineResult secondSideResult = secondRay.IntersectLine(otherSecondLine, otherHit);
                                        bool isHit = true;
                                        double hitDistance = secondRay.p1.GetDistanceTo(hit);
                                        double otherHitDistance = secondRay.p1.GetDistanceTo(otherHit);
                                        if (hitDistance < otherHitDistance)
                                        {
                                            if (firstSideResult != Line2.IntersectLineResult.Intersecting)
                                            {
                                                isHit = false;
                                            }
                                        }
                                        else if (secondSideResult != Line2.IntersectLineResult.Intersecting)
                                        {
                                            isHit = false;
                                        }
                                        else
                                        {
                                            hit = otherHit;
                                        }
                                        if (isHit)
                                        {
                                            double distance = hit.GetDistanceTo(secondRay.p1);
                                            if (distance > 0.001 && distance < secondDistance)
                                            {
                                                secondDistance = distance;
                                                secondHit.CopyValuesFrom(hit);
                                                secondWall = other;
                                            }
                                        }
                                    }
                                }
                            }
                            // bpb chooses which ray is measured: bpb == 0 marks the first ray as
                            // done and bpb == 1 marks the second. A ray with no hit is also done.
                            firstDone = firstWall == null || bpb == 0;
                            secondDone = secondWall == null || bpb == 1;
                            // A hit is skipped if its wall was already measured, or if both
                            // centre-line endpoints of the hit wall lie on an already measured
                            // wall's centre line, extended by 1000 at each end and rounded to two
                            // decimals. A run of collinear walls is therefore measured once.
                            foreach (BaseWall measured in measuredWalls)
                            {
                                if (measured == firstWall)
                                {
                                    firstDone = true;
                                }
                                if (measured == secondWall)
                                {
                                    secondDone = true;
                                }
                                if (secondDone & firstDone)
                                {
                                    break;
                                }
                                Line2 measuredLine = new Line2(measured.centerLine);
                                measuredLine.Extend(1000d, 1000d);
                                measuredLine.p1.x = Torvolio.CyMath.Util.Round(measuredLine.p1.x, 2);
                                measuredLine.p2.x = Torvolio.CyMath.Util.Round(measuredLine.p2.x, 2);
                                measuredLine.p1.y = Torvolio.CyMath.Util.Round(measuredLine.p1.y, 2);
                                measuredLine.p2.y = Torvolio.CyMath.Util.Round(measuredLine.p2.y, 2);
                                Line2 candidateLine = firstWall != null ? new Line2(firstWall.centerLine) : null;
                                // The first-side check passes a tolerance of 0.001 explicitly; the
                                // second-side check uses the defaults of OnLineSegmentEx.
                                if (candidateLine != null && measuredLine.OnLineSegmentEx(candidateLine.p1, true, 0.001) && measuredLine.OnLineSegmentEx(candidateLine.p2, true, 0.001))
                                {
                                    firstDone = true;
                                }
                                candidateLine = secondWall != null ? new Line2(secondWall.centerLine) : null;
                                if (candidateLine != null && measuredLine.OnLineSegmentEx(candidateLine.p1) && measuredLine.OnLineSegmentEx(candidateLine.p2))
                                {
                                    secondDone = true;
                                }
                            }
                            // A hit wall that is neither parallel nor antiparallel to this wall,
                            // within the DefaultOpeningExtrudeFaces tolerance, gets its
                            // overlap-limit lines drawn. A parallel wall gets the straight
                            // distance from the ray start to the hit instead.
                            if (!firstDone)
                            {
                                Line2 firstHitLine = new Line2(firstRay.p1, firstHit);
                                Line2 firstWallLine = new Line2(firstWall.centerLine);
                                if (!wallLine.GetDirection().Normalized().NearEqual(firstWallLine.GetDirection().Normalized(), DefaultOpeningExtrudeFaces) && !wallLine.GetDirection().Normalized().NearEqual(-firstWallLine.GetDirection().Normalized(), DefaultOpeningExtrudeFaces))
                                {
                                    Line2[] firstWallLines = GetWallOverlapLimits(firstWall, false, 0d, true);
                                    if (firstWallLines[0] != null)
                                    {
                                        KeyValuePair<ButtonAction, Line2> lineTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, firstWallLines[0]);
                                        DrawMeasureLine(firstWallLines[0], viewMan, measureLineProperties, bpt, lineTag, true, 0, -1d);
                                    }
                                    if (firstWallLines[1] != null)
                                    {
                                        KeyValuePair<ButtonAction, Line2> lineTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, firstWallLines[1]);
                                        DrawMeasureLine(firstWallLines[1], viewMan, measureLineProperties, bpt, lineTag, true, 0, -1d);
                                    }
                                }
                                else
                                {
                                    KeyValuePair<ButtonAction, Line2> hitTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, firstHitLine);
                                    DrawMeasureLine(firstHitLine, viewMan, measureLineProperties, bpt, hitTag, false, 0, -1d);
                                }
                                // Recording the wall stops later samples from measuring it, or any
                                // wall collinear with it, again.
                                measuredWalls.Add(firstWall);
                            }
                            if (!secondDone)
                            {
                                Line2 secondHitLine = new Line2(secondRay.p1, secondHit);
                                Line2 secondWallLine = new Line2(secondWall.centerLine);
                                if (!wallLine.GetDirection().Normalized().NearEqual(secondWallLine.GetDirection().Normalized(), DefaultOpeningExtrudeFaces) && !wallLine.GetDirection().Normalized().NearEqual(-secondWallLine.GetDirection().Normalized(), DefaultOpeningExtrudeFaces))
                                {
                                    Line2[] secondWallLines = GetWallOverlapLimits(secondWall, false, 0d, true);
                                    // The second side draws index 1 before index 0 and passes
                                    // false where the first side passes true.
                                    if (secondWallLines[1] != null)
                                    {
                                        KeyValuePair<ButtonAction, Line2> lineTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, secondWallLines[1]);
                                        DrawMeasureLine(secondWallLines[1], viewMan, measureLineProperties, bpt, lineTag, false, 0, -1d);
                                    }
                                    if (secondWallLines[0] != null)
                                    {
                                        KeyValuePair<ButtonAction, Line2> lineTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, secondWallLines[0]);
                                        DrawMeasureLine(secondWallLines[0], viewMan, measureLineProperties, bpt, lineTag, false, 0, -1d);
                                    }
                                }
                                else
                                {
                                    KeyValuePair<ButtonAction, Line2> hitTag = new KeyValuePair<ButtonAction, Line2>(ButtonAction.Click, secondHitLine);
                                    // The tag was built from this same Line2 object before
                                    // SwapPoints is called on it.
                                    secondHitLine.SwapPoints();
                                    DrawMeasureLine(secondHitLine, viewMan, measureLineProperties, bpt, hitTag, false, 0, -1d);
                                }
                                measuredWalls.Add(secondWall);
                            }
                            // Both positions advance together, so each loop pass probes one sample
                            // on each side.
                            firstPosition += step;
                            secondPosition += step;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Decides whether the selected measure side applies to the given intersecting wall.
        /// </summary>
        /// <param name="wall"></param>
        /// <param name="atBeginning"></param>
        /// <param name="otherDirection"></param>
        /// <param name="endDirection"></param>
        /// <returns></returns>
        private bool IsMeasureSideSelected(BaseWall wall, bool atBeginning, bool otherDirection, bool endDirection)
        {
            // Traced case by case: with a non-negative direction, atBeginning true is caught by
            // the second or fourth test and atBeginning false by the third or fifth. The method
            // therefore returns bpb == 1 for a non-negative centre-line direction and bpb == 0 for
            // a negative one.
            bool isNegative = new Line2(CenterLine).GetDirection().IsNegative();
            if (!isNegative && !otherDirection && !endDirection)
            {
                return bpb == 1;
            }
            if (!isNegative && atBeginning && otherDirection)
            {
                return bpb == 1;
            }
            if (!isNegative && !atBeginning && endDirection)
            {
                return bpb == 1;
            }
            if (!isNegative && atBeginning && !otherDirection)
            {
                return bpb == 1;
            }
            if (!isNegative && !atBeginning && !endDirection)
            {
                return bpb == 1;
            }
            return bpb == 0;
        }

        /// <summary>
        /// Merges the segments of a wall side into one line pointing in positive direction.
        /// </summary>
        /// <param name="ws"></param>
        /// <returns></returns>
        public Line2 LineFromSegments(Wall.WallSide ws)
        {
            // Segments of length 1e-05 or less are dropped before merging; if none remain, the
            // method returns null.
            Line2List lines = new Line2List();
            foreach (Wall.WallSegment segment in ws.Segments)
            {
                if (segment.Length > 1e-05)
                {
                    lines.Add(new Line2((Line2)segment));
                }
            }
            if (lines.Count > 0 && lines[0].Length > 0d)
            {
                // All remaining segments are merged into the first one, which is then flipped if
                // needed so the returned line never points in a negative direction.
                lines[0].Merge(lines, true);
                if (lines[0].GetDirection().IsNegative())
                {
                    lines[0].SwapPoints();
                }
                return lines[0];
            }
            return null;
        }

        /// <summary>
        /// Insert3DRep
        /// </summary>
        /// <param name="viewMan"></param>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            // Walls with a near-zero length, or whose centre-line endpoints coincide, get no 3D
            // representation.
            if (Torvolio.CyMath.Util.NearZero(Length) || Torvolio.CyMath.Util.NearZero(centerLine.p1.GetDistanceTo(centerLine.p2)))
            {
                return;
            }
            if (IsInvisibleByMutator())
            {
                return;
            }
            // Missing or empty solids are rebuilt before the base class inserts them, so the 3D
            // view never receives an empty wall.
            if (Solids == null || Solids.Count == 0)
            {
                Rebuild(false, false);
            }
            base.Insert3DRep(viewMan);
        }

        /// <summary>
        /// Outline of the wall in the given view.
        /// </summary>
        /// <param name="viewMan"></param>
        /// <returns></returns>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // A null view manager is treated like a top view, so both return the closed outline
            // built from topViewEdgesIntersected; all other views use the base outline.
            if (viewMan == null || viewMan is ViewManTopView)
            {
                return new Poly2(topViewEdgesIntersected) { Closed = true };
            }
            return base.GetPoly2D(viewMan);
        }
    }
}
