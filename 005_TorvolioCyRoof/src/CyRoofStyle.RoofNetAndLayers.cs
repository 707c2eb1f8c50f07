using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using System;
using System.Collections;
using System.Collections.Generic;
using RoofCalc;

namespace Torvolio.CyRoof
{
  public partial class CyRoofStyle
  {
    public CyRoofStyle()
    {
      mRoofSections = new ArrayList();
      unsafe
      {
        mpRoof = CRoofNet.CreateFrom((CRoofNet*)CRoofNet.@new(8UL));
      }
    }

    /// <summary>
    /// Pitches that differ by less than the tolerance are set to the first of them, so that planes
    /// meant to be alike meet in level ridges.
    /// </summary>
    public void SetPitchesTogether(double tolerance)
    {
      List<CyRoofCreaseBase> creases = new List<CyRoofCreaseBase>();
      for (int i = 0; i < GetSectionCount(); i++)
      {
        CyRoofSection section = GetSection(i);
        for (int j = 0; j < section.GetCreaseCount(); j++)
        {
          creases.Add(section.GetCrease(j));
        }
      }
      for (int i = 0; i < creases.Count; i++)
      {
        for (int j = i + 1; j < creases.Count; j++)
        {
          if (creases[i].Pitch != creases[j].Pitch && Math.Abs(creases[i].Pitch - creases[j].Pitch) < tolerance)
          {
            creases[j].Pitch = creases[i].Pitch;
          }
        }
      }
    }

    /// <summary>
    /// Hands the base lines and creases of all sections (dormers aside, they stand on their parent
    /// roof) to the net.
    /// </summary>
    static unsafe void FillTheRoofNet(CyRoofStyle roof, CRoofNet* net)
    {
      RoofNet roofNet = net->Net;
      roofNet.Clear();
      for (int i = 0; i < roof.GetSectionCount(); i++)
      {
        CyRoofSection section = roof.GetSection(i);
        if (section.IsDormer)
        {
          continue;
        }
        int index = roofNet.AddSection(section.BaseLine.p1.x, section.BaseLine.p1.y, section.BaseLine.p2.x, section.BaseLine.p2.y);
        for (int j = 0; j < section.GetCreaseCount(); j++)
        {
          CyRoofCreaseBase crease = section.GetCrease(j);
          Vector2 pos = crease.Pos;
          roofNet.AddPlane(index, pos.x, pos.y, crease.Pitch, crease.Overhang, crease);
        }
      }
    }

    /// <summary>
    /// Puts the computed surfaces into the creases (as extern surfaces when externSurfaces is
    /// set), each point a CyRoofEdge whose info tells the type of the edge starting there, and
    /// sets Min and Max to the bounds of the roof.
    /// </summary>
    static unsafe void FillFromRoofNet(CyRoofStyle roof, CRoofNet* net, bool externSurfaces)
    {
      RoofNet roofNet = net->Net;
      Vector3 min = null;
      Vector3 max = null;
      foreach (RoofNet.Plane plane in roofNet.Planes)
      {
        CyRoofCreaseBase crease = plane.Key as CyRoofCreaseBase;
        if (crease == null)
        {
          continue;
        }
        if (!externSurfaces)
        {
          crease.Surfaces.Clear();
        }
        for (int s = 0; s < plane.Surfaces.Count; s++)
        {
          CyRoofSurface surface = new CyRoofSurface();
          List<double[]> points = plane.Surfaces[s];
          for (int k = 0; k < points.Count; k++)
          {
            double[] p = points[k];
            surface.Points.Add(new CyRoofEdge(p[0], p[1], p[2], new CyRoofEdgeInfo(surface, plane.EdgeTypes[s][k])));
            if (min == null)
            {
              min = new Vector3(p[0], p[1], p[2]);
              max = new Vector3(p[0], p[1], p[2]);
            }
            else
            {
              min.SetValues(Math.Min(min.x, p[0]), Math.Min(min.y, p[1]), Math.Min(min.z, p[2]));
              max.SetValues(Math.Max(max.x, p[0]), Math.Max(max.y, p[1]), Math.Max(max.z, p[2]));
            }
          }
          surface.Closed = true;
          if (externSurfaces)
          {
            crease.AddExternSurface(surface);
          }
          else
          {
            crease.AddSurface(surface);
          }
        }
      }
      if (min != null)
      {
        roof.Min = min;
        roof.Max = max;
      }
      // Each edge is linked to the edge of another surface that runs back along it (ridge, hip,
      // crease); of such a pair the edge found first is the active one.
      List<CyRoofEdge> edges = new List<CyRoofEdge>();
      foreach (Poly3 polygon in roof.GetRoofPolygons())
      {
        foreach (Vector3 point in polygon.Points)
        {
          edges.Add((CyRoofEdge)point);
        }
      }
      foreach (CyRoofEdge edge in edges)
      {
        foreach (CyRoofEdge other in edges)
        {
          if (edge.Info.NeighbourEdge == null && other.Info.ParentSurface != edge.Info.ParentSurface && edge.GetDistanceTo(other.P2) < 0.001 && edge.P2.GetDistanceTo(other) < 0.001)
          {
            edge.Info.NeighbourEdge = other;
            edge.Info.NeighbourSurface = other.Info.ParentSurface;
            other.Info.NeighbourEdge = edge;
            other.Info.NeighbourSurface = edge.Info.ParentSurface;
            other.Info.IsActive = false;
          }
        }
      }
    }

