using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyNcStruct.Lib3D;

namespace Torvolio.CyRoof
{
  public partial class CyRoofCreaseBase
  {
    /// <summary>
    /// The crease before this one in its section (the next lower plane), or null for the first
    /// crease or a crease in no section.
    /// </summary>
    public CyRoofCreaseBase CreasePrevious
    {
      get
      {
        if (mParentSection == null)
        {
          return null;
        }
        int index = mParentSection.RoofCreases.IndexOf(this);
        return index > 0 ? mParentSection.GetCrease(index - 1) : null;
      }
    }

    /// <summary>
    /// The frame of the crease plane (object to world): origin on the wall line of the section,
    /// moved into the building by the crease distance (Pos.x) and up to its height (Pos.y);
    /// x along the wall, y up the slope, z the plane's normal (pointing up). The building side
    /// of the wall is taken from the winding of the roof's sections, as the roof computation
    /// does; a section without a roof counts as wound counter-clockwise (building on the left).
    /// Null when the crease has no section.
    /// </summary>
    public Matrix34 ComputeMatrix()
    {
      if (mParentSection == null || mParentSection.BaseLine == null)
      {
        return null;
      }
      Line2 wall = mParentSection.BaseLine;
      double dx = wall.p2.x - wall.p1.x;
      double dy = wall.p2.y - wall.p1.y;
      double length = Math.Sqrt(dx * dx + dy * dy);
      if (length < 1E-09)
      {
        return null;
      }
      dx /= length;
      dy /= length;
      double side = mParentSection.GetBuildingSide();
      // inward unit normal of the wall
      double nx = -dy * side;
      double ny = dx * side;
      double cos = Math.Cos(mPitch);
      double sin = Math.Sin(mPitch);
      Vector3 yAxis = new Vector3(nx * cos, ny * cos, sin);
      Vector3 xAxis = new Vector3(dx, dy, 0.0);
      Vector3 zAxis = xAxis.CrossProduct(yAxis);
      if (zAxis.z < 0.0)
      {
        // building on the right of the wall: the x axis runs against the wall so that z is up
        xAxis = new Vector3(-dx, -dy, 0.0);
        zAxis = xAxis.CrossProduct(yAxis);
      }
      zAxis.Normalize();
      Vector3 origin = new Vector3(wall.p1.x + nx * mPos.x, wall.p1.y + ny * mPos.x, mPos.y);
      return new Matrix34(xAxis, yAxis, zAxis, origin);
    }

    /// <summary>
    /// The edges of the crease's surfaces as rays from their start to their end point, each
    /// tagged with its CyRoofEdge (see CyRoofSurface.GetEdges).
    /// </summary>
    public RayXYZArray GetEdges(bool getDir)
    {
      RayXYZArray rays = new RayXYZArray();
      for (int i = 0; i < GetSurfaceCount(); i++)
      {
        CyRoofSurface surface = GetSurface(i);
        if (surface != null)
        {
          rays.AddRange(surface.GetEdges(getDir));
        }
      }
      return rays;
    }

    /// <summary>
    /// The rafter of the crease in the section's profile (x: distance from the wall into the
    /// building, y: height): from the crease position one unit up the slope.
    /// </summary>
    public Line2 GetRafterLine()
    {
      return new Line2(mPos.x, mPos.y, mPos.x + Math.Cos(mPitch), mPos.y + Math.Sin(mPitch));
    }

    /// <summary>
    /// Height of the crease plane in the section's profile at the distance from the wall.
    /// </summary>
    internal double GetHeightInDistance(double distance)
    {
      return mPos.y + Math.Tan(mPitch) * (distance - mPos.x);
    }
  }
}
