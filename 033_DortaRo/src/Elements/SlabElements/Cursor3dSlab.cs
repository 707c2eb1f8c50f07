/*
 * Draws the 3D cursor preview for slab tools. When the tool is a SlabToolBase with a sweep vector
 * longer than 0.0001, DrawPolygon3D and DrawRect3D build a base polygon, from CalcCursorPoly3 or
 * from a rectangle spanned by the tool's points. That polygon is lifted by 0.001 plus the z of the
 * combined slab and inverse reference-plane matrix. LocalDrawSlab3D then extrudes it along the
 * sweep vector into visuObject lines and nodeRed faces. In every other case the base cursor draws
 * instead.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;
using DortaRo.Common;
using DortaRo.Common.Tools;

namespace DortaRo.Elements.SlabElements
{
  public class Cursor3dSlab : Cursor3dUniversal
  {
    public Cursor3dSlab(Tool tool)
      : base(tool)
    {
    }

    protected override void DrawPolygon2D(TorvolioTool3dUniversal theTool, Vector3 point)
    {
      base.DrawPolygon2D(theTool, point);
    }

    /// <summary>
    /// Uses CalcCursorPoly3 for the base polygon, while DrawRect3D builds its own rectangle with
    /// GetPolygon; the height and sweep handling are the same.
    /// </summary>
    protected override void DrawPolygon3D(TorvolioTool3dUniversal theTool, Vector3 point)
    {
      Geo3D.Poly3 poly;
      SlabToolBase slabTool = theTool as SlabToolBase;
      if (slabTool != null)
      {
        Matrix34 mat = slabTool.GetSlabMatrix();
        // Only the origin z of this combined matrix is used, as the height of the base polygon.
        mat *= slabTool.ReferenceplaneMatrixInvers;
        Vector3 sweepVec = slabTool.GetSweepVector();
        if (sweepVec != null)
        {
          // A sweep vector of length 0.0001 or less counts as having no thickness, so the base
          // cursor is drawn instead.
          if (sweepVec.Length > 0.0001)
          {
            // Example: a combined origin z of 2.5 puts the polygon at z 2.501.
            double off = 0.001;
            off += mat.Origin.z;
            poly = CalcCursorPoly3(theTool, point, off);
            if (poly != null)
            {
              LocalDrawSlab3D(poly, sweepVec, null);
              return;
            }
          }
        }
      }
      base.DrawPolygon3D(theTool, point);
    }

    /// <summary>
    /// Like DrawPolygon3D this falls back to the base class when the tool is not a slab tool, the
    /// sweep vector is null or short, or no rectangle can be built.
    /// </summary>
    protected override void DrawRect3D(TorvolioTool3dUniversal theTool, Vector3 point)
    {
      Geo3D.Poly3 poly;
      SlabToolBase slabTool = theTool as SlabToolBase;
      if (slabTool != null)
      {
        Matrix34 mat = slabTool.GetSlabMatrix();
        mat *= slabTool.ReferenceplaneMatrixInvers;
        Vector3 sweepVec = slabTool.GetSweepVector();
        if (sweepVec != null)
        {
          if (sweepVec.Length > 0.0001)
          {
            double off = 0.001;
            off += mat.Origin.z;
            poly = GetPolygon(theTool, point, off);
            if (poly != null)
            {
              LocalDrawSlab3D(poly, sweepVec, null);
              return;
            }
          }
        }
      }
      base.DrawRect3D(theTool, point);
    }

    /// <summary>
    /// Returns null until the tool has at least one point.
    /// </summary>
    Geo3D.Poly3 GetPolygon(TorvolioTool3dUniversal theTool, Vector3 P3, double sweepOff)
    {
      if (theTool.Count < 1)
        return null;
      // 
      // Build the rectangle of the slab
      // 
      Vector3 P1 = new Vector3(theTool.P1);
      Vector3 P2 = new Vector3(theTool.TargetPoint);
      if (theTool.Referenceplane != null)
      {
        // In reference-plane space the rectangle can be built axis-aligned from the bounding box
        // of the two points.
        P1 = theTool.ReferenceplaneMatrixInvers.MultPoint(P1);
        P2 = theTool.ReferenceplaneMatrixInvers.MultPoint(P2);
      }
      Geo3D.BBox3 box = new Geo3D.BBox3(P1, P2);
      Geo3D.Poly3 poly = new Geo3D.Poly3();
      // Example: P1 (0,0,0) and target (4,2,1) give (0,0), (4,0), (4,2), (0,2) and (0,0) again,
      // all at z 0 + sweepOff.
      int poi0 = poly.Points.Add(new Vector3(box.min.x, box.min.y, box.min.z + sweepOff));
      int poi1 = poly.Points.Add(new Vector3(box.max.x, box.min.y, box.min.z + sweepOff));
      int poi2 = poly.Points.Add(new Vector3(box.max.x, box.max.y, box.min.z + sweepOff));
      int poi3 = poly.Points.Add(new Vector3(box.min.x, box.max.y, box.min.z + sweepOff));
      // The fifth point repeats the first, so the rectangle is stored closed.
      int poi4 = poly.Points.Add(new Vector3(box.min.x, box.min.y, box.min.z + sweepOff));
      if (theTool.Referenceplane != null)
      {
        Geo3D.Poly3 poly2 = new Geo3D.Poly3();
        foreach (Vector3 p in poly.Points)
        {
          // Maps the corners back out of reference-plane space into the space the tool points came
          // from.
          poly2.Points.Add(theTool.ReferenceplaneMatrix.MultPoint(p));
        }
        poly = poly2;
      }
      return poly;
    }


    /// <summary>
    /// Copies the polygon shifted by sweepVec as the top, then adds bottom, top and connecting
    /// edges to visuObject and cap and side triangles to nodeRed. A null col leaves each
    /// ColoredLine3 with its default colour.
    /// </summary>
    protected void LocalDrawSlab3D(Geo3D.Poly3 poly, Vector3 sweepVec, Brivelin.CyVisu.Color4 col)
    {
      try
      {
        //
        // Calculate second poly by move of sweepVec
        //
        Geo3D.Poly3 poly2 = new Geo3D.Poly3();
        foreach (Vector3 p in poly.Points)
        {
          poly2.Points.Add(p + sweepVec);
        }

        //
        // Draw the two poly as lines and planes
        //
        int count = poly.Points.Count;
        for (int i = 0; i < count; ++i)
        {
          // Wraps the last point to the first, e.g. with count 5, i = 4 gives i2 = 0.
          int i2 = (i + 1) % count;
          ColoredLine3 line = new ColoredLine3();
          if (col != null)
          {
            line.Color = col;
          }
          line.Line.p1.CopyValuesFrom(poly.Points[i]);
          line.Line.p2.CopyValuesFrom(poly.Points[i2]);
          line.Endless = false;
          line.ParentNode = visuObject;
          int hint1 = visuObject.Lines3D.Add(line);

          line = new ColoredLine3();
          if (col != null)
          {
            line.Color = col;
          }
          line.Line.p1.CopyValuesFrom(poly2.Points[i]);
          line.Line.p2.CopyValuesFrom(poly2.Points[i2]);
          line.Endless = false;
          line.ParentNode = visuObject;
          visuObject.Lines3D.Add(line);

          line = new ColoredLine3();
          if (col != null)
          {
            line.Color = col;
          }
          line.Line.p1.CopyValuesFrom(poly.Points[i]);
          line.Line.p2.CopyValuesFrom(poly2.Points[i]);
          line.Endless = false;
          line.ParentNode = visuObject;
          int hint2 = visuObject.Lines3D.Add(line);
        }

        // Caps are only tessellated with three or more points.
        if (poly.Points.Count > 2)
        {
          //
          // Tesselate the two planes
          //
          Collections.Triangle3List tris = Brivelin.CyVisu.Tesselator.Tesselate(poly);
          if (tris != null)
          {
            foreach (Geo3D.Triangle3 triangle in tris)
            {
              // The bottom triangles are added in reverse vertex order, opposite to the top cap,
              // so the two caps wind in opposite directions.
              nodeRed.AddVertex(triangle.p3, new Vector2(triangle.p1.x, triangle.p1.y));
              nodeRed.AddVertex(triangle.p2, new Vector2(triangle.p2.x, triangle.p2.y));
              nodeRed.AddVertex(triangle.p1, new Vector2(triangle.p3.x, triangle.p3.y));
              nodeRed.AddFace();
            }
          }
          tris = Brivelin.CyVisu.Tesselator.Tesselate(poly2);
          if (tris != null)
          {
            foreach (Geo3D.Triangle3 triangle in tris)
            {
              nodeRed.AddVertex(triangle.p1, new Vector2(triangle.p1.x, triangle.p1.y));
              nodeRed.AddVertex(triangle.p2, new Vector2(triangle.p2.x, triangle.p2.y));
              nodeRed.AddVertex(triangle.p3, new Vector2(triangle.p3.x, triangle.p3.y));
              nodeRed.AddFace();
            }
          }
        }

        //
        // Tesselate all other quadratic faces
        //
        if (poly.Points.Count > 1)
        {
          for (int i = 0; i < count; ++i)
          {
            int i2 = (i + 1) % count;

            // Each side between points i and i2 becomes two triangles with fixed texture
            // coordinates.
            nodeRed.AddVertex(poly.Points[i], new Vector2(0, 0));
            nodeRed.AddVertex(poly.Points[i2], new Vector2(1, 0));
            nodeRed.AddVertex(poly2.Points[i], new Vector2(0, 1));
            nodeRed.AddFace();

            nodeRed.AddVertex(poly.Points[i2], new Vector2(0, 0));
            nodeRed.AddVertex(poly2.Points[i2], new Vector2(1, 1));
            nodeRed.AddVertex(poly2.Points[i], new Vector2(-1, 0));
            nodeRed.AddFace();
          }
        }
      }
      catch (Exception ex)
      {
        // Lines and faces added before the failure stay in visuObject and nodeRed.
        Logging.Log(this, "Error leads to unknown state in LocalDrawSlab3D." + "/" + "Fehler führt zu unbekanntem Zustand in LocalDrawSlab3D.", ex, LoggingType.Error);
      }
    }
  }
}
