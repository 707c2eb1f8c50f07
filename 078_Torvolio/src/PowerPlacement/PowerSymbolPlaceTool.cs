/*
 * Places power symbols in a 2D plan, pulling each one against the nearest wall side and, when
 * enabled, stacking it beside a symbol already on a wall. A constructor gathers the two merged
 * side lines of each wall on the current story, the dragged object's 2D bounding box and every
 * collision provider in the document. When it is given a BSymbol, it first wraps it in a new
 * PowerSymbol whose properties come from the power item list and from the first room of the first
 * equipment type. On each mouse update, UpdateCurrentFields keeps the previous cursor point, lets
 * the base tool move it, then hands everything to the static SnapToWalls. SnapToWalls may shift
 * the tool's current point, change the angle, switch snapping off and fill a fresh PlacementState,
 * with SnapCandidate carrying the per-wall results between its steps.
 */
namespace PowerPlacement
{
    using Torvolio.CaltaRa;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Torvolio.CaltaRa.Collections;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.PlugIns.PowerPlan;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Graphics2D;
    using Torvolio.PrilaZo.IO;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyCore.Graphics3D;

    /// <summary>
    /// The fields are filled only in the constructors and read on every mouse move, so walls and
    /// other objects added later are not seen by this tool.
    /// </summary>
    internal class PowerSymbolPlaceTool : ToolPlaceObject
    {
        /// <summary>
        /// One entry per wall, each holding exactly two lines: index 0 built from wall side 0 and
        /// index 1 from wall side 2, as CollectWallLines produces them.
        /// </summary>
        private readonly List<Torvolio.CyMath.Collections.Line2List> listWallcontours;

        /// <summary>
        /// Footprint of the dragged object in its own axes. It stays null when the drag object is
        /// neither a BMeshObject nor a PowerSymbol, and then SnapToWalls changes nothing.
        /// </summary>
        private BBox2 boundingBoxObject;

        /// <summary>
        /// Candidates for the overlap test; if the list contains the dragged object itself,
        /// SnapToWalls skips it by reference.
        /// </summary>
        private List<ICollisionControlProvider> otherObjects;

        /// <summary>
        /// Replaced with a new instance on every mouse update, so it only describes the latest
        /// position.
        /// </summary>
        private PlacementState PlaceObjectResult;

