/*
 * Draws a wall's plan view and keeps its per-segment material, paneling and face-line lists in
 * step with its segments. Geometry is built first: BuildTopViewEdges turns the center line and
 * thickness into a four-corner outline, BuildTopViewEdgesIntersected copies it, and UpdateGeometry
 * copies that into innerPoly. ShowLayout draws the layer fills and uses Separator for the lines
 * between layers. DrawWallSides draws the faces, using ShowLine and Poly2Clipper to split faces
 * where cut polygons meet them. The list updaters and DrawWallSides share one indexing scheme:
 * entry 0 is for outside segments and entries 1 and up are for inside segments in order. The
 * material helpers keep Materials, TextureTransformList and visualizationMaterials aligned, and
 * RemoveUnusedMaterials remaps segment MatIDs after a removal.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Quantities;

using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;

using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CaltaRa.Elements
{
  public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider, IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable
  {
    /// <summary>
    /// Draws one separator line from current to next, leaving gaps where it runs through the cut
    /// polygons. Every edge of every cut polygon is intersected with the line. The hits are sorted
    /// by distance from current and paired as entry and exit points, and only the stretches outside
    /// the cuts are inserted.
    /// </summary>
    private void Separator(ViewMan2D v, Vector2 current, Vector2 next, LineProperties sep, Poly2List cuts)
    {
      Vector2List cutPoints = new Vector2List();
      Line2 line = new Line2(current, next);
      // add cutpoints
      foreach (Poly2 poly in cuts)
      {
        foreach (Line2 pLine in poly.GetEdges())
        {
          IntersectionResult result = pLine.Intersection(line);
          if (result.IsIntersecting)
          {
            // Both intersection parameters must lie in 0..1, so hits on the extension of either
            // segment are ignored.
            if (result.LambdaA >= 0.0 && result.LambdaA <= 1.0 && result.LambdaB >= 0.0 && result.LambdaB <= 1.0)
              cutPoints.Add(result.Intersection2);
          }
        }
      }
      // sort cutPoints
      cutPoints.Sort(new VectorDistanceComparer(line.p1));
      // remove cutPoints
      Vector2List removePoints = new Vector2List();
      // Where the line passes through a polygon corner, the two edges meeting there give the same
      // point twice. Both copies are dropped, so a corner touch is not counted as an entry or an
      // exit.
      for (int i = 0; i < cutPoints.Count - 1; i++)
      {
        if (cutPoints[i].NearEqual(cutPoints[i + 1]))
        {
          removePoints.Add(cutPoints[i]);
          removePoints.Add(cutPoints[i + 1]);
        }
      }
      foreach (Vector2 point in removePoints)
        cutPoints.Remove(point);
      // add lines
      Line2List lines = new Line2List();
      // With fewer than two hits left, the line is drawn whole. Example: on a 4-unit line with
      // hits at distances 1 and 2, the pieces 0–1 and 2–4 are drawn and the stretch 1–2 inside the
      // cut is skipped.
      if (cutPoints.Count < 2)
        lines.Add(line);
      else
      {
        // No leading piece is drawn when the line starts exactly on the first hit.
        if (!current.NearEqual(cutPoints[0]))
          lines.Add(new Line2(current, cutPoints[0]));
        // Pairs (1,2), (3,4) and so on are the stretches between leaving one cut and entering the
        // next.
        for (int i = 1; i < (cutPoints.Count - 1); i += 2)
        {
          lines.Add(new Line2(cutPoints[i], cutPoints[i + 1]));
        }
        if (!next.NearEqual(cutPoints[cutPoints.Count - 1]))
          lines.Add(new Line2(cutPoints[cutPoints.Count - 1], next));
      }
      // insert lines
      foreach (Line2 l in lines)
      {
        v.InsertLineSegment(
          this, l.p1, l.p2, sep,
          V2DObjectBehaviorFlags.ObofResponsibleForDrawing,
          20);
      }
    }

    /// <summary>
    /// Draws the wall's layer build-up as one polygon per layer, with separator lines between
    /// neighbouring layers. With no layout layers, only innerPoly is inserted, with empty line and
    /// fill properties. Nothing is drawn until topViewEdges exists.
    /// </summary>
    private void ShowLayout(ViewMan2D v, Poly2List cuts)
    {
      if (topViewEdges == null)
        return;

      BaseLayoutProperties layoutProps = this.LayoutProps;
      if (layoutProps != null && layoutProps.Layers.Count > 0)
      {
        Vector2 current, next;
        // Picks the reference face. Left uses corners 3→2 and any other location uses 0→1.
        // Following BuildTopViewEdges, both run from the center line's p1 end to its p2 end.
        if (layoutLocation == WallFaceLocation.Left)
        {
          current = new Vector2(topViewEdges[3]);
          next = new Vector2(topViewEdges[2]);
        }
        else
        {
          current = new Vector2(topViewEdges[0]);
          next = new Vector2(topViewEdges[1]);
        }
        // Every pass starts from the same reference face. The layer index i is what
        // MakeOffsetFromLayerOutofCenterLine receives to place each layer.
        for (int i = 0; i < layoutProps.Layers.Count; i++)
        {
          Vector2 c = new Vector2(current);
          Vector2 n = new Vector2(next);
          // Intersect lines for insert entire line segment on appropriate layer if possible
          Intersection2.LineIntersectionResult lir;
          // Moves c onto the p1 end edge (points 3–0), so the separator spans the full end-to-end
          // length. A four-point innerPoly supplies that edge, otherwise topViewEdgesIntersected
          // does. Without a hit, c stays at the face corner.
          if (innerPoly.PointCount == 4)
            lir = Intersection2.IntersectionTwoLines(current, next, innerPoly.Points[3], innerPoly.Points[0]);
          else
            lir = Intersection2.IntersectionTwoLines(current, next, topViewEdgesIntersected[3], topViewEdgesIntersected[0]);

          if (lir.Hit)
            c = lir.IntersectionPoint;
          // Same as above for the p2 end edge (points 1–2), which sets n.
          if (innerPoly.PointCount == 4)
            lir = Intersection2.IntersectionTwoLines(current, next, innerPoly.Points[1], innerPoly.Points[2]);
          else
            lir = Intersection2.IntersectionTwoLines(current, next, topViewEdgesIntersected[1], topViewEdgesIntersected[2]);

          if (lir.Hit)
            n = lir.IntersectionPoint;
          // A null layer polygon draws nothing for this layer, but its separator is still handled
          // below.
          Poly2 p2 = MakeOffsetFromLayerOutofCenterLine(i, current, next, layoutLocation);
          if (p2 != null)
          {
            Poly2List cutList = GetFinalSlices(p2);
            HatchFillProperties fill = null;
            // prop is used only when the layer is split into slices, and then the slices get no
            // outline.
            LineProperties prop = cutList?.Count > 0 ? LineProperties.Empty : LineProperties.Default;
            // Fill priority: a fill supplied by a top view comes first, then the fill of layer i's
            // material. In a top view, CreateCustomDrawProps may still change both prop and fill.
            if (v is ViewManTopView)
              fill = (v as ViewManTopView).GetFillProperties(this);
            if (fill == null)
              fill = layoutProps.Materials[i].FillStyle;
            if (v is ViewManTopView)
            {
              CreateCustomDrawProps(ref prop, ref fill);
            }
            // Rotates the hatch to the center-line angle so the pattern follows the wall
            // direction.
            fill.Rotation = centerLine.Angle;
            // Without slices, the whole layer polygon is drawn with the default outline, no fill
            // and no behaviour flags.
            if (cutList?.Count > 0)
            {
              foreach (Poly2 cl in cutList)
                v.InsertPoly2(this, cl, prop, fill, V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.ObofNoHighlighting);
            }
            else
              v.InsertPoly2(
                this, p2, LineProperties.Default, HatchFillProperties.Empty,
                V2DObjectBehaviorFlags.None);
          }
          // The line between layer i-1 and layer i uses the previous layer's Separator properties.
          // The first layer gets none, and a zero-length span is skipped.
          if (i > 0)
          {
            if (!Util.NearZero(c.GetDistanceTo(n)))
              Separator(v, c, n, layoutProps.Layers[i - 1].Separator, cuts);
          }
        }
      }
      else
        v.InsertPoly2(
          this, innerPoly, LineProperties.Empty, HatchFillProperties.Empty,
          V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.ObofNoHighlighting);
    }

    /// <summary>
    /// Returns true when some edge of some cut polygon lies along the segment (an Overlay
    /// intersection), meaning a cut touches this face along a line. j wraps to 0 so the closing
    /// edge is checked too. An empty cut list returns false.
    /// </summary>
    private bool ShowLine(WallSegment current, Poly2List cuts)
    {
      foreach (Poly2 p in cuts)
      {
        for (int i = 0; i < p.PointCount; i++)
        {
          int j = i + 1;
          if (j >= p.PointCount)
            j = 0;
          Intersection2.LineIntersectionResult lir = Intersection2.IntersectionTwoLines(p.Points[i], p.Points[j], current.p1, current.p2);
          if (lir.Hit && lir.Type == Intersection2.LineIntersectionType.Overlay)
            return true;
        }
      }
      return false;
    }

    /// <summary>
    /// Draws the segments of all four wall sides. The end faces (1 and 3) and every side when there
    /// are no cuts are drawn directly. On sides 0 and 2, segments touched by a cut are clipped, and
    /// the part of the cut inside the wall is outlined with reveal lines.
    /// </summary>
    private void DrawWallSides(ViewMan2D v, Poly2List cuts)
    {
      if (wallSides == null)
        return;

      BaseWallProperties props = Props;
      if (props == null)
        return;

      // counter indexes WallFaceLineProps. Outside segments use entry 0, and inside segments take
      // 1, 2, ... and stay on the last entry once the list runs out. Example: with three entries,
      // three inside segments get 1, 2, 2. With a single entry every segment uses 0.
      int counter = 1;
      if (props.WallFaceLineProps.Count == 1)
        counter = 0;

      for (int i = 0; i < 4; i++)
      {
        WallSide side = wallSides[i];

        foreach (WallSegment current in side.Segments)
        {
          // Segments shorter than 0.0001 are not drawn.
          if (!Util.NearZero(current.Length, 0.0001))
          {
            // Without bpk, no segment is highlightable. With bpk set, every segment except bpk
            // (compared by reference) can be highlighted.
            V2DObjectBehaviorFlags bof = V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.ObofNoHighlighting | V2DObjectBehaviorFlags.ObofIgnoreDirection;
            if (bpk != null)
            {
              bof = V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.ObofIgnoreDirection | V2DObjectBehaviorFlags.None;
              if (object.ReferenceEquals(current, bpk))
                bof = V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.ObofNoHighlighting | V2DObjectBehaviorFlags.ObofIgnoreDirection;
            }
            // skip this when of wall lateral faces 2 and 4 -- are possibly not needed
            if (i == 1 || i == 3 || cuts.Count == 0)
            {
              if (Util.NearZero(current.p1.GetDistanceTo(current.p2)))
                continue;

              // A BaseBearer takes the entry matching the side index when one exists.
              if (this is BaseBearer && i < props.WallFaceLineProps.Count)
              {
                v.InsertLineSegment(this, current.p1, current.p2, props.WallFaceLineProps[i], bof);
              }
              else
              {
                // End faces and outside segments use entry 0. Other segments consume the running
                // counter.
                if (i == 1 || i == 3 || current.IsInside == false)
                {
                  v.InsertLineSegment(
                    this, current.p1, current.p2, props.WallFaceLineProps[0], bof);
                }
                else
                {
                  v.InsertLineSegment(this, current.p1, current.p2, props.WallFaceLineProps[counter], bof);
                  if (counter + 1 < props.WallFaceLineProps.Count)
                    counter++;
                }
              }
            }
            else
            {
              // CUTS -----------------------------------------------------
              if (!ShowLine(current, cuts))
              {
                if (!Util.NearZero(current.p1.GetDistanceTo(current.p2)))
                {
                  if (current.IsInside == false)
                  {
                    v.InsertLineSegment(
                      this, current.p1, current.p2, props.WallFaceLineProps[0], bof);
                  }
                  else
                  {
                    v.InsertLineSegment(
                      this, current.p1, current.p2, props.WallFaceLineProps[counter], bof);
                    if (counter + 1 < props.WallFaceLineProps.Count)
                      counter++;
                  }
                }
              }
              else
              {
                // The segment is touched by a cut, so a quadrilateral across the wall is built
                // from p1, p2 and two far points. At a side's first or last segment, the far
                // points come from the opposite side's ends (side 0 uses side 2, side 2 uses side
                // 0). Elsewhere, the point is offset by Thickness along perp.
                Vector2 perp = current.p2.SubtractNormalized(current.p1).Perpendiculared();
                Poly2 enclosedPoly = new Poly2();
                enclosedPoly.Points.Add(current.p1);
                enclosedPoly.Points.Add(current.p2);
                // The points are added as p1, p2, the far point at the p2 end, then the far point
                // at the p1 end. This keeps the quadrilateral's outline in order. If the opposite
                // side has no segments, that point is left out.
                if (current == side.LastSegment)
                {
                  if (i == 0 && wallSides[2].Segments.Count > 0)
                    enclosedPoly.Points.Add(wallSides[2].FirstSegment.p1);
                  else if (wallSides[0].Segments.Count > 0)
                    enclosedPoly.Points.Add(wallSides[0].FirstSegment.p1);
                }
                else
                  enclosedPoly.Points.Add(current.p2.AddedToPoint(Thickness, perp));

                if (current == side.FirstSegment)
                {
                  if (i == 0 && wallSides[2].Segments.Count > 0)
                  {
                    enclosedPoly.Points.Add(wallSides[2].LastSegment.p2);
                  }
                  else if (wallSides[0].Segments.Count > 0)
                  {
                    enclosedPoly.Points.Add(wallSides[0].LastSegment.p2);
                  }
                }
                else
                  enclosedPoly.Points.Add(current.p1.AddedToPoint(Thickness, perp));

                // Selects the opposite face edge of topViewEdgesIntersected, 2–3 for side 0 and
                // 0–1 for side 2. The reveal walk below stops when it reaches that edge.
                int idx1 = 0;
                int idx2 = 1;
                if (i == 0)
                {
                  idx1 = 2;
                  idx2 = 3;
                }

                // Each resulting polygon is the part of a cut that lies inside this segment's
                // strip of the wall.
                Poly2List intersectionResult = Poly2Clipper.Clip(
                  Poly2Clipper.OperationType.ctIntersection, new Poly2Ex(enclosedPoly), cuts);
                if (intersectionResult != null && intersectionResult.Count > 0)
                {
                  foreach (Poly2 p in intersectionResult)
                  {
                    if (p.IsValid)
                    {
                      p.RemoveUnnecessaryPoints();

                      if (p.PointCount >= 3)
                      {
                        // Finds the first edge of the clipped piece lying on the current segment
                        // and draws it as wall face. s records the index just after that edge. A
                        // zero-length edge ends the search without drawing.
                        int s = 0;
                        int i2 = 0;
                        for (int j = 0; j < p.PointCount; j++)
                        {
                          i2 = j + 1;
                          if (i2 >= p.PointCount)
                            i2 = 0;

                          // start and end -> search for lines which are on current                                
                          if (p.Points[j].OnLineSegment(current.p1, current.p2) && p.Points[i2].OnLineSegment(current.p1, current.p2))
                          {
                            s = i2;
                            if (current.IsInside == false)
                            {
                              if (Util.NearZero(p.Points[j].GetDistanceTo(p.Points[i2])))
                                break;

                              v.InsertLineSegment(
                                this, p.Points[j], p.Points[i2], props.WallFaceLineProps[0], bof);
                            }
                            else
                            {
                              if (Util.NearZero(p.Points[j].GetDistanceTo(p.Points[i2])))
                                break;

                              v.InsertLineSegment(
                                this, p.Points[j], p.Points[i2], props.WallFaceLineProps[counter], bof);
                            }
                            break;
                          }
                        }
                        // If that face edge ends at the segment's p2, no reveal lines are drawn
                        // for this piece.
                        if (p.Points[i2].NearEqual(current.p2))
                          continue;
                        // now draw the missing lines
                        do
                        {
                          // Walks around the piece from i2, drawing each non-zero edge with
                          // RevealLineProps. The walk stops on reaching the opposite face,
                          // reaching the segment's p1, or returning to s.
                          int i3 = i2 + 1;
                          if (i3 >= p.PointCount)
                            i3 = 0;
                          // Stops before drawing an edge from p2 to the opposite face, since that
                          // edge is the wall end, not a reveal.
                          if (p.Points[i2].NearEqual(current.p2) && p.Points[i3].OnLineSegment(topViewEdgesIntersected[idx1], topViewEdgesIntersected[idx2]))
                            break;
                          if (!Util.NearZero(p.Points[i2].GetDistanceTo(p.Points[i3])))
                            v.InsertLineSegment(
                              this, p.Points[i2], p.Points[i3], props.RevealLineProps, V2DObjectBehaviorFlags.ObofResponsibleForDrawing | V2DObjectBehaviorFlags.None);
                          if (p.Points[i3].OnLineSegment(topViewEdgesIntersected[idx1], topViewEdgesIntersected[idx2]) || p.Points[i3].NearEqual(current.p1))
                            break;
                          i2++;
                          if (i2 >= p.PointCount)
                            i2 = 0;
                        }
                        while (i2 != s);
                      }
                    }
                  }
                  // The counter advances once per clipped segment, however many pieces the clip
                  // produced.
                  if (counter + 1 < props.WallFaceLineProps.Count)
                    counter++;
                }
              }
            }
          }
        }
      }
    }

    private void DrawMiddleWallSegment(ViewMan2D v)
    {
      if (wallSideNumInput == WallSideNumInput.None)
        return;

      var prop = new LineProperties();
      prop.LineColor = Color.Red;
      prop.PenStyle = PenStyle.Solid;
      prop.Width = 4;
      Vector3 start = new Vector3(centerLine.p1);
      Vector3 end = new Vector3(centerLine.p2);
      if (wallSideNumInput == WallSideNumInput.Left)
      {
        // Left runs along side 2 from its last segment's end to its first segment's start. Right
        // runs along side 0 from its first start to its last end. Both need the side to have at
        // least one segment.
        start = new Vector3(wallSides[2].Segments[wallSides[2].Segments.Count - 1].p2);
        end = new Vector3(wallSides[2].Segments[0].p1);
      }
      else if (wallSideNumInput == WallSideNumInput.Right)
      {
        start = new Vector3(wallSides[0].Segments[0].p1);
        end = new Vector3(wallSides[0].Segments[wallSides[0].Segments.Count - 1].p2);
      }
      v.InsertLineSegment(this, start, end, prop, V2DObjectBehaviorFlags.ObofResponsibleForDrawing);
      // Width 0 for the arrowhead's outline, which is filled by the solid hatch.
      prop.Width = 0;
      var hatch = new HatchFillProperties();
      hatch.FillStyle = FillStyle.Solid;
      hatch.FillColor = Color.Red;
      var triangle = new Poly2();
      Vector2 mittelpunkt = new Vector2(start.MidPoint(end));
      Vector2 richtung = new Vector2(direction);
      triangle.Points.Add(mittelpunkt);
      Vector2 to = mittelpunkt.AddedToPoint(0.2, richtung.Inverted());
      triangle.Points.Add(to.AddedToPoint(0.1, richtung.Perpendiculared()));
      triangle.Points.Add(to.AddedToPoint(0.1, richtung.PerpendicularedRight()));
      triangle.Closed = true;
      v.InsertPoly2(this, triangle, prop, hatch, V2DObjectBehaviorFlags.ObofResponsibleForDrawing);
    }

    /// <summary>
    /// Assigns each segment its paneling thickness using the same scheme as the face lines: entry 0
    /// for outside segments and 1, 2, ... for inside segments. The list grows by repeating its last
    /// value and is then trimmed to exactly counter entries. Example: three inside segments leave
    /// four entries. The list must start non-empty.
    /// </summary>
    private void UpdatePanelingThicknessList(BaseWallProperties wallProps)
    {
      // first set visu data
      int counter = 1;
      foreach (WallSide side in this.wallSides)
      {
        foreach (WallSegment seg in side.Segments)
        {
          if (seg.IsInside)
          {
            while (wallProps.PanelingThickness.Count <= counter)
              wallProps.PanelingThickness.Add(wallProps.PanelingThickness[wallProps.PanelingThickness.Count - 1]);
            seg.PanelingThickness = (double)wallProps.PanelingThickness[counter];
            counter++;
          }
          else
            seg.PanelingThickness = (double)wallProps.PanelingThickness[0];
        }
      }
      // remove rest
      while (wallProps.PanelingThickness.Count > counter)
        wallProps.PanelingThickness.RemoveAt(wallProps.PanelingThickness.Count - 1);

    }

    /// <summary>
    /// Resizes WallFaceLineProps to one entry for outside segments plus one per inside segment. New
    /// entries copy the current last entry, and surplus entries are disposed before they are
    /// removed.
    /// </summary>
    private void UpdateWallFaceLineProps(BaseWallProperties wallProps)
    {
      // first set visu data
      int counter = 1;
      foreach (WallSide side in this.wallSides)
      {
        foreach (WallSegment seg in side.Segments)
        {
          if (seg.IsInside)
          {
            while (wallProps.WallFaceLineProps.Count <= counter)
              wallProps.WallFaceLineProps.Add(new LineProperties(wallProps.WallFaceLineProps[wallProps.WallFaceLineProps.Count - 1]));
            counter++;
          }
        }
      }
      // remove rest
      while (wallProps.WallFaceLineProps.Count > counter)
      {
        wallProps.WallFaceLineProps[wallProps.WallFaceLineProps.Count - 1].Dispose();
        wallProps.WallFaceLineProps.RemoveAt(wallProps.WallFaceLineProps.Count - 1);
      }
    }

    /// <summary>
    /// Dient zum Sammeln der benutzten Segmentmaterial IDs
    /// </summary>
    private void CollectMaterialIDs()
    {
      // Rebuilt from scratch each time. Each inside segment whose MatID is above lateralMatID is
      // added under its side's Location.
      segmentMatIDs.Clear();
      foreach (WallSide wallSide in wallSides)
      {
        foreach (WallSegment segment in wallSide.Segments)
        {
          if (segment.IsInside && segment.MatID > lateralMatID)
          {
            segmentMatIDs.Add(wallSide.Location, segment.MatID);
          }
        }
      }
    }

    /// <summary>
    /// nur die im Inneren Genutzten Materialien im Performanten Array
    /// </summary>
    private void CollectStackMaterialIDs()
    {
      // bpe is reused across calls and ends up holding each MatID above lateralMatID once, in
      // first-seen order. Only sides 0 and 2 are read.
      if (bpe == null)
        bpe = new ArrayList();
      else
        bpe.Clear();

      foreach (WallSegment segment in wallSides[0].Segments)
        if(segment.MatID > lateralMatID)
          if(!bpe.Contains(segment.MatID))
            bpe.Add(segment.MatID);

      foreach (WallSegment segment in wallSides[2].Segments)
        if (segment.MatID > lateralMatID)
          if (!bpe.Contains(segment.MatID))
            bpe.Add(segment.MatID);
    }

    /// <summary>
    /// The order matters. The intersected outline is built from topViewEdges, and innerPoly is
    /// finally set from the intersected outline, replacing the copy BuildTopViewEdges made.
    /// </summary>
    protected void UpdateGeometry()
    {
      BuildTopViewEdges();
      BuildTopViewEdgesIntersected();
      innerPoly.CopyValuesFrom(topViewEdgesIntersected);
    }

    /// <summary>
    /// Builds the outline's corners: [0] p1 and [1] p2 offset by half the thickness along
    /// PerpendicularedRight, then [2] p2 and [3] p1 along Perpendiculared. So 0–1 and 2–3 are the
    /// long faces and 1–2 and 3–0 are the ends. Example: thickness 0.24 puts each corner 0.12 from
    /// the center line.
    /// </summary>
    protected virtual void BuildTopViewEdges()
    {
      if (topViewEdges == null)
        topViewEdges = new CyMath.Geo2D.Poly2();
      else
        topViewEdges.Points.Clear();
      // direction is kept in a field; DrawMiddleWallSegment uses it to orient its arrowhead.
      direction = this.centerLine.p2 - this.centerLine.p1;
      direction.Normalize();
      var wallProps = Props;
      if (wallProps != null)
      {
        double thickness = wallProps.Thickness;
        var perpendicular = new Vector2(direction);
        var centerLineP1 = new Vector2(centerLine.p1);
        var centerLineP2 = new Vector2(centerLine.p2);
        Vector2 vector;
        vector = centerLineP1.AddedToPoint(0.5 * thickness, perpendicular.PerpendicularedRight());
        topViewEdges.Points.Add(new CyMath.Vector2(vector.x, vector.y));
        vector = centerLineP2.AddedToPoint(0.5 * thickness, perpendicular.PerpendicularedRight());
        topViewEdges.Points.Add(new CyMath.Vector2(vector.x, vector.y));
        vector = centerLineP2.AddedToPoint(0.5 * thickness, perpendicular.Perpendiculared());
        topViewEdges.Points.Add(new CyMath.Vector2(vector.x, vector.y));
        vector = centerLineP1.AddedToPoint(0.5 * thickness, perpendicular.Perpendiculared());
        topViewEdges.Points.Add(new CyMath.Vector2(vector.x, vector.y));
        topViewEdges.Closed = true;
      }

      // build inner poly
      if (innerPoly == null)
        innerPoly = new Poly2();
      innerPoly.CopyValuesFrom(topViewEdges);
      innerPoly.Closed = true;
    }

    protected virtual void BuildTopViewEdgesIntersected()
    {
      if (topViewEdges == null)
        return;

      if (topViewEdgesIntersected == null)
        topViewEdgesIntersected = new CyMath.Geo2D.Poly2();
      else
        topViewEdgesIntersected.Points.Clear();

      // The base version is a plain copy of topViewEdges. Overrides can produce a different
      // outline that drawing and the reveal walk then use.
      topViewEdgesIntersected.CopyValuesFrom(topViewEdges);
    }

    /// <summary>
    /// Lets WallSideArray.Update rebuild the four sides. It then links each side's first segment to
    /// the next side's first segment in a ring. Example: i = 3 gives next = 0. Each side needs at
    /// least one segment after Update.
    /// </summary>
    protected virtual void BuildWallSides()
    {
      if (topViewEdges == null)
        return;

      if (wallSides == null)
        wallSides = new WallSideArray();

      wallSides.Update(this);
      for (int i = 0; i < 4; i++)
      {
        int next = (i + 1) % 4;
        wallSides[i].Segments[0].Next = wallSides[next].Segments[0];
        wallSides[next].Segments[0].Previous = wallSides[i].Segments[0];
      }
    }

    /// <summary>
    /// Appends a copy of newMat with its own cloned visual material and a reset visual index, and
    /// returns the new material's index. A copy of the last texture transform is appended too, so
    /// TextureTransformList grows with Materials. That list must not be empty.
    /// </summary>
    private int CreateMaterialCopyWithNewMaterialIndex(BaseWallProperties wallProps, AECMaterial newMat)
    {
      if (newMat == null)
        throw new PrilaZo.BaseArgumentNullException("newMat");

      var newMat2 = new AECMaterial(newMat);
      newMat2.CloneVisuMaterial();
      newMat2.ResetVisuMaterialIndex();
      int nr = wallProps.Materials.Add(newMat2);
      wallProps.Materials.UpdateVisuMaterials(visualizationMaterials);
      wallProps.TextureTransformList.Add(new Transform3D(wallProps.TextureTransformList[wallProps.TextureTransformList.Count - 1]));
      return nr;
    }

    /// <summary>
    /// Removes mat and its texture transform at the same index. It also removes the matching visual
    /// material, by its visual index if one is set, otherwise at the same position. An unknown
    /// material is ignored.
    /// </summary>
    private void RemoveMaterialCopyWithNewMaterialIndex(BaseWallProperties wallProps, IAECMaterial mat)
    {
      int index = wallProps.Materials.IndexOf(mat);
      if (index < 0 || index >= wallProps.Materials.Count)
        return;
      int visuIndex = wallProps.Materials[index].VisuMaterialIndex;

      wallProps.Materials.RemoveAt(index);
      if (index < wallProps.TextureTransformList.Count)
        wallProps.TextureTransformList.RemoveAt(index);

      if (visuIndex >= 0)
      {
        visualizationMaterials.RemoveAt(visuIndex);
      }
      else if (index < visualizationMaterials.Count)
      {
        visualizationMaterials.RemoveAt(index);
      }
      // Materials after the removed index have shifted, so their visual indices are reset before
      // UpdateVisuMaterials runs.
      for (int i = index; i < wallProps.Materials.Count; i++)
      {
        wallProps.Materials[i].ResetVisuMaterialIndex();
      }
      wallProps.Materials.UpdateVisuMaterials(visualizationMaterials);
    }

    /// <summary>
    /// Removes materials at index 3 and above that no segment uses and remaps the remaining
    /// segments' MatIDs. Example: materials [0,1,2,A,B,C] with segments on 3 and 5 drops B. C then
    /// moves to 4, and its segment gets MatID 4.
    /// </summary>
    private void RemoveUnusedMaterials(BaseWallProperties wallProps)
    {
      ArrayList usedIndices = new ArrayList(4);
      foreach (WallSide wallSide in wallSides)
      {
        foreach (WallSegment segment in wallSide.Segments)
        {
          if (segment.MatID > lateralMatID)
            usedIndices.Add(segment.MatID);
        }
      }
      AECMaterialList unusedMaterials = null;
      // Entries 0 to 2 are never removed here, whether used or not.
      for (int i = 3; i < wallProps.Materials.Count; i++)
      {
        if (!usedIndices.Contains(i))
        {
          if (unusedMaterials == null)
            unusedMaterials = new AECMaterialList(Util.Min(wallProps.Materials.Count - 3, 1));
          unusedMaterials.Add(wallProps.Materials[i]);
        }
      }
      if (unusedMaterials != null && unusedMaterials.Count > 0)
      {
        WallSegmentList inUseSegments = (usedIndices.Count > 0) ?
          new WallSegmentList(usedIndices.Count) : null;
        if(inUseSegments != null)
        {
          // fill list of segments with inUseSegments
          foreach (WallSide wallSide in wallSides)
          {
            foreach (WallSegment segment in wallSide.Segments)
            {
              // Only inside segments are remapped. Each remembers its material object in Tag,
              // because removal shifts indices. Tag is null when MatID is not above lateralMatID
              // or is out of range.
              if (segment.IsInside)
              {
                // convert index to AECMaterial directly
                // AECMaterials will be replaced afterwards
                if (segment.MatID > lateralMatID &&
                    segment.MatID < wallProps.Materials.Count)
                  segment.Tag = wallProps.Materials[segment.MatID];
                else
                  segment.Tag = null;
                inUseSegments.Add(segment);
              }
            }
          }
        }
        // remove not used Materials
        foreach (IAECMaterial aecMat in unusedMaterials)
          RemoveMaterialCopyWithNewMaterialIndex(wallProps, aecMat);

        // adjust segment.MatID again
        if(inUseSegments != null)
        {
          foreach (WallSegment segment in inUseSegments)
          {
            // The new MatID is the material's new position. If that is missing or out of range,
            // the last material is used.
            IAECMaterial aecMat = segment.Tag as IAECMaterial;
            if (aecMat != null)
              segment.MatID = wallProps.Materials.IndexOf(aecMat);
            // additional check
            if (segment.MatID <= lateralMatID ||
                segment.MatID >= wallProps.Materials.Count)
              segment.MatID = wallProps.Materials.Count - 1;
          }
        }
      }
    }

    /// <summary>
    /// Copies orgMaterial into the visual material behind matID. The target is the entry in
    /// visualizationMaterials when a visual index is set, otherwise the material's own
    /// VisuMaterial. copyAll copies everything through CopyFrom; otherwise only the base texture
    /// and normal map are copied. The transform slot follows the same choice of index.
    /// </summary>
    private void CopyMaterialCopyValues(IMaterial orgMaterial, bool copyAll, int matID, Transform3D txTransform)
    {
      BaseWallProperties wallPropsLocal = this.Props;
      if(wallPropsLocal == null || matID < 0 || matID >= wallPropsLocal.Materials.Count)
        return;
      int index = wallPropsLocal.Materials[matID].VisuMaterialIndex;
      IMaterial visuMaterial;
      if (index >= 0)
        visuMaterial = this.visualizationMaterials[index] as IMaterial;
      else
        visuMaterial = wallPropsLocal.Materials[matID].VisuMaterial;
      if (visuMaterial == null)
        return;
      if (copyAll)
      {
        visuMaterial.CopyFrom(orgMaterial, false);
      }
      else
      {
        visuMaterial.BaseTexture = orgMaterial.BaseTexture;
        visuMaterial.NormalMap = orgMaterial.NormalMap;
      }
      if (txTransform != null)
      {
        if (index >= 0)
          wallPropsLocal.TextureTransformList[index].CopyValuesFrom(txTransform);
        else
          wallPropsLocal.TextureTransformList[matID].CopyValuesFrom(txTransform);
      }
    }

    /// <summary>
    /// Copies one texture transform from orgWall at the same matID. Nothing happens unless both
    /// walls have properties and both lists contain that index.
    /// </summary>
    private void CopySingleMaterialTransform(BaseWall orgWall, int matID)
    {
      BaseWallProperties wallPropsOrg = orgWall.Props;
      BaseWallProperties wallPropsLocal = this.Props;
      if (wallPropsOrg == null || wallPropsLocal == null || matID < 0 ||
          matID >= wallPropsOrg.TextureTransformList.Count || matID >= wallPropsLocal.TextureTransformList.Count)
        return;
      wallPropsLocal.TextureTransformList[matID].CopyValuesFrom(wallPropsOrg.TextureTransformList[matID]);
    }
  }
}
