/*
 * Draws a rubber-band preview of an arc or circle while an arc tool collects points in a 2D view.
 * On each call it clears the earlier preview lines and reads the tool's picked points and arc
 * type. It then builds a circle, ellipse or arc from those points plus the cursor position,
 * discretizes it into a polyline and hands it to the base cursor to draw. The shape's normal is
 * the Z axis of the start view's 2D transform, or of the identity when that view manager is not
 * 2D. Nothing is drawn before the first point is picked.
 */
using System;
using System.Drawing;

using Torvolio.CyGUI.Drawing;

using Geo2D = Torvolio.CyMath.Geo2D;
using Geo3D = Torvolio.CyMath.Geo3D;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Tools;

namespace Torvolio.CyCore.Cursors
{
	public class CursorArc : Cursor
  {
    public CursorArc ( Tool Tool )
      : base ( Tool )
    {
    }

    public override void Draw ( System.Drawing.Graphics graphics , IViewMapGeo viewMap , Torvolio.CyMath.Vector3 point )
    {
      // Only 2D view maps are handled, since the three-point case converts between world and
      // view-plane coordinates through the ViewMap2D; any other map draws nothing.
      ViewMap2D viewMap2D = viewMap as ViewMap2D;
      if ( viewMap2D == null )
      {
        return;
      }

      Point pt = viewMap.WCtoDC( point );

      // Clearing first means only the shape built on this call remains among the cursor's 3D
      // lines.
      Lines3DClear();

      ToolArc toolArc = Tool as ToolArc;
      if ( toolArc != null )
      {
        if ( toolArc.Count > 0 )
        {
          // Identity by default, so the shapes use the world Z axis as normal unless the start
          // view supplies its own transform.
          Matrix4 transformation = new Matrix4();
          transformation.InitIdentity();
          ViewMan2D viewMan = toolArc.StartViewMap.ViewMan as ViewMan2D;
          if ( viewMan != null )
          {
            transformation = viewMan.Transform;
          }

          ToolArc.ArcType arcType = toolArc.Type;
          switch ( arcType )
          {
            case ToolArc.ArcType.ThreePoints:
            case ToolArc.ArcType.OUTER_AND_ONE:
              {
                // With one point picked, the preview is the circle whose diameter runs from that
                // point to the cursor: points (0,0) and (4,0) give center (2,0) and radius 2.
                if ( toolArc.Count == 1 )
                {
                  double radius = 0.5 * toolArc.Points[0].GetDistanceTo( point );
                  Geo3D.Circle3 circle = new Geo3D.Circle3( toolArc.Points[0].MidPoint( point ) , radius , transformation.ZAxis );
                  Geo3D.Poly3 poly = circle.Discretize();
                  Lines3DAddPoly( poly );
                  base.Draw( graphics , viewMap , Vector3.zeroVector );
                }
                if ( toolArc.Count == 2 )
                {
                  // The three points are projected into the view plane, so the center and the side
                  // test are computed in 2D; the results are mapped back to world coordinates with
                  // F.
                  Vector2 startP = viewMap2D.L( toolArc.Points[0] );
                  Vector2 point1P = viewMap2D.L( toolArc.Points[1] );
                  Vector2 point2P = viewMap2D.L( point );
                  // The cursor's side of the line from the first to the second point decides which
                  // picked point the arc starts at: on the left it runs from the second point to
                  // the first, otherwise from the first to the second.
                  bool isLeftSide = point2P.OnLeftSide( startP , point1P );
                  Vector2 center = Tools.ToolCircle.GetCenterFromThreePoints( startP , point1P , point2P );
                  // When no center comes back, nothing is drawn for this move.
                  if ( center != null )
                  {
                    // Both radii are measured from the same center. The arc is bounded by the two
                    // picked points, and the cursor only fixes its curvature and side.
                    double radius1 = center.GetDistanceTo( startP );
                    double radius2 = center.GetDistanceTo( point1P );
                    Vector3 centerWC = viewMap2D.F( center );
                    Vector3 startPWC = viewMap2D.F( startP );
                    Vector3 point1WC = viewMap2D.F( point1P );
                    Geo3D.Poly3 poly;
                    if ( isLeftSide )
                    {
                      poly = new Geo3D.Arc3( centerWC , radius1 , radius2 , point1WC , startPWC , transformation.ZAxis ).Discretize( false );
                    }
                    else
                    {
                      poly = new Geo3D.Arc3( centerWC , radius1 , radius2 , startPWC , point1WC , transformation.ZAxis ).Discretize( false );
                    }

                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                }
              } break;
            case ToolArc.ArcType.ThreePointsRadius:
            case ToolArc.ArcType.START_START_RADIUS:
              {
                if ( toolArc.Count == 1 )
                {
                  // ArcCircle selects a circular preview; otherwise the same point pair defines an
                  // axis-aligned ellipse.
                  if ( toolArc.ArcCircle )
                  {
                    // Circle centered on the first point and passing through the cursor.
                    double radius = toolArc.Points[0].GetDistanceTo( point );
                    Geo3D.Circle3 circle = new Geo3D.Circle3( toolArc.Points[0] , radius , transformation.ZAxis );

                    Geo3D.Poly3 poly = circle.Discretize();
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                  else
                  {
                    // Both points go through the view transform, so the half-axes are the x and y
                    // differences in that frame: first point (1,1) and cursor (4,3) give a = 3 and
                    // b = 2 under identity. The ellipse is still centered on the untransformed
                    // first point.
                    Vector3 pt1WC = toolArc.Points[0].Transformed( transformation );

                    Vector3 pt2WC = point.Transformed( transformation );
                    double a = Util.Abs( pt2WC.x - pt1WC.x );
                    double b = Util.Abs( pt2WC.y - pt1WC.y );
                    Geo3D.Ellipse3 ellipse = new Geo3D.Ellipse3( toolArc.Points[0] , a , b , transformation.ZAxis );

                    Geo3D.Poly3 poly = ellipse.Discretize();
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                }
                else
                {
                  // Any Count above 1 takes this branch, with the first point as center.
                  if ( toolArc.ArcCircle )
                  {
                    // The radius is fixed by the second point, and the arc runs from the second
                    // point to the cursor.
                    double distance = toolArc.Points[0].GetDistanceTo( toolArc.Points[1] );
                    double radius = toolArc.Points[0].GetDistanceTo( point );
                    Geo3D.Arc3 arc = new Geo3D.Arc3( toolArc.Points[0] , distance , distance , toolArc.Points[1] , point , transformation.ZAxis );

                    Geo3D.Poly3 poly = arc.Discretize( false );
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                  else
                  {
                    // Elliptical arc with one half-axis reaching from the center to the second
                    // point and the other to the cursor; its end points are passed cursor first,
                    // the reverse of the circular branch.
                    double a = toolArc.Points[0].GetDistanceTo( toolArc.Points[1] );
                    double b = toolArc.Points[0].GetDistanceTo( point );
                    Geo3D.Arc3 arc = new Geo3D.Arc3( toolArc.Points[0] , a , b , point , toolArc.Points[1] , transformation.ZAxis );
                    Geo3D.Poly3 poly = arc.Discretize( false );
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                }
              } break;
            case ToolArc.ArcType.ThreePointsDiameter:
            case ToolArc.ArcType.START_END_ANGLE:
              {
                if ( toolArc.Count == 1 )
                {
                  if ( toolArc.ArcCircle )
                  {
                    // Same diameter circle as in the three-point case.
                    double radius = 0.5 * toolArc.Points[0].GetDistanceTo( point );
                    Geo3D.Circle3 circle = new Geo3D.Circle3( toolArc.Points[0].MidPoint( point ) , radius , transformation.ZAxis );

                    Geo3D.Poly3 poly = circle.Discretize();
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                  else
                  {
                    // The extents are measured from the midpoint to the cursor, and the ellipse
                    // itself is centered on that midpoint.
                    Vector3 pt1WC = toolArc.Points[0].MidPoint( point ).Transformed( transformation );

                    Vector3 pt2WC = point.Transformed( transformation );
                    double a = Util.Abs( pt2WC.x - pt1WC.x );
                    double b = Util.Abs( pt2WC.y - pt1WC.y );

                    Geo3D.Ellipse3 ellipse = new Geo3D.Ellipse3( toolArc.Points[0].MidPoint( point ) , a , b , transformation.ZAxis );

                    Geo3D.Poly3 poly = ellipse.Discretize();
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                }
                else
                {
                  if ( toolArc.ArcCircle )
                  {
                    // The first two points are the ends of a diameter: (0,0) and (6,0) give center
                    // (3,0) and radius 3, and the arc runs from the second point to the cursor.
                    Vector3 center = toolArc.Points[0].MidPoint( toolArc.Points[1] );
                    double radius = 0.5 * toolArc.Points[0].GetDistanceTo( toolArc.Points[1] );
                    Geo3D.Arc3 arc = new Geo3D.Arc3( center , radius , radius , toolArc.Points[1] , point , transformation.ZAxis );

                    Geo3D.Poly3 poly = arc.Discretize( false );
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                  else
                  {
                    // Half of each distance serves as a half-axis, with the first point passed as
                    // center.
                    double a = 0.5 * toolArc.Points[0].GetDistanceTo( toolArc.Points[1] );
                    double b = 0.5 * toolArc.Points[0].GetDistanceTo( point );
                    Geo3D.Arc3 arc = new Geo3D.Arc3( toolArc.Points[0] , a , b , point , toolArc.Points[1] , transformation.ZAxis );

                    Geo3D.Poly3 poly = arc.Discretize( false );
                    Lines3DAddPoly( poly );
                    base.Draw( graphics , viewMap , Vector3.zeroVector );
                  }
                }
              } break;
          }
        }
      }
    }
  }
}