        /// <summary>
        /// Uses the drag object the base tool holds; for a BMeshObject the box is taken from local
        /// bounds, while the other constructor uses world bounds.
        /// </summary>
        public PowerSymbolPlaceTool(string fileName, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
        : base(null, doc, foil, undoText, exclusiveMode)
        {
            this.listWallcontours = CollectWallLines(this.Document);

            BMeshObject bMeshObject = this.dragObject as BMeshObject;
            if (bMeshObject != null)
            {
                this.boundingBoxObject = new BBox2(new Vector2(bMeshObject.GetVisualizationObject().LocalBounds.BoxMin), new Vector2(bMeshObject.GetVisualizationObject().LocalBounds.BoxMax));
            }
            else
            {
                PowerSymbol powerSymbol = this.dragObject as PowerSymbol;
                if (powerSymbol != null)
                {
                    this.boundingBoxObject = new BBox2(powerSymbol.V2DObjects.GetBoundingBox().min, powerSymbol.V2DObjects.GetBoundingBox().max);
                }
            }
           
            this.otherObjects = this.Document.FindBaseObjectsByType<ICollisionControlProvider>();
        }

        /// <summary>
        /// When obj is a BSymbol it is replaced as the drag object by a new PowerSymbol; any other
        /// object stays as the base tool set it up.
        /// </summary>
        public PowerSymbolPlaceTool(BaseObject obj, Document doc, BFoil foil, string undoText, ExclusiveMode exclusiveMode)
        : base(obj, doc, foil, undoText, exclusiveMode)
        {
            if (obj is BSymbol tmpSymbol)
            {
                PowerSymbolProperties powerProperties = new PowerSymbolProperties();
                PowerSymbolType powerType = PowerSymbolType.CommonDevice;
                // Power items are matched by exact symbol file name, and List.Find returns the
                // first match.
                PowerItemInfo pii = PowerPlan.PowerItemList.Find(pi => pi.File == tmpSymbol.FileName);
                // With a match, the item's data fills the properties and its Name picks the symbol
                // type; without one, only the file name is stored and the type stays CommonDevice.
                if (pii != null)
                {
                    powerProperties.UsePowerItemInfo(pii);
                    powerType = GetPowerItemType(pii);
                }
                else
                {
                    powerProperties.SymbolFile = tmpSymbol.FileName;
                }
                // Default height and place settings come only from the first room of the first
                // equipment type; if either list is empty, neither is set here.
                if (PowerPlan.equipmentTypes.Any())
                {
                    RoomPowerEquipment roomPowerEquipment = PowerPlan.equipmentTypes[0].Rooms.Any() ? PowerPlan.equipmentTypes[0].Rooms[0] : null;
                    if (roomPowerEquipment != null)
                    {
                        powerProperties.SetDefaultPosZ(powerType, roomPowerEquipment);
                        powerProperties.SetPlaceSettings(powerType);
                    }
                }
                // The symbol file name is turned into an absolute path through the registered file
                // type's default paths before the new PowerSymbol is built from the symbol's 2D
                // objects.
                string resolvedSymbolPath = System.IO.Path.Combine(IOManager.IORegistry[CyFileType.Registered].DefaultPaths.GetAbsolutePath(tmpSymbol.FileName));
                this.dragObject = new PowerSymbol(doc, tmpSymbol.V2DObjects, resolvedSymbolPath, powerType, null, powerProperties, powerProperties.Object3D);
            }

            this.listWallcontours = CollectWallLines(this.Document);

            // Runs after the drag object may have been replaced, so the box belongs to the new
            // PowerSymbol; world bounds are used here, unlike the local bounds of the file-name
            // constructor.
            if (this.dragObject is BMeshObject bMeshObject)
            {
                this.boundingBoxObject = new BBox2(new Vector2(bMeshObject.GetVisualizationObject().WorldBounds.BoxMin), new Vector2(bMeshObject.GetVisualizationObject().WorldBounds.BoxMax));
            }
            else
            {
                PowerSymbol powerSymbol = this.dragObject as PowerSymbol;
                if (powerSymbol != null)
                {
                    this.boundingBoxObject = new BBox2(powerSymbol.V2DObjects.GetBoundingBox().min, powerSymbol.V2DObjects.GetBoundingBox().max);
                }
            }

            this.otherObjects = this.Document.FindBaseObjectsByType<ICollisionControlProvider>();
        }

        private PowerSymbolType GetPowerItemType(PowerItemInfo powerItemInfo)
        {
            // Parses the item's Name as a PowerSymbolType member; a null item or a name that does
            // not parse gives CommonDevice. Enum.TryParse also accepts numeric text, so a name
            // like "3" parses even if no member has that value.
            return (powerItemInfo != null && Enum.TryParse<PowerSymbolType>(powerItemInfo.Name, out var result)) ? result : PowerSymbolType.CommonDevice;
        }

        protected override void UpdateCurrentFields(IViewMapGeo newViewMap, int newMousePosX, int newMousePosY)
        {
            // The point is copied before the base call moves it; SnapToWalls puts this copy back
            // when a wall snap overlaps another symbol.
            Vector3 vector = new Vector3(this.currentPoint);
            base.UpdateCurrentFields(newViewMap, newMousePosX, newMousePosY);
            // A fresh state each move, so a reference symbol or segment from the last position is
            // not carried over.
            this.PlaceObjectResult = new PlacementState();
            // Angle is copied to a local, passed by ref and written back after the call, even when
            // it did not change.
            double angle = this.Angle;
            SnapToWalls(this, this.boundingBoxObject, this.listWallcontours, ref angle, this.otherObjects, this.dragObject, this.PlaceObjectResult, vector);
            this.Angle = angle;
        }

        /// <summary>
        /// Adjusts tool.CurrentPoint and angle for one cursor position. It first snaps to the
        /// nearest wall side within 0.3, then, if the drag object is a PowerSymbol with
        /// SnapOnOther, it tests for overlap with symbols that sit on a wall. The tool may be of
        /// another type; then the angle reported for a missed snap is negated and no change notice
        /// follows a hit.
        /// </summary>
        internal static void SnapToWalls(Tool tool, BBox2 boundingBoxObject, List<Torvolio.CyMath.Collections.Line2List> listWallcontours, ref double angle, List<ICollisionControlProvider> otherObjects, BaseObject dragObject, PlacementState placeObjectResult, Vector3 currentPointBackUp)
        {
            // Without a footprint nothing is touched, not even SuppressSnapping or
            // placeObjectResult.
            if (boundingBoxObject == null)
            {
                return;
            }
            // Starting angle, used at the end to report how far the angle moved.
            double angle2 = angle;
            // Copy of the cursor point taken before any snapping; the wall distances and the
            // diagonal case measure from it.
            Vector2 pointOfObject = new Vector2(tool.CurrentPoint);
            CursorBaseObject cb = tool.Cursor as CursorBaseObject;
            // Snapping is switched back on each call and only turned off again by a wall snap or
            // an overlap.
            tool.SuppressSnapping = false;
            // Wall sides closer than this distance snap; the same value widens the width test just
            // below.
            const double TOL = 0.3;
            double tol = TOL;
            // Search radius for walls: the width unless the height exceeds width + 0.3. E.g. 1.0
            // by 1.2 gives 1.0 because 1.3 > 1.2, while 1.0 by 2.0 gives 2.0.
            double val = boundingBoxObject.Width + TOL > boundingBoxObject.Height ? boundingBoxObject.Width : boundingBoxObject.Height;
            bool foundSnap = false;
            List<SnapCandidate> pdlist = new List<SnapCandidate>();
            // Each wall offers at most one candidate, its nearer side.
            foreach (var contour in listWallcontours)
            {
                Line2 line = new Line2(contour[0]);
                // Both sides are flipped when their direction is negative before any distance or
                // angle is taken from them.
                if (line.GetDirection().IsNegative())
                {
                    line.SwapPoints();
                }
                Line2 otherLine = new Line2(contour[1]);
                if (otherLine.GetDirection().IsNegative())
                {
                    otherLine.SwapPoints();
                }
                Vector2 pointOnLine;
                Vector2 pointOnOtherLine;
                pointOnLine = line.PerpendicularPoint(pointOfObject);
                pointOnOtherLine = otherLine.PerpendicularPoint(pointOfObject);
                // A side counts only if the perpendicular foot lies within the segment; otherwise
                // its distance is MaxValue, so a wall whose sides both miss is skipped.
                double distanceToLine = pointOnLine.OnLineSegment(line.p1, line.p2) ? pointOnLine.GetDistanceTo(pointOfObject) : double.MaxValue;
                double distanceToOtherLine = pointOnOtherLine.OnLineSegment(otherLine.p1, otherLine.p2) ? pointOnOtherLine.GetDistanceTo(pointOfObject) : double.MaxValue;
                // Both sides farther than the search radius: the wall is ignored.
                if (distanceToOtherLine > val && distanceToLine > val)
                {
                    continue;
                }
                // From here, pointOnLine and distanceToLine hold the nearer side's foot and
                // distance.
                if (distanceToOtherLine < distanceToLine)
                {
                    pointOnLine = pointOnOtherLine;
                    distanceToLine = distanceToOtherLine;
                }
                bool isLowerLine = false;
                // Both sides and the cursor are rotated about line.p1 by minus the wall's angle so
                // the wall lies level; after that, the side with the smaller y at p1 is taken as
                // the lower one.
                Line2 lowerLine = new Line2(line);
                double slopeAngle = lowerLine.Angle;
                lowerLine.Rotate(line.p1, -slopeAngle);
                Line2 upperline = new Line2(otherLine);
                upperline.Rotate(line.p1, -slopeAngle);
                Vector2 pointofRotatedObject = new Vector2(pointOfObject);
                pointofRotatedObject.Rotate(line.p1, -slopeAngle);
                if (lowerLine.p1.y > upperline.p1.y)
                {
                    Line2 swapped = new Line2(lowerLine);
                    lowerLine = upperline;
                    upperline = swapped;
                }
                Vector2 pointOnLowerLine = lowerLine.PerpendicularPoint(pointofRotatedObject);
                Vector2 pointOnUpperLine = upperline.PerpendicularPoint(pointofRotatedObject);
                // IsLower is true when the cursor is nearer the lower side, which later picks the
                // direction the symbol faces; these distances are to the full lines, without the
                // segment check.
                if (pointOnLowerLine.GetDistanceTo(pointofRotatedObject) < pointOnUpperLine.GetDistanceTo(pointofRotatedObject))
                {
                    isLowerLine = true;
                }
                // The candidate's line is the first side if the chosen foot lies on it, otherwise
                // the second side.
                SnapCandidate pd = new SnapCandidate(pointOnLine.OnLineSegment(line.p1, line.p2) ? line : otherLine, isLowerLine, distanceToLine, pointOnLine);
                // Keeps at most the two nearest candidates, sorted so that pdlist[0] is the closest.
                if (pdlist.Count == 2)
                {
                    if (pdlist.Max((x) => x.Distance) > distanceToLine)
                    {
                        if (pdlist[0].Distance > distanceToLine)
                        {
                            pdlist[1] = pdlist[0];
                            pdlist[0] = pd;
                            continue;
                        }
                        else
                        {
                            pdlist[1] = pd;
                            continue;
                        }
                    }
                    continue;
                }
                if (pdlist.Count > 0 && pdlist[0].Distance > distanceToLine)
                {
                    pdlist.Insert(0, pd);
                    continue;
                }
                pdlist.Add(pd);
            }
            // pdlist[0] is the nearest, so this asks whether the nearest wall side is within 0.3.
            if (pdlist.Count > 0 && pdlist.Min((x) => x.Distance) <= tol)
            {
                foundSnap = true;
                SnapCandidate pd = pdlist[0];
                // The nearest side becomes the reference segment and is removed, leaving at most
                // the second nearest wall in pdlist.
                placeObjectResult.RefSeg = pd.Line;
                pdlist.RemoveAt(0);

                // Snap to origin line of contour.
                tool.CurrentPoint.x = pd.PerPoint.x;
                tool.CurrentPoint.y = pd.PerPoint.y;

                // The second wall only shifts the point when its side is not parallel to the
                // first, as at a corner.
                if (pdlist.Count > 0)
                {
                    SnapCandidate originPd2 = pdlist[0];
                    if (pdlist.Count > 1)
                    {
                        double minPdListDist = pdlist.Min((x) => x.Distance);
                        foreach (var pdl in pdlist)
                        {
                            if (Math.Abs(pdl.Distance - minPdListDist) < 0.00001)
                            {
                                originPd2 = pdl;
                            }
                        }
                    }
                    // Is not on the same "line".
                    if (!originPd2.Line.Slope.Equals(pd.Line.Slope))
                    {
                        // ep is the second side's endpoint nearer the snap point; dist is the snap
                        // point's distance from that side's line.
                        Vector2 ep = originPd2.Line.p1.GetDistanceTo(pd.PerPoint) > originPd2.Line.p2.GetDistanceTo(pd.PerPoint) ? originPd2.Line.p2 : originPd2.Line.p1;
                        double dist = originPd2.Line.PerpendicularPoint(pd.PerPoint).GetDistanceTo(pd.PerPoint);
                        // A slope above 1000 is treated as vertical, so x is pushed to half the
                        // width past ep on the cursor's side; otherwise y is. E.g. width 0.8, ep.x
                        // 5.0, point x 5.1: dist 0.1 < 0.4 gives x 5.4, and the second side
                        // becomes the reference.
                        if (originPd2.Line.Slope > 1000.0)
                        {
                            if (dist < boundingBoxObject.Width / 2.0)
                            {
                                tool.CurrentPoint.x = (tool.CurrentPoint.x > ep.x) ? (ep.x + boundingBoxObject.Width / 2.0) : (ep.x - boundingBoxObject.Width / 2.0);
                                placeObjectResult.RefSeg = originPd2.Line;
                            }
                        }
                        else if (dist < boundingBoxObject.Width / 2.0)
                        {
                            tool.CurrentPoint.y = (tool.CurrentPoint.y > ep.y) ? (ep.y + boundingBoxObject.Width / 2.0) : (ep.y - boundingBoxObject.Width / 2.0);
                            placeObjectResult.RefSeg = originPd2.Line;
                        }
                    }
                }

                // Determine deltaAngle.
                if (Torvolio.CyMath.Util.Abs(pd.Line.Slope) < 0.00001)
                {
                    // Line is horizontal.
                    if (pd.IsLower)
                    {
                        // Lower side: the center moves down by half the height and faces 0; upper
                        // side: it moves up and faces pi. E.g. a height of 0.6 moves it 0.3.
                        tool.CurrentPoint.y -= (boundingBoxObject.Height / 2.0);
                        angle = 0d;
                    }
                    else
                    {
                        angle = Math.PI;
                        tool.CurrentPoint.y += (boundingBoxObject.Height / 2.0);
                    }
                }
                else if (Torvolio.CyMath.Util.Abs(pd.Line.Slope) > 10000)
                {
                    // Line is vertical.
                    tool.CurrentPoint.x += (pd.IsLower) ? (boundingBoxObject.Height / 2.0) : (-boundingBoxObject.Height / 2.0);
                    // The lower side faces pi/2 and the upper 3pi/2, matching the x shift just
                    // above.
                    angle = (pd.IsLower) ? Math.PI / 2 : 3 * Math.PI / 2;
                }
                else
                {
                    // Line is diagonal.
                    Line2 l1 = new Line2(pd.Line.PerpendicularPoint(pointOfObject), pointOfObject);
                    // Diagonal walls start again from the original cursor point, so any corner
                    // shift made above is dropped. l1 runs from the wall foot to that point and is
                    // extended by half the height minus its length; e.g. a height of 0.6 and a
                    // cursor 0.1 from the wall give 0.2. The new center is l1.p2.
                    l1.Extend(0, (boundingBoxObject.Height / 2.0 - l1.Length));
                    tool.CurrentPoint.x = l1.p2.x;
                    tool.CurrentPoint.y = l1.p2.y;
                    // The angle follows the wall for the lower side and is turned by pi for the
                    // upper side.
                    angle = (pd.IsLower) ? pd.Line.Angle : pd.Line.Angle - Math.PI;
                }

                tol = TOL;
                tool.SuppressSnapping = true;
            }

            // Footprint at the current point, width by height centered on it and turned by the
            // final angle; the overlap test below uses it.
            Poly2 resultBox = new Rect2(new Vector2(tool.CurrentPoint.x - (boundingBoxObject.Width / 2.0), tool.CurrentPoint.y - (boundingBoxObject.Height / 2.0)), boundingBoxObject.Width, boundingBoxObject.Height).CreatePolygon();
            resultBox.Rotate(resultBox.GetCenter(), angle);
            PowerSymbol actualPowerObject = dragObject as PowerSymbol;
            // Stacking against other objects runs only for a PowerSymbol whose place settings
            // include SnapOnOther.
            if (actualPowerObject != null && actualPowerObject.PowerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.SnapOnOther))
            {
                foreach (ICollisionControlProvider otherObject in otherObjects)
                {
                    if (actualPowerObject == otherObject)
                    {
                        continue;
                    }
                    PowerSymbol otherPowerObject = otherObject as PowerSymbol;
                    // Power symbols not attached to a wall are passed over entirely, even when
                    // they overlap.
                    if (otherPowerObject != null && otherPowerObject.WallInfo == null)
                    {
                        continue;
                    }
                    // Overlap counts if the outlines cross or if either one has a point inside the
                    // other.
                    if (otherObject.Contour.IsIntersecting(resultBox) || otherObject.Contour.IsAnyPointInside(resultBox) || resultBox.IsAnyPointInside(otherObject.Contour))
                    {
                        // Any overlap switches snapping off; objects that are not power symbols
                        // stop there and the loop goes on.
                        tool.SuppressSnapping = true;
                        if (otherPowerObject == null)
                        {
                            continue;
                        }
                        else
                        {
                            // With no wall snap, the dragged symbol is placed along the line from
                            // the other symbol's wall foot to its position, extended by half of
                            // each symbol's height, and takes its rotation.
                            if (!foundSnap)
                            {
                                var transformationXByToolPoint = new Vector2(((BaseObject)otherPowerObject).Transformation.ExtractTranslate());
                                Line2 l1 = new Line2(otherPowerObject.WallInfo.Seg.PerpendicularPoint(transformationXByToolPoint), transformationXByToolPoint);
                                if (actualPowerObject == null)
                                {
                                    continue;
                                }
                                l1.Extend(0, (otherPowerObject.V2DObjects.GetBoundingBox().Height / 2.0));
                                l1.Extend(0, (actualPowerObject.V2DObjects.GetBoundingBox().Height / 2.0));
                                Vector2 p_opp2 = new Vector2(l1.p2);
                                tool.CurrentPoint.x = p_opp2.x;
                                tool.CurrentPoint.y = p_opp2.y;
                                Vector3 translate = new Vector3();
                                Vector3 scale = new Vector3();
                                Vector3 rotation = new Vector3();
                                Vector3 shear = new Vector3();
                                // Both decompositions write into the same vectors, so rotation
                                // ends up holding the other symbol's rotation; its negated z
                                // becomes the angle.
                                Matrix4.Decompose(actualPowerObject.Transformation.Matrix, translate, scale, rotation, shear);
                                Matrix4.Decompose(otherPowerObject.Transformation.Matrix, translate, scale, rotation, shear);
                                angle = -rotation.z;

                                foundSnap = true;
                                placeObjectResult.RefSymbol = otherPowerObject;
                                // Vertical marks the stacked case; Index is one past the other
                                // symbol's wall index, since WallInfo is known to be set here.
                                placeObjectResult.Vertical = true;
                                placeObjectResult.Index = (otherPowerObject.WallInfo != null) ? otherPowerObject.WallInfo.Index + 1 : 0;
                                // Only the first overlapping wall symbol is used.
                                break;
                            }
                            else
                            {
                                // Already snapped to a wall: the point goes back to where it was
                                // before this update. The loop keeps going, so the last
                                // overlapping wall symbol is the one recorded.
                                tool.CurrentPoint.CopyValuesFrom(currentPointBackUp);
                                placeObjectResult.RefSymbol = otherPowerObject;
                                placeObjectResult.Vertical = false;
                            }
                        }
                    }
                }
            }
            // No snap: the cursor is told the starting angle, negated for tools of another type,
            // and the angle is reset to 0 with no reference symbol.
            if (!foundSnap)
            {
                cb?.OnAngleChanged(0, (tool is PowerSymbolPlaceTool) ? angle2 : 0 - angle2);
                angle = 0.0;
                placeObjectResult.RefSymbol = null;
            }
            else
            {
                // After a snap, the cursor is told of the new angle only by this tool type and
                // only when the angle moved by more than 0.00001.
                if (tool is PowerSymbolPlaceTool && Math.Abs(angle - angle2) > 0.00001)
                {
                    cb?.OnAngleChanged(angle, -angle - angle2);
                }
            }
        }

