/*
 * Represents one cell between consecutive entries of the arrays F, U and P reached through the
 * super element's L, placed by three integer offsets from the origin indices hj, hk and hl. A cell
 * may also hold a box Solid built at given coordinates and size. Draw, AddToScene and GetCenter
 * use that solid when it exists, and otherwise read the cell's two corners from the arrays at the
 * origin plus offset and one above. GetBounds and GetLayerIndex always use the arrays. Dispose
 * releases only the box solid and is also called by the finalizer.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.CySolid;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.PlugIns.PsiTherm3D.Mesh;

namespace A
{
  internal class MeshCell : IDisposable
  {
    private MeshSuperElement superElement;
    private Solid boxSolid;
    private Solid secondSolid;
    private bool marked;
    private int offsetX = -1;
    private int offsetY = -1;
    private int offsetZ = -1;
    
    /// <summary>
    /// Without a box solid, all geometry comes from the arrays at origin plus offset.
    /// </summary>
    public MeshCell(MeshSuperElement superElement, int offsetX, int offsetY, int offsetZ)
    {
      this.superElement = superElement;
      this.offsetX = offsetX;
      this.offsetY = offsetY;
      this.offsetZ = offsetZ;
    }
    
    /// <summary>
    /// Chains to the offset constructor, then creates a box of the given size and moves it by (x,
    /// y, z). The offsets still drive GetBounds and GetLayerIndex.
    /// </summary>
    public MeshCell(MeshSuperElement superElement, int offsetX, int offsetY, int offsetZ, double x, double y, double z, Vector3 size)
      : this(superElement, offsetX, offsetY, offsetZ)
    {
      this.boxSolid = new Solid();
      this.boxSolid.Box(size);
      this.boxSolid.Translate(x, y, z);
    }
    
    internal MeshSuperElement SuperElement => this.superElement;
    
    public Solid BoxSolid
    {
      get => this.boxSolid;
      set => this.boxSolid = value;
    }
    
    public Solid SecondSolid
    {
      get => this.secondSolid;
      set => this.secondSolid = value;
    }
    
    public bool Marked
    {
      get => this.marked;
      set => this.marked = value;
    }
    
    public int OffsetX
    {
      get => this.offsetX;
      set => this.offsetX = value;
    }
    
    public int OffsetY
    {
      get => this.offsetY;
      set => this.offsetY = value;
    }
    
    public int OffsetZ
    {
      get => this.offsetZ;
      set => this.offsetZ = value;
    }
    
    /// <summary>
    /// The finalizer also disposes the box solid, so a cell never disposed explicitly still
    /// releases it when collected.
    /// </summary>
    ~MeshCell() => this.Dispose();
    
    public void Dispose()
    {
      if (this.boxSolid == null)
        return;
      this.boxSolid.Dispose();
    }
    
    public void Draw(MeshPlotManager plot, Pen pen)
    {
      if (this.boxSolid != null)
      {
        foreach (Poly3Ex poly3Ex in this.boxSolid.FacesPolys())
        {
          foreach (Poly3 contour in poly3Ex.Contours)
            plot.DrawPolygon(pen, contour);
        }
      }
      else
      {
        QLL grid = this.superElement.L.L;
        NLL origin = this.superElement.L;
        // Index i gives the lower coordinate and i + 1 the upper one on each axis, so each index
        // must be at least one below its array's length. Example: hj = 2 and offsetX = 3 read F[5]
        // and F[6].
        int index1 = origin.hj + this.offsetX;
        int index2 = origin.hk + this.offsetY;
        int index3 = origin.hl + this.offsetZ;
        double f1_1 = grid.F[index1];
        double f1_2 = grid.F[index1 + 1];
        double u1_1 = grid.U[index2];
        double u1_2 = grid.U[index2 + 1];
        double p1_1 = grid.P[index3];
        double p1_2 = grid.P[index3 + 1];
        // Twelve edges of the axis-aligned box: four at the lower P value, four at the upper one,
        // then four verticals joining them.
        plot.DrawLine(pen, f1_1, u1_1, p1_1, f1_2, u1_1, p1_1);
        plot.DrawLine(pen, f1_2, u1_1, p1_1, f1_2, u1_2, p1_1);
        plot.DrawLine(pen, f1_2, u1_2, p1_1, f1_1, u1_2, p1_1);
        plot.DrawLine(pen, f1_1, u1_2, p1_1, f1_1, u1_1, p1_1);
        plot.DrawLine(pen, f1_1, u1_1, p1_2, f1_2, u1_1, p1_2);
        plot.DrawLine(pen, f1_2, u1_1, p1_2, f1_2, u1_2, p1_2);
        plot.DrawLine(pen, f1_2, u1_2, p1_2, f1_1, u1_2, p1_2);
        plot.DrawLine(pen, f1_1, u1_2, p1_2, f1_1, u1_1, p1_2);
        plot.DrawLine(pen, f1_1, u1_1, p1_1, f1_1, u1_1, p1_2);
        plot.DrawLine(pen, f1_2, u1_1, p1_1, f1_2, u1_1, p1_2);
        plot.DrawLine(pen, f1_2, u1_2, p1_1, f1_2, u1_2, p1_2);
        plot.DrawLine(pen, f1_1, u1_2, p1_1, f1_1, u1_2, p1_2);
      }
    }
    
    /// <summary>
    /// Builds a colored line from two points, parents it to node and adds it to node's Lines3D; the
    /// index Add returns is not used.
    /// </summary>
    private static void AddLine(
      double x1,
      double y1,
      double z1,
      double x2,
      double y2,
      double z2,
      ISceneNode node,
      Color4 color)
    {
      ColoredLine3 coloredLine3 = new ColoredLine3();
      coloredLine3.Color = color;
      coloredLine3.Line.p1.x = x1;
      coloredLine3.Line.p1.y = y1;
      coloredLine3.Line.p1.z = z1;
      coloredLine3.Line.p2.x = x2;
      coloredLine3.Line.p2.y = y2;
      coloredLine3.Line.p2.z = z2;
      coloredLine3.ParentNode = node;
      int num = node.Lines3D.Add(coloredLine3);
    }
    
    public void AddToScene(ISceneNode node, Color4 color)
    {
      if (this.boxSolid != null)
      {
        Poly3ExList poly3ExList = this.boxSolid.FacesPolys();
        List<ColoredLine3> coloredLine3List = new List<ColoredLine3>();
        foreach (Poly3Ex poly3Ex in poly3ExList)
        {
          foreach (Poly3 contour in poly3Ex.Contours)
          {
            for (int index1 = 0; index1 < contour.Points.Count; ++index1)
            {
              // The modulo closes each contour, joining the last point back to the first.
              int index2 = (index1 + 1) % contour.Points.Count;
              Vector3 vector3_1 = contour.Points[index1];
              Vector3 vector3_2 = contour.Points[index2];
              ColoredLine3 coloredLine3_1 = null;
              // An earlier line is reused when F accepts its p1 against this edge's end point and
              // its p2 against the start point, so an edge met again in reverse order is not added
              // twice.
              foreach (ColoredLine3 coloredLine3_2 in coloredLine3List)
              {
                if (MeshGenerator3D.F(coloredLine3_2.Line.p1, vector3_2) && MeshGenerator3D.F(coloredLine3_2.Line.p2, vector3_1))
                {
                  coloredLine3_1 = coloredLine3_2;
                  break;
                }
              }
              if (coloredLine3_1 == null && coloredLine3_1 == null)
              {
                ColoredLine3 coloredLine3_3 = new ColoredLine3();
                coloredLine3_3.Color = color;
                coloredLine3_3.Line.p1.CopyValuesFrom(vector3_1);
                coloredLine3_3.Line.p2.CopyValuesFrom(vector3_2);
                coloredLine3_3.ParentNode = node;
                int num = node.Lines3D.Add(coloredLine3_3);
                // Only lines from this call are tracked, so duplicates are checked within one
                // AddToScene, not against lines already on node.
                coloredLine3List.Add(coloredLine3_3);
              }
            }
          }
        }
        poly3ExList.Clear();
        poly3ExList = null;
        coloredLine3List.Clear();
        coloredLine3List = null;
      }
      else
      {
        QLL grid = this.superElement.L.L;
        NLL origin = this.superElement.L;
        int index1 = origin.hj + this.offsetX;
        int index2 = origin.hk + this.offsetY;
        int index3 = origin.hl + this.offsetZ;
        double f1_1 = grid.F[index1];
        double f1_2 = grid.F[index1 + 1];
        double u1_1 = grid.U[index2];
        double u1_2 = grid.U[index2 + 1];
        double p1_1 = grid.P[index3];
        double p1_2 = grid.P[index3 + 1];
        // Same twelve box edges as in Draw, added as scene lines with the given color.
        MeshCell.AddLine(f1_1, u1_1, p1_1, f1_2, u1_1, p1_1, node, color);
        MeshCell.AddLine(f1_2, u1_1, p1_1, f1_2, u1_2, p1_1, node, color);
        MeshCell.AddLine(f1_2, u1_2, p1_1, f1_1, u1_2, p1_1, node, color);
        MeshCell.AddLine(f1_1, u1_2, p1_1, f1_1, u1_1, p1_1, node, color);
        MeshCell.AddLine(f1_1, u1_1, p1_2, f1_2, u1_1, p1_2, node, color);
        MeshCell.AddLine(f1_2, u1_1, p1_2, f1_2, u1_2, p1_2, node, color);
        MeshCell.AddLine(f1_2, u1_2, p1_2, f1_1, u1_2, p1_2, node, color);
        MeshCell.AddLine(f1_1, u1_2, p1_2, f1_1, u1_1, p1_2, node, color);
        MeshCell.AddLine(f1_1, u1_1, p1_1, f1_1, u1_1, p1_2, node, color);
        MeshCell.AddLine(f1_2, u1_1, p1_1, f1_2, u1_1, p1_2, node, color);
        MeshCell.AddLine(f1_2, u1_2, p1_1, f1_2, u1_2, p1_2, node, color);
        MeshCell.AddLine(f1_1, u1_2, p1_1, f1_1, u1_2, p1_2, node, color);
      }
    }
    
    /// <summary>
    /// min and max are filled in place, so callers must pass existing vectors; the three indices
    /// come back through ref.
    /// </summary>
    public void GetBounds(Vector3 min, Vector3 max, ref int indexX, ref int indexY, ref int indexZ)
    {
      QLL grid = this.superElement.L.L;
      NLL origin = this.superElement.L;
      indexX = origin.hj + this.offsetX;
      indexY = origin.hk + this.offsetY;
      indexZ = origin.hl + this.offsetZ;
      min.x = grid.F[indexX];
      max.x = grid.F[indexX + 1];
      min.y = grid.U[indexY];
      max.y = grid.U[indexY + 1];
      min.z = grid.P[indexZ];
      max.z = grid.P[indexZ + 1];
    }
    
    public Vector3 GetCenter()
    {
      Vector3 vector3_1 = null;
      if (this.boxSolid != null)
      {
        vector3_1 = this.boxSolid.CenterOfMass();
      }
      else
      {
        QLL grid = this.superElement.L.L;
        NLL origin = this.superElement.L;
        int index1 = origin.hj + this.offsetX;
        int index2 = origin.hk + this.offsetY;
        int index3 = origin.hl + this.offsetZ;
        // The centre is the midpoint of the lower and upper corners: corners (0,0,0) and (2,4,6)
        // give (1,2,3).
        Vector3 vector3_2 = new Vector3(grid.F[index1], grid.U[index2], grid.P[index3]);
        Vector3 vector3_3 = new Vector3(grid.F[index1 + 1], grid.U[index2 + 1], grid.P[index3 + 1]);
        vector3_1 = (vector3_2 + vector3_3) * 0.5;
      }
      return vector3_1;
    }
    
    /// <summary>
    /// Returns hl + offsetZ, the same index that Draw and GetBounds use for the P array.
    /// </summary>
    public int GetLayerIndex()
    {
      QLL grid = this.superElement.L.L;
      return this.superElement.L.hl + this.offsetZ;
    }
  }
}
