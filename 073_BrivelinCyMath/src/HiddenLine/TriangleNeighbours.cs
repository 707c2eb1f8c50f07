using System.Runtime.CompilerServices;

using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.HiddenLine
{
  /// <summary>
  /// Neighbour flags of triangle edges: FindNeighbours marks every edge that a triangle shares
  /// with another triangle of the list (edge 0 is p1-p2, 1 is p2-p3, 2 is p3-p1), so that only
  /// the unshared edges, the border of a mesh, need to be drawn.
  /// </summary>
  public static class TriangleNeighbours
  {
    static readonly ConditionalWeakTable<Triangle3, bool[]> flags = new ConditionalWeakTable<Triangle3, bool[]>();

    /// <summary>
    /// Sets the flags of all edges of the triangles that another triangle of the list shares
    /// (same end points, near equal, in either direction); the other flags are cleared.
    /// </summary>
    public static void FindNeighbours(Triangle3List triangles)
    {
      foreach (Triangle3 t in triangles)
      {
        bool[] f = GetFlags(t);
        f[0] = f[1] = f[2] = false;
      }

      for (int i = 0; i < triangles.Count; i++)
      {
        for (int j = i + 1; j < triangles.Count; j++)
        {
          for (int ei = 0; ei < 3; ei++)
          {
            for (int ej = 0; ej < 3; ej++)
            {
              if (SameEdge(triangles[i], ei, triangles[j], ej))
              {
                GetFlags(triangles[i])[ei] = true;
                GetFlags(triangles[j])[ej] = true;
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// True when FindNeighbours found another triangle on the edge (0: p1-p2, 1: p2-p3,
    /// 2: p3-p1) of the triangle.
    /// </summary>
    public static bool TriangleGetFlag(Triangle3 tri, int edge)
    {
      bool[] f;
      return flags.TryGetValue(tri, out f) && f[edge];
    }

    static bool[] GetFlags(Triangle3 tri)
    {
      return flags.GetValue(tri, t => new bool[3]);
    }

    static bool SameEdge(Triangle3 a, int ea, Triangle3 b, int eb)
    {
      Vector3 a1 = Corner(a, ea), a2 = Corner(a, (ea + 1) % 3);
      Vector3 b1 = Corner(b, eb), b2 = Corner(b, (eb + 1) % 3);
      return (a1.NearEqual(b1) && a2.NearEqual(b2)) || (a1.NearEqual(b2) && a2.NearEqual(b1));
    }

    static Vector3 Corner(Triangle3 tri, int index)
    {
      return index == 0 ? tri.p1 : index == 1 ? tri.p2 : tri.p3;
    }
  }
}
