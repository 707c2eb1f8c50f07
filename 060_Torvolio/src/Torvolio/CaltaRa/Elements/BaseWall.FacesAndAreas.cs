/*
 * Handles a wall's faces and areas. It works out which side face and side segment a pick in a 2D
 * or 3D view landed on, and builds a six-sided cursor box around a line. It also finds walls on
 * the story above or below, recomputes Length from the ends of the side segments, and pulls side
 * and segment face polygons and their areas out of the built solids. The rest toggles layer
 * visibility and rebuilds the solid when story levels or heights change. The face queries call
 * Rebuild when no solids exist and fill the solidFacePolys cache only while it is empty. Code here
 * reads wallSides[0] as the right side, wallSides[2] as the left side, and sides 3 and 1 as the
 * start and end caps. Points 0–1 of topViewEdgesIntersected form the right edge and points 2–3 the
 * left edge.
 */
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Quantities;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu.Public;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Torvolio.CaltaRa.Elements
{
  public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider, IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable
  {
    /// <summary>
    /// Null args or reset puts selectedWallFace back to Top and clears bpk; otherwise the pick is only handled
    /// when this wall is the picked object.
    /// </summary>
    internal void UpdatePickedFace( SelectObjectEventArgs args, bool reset )
    {
      // Any later pick state is rebuilt from scratch, so a reset also forgets the segment chosen
      // by the last pick.
      if( args == null || reset )
      {
        selectedWallFace = WallFaceLocation.Top;
        bpk = null;
        return;
      }

      BaseObject pickedObject = args.BaseObject;
      if( pickedObject == null || this != pickedObject )
        return;

      // In plan, the face is picked by comparing the distance from the pick to the right edge with
      // the distance to the left edge. The left edge runs from point 2 to point 3 with its z
      // values swapped, following the reversed direction of that side.
      if( args.ViewMap is ViewMap2D )
      {
        Vector2 pickPoint = new Vector2( args.BangPoint );
        Line3 rightEdge = new Line3( topViewEdgesIntersected[0].x,
                                      topViewEdgesIntersected[0].y,
                                      centerLine.p1.z,
                                      topViewEdgesIntersected[1].x,
                                      topViewEdgesIntersected[1].y,
                                      centerLine.p2.z );
        Line3 leftEdge = new Line3( topViewEdgesIntersected[2].x,
                                      topViewEdgesIntersected[2].y,
                                      centerLine.p2.z,
                                      topViewEdgesIntersected[3].x,
                                      topViewEdgesIntersected[3].y,
                                      centerLine.p1.z );
        double rightDistance = rightEdge.GetDistanceTo( args.BangPoint );
        double leftDistance = leftEdge.GetDistanceTo( args.BangPoint );
        // Left is the default, so a tie goes to the left face. With both distances at 5,
        // rightDistance < leftDistance is false and Left stays.
        selectedWallFace = WallFaceLocation.Left;
        WallSideType sideType = WallSideType.Left;
        if( rightDistance < leftDistance )
        {
          selectedWallFace = WallFaceLocation.Right;
          sideType = WallSideType.Right;
        }

        // bpk is set only when a segment contains the foot of the perpendicular from the pick. If
        // none does, bpk keeps whatever value it had before.
        foreach( WallSegment segment in wallSides[sideType].Segments )
        {
          // Segments shorter than 0.00001 are treated as degenerate and skipped before the
          // perpendicular test.
          if( segment.Length < 0.00001 )
            continue;
          // The pick belongs to a segment when its perpendicular projection onto the segment's
          // line falls between p1 and p2. The first such segment in list order wins.
          if( segment.PerpendicularPoint( pickPoint ).
            OnLineSegment( segment.p1, segment.p2 ) )
          {
            bpk = segment;
            break;
          }
        }
        return;
      }

      // In 3D, each side face is rebuilt as a vertical quad from lowerLevel to upperLevel over its
      // top-view edge, and the view ray is cut against the planes of both quads.
      ViewMap3D view3D = args.ViewMap as ViewMap3D;
      if( view3D != null )
      {
        Poly3 rightFace = new Poly3();
        rightFace.Points.Add( new Vector3( topViewEdgesIntersected[0].x, topViewEdgesIntersected[0].y, lowerLevel ) );
        rightFace.Points.Add( new Vector3( topViewEdgesIntersected[1].x, topViewEdgesIntersected[1].y, lowerLevel ) );
        rightFace.Points.Add( new Vector3( topViewEdgesIntersected[1].x, topViewEdgesIntersected[1].y, upperLevel ) );
        rightFace.Points.Add( new Vector3( topViewEdgesIntersected[0].x, topViewEdgesIntersected[0].y, upperLevel ) );
        Poly3 leftFace = new Poly3();
        leftFace.Points.Add( new Vector3( topViewEdgesIntersected[2].x, topViewEdgesIntersected[2].y, lowerLevel ) );
        leftFace.Points.Add( new Vector3( topViewEdgesIntersected[3].x, topViewEdgesIntersected[3].y, lowerLevel ) );
        leftFace.Points.Add( new Vector3( topViewEdgesIntersected[3].x, topViewEdgesIntersected[3].y, upperLevel ) );
        leftFace.Points.Add( new Vector3( topViewEdgesIntersected[2].x, topViewEdgesIntersected[2].y, upperLevel ) );
        Ray viewRay = view3D.GetViewRay( args.BangPoint );
        Plane rightPlane = new Plane( rightFace );
        Plane leftPlane = new Plane( leftFace );
        // The planes are unbounded, so a hit may lie outside the quad itself. The segment test
        // further down is what ties the hit back to the actual wall side.
        IntersectionResult rightHit = rightPlane.Intersection( viewRay );
        IntersectionResult leftHit = leftPlane.Intersection( viewRay );
        // Nothing changes unless the ray meets the right plane. When only the left plane is hit,
        // selectedWallFace and bpk stay as they were.
        if( rightHit.IsIntersecting )
        {
          double rightHitDistance = viewRay.origin.GetDistanceTo( rightHit.Intersection3 );
          // Seeding the left distance with the right distance makes a missed left plane count as a
          // tie, and the <= test then picks the right face.
          double leftHitDistance = rightHitDistance;
          if( leftHit.IsIntersecting )
          {
            leftHitDistance = viewRay.origin.GetDistanceTo( leftHit.Intersection3 );
          }
          // The nearer plane hit along the ray is the visible face. For example, right at 1200 and
          // left at 1400 selects Right.
          if( rightHitDistance <= leftHitDistance )
          {
            selectedWallFace = WallFaceLocation.Right;
            // The 3D hit is dropped to XY and must lie on a segment of that side. If it lies on
            // none, selectedWallFace is set but bpk is left unchanged.
            Vector2 hitPoint = new Vector2( rightHit.Intersection3 );
            foreach( WallSegment segment in wallSides[0].Segments )
            {
              if( hitPoint.OnLineSegment( segment.p1, segment.p2 ) )
              {
                bpk = segment;
                return;
              }
            }
          }
          else
          {
            selectedWallFace = WallFaceLocation.Left;
            Vector2 hitPoint = new Vector2( leftHit.Intersection3 );
            foreach( WallSegment segment in wallSides[2].Segments )
            {
              if( hitPoint.OnLineSegment( segment.p1, segment.p2 ) )
              {
                bpk = segment;
                return;
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Returns false, and adds nothing to visObject, when either argument is null or geoData is not
    /// a Line3. Otherwise the box spans LowerLevel to UpperLevel around the line.
    /// </summary>
    public bool AddCursor3D( IGeo3D geoData,
                            IGeometryNode visObject )
    {
      if( geoData == null || visObject == null )
        return false;

      Line3 line = geoData as Line3;
      if( line == null )
        return false;

      // The side offset is halfThickness, half of the thickness. With Thickness 200, each
      // side sits 100 from the line, so the cursor box is 200 wide, the full wall thickness.
      double halfThickness = this.Thickness / 2;
      double baseLevel = this.LowerLevel;
      double height = this.UpperLevel - this.LowerLevel;
      // The unit direction of the line in plan gives the two side normals that the corners are
      // pushed along.
      Vector2 direction =
        new Vector2( line.p2 - line.p1 ).Normalized();
      // Every vertex gets texture coordinate (0,0), so the cursor carries no texture mapping.
      Vector2 texCoord = new Vector2();
      Vector2 start = new Vector2( line.p1 );
      Vector2 end = new Vector2( line.p2 );
      Vector2 leftNormal = direction.Perpendiculared();
      Vector2 rightNormal = direction.PerpendicularedRight();
      Vector2 startRight = start.AddedToPoint( halfThickness, rightNormal );
      Vector2 endRight = end.AddedToPoint( halfThickness, rightNormal );
      Vector2 endLeft = end.AddedToPoint( halfThickness, leftNormal );
      Vector2 startLeft = start.AddedToPoint( halfThickness, leftNormal );
      // Each run of four AddVertex calls ending in AddFace is one quad. The order is right side,
      // end cap, left side, start cap, bottom, then top.
      visObject.AddVertex( startRight.x, startRight.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( endRight.x, endRight.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( endRight.x, endRight.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddVertex( startRight.x, startRight.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddFace();
      visObject.AddVertex( endRight.x, endRight.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( endLeft.x, endLeft.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( endLeft.x, endLeft.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddVertex( endRight.x, endRight.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddFace();
      visObject.AddVertex( endLeft.x, endLeft.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( startLeft.x, startLeft.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( startLeft.x, startLeft.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddVertex( endLeft.x, endLeft.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddFace();
      visObject.AddVertex( startLeft.x, startLeft.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( startRight.x, startRight.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( startRight.x, startRight.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddVertex( startLeft.x, startLeft.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddFace();
      visObject.AddVertex( startRight.x, startRight.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( endRight.x, endRight.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( endLeft.x, endLeft.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddVertex( startLeft.x, startLeft.y, baseLevel, texCoord.x, texCoord.y );
      visObject.AddFace();
      visObject.AddVertex( startRight.x, startRight.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddVertex( endRight.x, endRight.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddVertex( endLeft.x, endLeft.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddVertex( startLeft.x, startLeft.y, baseLevel + height, texCoord.x, texCoord.y );
      visObject.AddFace();
      return true;
    }

    /// <summary>
    /// Returns the same six quads as AddCursor3D, in the same order, as Poly3 faces. It returns
    /// null when geoData is not a Line3, and uses the lowerLevel and upperLevel fields for the
    /// bottom and top.
    /// </summary>
    public Poly3ExList CursorPolys( IGeo3D geoData,
                                    IViewMapGeo viewMap )
    {
      Line3 line = geoData as Line3;
      if( line == null )
        return null;

      Poly3ExList polys = new Poly3ExList();
      Vector2 start = new Vector2( line.p1 );
      Vector2 end = new Vector2( line.p2 );
      // Corners sit Thickness/2 to the right (PerpendicularedRight) and left (Perpendiculared) of
      // both line ends. With Thickness 200, that is 100 on each side.
      Vector2 direction = end.SubtractNormalized( start );
      Vector3 lowStartRight = new Vector3( start.AddedToPoint( Thickness / 2, direction.PerpendicularedRight() ), this.lowerLevel );
      Vector3 lowEndRight = new Vector3( end.AddedToPoint( Thickness / 2, direction.PerpendicularedRight() ), this.lowerLevel );
      Vector3 lowEndLeft = new Vector3( end.AddedToPoint( Thickness / 2, direction.Perpendiculared() ), this.lowerLevel );
      Vector3 lowStartLeft = new Vector3( start.AddedToPoint( Thickness / 2, direction.Perpendiculared() ), this.lowerLevel );
      Vector3 highStartRight = new Vector3( start.AddedToPoint( Thickness / 2, direction.PerpendicularedRight() ), this.upperLevel );
      Vector3 highEndRight = new Vector3( end.AddedToPoint( Thickness / 2, direction.PerpendicularedRight() ), this.upperLevel );
      Vector3 highEndLeft = new Vector3( end.AddedToPoint( Thickness / 2, direction.Perpendiculared() ), this.upperLevel );
      Vector3 highStartLeft = new Vector3( start.AddedToPoint( Thickness / 2, direction.Perpendiculared() ), this.upperLevel );
      Poly3 face = new Poly3();
      face.Points.Add( lowStartRight );
      face.Points.Add( lowEndRight );
      face.Points.Add( highEndRight );
      face.Points.Add( highStartRight );
      polys.Add( new Poly3Ex( face ) );
      face = new Poly3();
      face.Points.Add( lowEndRight );
      face.Points.Add( lowEndLeft );
      face.Points.Add( highEndLeft );
      face.Points.Add( highEndRight );
      polys.Add( new Poly3Ex( face ) );
      face = new Poly3();
      face.Points.Add( lowEndLeft );
      face.Points.Add( lowStartLeft );
      face.Points.Add( highStartLeft );
      face.Points.Add( highEndLeft );
      polys.Add( new Poly3Ex( face ) );
      face = new Poly3();
      face.Points.Add( lowStartLeft );
      face.Points.Add( lowStartRight );
      face.Points.Add( highStartRight );
      face.Points.Add( highStartLeft );
      polys.Add( new Poly3Ex( face ) );
      face = new Poly3();
      face.Points.Add( lowStartRight );
      face.Points.Add( lowEndRight );
      face.Points.Add( lowEndLeft );
      face.Points.Add( lowStartLeft );
      polys.Add( new Poly3Ex( face ) );
      face = new Poly3();
      face.Points.Add( highStartRight );
      face.Points.Add( highEndRight );
      face.Points.Add( highEndLeft );
      face.Points.Add( highStartLeft );
      polys.Add( new Poly3Ex( face ) );

      return polys;
    }
    /// <summary>
    /// 取得與我相接且位於上下層的牆
    /// </summary>
    public BaseWallList GetWallsFromAdjacentStory( BStory story, BaseOpening opening, bool above, bool hit )
    {
      // Returns null when there is no environment, no current building, no adjacent story in the
      // requested direction, or no walls on that story. Otherwise it returns a list that may be
      // empty.
      BEnvironment environment = AECManager.GetEnvironment( this.Document );
      if( environment == null )
        return null;
      BStory adjacentStory = environment.CurrentBuilding != null ? environment.CurrentBuilding.GetAdjacentStory( story, above ) : null;
      if( adjacentStory == null )
        return null;

      // The search is restricted to typeof(BaseWall), which is what the casts to BaseWall below
      // rely on.
      BaseObjectCollList objects =
        environment.GetObjects( ObjectSearchScope.GivenObject, adjacentStory, typeof( BaseWall ) );
      if( objects == null || objects.Count == 0 )
        return null;

      BaseWallList power = new BaseWallList();
      if( opening != null )
      {
        foreach( IBaseObject obj in objects )
        {
          BaseWall wall = (BaseWall)obj;
          // When hit is false, every wall on the adjacent story is returned. When hit is true,
          // only walls that AECManager.OpeningHitsWall reports for the opening are kept.
          if( hit )
          {
            if( AECManager.OpeningHitsWall( opening, wall ) )
              power.Add( wall );
          }
          else
            power.Add( wall );
        }
      }
      else
      {
        // Without an opening, hit compares the plan bounding box of this wall's top-view edges
        // with each other wall's box. Containment and intersection are each tested in both
        // directions, so either box being inside or crossing the other qualifies.
        BBox2 ownBox = topViewEdges.GetBBox();
        foreach( IBaseObject obj in objects )
        {
          BaseWall wall = (BaseWall)obj;
          if( hit )
          {
            BBox2 otherBox = wall.TopViewEdges.GetBBox();
            if( ownBox.IsInside( otherBox ) ||
                otherBox.IsInside( ownBox ) ||
                ownBox.Intersect( otherBox ) ||
                otherBox.Intersect( ownBox ) )
              power.Add( wall );
          }
          else
            power.Add( wall );
        }
      }
      return power;
    }
    /// <summary>
    /// 取得與我相接且位於上下層的牆
    /// </summary>
    public BaseWallList GetWallsFromAdjacentStory( BaseOpening opening, bool above, bool hit )
    {
      // Uses this wall's ParentStory as the reference story.
      return GetWallsFromAdjacentStory( ParentStory, opening, above, hit );
    }
    /// <summary>
    /// Length is set to the distance between the centre-line start and end points, which are
    /// rebuilt from the outermost side-segment endpoints. If either end cannot be found, Length is
    /// left unchanged.
    /// </summary>
    public void AdjustLength()
    {
      Vector2 startPoint = null;
      Vector2 endPoint = null;
      Vector2 rightPoint = null;
      Vector2 leftPoint = null;
      // At the start, the right point is the first p1 of side 0 and the left point is the last p2
      // of side 2. Side 2 therefore runs from the end back to the start. The start cap, side 3, is
      // the fallback for either point.
      if( wallSides[0].Segments.Count > 0 )
        rightPoint = wallSides[0].Segments[0].p1;
      else if( wallSides[3].Segments.Count > 0 )
        rightPoint =
          wallSides[3].Segments[wallSides[3].Segments.Count - 1].p2;
      if( wallSides[2].Segments.Count > 0 )
        leftPoint =
          wallSides[2].Segments[wallSides[2].Segments.Count - 1].p2;
      else if( wallSides[3].Segments.Count > 0 )
        leftPoint = wallSides[3].Segments[0].p1;
      // With both side points known, the centre point is their midpoint. For example, right
      // (0,-100) and left (0,100) give a start of (0,0).
      if( rightPoint != null && leftPoint != null )
        startPoint = rightPoint.MidPoint( leftPoint );
      else if( rightPoint != null )
      {
        // With only one side point, the centre is found by moving Thickness/2 toward the other
        // side. From the right point that means the Perpendiculared (left) normal of Direction.
        Vector2 direction = new Vector2( this.Direction );
        startPoint =
          rightPoint.AddedToPoint( Thickness / 2, direction.Perpendiculared() );
      }
      else if( leftPoint != null )
      {
        Vector2 direction = new Vector2( this.Direction );
        startPoint =
          leftPoint.AddedToPoint( Thickness / 2,
                                    direction.PerpendicularedRight() );
      }

      rightPoint = null;
      leftPoint = null;
      // The end mirrors the start: the last p2 of side 0 and the first p1 of side 2, with the end
      // cap, side 1, as the fallback.
      if( wallSides[0].Segments.Count > 0 )
        rightPoint =
          wallSides[0].Segments[wallSides[0].Segments.Count - 1].p2;
      else if( wallSides[1].Segments.Count > 0 )
        rightPoint = wallSides[1].Segments[0].p1;
      if( wallSides[2].Segments.Count > 0 )
        leftPoint = wallSides[2].Segments[0].p1;
      else if( wallSides[1].Segments.Count > 0 )
        leftPoint =
          wallSides[1].Segments[wallSides[1].Segments.Count - 1].p2;
      if( rightPoint != null && leftPoint != null )
        endPoint = rightPoint.MidPoint( leftPoint );
      else if( rightPoint != null )
      {
        Vector2 direction = new Vector2( this.Direction );
        endPoint =
          rightPoint.AddedToPoint( Thickness / 2, direction.Perpendiculared() );
      }
      else if( leftPoint != null )
      {
        Vector2 direction = new Vector2( this.Direction );
        endPoint =
          leftPoint.AddedToPoint( Thickness / 2,
                                    direction.PerpendicularedRight() );
      }
      // Continuing the example, an end of (3000,0) gives Length 3000.
      if( startPoint != null && endPoint != null )
        Length = startPoint.GetDistanceTo( endPoint );
    }

    /// <summary>
    /// Finds the right- and left-side segments that the opening sits on. It probes from the
    /// opening's origin along RefNormal and its inverse, each probe Thickness long. With Thickness
    /// 200 and the origin at (0,0) with RefNormal (0,1), the probes reach (0,200) and (0,-200),
    /// which crosses faces at ±100.
    /// </summary>
    public WallSegmentList GetSegmentsFromOpening( BaseOpening opening )
    {
      WallSegmentList power = new WallSegmentList();

      Vector3 origin = opening.Transformation.ExtractTranslate();
      Vector2 start = new Vector2( origin );
      Vector2 forwardEnd = new Vector2( origin + opening.RefNormal * this.Thickness );
      Vector2 backwardEnd = new Vector2( origin + ( opening.RefNormal.Inverted() * this.Thickness ) );

      if( opening is BaseCutOut )
      {
        // 開洞跟柱、梁、板等相交,已不屬於牆的性質,故向量的終點需在牆的中心線上
        double halfThickness = this.Thickness / 2;
        // For a cut-out the probe is only Thickness/2 long, and backwardEnd equals forwardEnd, so
        // both probes test the same forward line.
        forwardEnd = new Vector2( origin + opening.RefNormal * halfThickness );
        backwardEnd = forwardEnd;
      }

      // Only WeakIntersect hits count. Any other hit type, or a miss, moves on to the next probe
      // or segment.
      Intersection2.LineIntersectionResult result;
      // Each side contributes at most one segment, because the loop stops at the first qualifying
      // segment. The result therefore holds zero to two segments.
      foreach( WallSegment segment in wallSides[0].Segments )
      {
        result =
        Intersection2.IntersectionTwoLines( start, forwardEnd, segment.p1, segment.p2 );
        if( result.Hit )
        {
          if( result.Type == Intersection2.LineIntersectionType.WeakIntersect )
          {
            // 已被加入
            if( power.Contains( segment ) )
              break;
            power.Add( segment );
            break;
          }
        }

        result =
        Intersection2.IntersectionTwoLines( start, backwardEnd, segment.p1, segment.p2 );
        if( result.Hit )
        {
          if( result.Type == Intersection2.LineIntersectionType.WeakIntersect )
          {
            // 已被加入
            if( power.Contains( segment ) )
              break;
            power.Add( segment );
            break;
          }
        }
      }
      // The left side is searched the same way and independently of the right side.
      foreach( WallSegment segment in wallSides[2].Segments )
      {
        result =
        Intersection2.IntersectionTwoLines( start, forwardEnd, segment.p1, segment.p2 );
        if( result.Hit )
        {
          if( result.Type == Intersection2.LineIntersectionType.WeakIntersect )
          {
            // 已被加入
            if( power.Contains( segment ) )
              break;
            power.Add( segment );
            break;
          }
        }

        result =
        Intersection2.IntersectionTwoLines( start, backwardEnd, segment.p1, segment.p2 );
        if( result.Hit )
        {
          if( result.Type == Intersection2.LineIntersectionType.WeakIntersect )
          {
            // 已被加入
            if( power.Contains( segment ) )
              break;
            power.Add( segment );
            break;
          }
        }
      }
      return power;
    }
    /// <summary>
    /// Returns null when layerIndex is outside the layout's layers. wallSideIndex is not checked,
    /// and the chosen side needs at least one segment for Segments[0].
    /// </summary>
    public Poly3ExList GetWallSideFacePolys( int wallSideIndex,
                                            int layerIndex,
                                            bool opposite, bool inPlane )
    {
      BaseLayoutProperties layout = this.LayoutProps;
      if( layerIndex < 0 || layerIndex >= layout.Layers.Count )
        return null;
      WallSide side = wallSides[wallSideIndex];

      Poly3ExList power = new Poly3ExList();
      // A vertical reference quad from the side's first p1 to its last p2, at origin z up to
      // origin z + Height, defines the side plane and its normal.
      Vector2 first = side.Segments[0].p1;
      Vector2 last = side.Segments[side.Segments.Count - 1].p2;
      Poly3 sidePoly = new Poly3();
      sidePoly.Points.Add( new Vector3( first, this.transformation.Matrix.Origin.z ) );
      sidePoly.Points.Add( new Vector3( last, this.transformation.Matrix.Origin.z ) );
      sidePoly.Points.Add( new Vector3( last, this.transformation.Matrix.Origin.z + this.Height ) );
      sidePoly.Points.Add( new Vector3( first, this.transformation.Matrix.Origin.z + this.Height ) );
      Plane sidePlane = sidePoly.GetPolygonPlane();
      Plane oppositePlane = new Plane( sidePlane );
      // oppositePlane gets the reversed normal, for matching the faces of the layer solid that
      // look away from this side.
      oppositePlane.Normal.Invert();
      // Solids are rebuilt when missing, and the shared solidFacePolys cache is filled only while
      // it is empty. The filter itself reads the faces of Solids[layerIndex] directly.
      if( this.Solids == null || this.Solids.Count == 0 )
      {
        Rebuild( false, false );
      }
      if( this.solidFacePolys.Count == 0 )
      {
        foreach( Solid solid in this.Solids )
        {
          solidFacePolys.AddRange( solid.FacesPolys() );
        }
      }
      Poly3ExList layerFaces = new Poly3ExList();
      layerFaces.AddRange( Solids[layerIndex].FacesPolys() );
      foreach( Poly3Ex face in layerFaces )
      {
        if( face.ContourCount > 0 )
        {
          Plane facePlane = face.Contours[0].GetPolygonPlane();
          if( facePlane != null )
          {
            // The in-plane test measures the face plane's distance to the first corner of the
            // reference quad.
            double distance = facePlane.GetDistance( sidePoly.Points[0] );
            if( opposite )
            {
              // Since && binds tighter than ||, this reads (inPlane && distance ≈ 0) || !inPlane.
              // With inPlane false, every face whose normal matches is kept, wherever it lies.
              if( facePlane.Normal.NearEqual( oppositePlane.Normal ) && (inPlane && Util.NearZero( distance ) || !inPlane) )
              {
                power.Add( face );
              }
            }
            else if( facePlane.Normal.NearEqual( sidePlane.Normal ) )
            {
              if( inPlane && Util.NearZero( distance ) || !inPlane )
              {
                power.Add( face );
              }
            }
          }
        }
      }
      return power;
    }

    public Poly3ExList GetWallSideFacePolys( int wallSideIndex,
                                            int layerIndex,
                                            bool opposite )
    {
      // Keeps faces by normal direction only, without the in-plane distance test.
      return GetWallSideFacePolys( wallSideIndex, layerIndex, opposite, false );
    }
    public Poly3Ex GetWallSegmentFacePoly( WallSegment segment,
                                           bool insideHeight, bool useRoomFloorHeight )
    {
      // A null segment raises BaseArgumentNullException instead of returning null.
      if( segment == null )
        throw new BaseArgumentNullException( "segment" );

      // A vertical quad over the segment, from origin z to origin z + Height, supplies the normal
      // that candidate faces must match.
      Poly3 segmentPoly = new Poly3
      {
        Points = 
        {
          new Vector3( segment.p1, this.transformation.Matrix.Origin.z ), 
          new Vector3( segment.p2, this.transformation.Matrix.Origin.z ), 
          new Vector3( segment.p2, this.transformation.Matrix.Origin.z + this.Height ), 
          new Vector3( segment.p1, this.transformation.Matrix.Origin.z + this.Height )
        }
      };
      Plane segmentPlane = segmentPoly.GetPolygonPlane();
      if( this.Solids == null || this.Solids.Count == 0 )
      {
        Rebuild( false, false );
      }
      if( this.solidFacePolys.Count == 0 )
      {
        foreach( Solid solid in this.Solids )
        {
          solidFacePolys.AddRange( solid.FacesPolys() );
        }
      }
      // The cached faces are searched in three passes of looser matching, and the first match
      // wins. Pass one needs both segment endpoints to satisfy IsPointOfPoly on the face's XY
      // projection.
      foreach( Poly3Ex face in this.solidFacePolys )
      {
        if( face.ContourCount > 0 &&
            face.Contours[0].GetPolygonPlane().Normal.NearEqual( segmentPlane.Normal ) )
        {
          Poly2 facePoly2D = new Poly2( face.Contours[0], Util.AxisType.ZAxis );
          if( facePoly2D.IsPointOfPoly( segment.p1, true ) &&
              facePoly2D.IsPointOfPoly( segment.p2, true ) )
          {
            Poly3Ex result = new Poly3Ex( face );
            if( insideHeight )
            {
              // Vector3 is a reference type here (it is null-checked), so changing point.z edits
              // the contour in place. Each bottom point is raised, and so is the top point above
              // it, with the same XY at maxZ.
              double maxZ = result.Contours[0].GetPointMax( Util.AxisType.ZAxis ).z;
              foreach( Vector3 point in result.Contours[0].Points )
              {
                if( Util.NearEqual( point.z, this.transformation.Matrix.Origin.z ) )
                {
                  Vector3 bottomPoint = point;
                  Vector3 topPoint = result.Contours[0].Points.Cast<Vector3>().FirstOrDefault
                   ( candidate => candidate.NearEqualInXy( bottomPoint ) &&
                   Util.NearEqual( candidate.z, maxZ ) );
                  if( topPoint != null )
                  {
                    // The top is always raised by FloorHeightPreset. With origin z 0, Height 3000
                    // and a preset of 50, the top goes from 3000 to 3050.
                    topPoint.z += this.ParentStory.Props.FloorHeightPreset;
                  }
                  // When useRoomFloorHeight is set and the segment references a BRoom, the bottom
                  // is raised by that room's floor thickness instead of the preset. A floor 80
                  // thick puts the bottom at 80.
                  if( useRoomFloorHeight )
                  {
                    BRoom room = segment.Reference as BRoom;
                    if( room != null )
                    {
                      point.z += room.Floor.FloorProps.Thickness;
                      continue;
                    }
                  }
                  point.z +=
                    this.ParentStory.Props.FloorHeightPreset;
                }
              }
            }
            return result;
          }
        }
      }
      // Pass two accepts a face when one endpoint satisfies IsPointOfPoly and the other endpoint
      // is not inside the projected face.
      foreach( Poly3Ex face in this.solidFacePolys )
      {
        if( face.ContourCount > 0 &&
            face.Contours[0].GetPolygonPlane().Normal.NearEqual( segmentPlane.Normal ) )
        {
          Poly2 facePoly2D = new Poly2( face.Contours[0], Util.AxisType.ZAxis );
          if( facePoly2D.IsPointOfPoly( segment.p1, true ) &&
              !facePoly2D.IsPointInside( segment.p2, false, true ) ||
              facePoly2D.IsPointOfPoly( segment.p2, true ) &&
              !facePoly2D.IsPointInside( segment.p1, false, true ) )
          {
            Poly3Ex result = new Poly3Ex( face );
            if( insideHeight )
            {
              // Passes two and three raise only the bottom points, by FloorHeightPreset, and
              // ignore useRoomFloorHeight.
              foreach( Vector3 point in result.Contours[0].Points )
              {
                if( Util.NearEqual( point.z, this.transformation.Matrix.Origin.z ) )
                {
                  point.z +=
                    this.ParentStory.Props.FloorHeightPreset;
                }
              }
            }
            return result;
          }
        }
      }
      // Pass three accepts a face whose longest projected edge lies entirely on the segment line.
      foreach( Poly3Ex face in this.solidFacePolys )
      {
        if( face.ContourCount > 0 &&
            face.Contours[0].GetPolygonPlane().Normal.NearEqual( segmentPlane.Normal ) )
        {
          Line2 longestEdge = new Poly2( face.Contours[0], Util.AxisType.ZAxis ).GetLongestEdge();
          Line2 segmentLine = new Line2( segment.p1, segment.p2 );
          if( segmentLine.OnLineSegment( longestEdge.p1 ) && segmentLine.OnLineSegment( longestEdge.p2 ) )
          {
            Poly3Ex result = new Poly3Ex( face );
            if( insideHeight )
            {
              foreach( Vector3 point in result.Contours[0].Points )
              {
                if( Util.NearEqual( point.z, this.transformation.Matrix.Origin.z ) )
                {
                  point.z +=
                    this.ParentStory.Props.FloorHeightPreset;
                }
              }
            }
            return result;
          }
        }
      }
      // Null means none of the three passes matched.
      return null;
    }

    public double GetWallSideArea( int wallSideIndex, bool subtractHoles )
    {
      double area = 0;
      // Only the right (0) and left (2) sides have an area here. Any other index returns 0.
      if( wallSideIndex == 0 || wallSideIndex == 2 )
      {
        int layerIndex = 0;
        if( wallSideIndex == 2 )
        {
          // The right side is measured on layer 0 and the left side on the last layer. With 3
          // layers, side 2 uses layer index 2.
          layerIndex = LayoutProps.Layers.Count - 1;
        }
        Poly3ExList facePolys = GetWallSideFacePolys( wallSideIndex, layerIndex, false );
        foreach( Poly3Ex facePoly in facePolys )
        {
          if( facePoly.ContourCount != 0 )
          {
            // The subtractHoles branch uses the Poly3Ex Area. The other branch takes only the area
            // of the first contour.
            if( subtractHoles )
            {
              area += facePoly.Area;
            }
            else
            {
              area += facePoly.Contours[0].Area;
            }
          }
        }
      }
      return area;
    }

    public double GetWallSegmentArea( WallSegment segment, bool subtractHoles, bool insideHeight )
    {
      // Room floor heights are never used here. A segment with no matching face returns 0.
      Poly3Ex facePoly = GetWallSegmentFacePoly( segment, insideHeight, false );
      if( facePoly != null && facePoly.ContourCount > 0 )
      {
        if( subtractHoles )
        {
          return facePoly.Area;
        }
        else
        {
          return facePoly.Contours[0].Area;
        }
      }
      else
      {
        return 0;
      }
    }

    public void SetLayerVisible( int layerIndex, bool visible )
    {
      // Returns silently when there is no layout, no layers, an index past the end, or a null
      // layer.
      if( LayoutProps == null || LayoutProps.Layers.Count == 0 )
      {
        return;
      }
      if( layerIndex >= LayoutProps.Layers.Count )
      {
        return;
      }
      BaseLayer layer = LayoutProps.Layers[layerIndex];
      if( layer == null )
      {
        return;
      }
      // The layer's scene child is found by matching its Tag against the layer instance.
      // layer.Visible changes only when such a child exists.
      ISceneNode node = GetVisualizationObject();
      for( int index = 0; index < node.ChildCount; index++ )
      {
        ISceneNode child = node.GetChild( index );
        if( child.Tag != null )
        {
          BaseLayer baseLayer = child.Tag as BaseLayer;
          if( baseLayer != null )
          {
            if( baseLayer == layer )
            {
              layer.Visible = visible;
              child.Visible = visible;
              return;
            }
          }
        }
      }
    }
    /// <summary>
    /// 造出3D牆
    /// </summary>
    public virtual void BuildSolid( Poly2 poly, int layerIndex )
    {
      BaseLayoutProperties layout = LayoutProps;
      if( layout == null )
        return;
      // A single-layer wall always builds layer 0 from a new Poly2 made from innerPoly, and
      // ignores the poly and layerIndex passed in.
      if( layout.Layers.Count == 1 )
      {
        CalculateWallLayerSolid( new Poly2( innerPoly ), 0 );
        return;
      }
      CalculateWallLayerSolid( poly, layerIndex );
    }

    public override void OnNewStoryInserted( BStory story, double offset )
    {
      // The base handling runs first, then the wall's solid is rebuilt for the new story layout.
      base.OnNewStoryInserted( story, offset );
      this.ConstructSolidGeometry();
    }
    /// <summary>
    /// 對於無梁之牆,樓板中心在地板面時,新增樓層則牆也要跟著變高
    /// </summary>
    public override void OnFoilLevelChanged( BStory story, double offset )
    {
      // UnderBeam walls ignore this event. UpstandBeam walls only get the base handling, without
      // any height change or rebuild.
      if( this.Props.WallType != WallType.UnderBeam && this.Props.WallType != WallType.UpstandBeam )
      {
        base.OnFoilLevelChanged( story, offset );
        if( this.Props.AutoHeight )
        {
          // An offset at least as large as the story height switches AutoHeight off and keeps the
          // current Height. Otherwise the top follows the story. For example, Level 3000 and
          // Height 3000 put upperLevel at 6000.
          if( offset >= story.Height )
          {
            Props.AutoHeight = false;
            this.upperLevel = this.lowerLevel + this.Height;
          }
          else
          {
            this.upperLevel = story.Level + story.Height;
          }
        }
        else
        {
          // Walls without AutoHeight keep their height, with upperLevel reset to lowerLevel +
          // Height.
          this.upperLevel = this.lowerLevel + this.Height;
        }
        // Height is taken from the two levels before the solid is rebuilt.
        Height = this.upperLevel - this.lowerLevel;
        this.ConstructSolidGeometry();
      }
      else if( Props.WallType == WallType.UpstandBeam )
      {
        base.OnFoilLevelChanged( story, offset );
      }
    }

    public override void OnStoryLevelChanged( BStory story, double offset )
    {
      // Only the base handling runs. Unlike the other story handlers, no solid is rebuilt here.
      base.OnStoryLevelChanged( story, offset );
    }
    /// <summary>
    /// 若是為自動牆高,折板中心高度或樓板厚度變更時,牆高也要跟著變動
    /// </summary>
    public override void OnStoryHeightChanged( BStory story, double offset )
    {
      base.OnStoryHeightChanged( story, offset );
      // Only auto-height walls other than UnderBeam and UpstandBeam move their top. For example,
      // an offset of 200 lifts upperLevel from 6000 to 6200 and Height grows by 200.
      if( this.Props.WallType != WallType.UnderBeam && this.Props.WallType != WallType.UpstandBeam && Props.AutoHeight )
      {
        this.upperLevel += offset;
        Height = this.upperLevel - this.lowerLevel;
        this.ConstructSolidGeometry();
      }
    }
  }
}
