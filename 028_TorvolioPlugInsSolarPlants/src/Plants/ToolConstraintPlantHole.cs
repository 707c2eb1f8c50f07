using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
  /// <summary>
  /// Picks the plant hole below the given 3d point and hands it to the remove tool as current polygon.
  /// </summary>
  public class ToolConstraintPlantHole : ToolConstraint
  {
    /// <summary>
    /// Never fixes the point itself and always returns false; its only effect is choosing the hole
    /// under the cursor and storing it as the remove tool's CurrentPoly.
    /// </summary>
    public override bool ConstrainPoint(Tool tool, ref Vector3 point)
    {
      //only works with the proper tool
      var removeTool = tool as ToolRemovePlantHole;
      if (removeTool == null) return false;

      //default remove element to null;
      removeTool.CurrentPoly = null;

      //check if there is a valid tool and a point
      if (point != null)
      {
        var viewMap = tool.CurrentViewMap as ViewMapGeo;
        if (viewMap == null) return false;

        //calculate the ray
        var ray = viewMap.GetViewRay(point);
        if (ray == null) return false; //shouldn't happen

        //iterate through all holes to see if we got one selected
        foreach (KeyValuePair<System.Guid, Poly3List> entry in removeTool.AreaHoles)
        {
          foreach (var poly in entry.Value)
          {
            //calculate the intersection
            var p = poly.GetPolygonPlane();
            if (p == null) continue;

            //check for intersection
            var intResult = p.Intersection(ray);
            // A ray parallel to the hole's plane gives no intersection point, so that case falls
            // through to the line projection below.
            if (intResult.IsIntersecting && intResult.Intersection3 != null)
            {
              if (poly.IsPointInside(intResult.Intersection3, true, true) == false) continue;
              removeTool.CurrentPoly = poly;
              break;
            }
            else
            {//in case we are driving along the plane, the projection onto the polygon's plane isn't working, so
              //construct a plane along the projection normal and try to intersect the polygon plane
              var projectionPlane = new Plane(ray.direction, p.GetPointInPlane());
              var intResult2 = projectionPlane.Intersection(p);

              if (intResult2.IsIntersecting && intResult2.IntersectionLine != null)
              {//try projecting the point onto this intersection line and see if that works
                //pretty much the same as orto snapping, only difference is that we are using
                //a crude estimation for the line itself, based on the poly line intersection
                var snappedPoint = intResult2.IntersectionLine.Project(point);
                if (snappedPoint != null && poly.IsPointInside(snappedPoint, true, true))
                {//point hits poly perfectly, so we need to get out
                  removeTool.CurrentPoly = poly;
                  break;
                }
              }
            }
          }

          // The inner break only leaves the loop over one plant's holes; this check stops the
          // search over the other plants.
          if (removeTool.CurrentPoly != null) break;
        }
      }

      return false;
    }
  }
}
