using System;
using Torvolio.CyCore.Tools.MultiCopy;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyCore;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// Provides the definition of a ToolConstraint used for AEC elements that act
    /// as components of walls.
    /// </summary>
    public class WallElementToolConstraint : ToolConstraint
    {
        /// <summary>
        /// Raised from IdentifyWall when the cursor moves onto an insertion wall, after the element
        /// has been attached to it and the constraint lines have been rebuilt.
        /// </summary>
        public delegate void EnteringWallHandler();
        /// <summary>
        /// Raised when the cursor leaves a wall or moves to another one. The argument is the wall
        /// that was left, because the insertion wall has already been replaced by then.
        /// </summary>
        public delegate void LeavingWallHandler(BaseWall lastInsertionWall);

        public event EnteringWallHandler EnteringWall;
        public event LeavingWallHandler LeavingWall;
        /// <summary>
        /// Determines towards which side of the wall (inside or outside) the reference normal
        /// of an inserted element is turned.
        /// </summary>
        private readonly InsertionDirection insertionDirection;
        /// <summary>
        /// This is necessary to get the current PixPosition for the mouse pointer and to toggle the AEC Element regarding 
        /// the Center-/Inner-/Outerline of the wall.
        /// Additional Tool-infos are needed and stored to take part in the calculation of the direction of the openings normal.
        /// </summary>
        private readonly Tool _tool;
        /// <summary>
        /// The ConstructionalElement to whose constraints methods this <see cref="WallElementToolConstraint"/> instance belongs.
        /// </summary>
        protected BConstructionalElement _element;
        /// <summary>
        /// The Wall which will be the parent for new insertions of the ConstructionalElement.
        /// </summary>
        private BaseWall _insertionWall;
        /// <summary>
        /// The lines along which the ConstructionalElement can be positioned. These lines are
        /// are extracted from the InsertionWall upon entering one.
        /// </summary>
        private readonly Line3List _constraintLines = new Line3List();
        /// <summary>
        /// True if the currently assigned position of the ConstructionalElement is valid.
        /// </summary>
        protected bool validPosition;

        /// <summary>
        /// Holds the side and width used for the last geometry rebuild, so that ConstrainPoint
        /// rebuilds the solid only on a significant change. It is kept as one instance and updated
        /// in place with CopyValuesFrom.
        /// </summary>
        private readonly InsertionElementStatus _insertionElementStatus = new InsertionElementStatus(false, 0.0);

        /// <summary>
        /// Initializes a new instance of the <see cref="WallElementToolConstraint"/> class.
        /// </summary>
        /// <param name="tool">The tool associated with this constraint.</param>
        public WallElementToolConstraint(Tool tool, InsertionDirection insertDir): this(tool, null, null)
        {
            // The tool-only constructor leaves the element and wall null, so the constraint lines
            // stay empty until IdentifyWall finds a wall.
            insertionDirection = insertDir;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WallElementToolConstraint"/> class.
        /// </summary>
        /// <param name="tool">The tool associated with this constraint.</param>
        /// <param name="element">The construction element belonging to this constraint.</param>
        /// <param name="parentWall">The last parent wall of the element.</param>
        public WallElementToolConstraint(Tool tool, BConstructionalElement element, BaseWall parentWall)
        {
            _tool = tool;
            _element = element;
            _insertionWall = parentWall;

            // Builds the lines up front so that a constraint created for an existing element with
            // a known parent wall works without a cursoring tool.
            FillConstraintLines();
        }

        /// <summary>
        /// Constrains the specified point.
        /// </summary>
        /// <param name="tool">The tool associated with this constraint.</param>
        /// <param name="point">The point which will be constrained.</param>
        /// <returns>True if the point was constrained.</returns>
        public override bool ConstrainPoint(Tool tool, ref Vector3 point)
        {           
            // Determine whether a new or a cursoring element is being constrained
            WallElementTool wallElementTool = tool as WallElementTool;
            if (wallElementTool != null)
            {
                // With a wall element tool, the constrained element is always the tool's cursoring
                // object, not the one given at construction.
                _element = wallElementTool.CursoringObject;
            }
            else
            {
                // The current element is not associated with a tool, and must have valid last insertion parameters.
                if(_element == null || _insertionWall == null) return false;

                // This does not work with multi-copy because this must have been set earlier but no tool is in command mode.
                if (tool is ToolMultiCopy) return false;                
            }
              
            // Set mitre values to null
            BaseOpening baseOpening = _element as BaseOpening;
            BaseOpeningProperties baseOpeningProperties = baseOpening?.OpeningProps;
            if (baseOpeningProperties != null)
            {
                // Mitre infos are cleared on every call. GetNewElementPosByMitreInfos sets them
                // again only when the current position actually uses a mitre, and the status
                // compared below depends on this.
                baseOpeningProperties.MitreInfoLeft = null;
                baseOpeningProperties.MitreInfoRight = null;
            }

            // Decide whether there is a new last insertion wall
            bool lastInsertionWallChanged = false;
            if (wallElementTool != null)
            {
                // Only a wall element tool searches for a wall under the cursor. Otherwise the
                // stored insertion wall and lines are used.
                lastInsertionWallChanged = IdentifyWall(point);
            }

            // Now we know whether it is worth checking
            validPosition = _insertionWall != null;
            if (lastInsertionWallChanged)
                _insertionElementStatus.Reset();

            if (point == null || _constraintLines == null || _constraintLines.Count == 0)
                return false;
            
            // Projects onto the first constraint line before the toggle offset is applied. The
            // nearest line is chosen afterwards from the offset point.
            point = _constraintLines[0].PerpendicularPoint(point);
            double offsetLength;
            if (wallElementTool != null)
            {
                offsetLength = wallElementTool.ElementWidth;
            }
            else
            {
                // Without a tool, the opening's own width is used. A non-opening element falls
                // back to a width of 1.0.
                offsetLength = baseOpening?.Width ?? 1.0;
            }
            
            // The toggle offset moves the point onto the inner, centre or outer line while it is
            // being constrained. It is subtracted again before returning, so the caller gets the
            // point back in its own frame.
            point += tool.ToggleOffset;

            // Cloned because the endpoints are changed for mitres below, and the stored constraint
            // lines must stay untouched.
            Line3 line = (Line3)_constraintLines.GetNearestLine(point).Clone();

            // Decide whether an endpoint of the line is a special MitreInfo point.
            WallMitreInfo mitreInfo = line.p1.Tag as WallMitreInfo;
            if (mitreInfo != null)
            {
                // At a mitred wall end, the end is moved to the mitre's axis position and then
                // shortened by the mitre axis length, so the usable length excludes the mitre cut.
                line.p1.x = mitreInfo.PosAxis.x;
                line.p1.y = mitreInfo.PosAxis.y;
                line.Extend(-Util.Abs(mitreInfo.MitreAxisLength), 0);
            }
            WallMitreInfo mitreInfo2 = line.p2.Tag as WallMitreInfo;
            if (mitreInfo2 != null)
            {
                line.p2.x = mitreInfo2.PosAxis.x;
                line.p2.y = mitreInfo2.PosAxis.y;
                line.Extend(0, -Util.Abs(mitreInfo2.MitreAxisLength));
            }

            // Make sure the opening is only moved along a line.
            // There are two sides of the wall and one line requires
            // different measures for adjustment to make the opening
            // centered on the constraint-line.
            // 
            // If there are mitres, the mitre cuts can enlarge the wall.
            bool refNormalDirPosLeftSide = false;
            bool mitreLeftAllowed = false;
            bool mitreRightAllowed = false;
            if (baseOpening != null)
            {
                Vector2 v = new Vector2(line.CreateCollinearPointEx(0.5));
                v.Translate(baseOpening.RefNormal.x, baseOpening.RefNormal.y);
                // Tests which side of the line the reference normal points to. It takes the line's
                // midpoint shifted by the normal.
                refNormalDirPosLeftSide = v.OnLeftSide(new Vector2(line.p1), new Vector2(line.p2));

                if (baseOpeningProperties != null)
                {
                    if (refNormalDirPosLeftSide)
                    {
                        // When the normal points left, the element's own left and right are
                        // mirrored against the line direction, so the allowed flags are swapped.
                        mitreLeftAllowed = baseOpeningProperties.MitreRightAllowed;
                        mitreRightAllowed = baseOpeningProperties.MitreLeftAllowed;
                    }
                    else
                    {
                        mitreLeftAllowed = baseOpeningProperties.MitreLeftAllowed;
                        mitreRightAllowed = baseOpeningProperties.MitreRightAllowed;
                    }
                }
            }

            double lineLength = line.Length;
            if (offsetLength > lineLength)
            {                
                // The element is wider than the line. It can fit only if an allowed mitre at a
                // mitred end lends extra length.
                if ((mitreLeftAllowed && mitreInfo != null)
                || (mitreRightAllowed && mitreInfo2 != null))
                {
                    double mitreLengthLeft = mitreLeftAllowed && mitreInfo != null ? GetNewElementPosByMitreInfos(true, refNormalDirPosLeftSide, baseOpeningProperties, mitreInfo, baseOpening.Depth) : 0;
                    double mitreLengthRight = mitreRightAllowed && mitreInfo2 != null ? GetNewElementPosByMitreInfos(false, refNormalDirPosLeftSide, baseOpeningProperties, mitreInfo2, baseOpening.Depth) : 0;
                    Line3 line2 = new Line3(line);
                    // Extends both ends by the mitre lengths. The element is centred on the
                    // extended line and takes its full length as its new width. For example, a 1.0
                    // line with 0.1 and 0.2 mitres gives a width of 1.3.
                    line2.Extend(Util.Abs(mitreLengthLeft), Util.Abs(mitreLengthRight));

                    // Guaranteed to be in range of the original line because of the length increase and the
                    // constant center.
                    Vector3 p = line.PerpendicularPoint(line2.CreateCollinearPointEx(0.5));
                    point.x = p.x;
                    point.y = p.y;
                    offsetLength = line2.Length;

                    // Update the width of an opening.
                    if (wallElementTool != null)
                    {
                        wallElementTool.ElementWidth = offsetLength;
                    }
                    validPosition = true;
                }
                else
                {
                    // There is no mitre to widen into, so the element is parked at the midpoint
                    // and marked invalid. The status update below is skipped.
                    Vector3 p = line.CreateCollinearPointEx(0.5);
                    point.x = p.x;
                    point.y = p.y;
                    validPosition = false;

                    point = point - tool.ToggleOffset;
                    return true;
                } 
            }
            else
            {
                double position = 0.0;
                // These are fractions of the line where half the element still fits. For example,
                // a width of 1 on a 4-long line keeps the centre between 0.125 and 0.875.
                double minCorrectNeeded = (0.5 * offsetLength) / lineLength;
                double maxCorrectNeeded = 1.0 - minCorrectNeeded;

                line.OnLineSegment(point, 1e-05, ref position);
                if (position < minCorrectNeeded || position > maxCorrectNeeded)
                {
                    Vector3 constrainedPoint = null;
                    if (position < minCorrectNeeded)
                    {
                        if (mitreLeftAllowed && mitreInfo != null)
                        {
                            double mitreLength = GetNewElementPosByMitreInfos(true, refNormalDirPosLeftSide, baseOpeningProperties, mitreInfo, baseOpening.Depth);
                            // An allowed mitre at this end lets the element reach further by the
                            // mitre length, so the lower limit shrinks.
                            minCorrectNeeded = (0.5 * offsetLength - Util.Abs(mitreLength)) / lineLength;
                        }

                        constrainedPoint = line.CreateCollinearPointEx(minCorrectNeeded);
                    }
                    if (position > maxCorrectNeeded)
                    {
                        if (mitreRightAllowed && mitreInfo2 != null)
                        {
                            double mitreLength = GetNewElementPosByMitreInfos(false, refNormalDirPosLeftSide, baseOpeningProperties, mitreInfo2, baseOpening.Depth);
                            maxCorrectNeeded = 1.0 - (0.5 * offsetLength - Util.Abs(mitreLength)) / lineLength;
                        }

                        constrainedPoint = line.CreateCollinearPointEx(maxCorrectNeeded);
                    }

                    // Neither branch ran, so the point is kept as it is.
                    if (constrainedPoint == null) constrainedPoint = new Vector3(point);

                    point.CopyValuesFrom(constrainedPoint);
                }
            }
            InsertionElementStatus newInsertionElementStatus = new InsertionElementStatus(refNormalDirPosLeftSide, offsetLength);
            if (baseOpeningProperties != null)
            {
                // The mitre flags reflect only the mitre infos set during this call.
                newInsertionElementStatus.WithMitreLeft = baseOpeningProperties.MitreInfoLeft != null;
                newInsertionElementStatus.WithMitreRight = baseOpeningProperties.MitreInfoRight != null;
            }
            // Update segments if the refnormal's position compared to the insertion-line has changed
            if (_insertionElementStatus != newInsertionElementStatus && _insertionElementStatus.HasSignificantChanges(newInsertionElementStatus))
            {
                // The solid is rebuilt only when the side, mitres or width changed enough to alter
                // the segments. This avoids rebuilding on every mouse move.
                _element.ConstructSolidGeometry();
                tool.UpdateAllViews(ViewUpdateReason.PointDataChanged);
            }
            _insertionElementStatus.CopyValuesFrom(newInsertionElementStatus);

            point = point - tool.ToggleOffset;
                        
            return true;
        }        

        public override void OnToolActivate(Tool tool)
        {
            base.OnToolActivate(tool);

            // For other tools, such as moving an existing element, the parent wall is shown
            // transparent while the tool is active.
            if (!(tool is WallElementTool) && _insertionWall != null)
                _insertionWall.TransparentVisualization = true;
        }

        public override void OnToolDeactivate(Tool tool)
        {
            base.OnToolDeactivate(tool);

            if (_insertionWall != null)
                _insertionWall.TransparentVisualization = false;
        }

        /// <summary>
        /// Gets the last insertion wall
        /// </summary>
        public BaseWall InsertionWall => _insertionWall;

        /// <summary>
        /// Gets the lines along which to move the opening
        /// </summary>
        public Line3List ConstraintLines => _constraintLines;

        /// <summary>
        /// If the currently assigned position of the current element is valid its returned else not.
        /// </summary>
        public bool ValidPosition => validPosition;

        /// <summary>
        /// Identifies the current wall.
        /// </summary>
        /// <param name="point">The point determining the corresponding wall.</param>
        /// <returns>True if the last insertion wall was changed. Otherwise false.</returns>
        public bool IdentifyWall(Vector3 point)
        {
            bool lastInsertionWallChanged = false;

            // Keep the original last-wall
            BaseWall lastInsertionWall = _insertionWall;
            // Set to true here, but ConstrainPoint recomputes it from the wall right after this
            // call.
            validPosition = true;

            // Determine last insertion wall
            ObjectDetectionArgs odt = new ObjectDetectionArgs();
            odt.IncludeTypes.Add(typeof(BaseWall));
            odt.CheckBaseTypes = false;
            odt.ActiveFoil = _tool.Foil;
        
            if (_tool.CurrentViewMap is IViewMapGeo viewMapGeo)
                _insertionWall = viewMapGeo.ObjectUnderCursor(point, odt) as BaseWall;

            // Only walls that accept insertions count. Any other hit is treated as no wall, which
            // leaves the current wall.
            if(_insertionWall != null && ! _insertionWall.IsInsertionWall)
                _insertionWall = null;

            // New Last-Insertion wall is found, which wasn't one before
            if (lastInsertionWall == null && _insertionWall != null)
            {
                HandleEnteringWall();
                lastInsertionWallChanged = true;
            }

            // New Last-Insertion wall is found and the old one is gone
            else if (lastInsertionWall != null && _insertionWall == null)
            {
                HandleLeavingWall(lastInsertionWall);
                lastInsertionWallChanged = true;
            }

            // A new Last-Insertion wall is found and the old one is still there but it's been changed
            else if (lastInsertionWall != null && _insertionWall != null && lastInsertionWall != _insertionWall)
            {
                // Switching directly between walls leaves the old wall before entering the new
                // one, so both events fire in that order.
                HandleLeavingWall(lastInsertionWall);
                HandleEnteringWall();
                lastInsertionWallChanged = true;
            }

            // The toggle offsets depend on the reference normal, so they are recomputed whenever
            // it flips.
            if (ToggleOpeningDirectionAccordingToOpeningAngle() && _tool is WallElementTool wallTool)
                wallTool.UpdateToggleOffsets();
            
            return lastInsertionWallChanged;
        }

        /// <summary>
        /// Attaches the element to the new insertion wall and rebuilds the constraint lines.
        /// </summary>
        private void HandleEnteringWall()
        {
            AECElement aecElement = _element as AECElement;
            if (aecElement != null && _insertionWall != null)
                aecElement.SetInsertionParent(_insertionWall);

            if (_insertionWall != null)
                _insertionWall.TransparentVisualization = true;

            FillConstraintLines();

            EnteringWall?.Invoke();
        }

        /// <summary>
        /// Detaches the element from the wall it has left and clears the constraint lines.
        /// </summary>
        /// <param name="lastInsertionWall">The wall that has been left.</param>
        private void HandleLeavingWall(BaseWall lastInsertionWall)
        {
            AECElement aecElement = _element as AECElement;
            if (aecElement != null)
                aecElement.SetInsertionParent(null);

            // Facade walls stay transparent after they are left.
            if (!(lastInsertionWall is FacadeWall))
                lastInsertionWall.TransparentVisualization = false;

            _constraintLines.Clear();

            LeavingWall?.Invoke(lastInsertionWall);
        }

        /// <summary>
        /// Builds the constraint lines from the segments of both sides of the insertion wall,
        /// projected onto its center line at the insertion level.
        /// </summary>
        private void FillConstraintLines()
        {
            WallElementTool wallElementTool = _tool as WallElementTool;
            _constraintLines.Clear();
            if (_insertionWall == null) return;

            Vector2List points = new Vector2List();
            Line2 centerLine = new Line2(_insertionWall.CenterLine);
            Vector2 v;

            WallSide rightSide = _insertionWall.WallSides[WallSideType.Right];
            int count = rightSide.Segments.Count;
            for (int i = 0; i < count; i++)
            {
                WallSegment segment = rightSide.Segments[i];
                // Where a segment joins the previous one, its start is shortened slightly so that
                // the projected start and end points do not coincide and get removed as
                // duplicates.
                if (i > 0 && segment.p1.NearEqual(rightSide.Segments[i - 1].p2))
                    segment.Extend(-0.0001, 0);

                // The first segment starts at the centre line's start and the last ends at its
                // end, so the lines cover the full wall length even where sides are cut back.
                v = i == 0 ? centerLine.p1 : centerLine.PerpendicularPoint(segment.p1);
                // A tag of true marks a line start and false marks a line end. These tags drive
                // the pairing loop below.
                v.Tag = true;
                points.Add(v);

                v = i == count - 1 ? centerLine.p2 : centerLine.PerpendicularPoint(segment.p2);
                v.Tag = false;
                points.Add(v);
            }

            WallSide leftSide = _insertionWall.WallSides[WallSideType.Left];
            count = leftSide.Segments.Count;
            for (int i = 0; i < count; i++)
            {
                WallSegment segment = leftSide.Segments[i];
                // Left segments of zero length are skipped. Right segments are not.
                if (segment.p1.NearEqual(segment.p2)) continue;

                if (i > 0 && segment.p1.NearEqual(leftSide.Segments[i - 1].p2))
                    segment.Extend(-0.0001, 0);

                // The left side runs opposite to the centre line, so its first segment starts at
                // the centre line's end and the start and end tags are reversed.
                v = i == 0 ? centerLine.p2 : centerLine.PerpendicularPoint(segment.p1);
                v.Tag = false;
                points.Add(v);

                v = i == count - 1 ? centerLine.p1 : centerLine.PerpendicularPoint(segment.p2);
                v.Tag = true;
                points.Add(v);
            }

            points.RemoveDuplicates();
            // Sorting by distance from the centre line's start turns the start and end tags into
            // an ordered sequence of intervals.
            points.Sort(new VectorDistanceComparer(centerLine.p1));

            // Without a tool, the lines lie at the element's current z.
            double insertionLevel = wallElementTool != null
                ? wallElementTool.GetInsertionLevel()
                : ((BaseObject)_element).Transformation.Matrix.Origin.z;

            // A point tagged true starts a line, a point tagged false ends it.
            Line3 currentLine = null;
            foreach (Vector2 p in points)
            {
                if ((bool)p.Tag)
                {
                    // A second start before an end only moves the start point of the open line.
                    if (currentLine == null)
                        currentLine = new Line3();
                    currentLine.p1.x = p.x;
                    currentLine.p1.y = p.y;
                    currentLine.p1.z = insertionLevel;
                }
                else if (currentLine != null)
                {
                    currentLine.p2.x = p.x;
                    currentLine.p2.y = p.y;
                    currentLine.p2.z = insertionLevel;
                    _constraintLines.Add(currentLine);
                    currentLine = null;
                }
            }

            // No start and end pair formed, so no mitre tags are set.
            if (_constraintLines.Count < 1) return;

            // Mark the outer ends of the constraint lines with the wall's mitre information.
            _constraintLines[0].p1.Tag = new WallMitreInfo(_insertionWall, false);
            _constraintLines[_constraintLines.Count - 1].p2.Tag = new WallMitreInfo(_insertionWall, true);
        }

        /// <summary>
        /// Turns the reference normal of an opening towards the wall side chosen by the insertion direction
        /// or, if none is given, by the side of the center line the cursor is on.
        /// </summary>
        /// <returns>True if the reference normal has changed.</returns>
        private bool ToggleOpeningDirectionAccordingToOpeningAngle()
        {
            if (_insertionWall == null || _insertionWall.WallSides == null) return false;

            BaseOpening baseOpening = _element as BaseOpening;
            if (baseOpening == null) return false;

            Vector3 oldRefNormal = new Vector3(baseOpening.RefNormal);
            Vector3 cursorPoint = _tool.CurrentViewMap.DCtoWC(_tool.CurrentPixPoint);
            Line2 centerLine = new Line2(_insertionWall.CenterLine);
            Vector2 cursor = new Vector2(cursorPoint);
            if (_tool.CurrentViewMap is ViewMap3D)
            {
                cursor.x = _tool.CurrentPoint.x;
                cursor.y = _tool.CurrentPoint.y;
            }

            WallSide preferredSide = null;
            bool hasInsideSegment = false;
            int sidesWithInsideSegments = 0;
            foreach (WallSide side in _insertionWall.WallSides)
            {
                bool sideHasInsideSegment = false;
                foreach (WallSegment segment in side.Segments)
                {
                    if (segment.IsInside)
                    {
                        if (insertionDirection == InsertionDirection.Inside)
                            preferredSide = side;
                        hasInsideSegment = true;
                        sideHasInsideSegment = true;
                    }
                }
                if (sideHasInsideSegment)
                    sidesWithInsideSegments++;
            }

            // Inside segments on both sides give no clear direction.
            if (sidesWithInsideSegments > 1)
                preferredSide = null;

            if (insertionDirection == InsertionDirection.OutSide && hasInsideSegment)
            {
                // When inserting outward into a wall that has inside segments, the left side is
                // used if it faces outside, and the right side otherwise.
                preferredSide = _insertionWall.WallSides[WallSideType.Left].IsOutside()
                    ? _insertionWall.WallSides[WallSideType.Left]
                    : _insertionWall.WallSides[WallSideType.Right];
            }

            if (preferredSide == null)
            {
                // Without a side from the insertion direction, the cursor's side of the centre
                // line decides; a cursor on the centre line takes the right side.
                preferredSide = centerLine.OnLeftSide(cursor)
                    ? _insertionWall.WallSides[WallSideType.Left]
                    : _insertionWall.WallSides[WallSideType.Right];
            }

            baseOpening.RefNormal.CopyValuesFrom(preferredSide.GetNormal());
            return !oldRefNormal.NearEqual(baseOpening.RefNormal);
        }

        /// <summary>
        /// Assigns the mitre info to the matching side of the opening and returns the mitre length at that end.
        /// </summary>
        /// <param name="leftEnd">True for the start of the constraint line, false for its end.</param>
        /// <param name="refNormalDirPosLeftSide">True if the reference normal points to the left side of the line.</param>
        /// <param name="openingProperties">The properties of the opening.</param>
        /// <param name="mitreInfo">The mitre info at the line's end.</param>
        /// <param name="depth">The depth of the opening.</param>
        /// <returns>The mitre length, or 0 if there are no opening properties.</returns>
        private static double GetNewElementPosByMitreInfos(bool leftEnd, bool refNormalDirPosLeftSide, BaseOpeningProperties openingProperties, WallMitreInfo mitreInfo, double depth)
        {
            if (openingProperties == null) return 0;

            // The same-side cases map to the opening's right mitre. The rabbet depth is measured
            // from whichever face the sign of the mitre axis length selects.
            if (leftEnd == refNormalDirPosLeftSide)
            {
                openingProperties.MitreInfoRight = mitreInfo;
                return mitreInfo.MitreAxisLength < 0
                    ? mitreInfo.GetMitreLength(depth - openingProperties.RabbetDepth, depth)
                    : mitreInfo.GetMitreLength(openingProperties.RabbetDepth, depth);
            }

            openingProperties.MitreInfoLeft = mitreInfo;
            return mitreInfo.MitreAxisLength < 0
                ? mitreInfo.GetMitreLength(openingProperties.RabbetDepth, depth)
                : mitreInfo.GetMitreLength(depth - openingProperties.RabbetDepth, depth);
        }

        /// <summary>
        /// a class combining the position of a WallElement in a Wall and its Width. 
        /// To make comparison more efficient and to avoid possible rounding errors clone-function and some overloaded mathematical operators are implemented.
        /// </summary>
        class InsertionElementStatus : ICloneable
        {
            public bool PosOnLeftSide;
            public bool WithMitreLeft;
            public bool WithMitreRight;
            public double ElementWidth;

            public InsertionElementStatus(bool posOnLeftSide, double elementWidth)
            {
                PosOnLeftSide = posOnLeftSide;
                ElementWidth  = elementWidth;
            }

            public InsertionElementStatus(InsertionElementStatus source)
            {
                PosOnLeftSide = source.PosOnLeftSide;
                WithMitreLeft = source.WithMitreLeft;
                WithMitreRight = source.WithMitreRight;
                ElementWidth  = source.ElementWidth;
            }

            public object Clone()
            {
                return new InsertionElementStatus(this);
            }

            public void Reset()
            {
                PosOnLeftSide = false;
                WithMitreLeft = false;
                WithMitreRight = false;
                ElementWidth = 1.0;
            }

            public void CopyValuesFrom(InsertionElementStatus source)
            {
                if (source == null) throw new BaseArgumentNullException(nameof(source));
                if (source == this) return;
                source.CopyValuesTo(this);
            }

            public void CopyValuesTo(InsertionElementStatus destination)
            {
                if (destination == null) throw new BaseArgumentNullException(nameof(destination));
                if (destination == this) return;

                destination.PosOnLeftSide = PosOnLeftSide;
                destination.WithMitreLeft = WithMitreLeft;
                destination.WithMitreRight = WithMitreRight;
                destination.ElementWidth = ElementWidth;
            }
            public bool HasSignificantChanges(InsertionElementStatus newStatus)
            {
                // Insertion line needs to be recalculated:
                if( WithMitreLeft != newStatus.WithMitreLeft
                 || WithMitreRight != newStatus.WithMitreRight)
                    return true;
                // Usually if the position stays the same, no recalculation is needed.
                // But if mitres are there, they have to be recalculated because the insertion-line changes.
                if( PosOnLeftSide != newStatus.PosOnLeftSide )
                {
                    if (WithMitreLeft || WithMitreRight)
                        return true;
                }
                // If the width of the opening changed, we need to recalculate the insertion lines too.
                if (!Util.NearEqual(ElementWidth, newStatus.ElementWidth))
                    return true;

                return false;
            }

            public static bool operator ==(InsertionElementStatus status1, InsertionElementStatus status2)
            {
                // If both are null, or both are the same instance, return true.
                if (ReferenceEquals(status1, status2))
                {
                    return true;
                }

                // If none of them are null, use the equals-method from the types.
                if (status1 is null || status2 is null) return false;
                return status1.Equals(status2);
            }

            public static bool operator !=(InsertionElementStatus status1, InsertionElementStatus status2)
            {
                return !(status1 == status2);
            }

            public override bool Equals(object obj)
            {
                // If parameter is null return false:
                if (obj == null)
                {
                    return false;
                }

                // If parameter cannot be cast to InsertionElementStatus return false:
                InsertionElementStatus s = obj as InsertionElementStatus;
                if ((object)s == null)
                {
                    return false;
                }

                // Return true if the fields match:
                return (PosOnLeftSide == s.PosOnLeftSide) 
                    && WithMitreLeft == s.WithMitreLeft
                    && WithMitreRight == s.WithMitreRight
                    && Util.NearEqual(ElementWidth, s.ElementWidth);
            }

            public override int GetHashCode()
            {
                // Combines all fields. Note that Equals compares the width only approximately.
                return PosOnLeftSide.GetHashCode() ^ WithMitreLeft.GetHashCode() ^ WithMitreRight.GetHashCode() ^ ElementWidth.GetHashCode();
            }
        }
    }
}
