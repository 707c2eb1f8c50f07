/*
 * Previews a free-form sweep while points are being picked. Update turns the tool's polygon plus
 * the current cursor point into one swept solid per segment, and the Draw methods render the
 * result. Update fills paths, polysByPaths and the restricted-plane squares, and Draw3D only reads
 * them, so Update must run before Draw3D for the preview to match the cursor. From the second
 * segment on, the joint with the previous segment is filled by intersecting two slightly extended
 * sweeps of the constructor's profile and merging that into the segment's solid. Draw paints a 2D
 * rubber-band polygon with a crosshair, and Draw3D paints the crosswire, polygon, sweep faces and
 * restricted planes.
 */
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System.Collections.Generic;
using System.Drawing;

namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  public class SweepFreeCursor : CursorPolygon
  {
    #region Members

    /// <summary>
    /// One line per polygon point; Update overwrites each line's endpoints with consecutive
    /// segments of the polygon that ends at the cursor.
    /// </summary>
    private List<Line3> paths;
    /// <summary>
    /// Face polygons of all segment solids built by Update, drawn by Draw3D; stays null until
    /// Update first runs.
    /// </summary>
    private Poly3ExList polysByPaths;
    /// <summary>
    /// Unrotated 2D profile used for the joint sweeps; null when no PathConstructionProperties were
    /// supplied.
    /// </summary>
    private Poly2 profile;
    /// <summary>
    /// 20 by 20 square in the XY plane, mapped into RestrictedPlane by Update and drawn in red by
    /// Draw3D.
    /// </summary>
    private Poly3 restrictedPlaneVisu;
    private Poly3 restrictedPlaneVisu2;

    #endregion Members

    #region Constructors

    public SweepFreeCursor(Tool tool, BasePropertiesCollList propsList) : base(tool, true)
    {
      paths = new List<Line3>();
      PathConstructionProperties pProps = propsList.GetTypedObject(typeof(PathConstructionProperties)) as PathConstructionProperties;
      // With the null-conditional, missing properties leave profile null instead of throwing here.
      profile = pProps?.Face.GetPoly2(true);
    }

    #endregion Constructors

    #region Properties

    public List<Line3> Paths
    {
      // Returns the live list, which Update clears and refills on every call.
      get { return paths; }
    }

    internal ISceneNode VisuObject
    {
      get { return visuObject; }
    }

    #endregion Properties

    #region Methods

    public void Update()
    {
      //Liste wird neu aufgebaut mit Boxen die als Pfade dienen
      polysByPaths = null;
      polysByPaths = new Poly3ExList();

      Lines3DClear();
      SolidToolFree tool = base.tool as SolidToolFree;
      if (tool == null) return;
      // A polygon whose first point equals the cursor yields no segments, so the previous boxes
      // are left empty.
      if (tool.Poly == null || tool.Poly.PointCount == 0 || tool.Poly.Points[0].NearEqual(tool.CurrentPoint)) return;
      paths.Clear();
      // A start line is added for every polygon point, even though the loop below may use one
      // fewer.
      for (int i = 0; i < tool.Poly.Points.Count; i++)
      {
        paths.Add(new Line3(tool.Poly.Points[i], tool.CurrentPoint));
      }
      Poly3 pStamp = new Poly3(tool.Poly);
      if (!pStamp.LastPoint.NearEqual(tool.CurrentPoint))
      {
        pStamp.Points.Add(tool.CurrentPoint);
      }

      for (int i = 0; i < paths.Count; i++)
      {
        // Example: 3 tool points and a new cursor point give a 4-point stamp and 3 segments, so
        // all 3 paths are used; if the cursor equals the last point, the stamp has 3 points and
        // the loop stops at i = 2.
        if (pStamp.PointCount < i + 2)
        { //current point muss angelegt werden
          break;
        }
        Line3 path = paths[i];
        Poly3 box = new Poly3();
        box.Points.Add(new Vector3(pStamp.Points[i]));
        box.Points.Add(new Vector3(pStamp.Points[i + 1]));
        path.p1.CopyValuesFrom(box.FirstPoint);
        path.p2.CopyValuesFrom(box.LastPoint);

        SolidToolFree tool2 = base.tool as SolidToolFree;
        Solid boxSolid = new Solid();
        boxSolid.IgnoreIntegrity = true;
        Poly3 profile = new Poly3(((PathConstructionProperties)tool2.Properties.GetTypedObject(typeof(PathConstructionProperties))).Face.GetPoly2(true));
        // This per-segment profile is turned a quarter turn about Z around its center before
        // sweeping, unlike the joint sweeps below, which use the unrotated field.
        profile.Rotate(profile.GetCenter(), Vector3.unitZ, System.Math.PI / 2.0);

        boxSolid.Sweep(profile, box, 0, 0, 0, 0);

        if (i > 0)
        {
          if (tool2?.RestrictedPlane != null)
          {
            restrictedPlaneVisu = new Poly3();
            restrictedPlaneVisu.Points.Add(new Vector3(-10, -10, 0));
            restrictedPlaneVisu.Points.Add(new Vector3(10, -10, 0));
            restrictedPlaneVisu.Points.Add(new Vector3(10, 10, 0));
            restrictedPlaneVisu.Points.Add(new Vector3(-10, 10, 0));
            restrictedPlaneVisu.Closed = true;
            restrictedPlaneVisu2 = new Poly3(restrictedPlaneVisu);

            // Inverting the inverse matrix gives the plane's own placement, which moves the XY
            // square onto the restricted plane.
            restrictedPlaneVisu.Transform(tool2.RestrictedPlane.CreateInverseMatrix().Inverse());
            if (tool2.RestrictedPlane2 != null)
            {
              restrictedPlaneVisu2.Transform(tool2.RestrictedPlane2.CreateInverseMatrix().Inverse());
            }
          }

          Line3 test = new Line3(box.Points[0], box.Points[1]);
          if (test.Length > 0)
          {
            test.Extend(1, 0); // für Überlapp um 1mm verlängern
            box = new Poly3();
            // The endpoints are added in reverse, so this sweep runs from the segment's end back
            // to its start.
            box.Points.Add(test.p2);
            box.Points.Add(test.p1);

            // Aktuelle Box für Intersection
            Solid intersection = new Solid();
            intersection.Sweep(new Poly3(this.profile), box, 0, 0, 0, 0);

            // Box auf vorherigen Pfad
            box = new Poly3();
            box.Points.Add(new Vector3(paths[i - 1].p1));
            box.Points.Add(new Vector3(paths[i - 1].p2));
            test.p1.CopyValuesFrom(box.FirstPoint);
            test.p2.CopyValuesFrom(box.LastPoint);

            // A degenerate previous segment ends the whole Update, so the current box and any
            // later ones are not added to polysByPaths.
            if (test.Length < 1e-5)
            {
              return;
            }
            test.Extend(0, 1); // um einen millimeter verlängern
            box = new Poly3();
            box.Points.Add(test.p1);
            box.Points.Add(test.p2);

            Solid box2 = new Solid();

            SolidCollList solids = new SolidCollList();
            solids.Add(intersection);
            solids.Add(box2);
            box2.Sweep(new Poly3(this.profile), box, 0, 0, 0, 0);

            // Seite 1
            intersection.Intersection(new Solid(box2));
            boxSolid.Merge(intersection);
          }
        }

        polysByPaths.AddRange(boxSolid.FacesPolys());
      }
    }

    public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
    {
      // Device coordinates of the cursor, used only for the crosshair below.
      Point point2 = viewMap.WCtoDC(point);
      ToolPolygon tool = this.Tool as ToolPolygon;
      if (tool != null)
      {
        if (tool.Poly.PointCount > 0)
        {
          Poly3 current = new Poly3(tool.Poly);
          foreach (Line3 t in current.GetEdges())
          {
          }
          // The cursor point is appended without a duplicate check, unlike Update and Draw3D.
          current.Points.Add(point);
          this.Lines3DAddPoly(current);
          this.DrawLines3D(graphics, viewMap, Vector3.zeroVector);
        }
      }
      using (Cursor.GdiXorDrawing xorDraw = new Cursor.GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
      {
        // The crosshair reaches 10 pixels from the cursor in each direction, vertical stroke
        // first, then horizontal.
        Point topDC = new Point(point2.X, point2.Y - 10);
        Point bottomDC = new Point(point2.X, point2.Y + 10);
        xorDraw.DrawLine(topDC, bottomDC);
        topDC.X = point2.X - 10;
        topDC.Y = point2.Y;
        bottomDC.X = point2.X + 10;
        bottomDC.Y = point2.Y;
        xorDraw.DrawLine(topDC, bottomDC);
      }
    } 

    public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
    {
      ViewMap3D viewMap2 = viewMap as ViewMap3D;
      if (viewMap2 == null) return;
      if (visuObject == null) return;
      visuObject.Lines3D.Clear();
      visuObject.Lines3D.Clear();
      visuObject.RemoveChildren();
      visuFaces.ClearGeometry();
      visuFaces.RemoveChildren();
      // Without the crosswire flag, everything was just cleared, so the cursor shows nothing at
      // all in 3D.
      if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.DrawCrosswireCursor)) return;
      DrawCrosswire3D(point);
      SolidToolFree sTool = tool as SolidToolFree;
      if (sTool != null && sTool.Poly.PointCount > 0 && !sTool.Poly.Points[0].NearEqual(point))
      {
        Poly3 polygon = (Poly3)sTool.Poly.Clone();
        if (!polygon.LastPoint.NearEqual(point))
        {
          polygon.Points.Add(point);
        }

        Vector3 normal = null;
        // A plane can only be taken from three or more points; otherwise the polygon is drawn with
        // +Z as its normal.
        if (polygon.PointCount >= 3)
        {
          Plane plane = polygon.GetPolygonPlane();
          if (plane != null)
          {
            normal = plane.Normal;
            // A positive dot product means the normal points away from the camera, so it is
            // flipped to face the viewer.
            if (viewMap2.Camera.Direction.DotProduct(normal) > 0)
            {
              normal.Invert();
            }
          }
        }
        DrawPolygon3D(polygon, normal ?? Vector3.unitZ);
      }
      visuFaces.Material.Transparency = 0;
      if (polysByPaths != null)
      {
        Lines3DAddPolys(polysByPaths);
        visuFaces.AddPolygons(polysByPaths);
      }

      IGeometryNode restrictedPlaneNode = SceneManager.CreateGeometryNode();
      restrictedPlaneNode.Material = SceneManager.CreateBaseMaterial();
      restrictedPlaneNode.Material.BaseColor = new Color4(Color.Red);
      restrictedPlaneNode.Material.Transparency = 0.5;
      // restrictedPlaneVisu is whatever the last Update with a restricted plane left, and the node
      // is attached only when RestrictedPlane is set.
      restrictedPlaneNode.AddPolygon(restrictedPlaneVisu);

      restrictedPlaneNode.Material.TwoSided = true;
      if (sTool != null && sTool.RestrictedPlane != null)
      {
        visuObject.AddChild(restrictedPlaneNode);
      }
      viewMap2.AddVisuObject(visuObject);

      if (sTool != null && sTool.RestrictedPlane2 != null)
      {
        restrictedPlaneNode = SceneManager.CreateGeometryNode();
        restrictedPlaneNode.Material = SceneManager.CreateBaseMaterial();
        restrictedPlaneNode.Material.BaseColor = new Color4(Color.Green);
        restrictedPlaneNode.Material.Transparency = 0.5;
        restrictedPlaneNode.AddPolygon(restrictedPlaneVisu2);
        restrictedPlaneNode.Material.TwoSided = true;
        visuObject.AddChild(restrictedPlaneNode);

        // The sweep faces are attached as a child of visuObject only in this branch, after the
        // green plane.
        visuObject.AddChild(visuFaces);
        viewMap2.AddVisuObject(visuObject);
      }
    }

    #endregion Methods
  }
}
