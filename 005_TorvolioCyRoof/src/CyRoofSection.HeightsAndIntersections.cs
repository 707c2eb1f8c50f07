using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyRoof
{
  public partial class CyRoofSection
  {
    /// <summary>
    /// Height of the roof over the section's profile at the distance from the wall: the lowest
    /// of its crease planes there (verges excluded), as the roof computation takes the lower
    /// envelope. False (height untouched) when the section has no sloped crease.
    /// </summary>
    public bool ComputeHeightInDistance(double distance, DoubleObject height)
    {
      bool found = false;
      double lowest = 0.0;
      for (int i = 0; i < GetCreaseCount(); i++)
      {
        CyRoofCreaseBase crease = GetCrease(i);
        if (crease.IsVerge)
        {
          continue;
        }
        double h = crease.GetHeightInDistance(distance);
        if (!found || h < lowest)
        {
          lowest = h;
          found = true;
        }
      }
      if (found)
      {
        height.Value = lowest;
      }
      return found;
    }

    /// <summary>
    /// Where the line (in the section's profile: distance from the wall, height) meets the roof
    /// of the section: the point is written into point and the crease that carries the roof
    /// there is returned; null when the line meets none.
    /// </summary>
    public CyRoofCreaseBase GetIntersectionPoint(Line2 line, Vector2 point)
    {
      for (int i = 0; i < GetCreaseCount(); i++)
      {
        CyRoofCreaseBase crease = GetCrease(i);
        if (crease.IsVerge)
        {
          continue;
        }
        Vector2 hit = new Vector2();
        if (crease.GetRafterLine().IntersectLine(line, hit) == Line2.IntersectLineResult.Failed)
        {
          continue;
        }
        DoubleObject roofHeight = new DoubleObject();
        // the hit counts only where this crease is the roof, not under another crease's plane
        if (ComputeHeightInDistance(hit.x, roofHeight) && Math.Abs(roofHeight.Value - hit.y) < 1E-06)
        {
          point.x = hit.x;
          point.y = hit.y;
          return crease;
        }
      }
      return null;
    }

    /// <summary>
    /// The overhang beyond the half ridge of a monopitch roof: that of the verge section on the
    /// opposite side (its crease's overhang); 0 when the opposite side is no verge.
    /// </summary>
    public double GetMonopitchHalfRidgeOverhang()
    {
      if (mOpposide != null && mOpposide.IsVerge)
      {
        return mOpposide.GetCrease(0).Overhang;
      }
      return 0.0;
    }

    /// <summary>
    /// 1 when the walls of the roof wind counter-clockwise (the building left of each wall),
    /// -1 when clockwise; computed over the roof's non-dormer sections as the roof computation
    /// does. A section in no roof gives 1.
    /// </summary>
    internal double GetBuildingSide()
    {
      if (mParentRoof == null)
      {
        return 1.0;
      }
      double area = 0.0;
      for (int i = 0; i < mParentRoof.GetSectionCount(); i++)
      {
        CyRoofSection section = mParentRoof.GetSection(i);
        if (section.IsDormer || section.BaseLine == null)
        {
          continue;
        }
        area += section.BaseLine.p1.x * section.BaseLine.p2.y - section.BaseLine.p2.x * section.BaseLine.p1.y;
      }
      return area < 0.0 ? -1.0 : 1.0;
    }
  }
}
