/*
 * Clips 2D axis rays against polygons and holes and returns the inside pieces as flat rays at z =
 * 0 that carry the source ray's Tag. Hits with polygon edges are collected per ray, and each hit's
 * z is overwritten with the ray parameter from GetLambdaPlumb. SortVerticalLineIntersections
 * orders and de-duplicates the hits by that z, and consecutive points are paired into inside
 * segments. The surface overloads first subtract the union of the holes; another overload trims
 * pieces to each ray's extent, and a holes-only overload cuts out the parts of rays inside holes.
 * The main overloads log exceptions and return an empty result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyRoof;
using System.Linq.Expressions;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo2D;

namespace FenviVan.MelvaTix.GeoTools
{
  public class AxisClipping
  {
    /// <summary>
    /// Tests each polygon edge, wrapping from the last point to the first, against the ray in x and
    /// y. A hit counts when its edge parameter lies within the edge length, with a 0.0001
    /// tolerance; with rayAsLine it must also lie within the ray. Returns true only for two or more
    /// hits, but the out list keeps every hit, even a single one.
    /// </summary>
    internal static bool IntersectAxisWithPoly( RayXYZ ray, Poly3 poly, bool rayAsLine, out Vector3List intersectionPoints )
    {
      intersectionPoints = new Vector3List();

      double xyTol = 0.0001;
      Vector3 temp = new Vector3();
      Vector3 l1p1 = null, l1p2 = null;
      double lambda_l0 = 0.0; // the lambda of this intersection
      double lambdaPlumb = 0.0;

      if( rayAsLine )
      {
        for( int i = 0, iCount = poly.Points.Count; i < iCount; i++ )
        {
          int next = i + 1;
          if( next >= iCount ) { next = 0; }

          l1p1 = poly.Points[i];
          l1p2 = poly.Points[next];
          // The edge becomes a 2D ray from its start point along the edge vector, so the polygon's
          // z values play no part.
          RayXYZ refRay = new RayXYZ( l1p1.x, l1p1.y, l1p2.x - l1p1.x, l1p2.y - l1p1.y );

          temp = RayXYZ.InterSectionTwoRays( refRay, ray, ref lambda_l0 );

          // check in x & y
          if( temp != null && ( lambda_l0 > ( -xyTol ) && lambda_l0 < ( refRay.Dir.Length + xyTol ) ) )
          {
            lambdaPlumb = RayXYZ.GetLambdaPlumb( ray, temp );
            if( lambdaPlumb > ( -xyTol ) && lambdaPlumb < ( ray.Dir.Length + xyTol ) )
            {
              // z plumb
              temp.z = lambdaPlumb;
              intersectionPoints.Add( temp );
            }
          }
        }
      }
      else
      {
        for( int i = 0, iCount = poly.Points.Count; i < iCount; i++ )
        {
          int next = i + 1;
          if( next >= iCount ) { next = 0; }

          l1p1 = poly.Points[i];
          l1p2 = poly.Points[next];
          RayXYZ refRay = new RayXYZ( l1p1.x, l1p1.y, l1p2.x - l1p1.x, l1p2.y - l1p1.y );

          temp = RayXYZ.InterSectionTwoRays( refRay, ray, ref lambda_l0 );

          // check in x & y
          if( temp != null && ( lambda_l0 > ( -xyTol ) && lambda_l0 < ( refRay.Dir.Length + xyTol ) ) )
          {
            lambdaPlumb = RayXYZ.GetLambdaPlumb( ray, temp );
            // z plumb
            temp.z = lambdaPlumb;
            intersectionPoints.Add( temp );
          }
        }
      }

      return ( intersectionPoints.Count > 1 );
    }

    /// <summary>
    /// Intersects the ray's line with the outer polygon and returns null below two hits. Hits with
    /// each hole are added when they fall inside the outer polygon in 2D; with rayAsLine set, holes
    /// whose intersection with the polygon is empty are skipped first.
    /// </summary>
    private static Vector3List IntersectAxisWithPoly( RayXYZ ray, Poly3 poly, Poly3List holes, bool rayAsLine )
    {
      Vector3List intersectionPoints = new Vector3List();

      // check, if point is an intersectpoint on poly edge
      if( IntersectAxisWithPoly( ray, poly, false, out intersectionPoints ) )
      {
        if( holes != null && holes.Count > 0 )
        {
          Poly2 p2d = new Poly2( poly, Torvolio.CyMath.Util.AxisType.Z );

          Vector2 intersectPoint = new Vector2();
          Vector3List hp = new Vector3List();

          foreach( Poly3 hole in holes )
          {
            if( rayAsLine )
            {
              Poly3List pli1 = new Poly3List();
              Poly3List holeList = new Poly3List();
              pli1.Add( poly );
              holeList.Add( hole );

              Poly3List dif = Poly3W.Intersection( pli1, holeList );
              if( dif == null || dif.Count == 0 )
              {
                continue;
              }
            }

            intersectPoint = new Vector2();
            hp = new Vector3List();
            // A hole contributes only if it yields at least two hits of its own.
            if( IntersectAxisWithPoly( ray, hole, false, out hp ) )
            {
              foreach( Vector3 point in hp )
              {
                intersectPoint.x = point.x;
                intersectPoint.y = point.y;
                if( p2d.IsPointInside( intersectPoint, true, true ) )
                {
                  intersectionPoints.Add( point );
                }
              }
            }
          }
        }
        return intersectionPoints;
      }
      return null;
    }
    private static bool IsInPolys( Poly2List poly2dList, Vector2 point2d )
    {
      foreach( Poly2 poly in poly2dList )
      {
        if( poly.IsPointInside( point2d ) )
        {
          return true;
        }
      }
      return false;
    }
    /// <summary>
    /// multi ray for each poly
    /// </summary>
    /// <param name="ray"></param>
    /// <param name="polys"></param>
    /// <returns></returns>
    private static Vector3List IntersectAxisWithPoly( RayXYZ ray, Poly3List polys, bool rayAsLine )
    {
      Vector3List intersectionPoints = new Vector3List();
      // check, if point is an intersectpoint on poly edge
      foreach( Poly3 poly in polys )
      {
        Vector3List hp = new Vector3List();
        // Unlike the outer-polygon check, a polygon with a single hit still contributes it, since
        // hp.Count > 0 is accepted too.
        if( IntersectAxisWithPoly( ray, poly, rayAsLine, out hp ) || hp.Count > 0 )
        {
          intersectionPoints.AddRange( hp );
        }
      }
      return intersectionPoints;
    }
    /// <summary>
    /// Shell-sorts by z with a gap halving from n / 2 to 1, then keeps a point only when its z
    /// exceeds the last kept z by more than 0.00001; for example, z values 0, 0.000004 and 2.5 keep
    /// 0 and 2.5. Fewer than two points are left as they are.
    /// </summary>
    internal static void SortVerticalLineIntersections( ref Vector3List intersectionPoints )
    {
      Vector3 temp = new Vector3();

      int i, j, gap;
      int n = intersectionPoints.Count;
      if( n < 2 )
      {
        return;
      }
      for( gap = n / 2; gap > 0; gap /= 2 )
      {
        for( i = gap; i < n; ++i )
        {
          for( j = i - gap; j >= 0 && intersectionPoints[j].z > intersectionPoints[j + gap].z; j -= gap )
          {
            int k = j + gap;
            // The Vector3 objects stay in their slots while coordinates are copied between them,
            // so the Tags are swapped too, keeping each tag with its values.
            object tmp = intersectionPoints[j].Tag;
            object tmp1 = intersectionPoints[k].Tag;
            temp.CopyValuesFrom( intersectionPoints[j] );
            intersectionPoints[j].CopyValuesFrom( intersectionPoints[k] );
            intersectionPoints[k].CopyValuesFrom( temp );
            intersectionPoints[j].Tag = tmp1;
            intersectionPoints[k].Tag = tmp;
          }
        }
      }

      Vector3List newPointList = new Vector3List();
      // remove redundant points
      double dif = 0.00001;
      double searchPoint = intersectionPoints[0].z;
      newPointList.Add( intersectionPoints[0] );
      for( i = 1; i < n; i++ )
      {
        if( intersectionPoints[i].z > searchPoint + dif )
        {
          newPointList.Add( intersectionPoints[i] );
          searchPoint = intersectionPoints[i].z;
        }
      }
      intersectionPoints = newPointList;
    }

    /// <summary>
    /// For each consecutive pair of points, if the 2D midpoint lies on any polygon edge, the
    /// earlier point is dropped; the last point is appended only if the final pair's midpoint was
    /// off every edge. With points A, B and C, where only the A-B midpoint lies on an edge, the
    /// result is B, C.
    /// </summary>
    private static void ClipDoubleLinesWithPoly( Poly2 poly2d, ref Vector3List vertLines )
    {
      Vector3List newPointList = new Vector3List();
      Vector2 vlCenter = new Vector2();
      Vector2 vlPoint1, vlPoint2;
      bool onSegmentExists = false;

      int pointListCount = vertLines.Count;
      int polyPointsCount = poly2d.Points.Count;

      for( int i = 1; i < pointListCount; i++ )
      {
        int onSegPoint = i - 1;
        vlCenter.x = ( vertLines[onSegPoint].x + vertLines[i].x ) * 0.5;
        vlCenter.y = ( vertLines[onSegPoint].y + vertLines[i].y ) * 0.5;

        onSegmentExists = false;
        for( int j = 0; j < polyPointsCount; j++ )
        {
          int nextIndex = j + 1;
          if( nextIndex >= polyPointsCount ) { nextIndex = 0; }

          vlPoint1 = poly2d.Points[j];
          vlPoint2 = poly2d.Points[nextIndex];

          if( vlCenter.OnLineSegment( vlPoint1, vlPoint2, false ) )
          {
            onSegmentExists = true;
            break;
          }
        }

        if( !onSegmentExists )
        {
          newPointList.Add( vertLines[onSegPoint] );
        }
      }

      if( !onSegmentExists )
      {
        newPointList.Add( vertLines[pointListCount - 1] );
      }
      vertLines = newPointList;
    }


    public static RayXYZArray ClippAxisList( RayXYZArray rayList, CyRoofSurface sur )
    {
      return ClippAxisList( rayList, sur, sur.Holes );
    }
    /// <summary>
    /// If subtracting the hole union changes the surface (several pieces, or a different point
    /// count), surfaceModified is passed as rayAsLine, so holes that don't overlap the piece are
    /// skipped.
    /// </summary>
    public static RayXYZArray ClippAxisList( RayXYZArray rayList, Poly3 sur, Poly3List holes )
    {
      try
      {
        RayXYZArray axes = new RayXYZArray();

        Poly3List holeUnion = null;

        Poly3List surfacePolyList = new Poly3List();// surface minus holes
        surfacePolyList.Add( sur );
        bool surfaceModified = false;

        if( holes != null )
        {
          holeUnion = Poly3W.Union( holes );
          if( holeUnion != null )
          {
            Poly3List difPolyList = Poly3W.Difference( sur, holeUnion );
            if( difPolyList != null )
            {
              surfacePolyList = difPolyList;
              if( difPolyList.Count != 1 || difPolyList[0].Points.Count != sur.Points.Count )
              {
                surfaceModified = true;
              }
            }
          }
        }

        Vector3 op = null;
        Vector3 p2 = null;
        foreach( var sp in surfacePolyList )
        {
          Poly2 spPoly2d = new Poly2( sp, Torvolio.CyMath.Util.AxisType.Z );

          foreach( RayXYZ ray in rayList.Rays )
          {
            double rayLength = Math.Sqrt( ray.Dir.x * ray.Dir.x + ray.Dir.y * ray.Dir.y );
            // Rays shorter than 0.00001 in x and y produce no pieces.
            if( rayLength < 0.00001 ) continue;

            Vector3List intp = ( IntersectAxisWithPoly( ray, sp, holeUnion, surfaceModified ) );
            if( intp != null && intp.Count > 1 ) // ignore tangents
            {
              SortVerticalLineIntersections( ref intp );
              ClipDoubleLinesWithPoly( spPoly2d, ref intp );
              // Points are paired 0-1, 2-3 and so on; hits at 0, 3, 5 and 8 give pieces 0-3 and
              // 5-8, and an odd last point stays unpaired. Pieces of 0.0001 or less are dropped.
              for( int iLen = intp.Count - 1, i = 0; i < iLen; i += 2 )
              {
                op = intp[i];
                p2 = intp[i + 1];
                RayXYZ r3d = new RayXYZ( op.x, op.y, 0.0, p2.x - op.x, p2.y - op.y, 0.0, ray.Tag );
                if( r3d.Dir.Length > 0.0001 )
                {
                  axes.Add( r3d );
                }
              }
            }
          }
        }
        return axes;
      }
      catch( Exception ex )
      {
        Logging.Log( null, ex.StackTrace, LoggingType.Debug );
        return new RayXYZArray();
      }
    }
    /// <summary>
    /// Clips each ray to the surface minus its holes, as the overload above; with raysAsLine the
    /// pieces are also cut to the ray's own extent, from its origin to its end.
    /// </summary>
    public static RayXYZArray ClippAxisList( RayXYZArray rayList, Poly3 sur, Poly3List holes, bool raysAsLine )
    {
      RayXYZArray axes = new RayXYZArray();
      foreach( RayXYZ ray in rayList.Rays )
      {
        RayXYZArray single = new RayXYZArray();
        single.Add( ray );
        double len2 = ray.Dir.x * ray.Dir.x + ray.Dir.y * ray.Dir.y;
        foreach( RayXYZ piece in ClippAxisList( single, sur, holes ).Rays )
        {
          if( !raysAsLine )
          {
            axes.Add( piece );
            continue;
          }
          // Projects the piece ends onto the ray as t = ((p - Org) · Dir) / |Dir|² and clamps t to
          // [0, 1]. For a ray with Dir (10,0) from (0,0) and a piece from (-2,0) to (6,0), t0 =
          // -0.2 and t1 = 0.6, giving (0,0) with direction (6,0). len2 is never zero here, because
          // the inner call yields no pieces for rays that short.
          double t0 = ( ( piece.Org.x - ray.Org.x ) * ray.Dir.x + ( piece.Org.y - ray.Org.y ) * ray.Dir.y ) / len2;
          double t1 = ( ( piece.End.x - ray.Org.x ) * ray.Dir.x + ( piece.End.y - ray.Org.y ) * ray.Dir.y ) / len2;
          double lo = Math.Max( Math.Min( t0, t1 ), 0.0 );
          double hi = Math.Min( Math.Max( t0, t1 ), 1.0 );
          if( ( hi - lo ) * Math.Sqrt( len2 ) > 0.0001 )
          {
            axes.Add( new RayXYZ( ray.Org.x + ray.Dir.x * lo, ray.Org.y + ray.Dir.y * lo, 0.0, ray.Dir.x * ( hi - lo ), ray.Dir.y * ( hi - lo ), 0.0, ray.Tag ) );
          }
        }
      }
      return axes;
    }

    /// <summary>
    /// Cuts the parts of each ray that lie inside the hole union, with no outer surface. A ray that
    /// meets no hole edge is kept whole; otherwise its start and end are added when they lie
    /// outside every hole, and the points are sorted and paired.
    /// </summary>
    public static RayXYZArray ClippAxisList( RayXYZArray rayList, Poly3List holes, bool raysAsLine )
    {
      try
      {
        RayXYZArray axes = new RayXYZArray();

        Poly3List holeUnion = null;

        holeUnion = Poly3W.Union( holes );

        Poly2List holes2dList = new Poly2List();
        foreach( Poly3 hole in holeUnion )
        {
          holes2dList.Add( new Poly2( hole, Torvolio.CyMath.Util.AxisType.Z ) );
        }


        Vector3 op = null;
        Vector3 p2 = null;
        foreach( RayXYZ ray in rayList.Rays )
        {
          double rayLength = Math.Sqrt( ray.Dir.x * ray.Dir.x + ray.Dir.y * ray.Dir.y );
          if( rayLength < 0.00001 ) continue;

          Vector3List intp = ( IntersectAxisWithPoly( ray, holeUnion, raysAsLine ) );
          if( intp != null && intp.Count > 0 ) // ray touches a hole edge
          {
            Vector2 rayStartPoint = new Vector2( ray.Org );
            Vector2 rayEndPoint = new Vector2( ray.End );

            if( !IsInPolys( holes2dList, rayStartPoint ) )
            {
              // The start gets z = 0 and the end gets z = Dir.Length; a ray of length 10 crossing
              // a hole between 4 and 6 yields 0, 4, 6 and 10, giving pieces 0-4 and 6-10.
              intp.Add( new Vector3( ray.Org.x, ray.Org.y, 0.0 ) );
            }
            if( !IsInPolys( holes2dList, rayEndPoint ) )
            {
              intp.Add( new Vector3( ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y, ray.Dir.Length ) );
            }

            SortVerticalLineIntersections( ref intp );

            for( int iLen = intp.Count - 1, i = 0; i < iLen; i += 2 )
            {
              op = intp[i];
              p2 = intp[i + 1];
              RayXYZ r3d = new RayXYZ( op.x, op.y, 0.0, p2.x - op.x, p2.y - op.y, 0.0, ray.Tag );
              if( r3d.Dir.Length > 0.0001 )
              {
                axes.Add( r3d );
              }
            }
          }
          else
          {
            axes.Add( ray );
          }
        }
        return axes;
      }
      catch( Exception ex )
      {
        Logging.Log( null, ex.StackTrace, LoggingType.Debug );
        return new RayXYZArray();
      }
    }
  }
}