        /// <summary>
        /// Builds one two-line contour per wall on every foil of the current story of the current
        /// building, using wall sides 0 and 2. Each foil must be a BFoil, or the cast throws
        /// InvalidCastException.
        /// </summary>
        internal static List<Torvolio.CyMath.Collections.Line2List> CollectWallLines(Document doc)
        {
            List<Torvolio.CyMath.Collections.Line2List> listWallcontours = new List<Torvolio.CyMath.Collections.Line2List>();
            BEnvironment bEnvironment = Torvolio.CaltaRa.AECManager.GetEnvironment(doc);
            List<BaseWall> wallList = new List<BaseWall>();
            foreach (IBaseObject foil in bEnvironment.CurrentBuilding.CurrentStory.Foils.BaseObjectList)
            {
                BFoil bFoil = (BFoil)foil;
                wallList.AddRange(doc.FindBaseObjectsByType<BaseWall>(false, bFoil));
            }
            foreach (BaseWall wall in wallList)
            {
                // Walls with an empty side 0 or side 2 are left out, so every contour has exactly
                // two lines.
                if (wall.WallSides[0].Segments.Count == 0 || wall.WallSides[2].Segments.Count == 0)
                {
                    continue;
                }
                Torvolio.CyMath.Collections.Line2List wallContour = new Torvolio.CyMath.Collections.Line2List();
                WallSegmentList wallSegment = wall.WallSides[0].Segments;
                WallSegmentList eqWallSegment = wall.WallSides[2].Segments;
                // The side's first segment is copied and the rest are merged into it, giving one
                // line per side; Tag is set to the wall only when there was more than one segment.
                Line2 seg = new Line2((Line2)wallSegment[0]);
                if (wallSegment.Count > 1)
                {
                    Torvolio.CyMath.Collections.Line2List seglist = new Torvolio.CyMath.Collections.Line2List();
                    for (int i = 1; i < wallSegment.Count; i++)
                    {
                        seglist.Add((Line2)wallSegment[i]);
                    }
                    seg.Merge(seglist, true);
                    seg.Tag = wall;
                }
                wallContour.Add(seg);
                // Side 2 is handled the same way and becomes contour[1], the other side
                // SnapToWalls reads.
                Line2 eqSeg = new Line2((Line2)eqWallSegment[0]);
                if (eqWallSegment.Count > 1)
                {
                    Torvolio.CyMath.Collections.Line2List eqSeglist = new Torvolio.CyMath.Collections.Line2List();
                    for (int i = 1; i < eqWallSegment.Count; i++)
                    {
                        eqSeglist.Add((Line2)eqWallSegment[i]);
                    }
                    eqSeg.Merge(eqSeglist, true);
                    eqSeg.Tag = wall;
                }
                wallContour.Add(eqSeg);
                listWallcontours.Add(wallContour);
            }
            return listWallcontours;
        }

