/*
 * Previews a sweep solid while its path is drawn. Update, called by the tool on pointer moves,
 * computes the solid for the drawn points plus the cursor point and keeps its face polygons.
 * Draw3D then shows the polygon, the crosswire and those faces in 3D views, while Draw paints the
 * rubber-band polygon and a crosshair with GDI.
 */
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;

using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

using Torvolio.CySolid;
using Torvolio.CySolid.Csg;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System.Windows.Forms;


namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  #region Klasse SweepCursor

  public class SweepCursor : CursorPolygon
  {
    /// <summary>
    /// Sweep node used for previews, taken from a clone of the properties rather than from the
    /// tool's property list.
    /// </summary>
    private CsgNodeSweep sweepNode;
    /// <summary>
    /// Face polygons of the last preview solid; null when Update found nothing to show.
    /// </summary>
    private Poly3ExList visualizationPolygons;

    public SweepCursor (Torvolio.CyCore.Tools.Tool tool, BasePropertiesCollList propsList)
      : base (tool, true)
    {
      Torvolio.CaltaRa.Elements.SolidConstruction.SolidConstructionProperties props = 
        propsList.GetTypedObject (typeof (Torvolio.CaltaRa.Elements.SolidConstruction.SolidConstructionProperties))
        as Torvolio.CaltaRa.Elements.SolidConstruction.SolidConstructionProperties;

      if (null != props)
        this.sweepNode = ((Torvolio.CaltaRa.Elements.SolidConstruction.SolidConstructionProperties) props.Clone ()).SolidTree.Root.Clone () as CsgNodeSweep;
    }

    public CsgNodeSweep SweepNode
    {
      get { return this.sweepNode; }
      set { this.sweepNode = value; }
    }

    public void Update ()
    {
      this.visualizationPolygons = null;
      base.Lines3DClear ();

      Torvolio.CyCore.Tools.ToolPolygon tp = this.tool as Torvolio.CyCore.Tools.ToolPolygon;
      if (null == tp)
        return;

      // No preview before a first point or while the cursor still sits on it.
      if (null == tp.Poly || 0 == tp.Poly.PointCount ||
          tp.Poly.Points[0].NearEqual (base.Tool.CurrentPoint))
      {
        return;
      }

      Solid sckVisualizationSolid = null;
      if (null != this.sweepNode)
      {
        Poly3 editingPolygon = new Poly3 (tp.Poly);

        // The cursor point is appended unless it repeats the last point, so the cursor doesn't add
        // a zero-length last segment.
        if (false == editingPolygon.LastPoint.NearEqual (base.Tool.CurrentPoint))
          editingPolygon.Points.Add (base.Tool.CurrentPoint);

        this.sweepNode.Path.CopyValuesFrom (editingPolygon);

        SolidToolSweep sckSweepTool = this.tool as SolidToolSweep;
        // Planes come from the sweep tool only; for other polygon tools the node keeps its planes.
        if (null != sckSweepTool)
        {
          this.sweepNode.Planes.Clear ();
          this.sweepNode.Planes.AddRange (sckSweepTool.Planes);
        }

        sckVisualizationSolid = this.sweepNode.ComputeSolid (null);
      }

      if (null != sckVisualizationSolid)
        this.visualizationPolygons = sckVisualizationSolid.FacesPolys ();
    }

    public override void Draw (System.Drawing.Graphics graphics, Torvolio.CyCore.IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
    {
      // Cursor position in device pixels, the centre of the crosshair.
      System.Drawing.Point DCCenter = viewMap.WCtoDC (point);

      Torvolio.CyCore.Tools.ToolPolygon toolPolygon = this.Tool as Torvolio.CyCore.Tools.ToolPolygon;

      if (null != toolPolygon && 0 < toolPolygon.Poly.PointCount)
      {
        Poly3 currentPolygon = new Poly3 (toolPolygon.Poly);
        currentPolygon.Points.Add (point);

        base.Lines3DAddPoly (currentPolygon);
        base.DrawLines3D (graphics, viewMap, Torvolio.CyMath.Vector3.zeroVector);
      }

      using (Torvolio.CyCore.Cursors.Cursor.GdiXorDrawing gdi =
              new Torvolio.CyCore.Cursors.Cursor.GdiXorDrawing (graphics, lineWidth, lineColor))
      {
        // Crosshair arms reach 10 pixels each way; for centre (100,50) the lines run from (100,40)
        // to (100,60) and from (90,50) to (110,50).
        System.Drawing.Point p1 = new System.Drawing.Point (DCCenter.X, DCCenter.Y - 10);
        System.Drawing.Point p2 = new System.Drawing.Point (DCCenter.X, DCCenter.Y + 10);
        gdi.DrawLine (p1, p2);

        p1.X = DCCenter.X - 10;
        p1.Y = DCCenter.Y;
        p2.X = DCCenter.X + 10;
        p2.Y = DCCenter.Y;
        gdi.DrawLine (p1, p2);
      }
    }

    public override void Draw3D (Torvolio.CyCore.IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
    {
      Torvolio.CyCore.ViewMap3D viewMap3D = viewMap as Torvolio.CyCore.ViewMap3D;
      if (null == viewMap3D)
        return;

      if (null == this.visuObject)
        return;

      // Lines and faces from the previous frame are cleared first, so a hidden crosswire also
      // hides the polygon and solid preview.
      this.visuObject.Lines3D.Clear ();
      this.visuFaces.ClearGeometry ();

      // Bitmuster für Visualisierung prüfen!
      if (false == Torvolio.PrilaZo.FlagSet.AnyFlagsSet (
            this.drawFlags, Torvolio.CyCore.Cursors.CursorDrawingFlags.DrawCrosswireCursor))
      {
        return;
      }

      base.DrawCrosswire3D (point);

      Torvolio.CyCore.Tools.ToolPolygon toolPolygon = this.tool as Torvolio.CyCore.Tools.ToolPolygon;

      if (null != toolPolygon && 0 < toolPolygon.Poly.PointCount &&
          false == toolPolygon.Poly.Points[0].NearEqual (point))
      {
        Poly3 currentPolygon = (Poly3)toolPolygon.Poly.Clone ();
        if (false == currentPolygon.LastPoint.NearEqual (point))
          currentPolygon.Points.Add (point);

        // The preview face normal is turned against the camera direction, flipped when their dot
        // product is positive; with fewer than three points, or no plane, the Z axis is used.
        Torvolio.CyMath.Vector3 n = null;
        if (3 <= currentPolygon.PointCount)
        {
          Torvolio.CyMath.Plane plane = currentPolygon.GetPolygonPlane ();
          if (null != plane)
          {
            n = plane.Normal;
            if (0 < viewMap3D.Camera.Direction.DotProduct (n))
              n.Invert ();
          }
        }

        base.DrawPolygon3D (currentPolygon, n ?? Torvolio.CyMath.Vector3.unitZ);
      }

      // Faces come from the last Update, not from this call's point.
      if (null != this.visualizationPolygons)
      {
        this.Lines3DAddPolys (this.visualizationPolygons);
        this.visuFaces.AddPolygons (this.visualizationPolygons);
      }

      viewMap3D.AddVisuObject (this.visuObject);
    }
  }

  #endregion Klasse SweepCursor
}