    void ReleaseRoof()
    {
      unsafe
      {
        if (mpRoof != null)
        {
          CRoofNet.Release(mpRoof);
          mpRoof = null;
        }
      }
    }

    /// <summary>
    /// A copy with copies of all sections and creases; dormer sections keep their place under the
    /// copied parent section. Computed surfaces are not copied.
    /// </summary>
    public CyRoofStyle Clone()
    {
      CyRoofStyle clone = new CyRoofStyle();
      Dictionary<CyRoofSection, CyRoofSection> copies = new Dictionary<CyRoofSection, CyRoofSection>();
      for (int i = 0; i < GetSectionCount(); i++)
      {
        CyRoofSection section = GetSection(i);
        Line3 line = new Line3(section.BaseLine);
        CyRoofSection copy;
        CyDormerSection dormer = section as CyDormerSection;
        if (dormer != null)
        {
          CyRoofSection parent = dormer.ParentSection;
          if (parent != null && copies.ContainsKey(parent))
          {
            parent = copies[parent];
          }
          copy = new CyDormerSection(line, parent, dormer.DormerIndex);
        }
        else
        {
          copy = new CyRoofSection(line);
        }
        copy.WallThickness = section.WallThickness;
        for (int j = 0; j < section.GetCreaseCount(); j++)
        {
          CyRoofCreaseBase crease = section.GetCrease(j).Clone();
          copy.AddCrease(crease);
        }
        if (section.Openings != null)
        {
          foreach (Torvolio.CyMath.Geo2D.Poly2 opening in section.Openings)
          {
            copy.AddOpening(opening.Clone() as Torvolio.CyMath.Geo2D.Poly2);
          }
        }
        copies[section] = copy;
        clone.AddSection(copy);
      }
      foreach (KeyValuePair<CyRoofSection, CyRoofSection> pair in copies)
      {
        if (pair.Key.Opposide != null && copies.ContainsKey(pair.Key.Opposide))
        {
          pair.Value.Opposide = copies[pair.Key.Opposide];
        }
      }
      clone.mMin = mMin == null ? null : new Vector3(mMin);
      clone.mMax = mMax == null ? null : new Vector3(mMax);
      clone.mBaseObjectReference = mBaseObjectReference;
      return clone;
    }

    public static CyRoofStyle CreateLayer(CyRoofStyle baseRoof, double distance)
    {
      return CreateLayer(baseRoof, distance, new CyRoofLayerProperties());
    }

    /// <summary>
    /// A roof parallel to the base roof at the given distance measured square to the roof planes
    /// (positive: above): every sloped crease is raised by distance / cos(pitch); verges stay.
    /// Returns null when the layer cannot be computed.
    /// </summary>
    public static CyRoofStyle CreateLayer(CyRoofStyle baseRoof, double distance, CyRoofLayerProperties props)
    {
      CyRoofStyle layer = CloneLayerAndInit(baseRoof, props ?? new CyRoofLayerProperties());
      for (int i = 0; i < layer.GetSectionCount(); i++)
      {
        CyRoofSection section = layer.GetSection(i);
        for (int j = 0; j < section.GetCreaseCount(); j++)
        {
          CyRoofCreaseBase crease = section.GetCrease(j);
          if (!crease.IsVerge)
          {
            crease.Height = crease.Height + distance / Math.Cos(crease.Pitch);
          }
        }
      }
      if (!layer.ComputeRoof())
      {
        layer.Dispose();
        return null;
      }
      return layer;
    }
  
    /// <summary>
    /// A layer like CreateLayer(baseRoof, distance, props), with its own distance for each crease
    /// of the base roof: distances holds CyRoofLayerDistance entries naming the base roof's crease;
    /// a crease without an entry stays where it is.
    /// </summary>
    public static CyRoofStyle CreateLayer(CyRoofStyle baseRoof, ArrayList distances, CyRoofLayerProperties props)
    {
      CyRoofStyle layer = CloneLayerAndInit(baseRoof, props ?? new CyRoofLayerProperties());
      for (int i = 0; i < layer.GetSectionCount(); i++)
      {
        CyRoofSection section = layer.GetSection(i);
        for (int j = 0; j < section.GetCreaseCount(); j++)
        {
          CyRoofCreaseBase crease = section.GetCrease(j);
          CyRoofCreaseBase baseCrease = baseRoof.GetSection(i).GetCrease(j);
          foreach (object entry in distances)
          {
            CyRoofLayerDistance distance = entry as CyRoofLayerDistance;
            if (distance != null && distance.creaseReference == baseCrease && !crease.IsVerge)
            {
              crease.Height = crease.Height + distance.distance / Math.Cos(crease.Pitch);
              break;
            }
          }
        }
      }
      if (!layer.ComputeRoof())
      {
        layer.Dispose();
        return null;
      }
      return layer;
    }
  }
}