        /// <summary>
        /// Only the object returned by the base method is flagged as placed.
        /// </summary>
        protected override BaseObject CloneDragObject()
        {
            BaseObject result = base.CloneDragObject();
            PowerSymbol powerSymbol = result as PowerSymbol;
            if (powerSymbol != null)
            {
                powerSymbol.IsPlaced = true;
            }
            return result;
        }

        /// <summary>
        /// One nearest-side result per wall: the side line, the foot of the perpendicular, the
        /// distance to that foot, and whether the cursor is nearer the lower side once the wall is
        /// levelled.
        /// </summary>
        internal class SnapCandidate
        {
            public Vector2 PerPoint { get; }
            internal Line2 Line { get; }
            internal bool IsLower { get; }
            internal double Distance { get; }

            internal SnapCandidate(Line2 line, bool isLower, double distance, Vector2 perPoint)
            {
                this.PerPoint = perPoint;
                this.Line = line;
                this.Distance = distance;
                this.IsLower = isLower;
            }
        }
    }

    /// <summary>
    /// Result of one SnapToWalls call: RefSeg is the wall side snapped to, RefSymbol the overlapped
    /// symbol, Vertical true when stacked against it, and Index that symbol's wall index plus one.
    /// </summary>
    internal class PlacementState
    {
        internal PowerSymbol RefSymbol { get; set; }
        internal Line2 RefSeg { get; set; }
        internal bool Vertical { get; set; }
        internal int Index { get; set; }
        internal PowerSymbolChangeReason ChangeReason { get; set; }
    }
}
