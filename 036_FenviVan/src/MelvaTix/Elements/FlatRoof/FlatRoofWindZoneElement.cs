/*
 * Computes wind-load zone polygons (F, G, H, L, K) along the edges of a flat roof surface, keeps
 * them as 3D polygons, and shows them as coloured solids in 3D, as hatched polygons in 2D, and as
 * zone names in the tooltip. Data moves in stages. UpdateSurface measures shadow polygons in each
 * edge's own frame and fills the per-edge WindZoneItem widths. UpdatePolygonZones builds 2D strips
 * along qualifying edges into the edgesArea lists. UpdatePolyGeometry lifts those strips onto the
 * roof plane into the area lists. ConstructSolidGeometry and GetVisualizationObject then turn the
 * area lists into scene nodes. Each stage reads what the previous one stored, so they must run in
 * this order.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyRoof;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI;
using System.Drawing;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyNcStruct.Lib3D;
using System.Windows.Forms;
using Torvolio.CyCore.Hatchures;
using Torvolio.CySolid;
using AxisType = Torvolio.CyMath.Util.AxisType;

namespace FenviVan.MelvaTix.Elements.FlatRoof
{
  /// <summary>
  /// Roof surface element whose zone geometry lives in five 3D lists (one per zone) fed from five
  /// 2D XY lists; all settings come from the FlatRoofWindZoneProperties found among objectProps.
  /// </summary>
  [Serializable]
  public class FlatRoofWindZoneElement : BaseRoofSurface
  {
    #region Variables

      /// <summary>
      /// Every zone solid is lifted by this amount in CreateOneSolid so the zone faces sit just
      /// above the roof face; being public static, changing it affects all instances at their next
      /// solid rebuild.
      /// </summary>
      public static double VIEW_OFFSET_Z     = 0.01;

    #endregion

    #region private Datafields

    /* Bereich H */
    private Poly3ExList areaH = new Poly3ExList();
    /* Bereich G */
    private Poly3ExList areaG = new Poly3ExList();
    /* Bereich F */
    private Poly3ExList areaF = new Poly3ExList();
    /* Bereich L */
    private Poly3ExList areaL = new Poly3ExList();
    /* Bereich K */
    private Poly3ExList areaK = new Poly3ExList();

    /* Farbe für Zone F */
    private static System.Drawing.Color COLOR_F = System.Drawing.Color.FromArgb(255, 90, 000);
    /* Farbe für Zone G */
    private static System.Drawing.Color COLOR_G = System.Drawing.Color.FromArgb(255, 216, 000);
    /* Farbe für Zone H */
    private static System.Drawing.Color COLOR_H = System.Drawing.Color.FromArgb(255, 216, 000);
    /* Farbe für Zone L */
    private static System.Drawing.Color COLOR_L = System.Drawing.Color.FromArgb(000, 255, 000);
    /* Farbe für Zone K */
    private static System.Drawing.Color COLOR_K = System.Drawing.Color.FromArgb(058, 196, 255);

    /// <summary>
    /// XY outlines built by UpdatePolygonZones and projected into areaF by UpdatePolyGeometry;
    /// UpdatePolygonZones fills only this list and edgesAreaG.
    /// </summary>
    private List<Poly2Ex> edgesAreaF = new List<Poly2Ex>();

    private List<Poly2Ex> edgesAreaG = new List<Poly2Ex>();

    private List<Poly2Ex> edgesAreaH = new List<Poly2Ex>();

    private List<Poly2Ex> edgesAreaK = new List<Poly2Ex>();

    private List<Poly2Ex> edgesAreaL = new List<Poly2Ex>();

    public enum eAreaType
    {
      AreaF,
      AreaG,
      AreaH,
      AreaL,
      AreaK,
    }

    private enum eEdgeAreaTyp
    {
      F_onBegin,
      F_onEnd,
      F_onBeginEnd,
    }

    #endregion Variables

    // Properties
    #region Instance Properties

    #region Rw

    public Poly3ExList AreaH
    {
      get { return areaH; }
      // The setters replace the list reference that rendering, tooltip hit tests and the next
      // ClearWindAreas call work on.
      set { areaH = value; }
    }

    public Poly3ExList AreaG
    {
      get { return areaG; }
      set { areaG = value; }
    }

    public Poly3ExList AreaF
    {
      get { return areaF; }
      set { areaF = value; }
    }

    public Poly3ExList AreaL
    {
      get { return areaL; }
      set { areaL = value; }
    }

    public Poly3ExList AreaK
    {
      get { return areaK; }
      set { areaK = value; }
    }

    #endregion

    #endregion

    // methods
    #region Construction
    public FlatRoofWindZoneElement(Document doc, FlatRoofWindZoneProperties props, CyRoofSurface surPoly)
      : base(doc, props, surPoly)
    {

      // Needs WindProperties, which is looked up among objectProps, so it relies on the base
      // constructor having registered props.
      CreateVisuMaterials();
      // One WindZoneItem per outline point; item idx belongs to the edge running from point idx to
      // point idx+1.
      WindProperties.CreateItems(surPoly.Points.Count);

    }

    /// <summary>
    /// Only the five 3D area lists are cloned; the copy's 2D edge lists start empty, so
    /// UpdatePolyGeometry on the copy yields no zones until UpdatePolygonZones has run on it.
    /// </summary>
    public FlatRoofWindZoneElement(FlatRoofWindZoneElement src)
      : base(src)
    {
      this.areaH = src.areaH.Clone() as Poly3ExList;
      this.areaG = src.areaG.Clone() as Poly3ExList;
      this.areaF = src.areaF.Clone() as Poly3ExList;
      this.areaL = src.areaL.Clone() as Poly3ExList;
      this.areaK = src.areaK.Clone() as Poly3ExList;
    }

    public FlatRoofWindZoneElement(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {

    }
    #endregion Construction

    #region Serialization

    /// <summary>
    /// Only base data is written, so the zone polygons are not stored; after deserialization the
    /// field initializers leave all lists empty until the update chain runs again.
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
    }

    #endregion Serialization

    #region Cloning

    public override Object Clone()
    {
      FlatRoofWindZoneElement newObject = new FlatRoofWindZoneElement(this);
      // The copy constructor keeps the source's guid, so Clone gives the copy its own identity.
      newObject.objectGuid = Guid.NewGuid();  // assign new guid
      return newObject;
    }

    public override Object CloneUndo()
    {
      return (CloneWithChildren(null, true, null, true) as FlatRoofWindZoneElement);
    }


    #endregion Cloning

    #region Update

    //-------------------------------------------------------

    #region UpdateWindZones

    internal void ClearWindAreas()
    {
      // Clears only the 3D lists; the 2D lists are cleared separately by ClearEdgeAreas, so a
      // geometry-only rebuild can reuse the existing 2D strips.
      this.areaF.Clear();
      this.areaG.Clear();
      this.areaH.Clear();
      this.areaL.Clear();
      this.areaK.Clear();
    }

    internal void ClearEdgeAreas()
    {
      edgesAreaL.Clear();
      edgesAreaK.Clear();
      edgesAreaG.Clear();
      edgesAreaF.Clear();
      edgesAreaH.Clear();
    }
    
    /// <summary>
    /// Effective width is the smaller of twice the height and the width, e.g. h = 5, b = 12 gives
    /// 10, while h = 8, b = 12 gives 12.
    /// </summary>
    public static double CalcEffectWidth(double topLevel_h, double width_b)
    {
      return Math.Min(topLevel_h * 2.0, width_b);
    }

    /// <summary>
    /// Runs the per-edge measurement once per outline point, i.e. once per closed-outline edge.
    /// </summary>
    internal void UpdateSurface(Poly3List shadowList)
    {
      for (int i = 0; i < this.RoofSurface.Points.Count; i++)
      {
        UpdateSurface(i, shadowList);
      }
    }
    /// <summary>
    /// Measures the bounding box of all shadow points in a frame aligned with edge idx. It stores
    /// three box corners in world space as that item's LocalCoordSys, and in automatic mode it
    /// derives the widths from the box. Any exception is swallowed, leaving the item as it was.
    /// </summary>
    internal void UpdateSurface(int idx, Poly3List shadowList)
    {
      try
      {
        int p1_idx = idx;
        // The modulo wraps the last point back to the first, so the final edge closes the outline.
        int p2_idx = (p1_idx + 1) % this.RoofSurface.Points.Count;

        Line3 myEdge = new Line3(
            this.RoofSurface.Points[p1_idx],
            this.RoofSurface.Points[p2_idx]);

        // mat takes world points into the edge frame (MultPointUV yields local x, y); matInverse
        // brings the box corners back.
        Matrix34 mat = Matrix34.FromTwoPointsInvers(myEdge.p1, myEdge.p2);
        Matrix34 matInverse = Matrix34.Invert(mat);

        FlatRoofWindZoneProperties wzProps = this.WindProperties;

        Vector2 minTmp = new Vector2(double.MaxValue, double.MaxValue);
        Vector2 maxTmp = new Vector2(double.MinValue, double.MinValue);

        foreach (Poly3 item in shadowList)
        {
          foreach (Vector3 point in item.Points)
          {
            Vector2 pointVec2 = mat.MultPointUV(point);
            minTmp.x = Math.Min(pointVec2.x, minTmp.x);
            minTmp.y = Math.Min(pointVec2.y, minTmp.y);
            maxTmp.x = Math.Max(pointVec2.x, maxTmp.x);
            maxTmp.y = Math.Max(pointVec2.y, maxTmp.y);
          }
        }

        // Zero offset, so the corners below use the box's own y bounds.
        double diff_height = 0.0;

        Poly2 localCoordSystem = wzProps[idx].LocalCoordSys;
        
        // LocalCoordSys is refilled in place as origin (min x, min y), a point along the edge axis
        // (max x, min y), and the far corner (max x, max y).
        localCoordSystem.Points.Clear();
        localCoordSystem.AddPoint(matInverse.MultPointUV(minTmp.x, minTmp.y - diff_height, 0));
        localCoordSystem.AddPoint(matInverse.MultPointUV(maxTmp.x, minTmp.y - diff_height, 0));
        localCoordSystem.AddPoint(matInverse.MultPointUV(maxTmp.x, maxTmp.y - diff_height, 0));

        // Example: box x 0..20, y 0..8, MaxH 3 gives Width_0 20, Width_90 8, EffectWidth_0 min(6,
        // 20) = 6, EffectWidth_90 min(6, 8) = 6. When Automatic is off, the stored widths are left
        // untouched.
        if (wzProps.Automatic)
        {
          WindZoneItem item = wzProps[idx];
          item.Width_0 = maxTmp.x - minTmp.x;
          item.Width_90 = maxTmp.y - minTmp.y;
          item.EffectWidth_0 = CalcEffectWidth(wzProps.MaxH, item.Width_0);
          item.EffectWidth_90 = CalcEffectWidth(wzProps.MaxH, item.Width_90);
        }
      }
      catch { }
    }

    /// <summary>
    /// Hit test: each zone polygon's plane is intersected with the view ray, and both the hit point
    /// and a copy of the polygon are moved into that plane's local frame so the inside test can be
    /// done in 2D. The first contour containing the point returns true; any exception returns
    /// false.
    /// </summary>
    private bool IsMouseOverWindZone(Poly3ExList areaList, Ray ray)
    {
      try
      {
        foreach (Poly3Ex p in areaList)
        {
          Plane plane = p.GetPolygonPlane();
          IntersectionResult ir = plane.Intersection(ray);
          if ((ir != null) && (ir.IsIntersecting))
          {
            Matrix4 match = plane.CreateInverseMatrix();
            Vector3 intersection = new Vector3(ir.Intersection3);
            intersection.Transform(match);
            Vector2 intersection2 = new Vector2(intersection);
            // Transform changes the object it is called on, so a clone is used to keep the stored
            // polygon in world coordinates.
            Poly3Ex tmp = p.Clone() as Poly3Ex;
            tmp.Transform(match);
            Poly2Ex projected2 = new Poly2Ex(tmp);
            
            
            {
              foreach (Poly2 item in projected2.Contours)
              {
                //Contour beinhaltet Intersectionspunkt?
                if(item.IsPointInside(intersection2))
                {
                  return true;
                }
              }
            }
          }
        }
        return false;
      }
      catch
      {
        return false;
      }
    }

    #endregion UpdateWindZones

    #region VisualizationObject - сommon

    public override ObjectToolTipInfo GetToolTipInfo()
    {
      return base.GetToolTipInfo();

    }

    /// <summary>
    /// Turns the cursor into a world-space view ray and names the zone under it. Zones are tested
    /// in the order F, G, L, K and the first hit wins; if none hits, the text reports H. If there
    /// is no ViewMapGeo or form, the base text is returned.
    /// </summary>
    public override string GetToolTipInfoObjectText()
    {
      ViewMapGeo view = Torvolio.CyCore.Application.ActiveViewMap as ViewMapGeo;

      if (view == null)
        return base.GetToolTipInfoObjectText();

      Form form = Torvolio.CyCore.Application.ActiveViewMap.ViewForm as Form;

      if (form == null)
        return base.GetToolTipInfoObjectText();
      
      // Cursor.Position is in screen coordinates; it must be made client-relative to the view form
      // before DCtoWC can map it.
      System.Drawing.Point clientMousePos = Cursor.Position;
      clientMousePos = form.PointToClient(clientMousePos);
      Vector3 vcm = view.DCtoWC(clientMousePos);
      Ray ray = view.GetViewRay(vcm);

      string sWindZone = ResourceHelper.GetString("strRoofWindZone");
      string pitch = "";

      //Zeige Dachneigung im Tooltip der Windzone
      BaseRoofCrease crease = this.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;

      if (crease != null)
      {
        double pitch_angle = crease.CreaseProperties.Data.Pitch * 180.0 / Math.PI; // конвертируем Pitch из радиан в градусы
        pitch_angle = Math.Round(pitch_angle, 2); // округляем до сотых
        // Example: a pitch of 0.0873 rad becomes 5.00, and the {1,6:F2} format right-aligns it in
        // six characters as "  5.00".
        pitch = String.Format("  {0}{1,6:F2} °", ResourceHelper.GetString("strRoofPitch"), pitch_angle); // добавляем к описанию
      }

      if (IsMouseOverWindZone(this.areaF, ray))
        return sWindZone + " F" + pitch;

      if (IsMouseOverWindZone(this.areaG, ray))
        return sWindZone + " G" + pitch;

      if (IsMouseOverWindZone(AreaL, ray))
        return sWindZone + " L" + pitch;

      if (IsMouseOverWindZone(AreaK, ray))
        return sWindZone + " K" + pitch;

      return sWindZone + " H" + pitch;
    }

    //Create the FacePolygon for visualisation
    internal void UpdatePolygonZones(Poly3List shadowList)
    {
      // Rebuilds all 2D zone strips from scratch. On failure only the 3D lists are cleared, so the
      // 2D lists may hold a partial result.
      try
      {
        ClearWindAreas();

        ClearEdgeAreas();

        // Without a FlatRoofElement parent the method returns with both list sets already emptied.
        FlatRoofElement elem = this.FindParent(typeof(FlatRoofElement)) as FlatRoofElement;

        if (elem == null)
          return;

        FlatRoofWindZoneProperties windProps = WindProperties;

        // bMax is the largest half-diagonal of any item's width box, e.g. widths 20 and 8 give
        // sqrt(464) / 2 ≈ 10.77. It is passed as the length by which strips extend past each edge
        // end and as the size of the corner-cut rectangles.
        double bMax = double.MinValue;

        foreach (WindZoneItem windItem in windProps.Items)
          bMax = Math.Max(bMax, Math.Sqrt(windItem.Width_0 * windItem.Width_0 + windItem.Width_90 * windItem.Width_90)*0.5);

        Poly2Ex roofRegion = new Poly2Ex();

        if ((this.RoofSurface.Holes != null) && (this.RoofSurface.Holes.Count > 0))
          foreach (CyRoofSurface item in this.RoofSurface.Holes)
            roofRegion.AddContour(new Poly2(item, AxisType.XY));

        // rayIndex advances for every ray, including skipped types, so it stays aligned with the
        // per-edge WindZoneItem indices.
        RayXYZArray edges = this.RoofSurface.GetEdges(false);

        int rayIndex = 0;
        foreach (RayXYZ rayXYZ in edges.Rays)
        {
          // Edge type 1 or 3 uses EffectWidth_0, type 4 uses EffectWidth_90; any other type
          // produces no zones.
          int type = (rayXYZ.Tag as CyRoofEdge).Info.TypeID;

          switch (type)
          {
            case 1:
            case 3:
              {
                WindZoneItem blockItem = windProps[rayIndex];
                if (blockItem != null)
                {
                  if (windProps.CalcMethod == eWindZoneCalcMethod.eDIN1055)
                  {
                    // The short overload turns the effective width into depth b/10 and end lengths
                    // b/4; strips inside the ends go to G, end pieces to F.
                    UpdatePolyZones(windProps, blockItem.EffectWidth_0, bMax, roofRegion, rayXYZ, RoofSurface, edgesAreaG, edgesAreaF);
                  }
                  else if (windProps.CalcMethod == eWindZoneCalcMethod.eRuscheweyhSolar)
                  {
                    // Depth is 1.5 times the plant height, e.g. 2.0 gives 3.0. Both end lengths
                    // are 0, so UpdatePolyZones sends the whole strip to F.
                    double b_t = windProps.SolarPlantHight * 1.5;

                    UpdatePolyZones(windProps, b_t, 0.0, 0.0, bMax, roofRegion, rayXYZ, RoofSurface, edgesAreaG, edgesAreaF);
                  }
                }
              }
              break;

            case 4:
              {
                WindZoneItem blockItem = windProps[rayIndex];

                if (blockItem != null)
                {
                  if (windProps.CalcMethod == eWindZoneCalcMethod.eDIN1055)
                  {
                    // Example: EffectWidth_90 8 gives depth 0.8 and end lengths 2.0.
                    double b = blockItem.EffectWidth_90 / 10.0;
                    double b_t1 = blockItem.EffectWidth_90 / 4.0;
                    double b_t2 = blockItem.EffectWidth_90 / 4.0;

                    // When a type-2 edge meets an endpoint, that end gets no F corner. With both
                    // ends zeroed, the whole strip becomes F.
                    if (RoofSurface.FindEdge(2, rayXYZ.Org, 1e-06) != null)
                      b_t1 = 0.0;
                    if (RoofSurface.FindEdge(2, rayXYZ.End, 1e-06) != null)
                      b_t2 = 0.0;

                    UpdatePolyZones(windProps, b, b_t1, b_t2, bMax, roofRegion, rayXYZ, RoofSurface, edgesAreaG, edgesAreaF);
                  }
                  else if (windProps.CalcMethod == eWindZoneCalcMethod.eRuscheweyhSolar)
                  {
                    double b_t = windProps.SolarPlantHight * 1.5;

                    UpdatePolyZones(windProps, b_t, 0.0, 0.0, bMax, roofRegion, rayXYZ, RoofSurface, edgesAreaG, edgesAreaF);
                  }
                }
              }
              break;
          }
          ++rayIndex;
        }
      }
      catch { this.ClearWindAreas(); }
    }

    /// <summary>
    /// Takes the corner where L1 meets L2 and the point where their parallels (offset by L1_w and
    /// L2_w) meet. It builds a rectangle along the line between these two points, extended by rec_h
    /// at both ends and rec_h wide. revert swaps the points, flipping the side the rectangle lies
    /// on. Parallel lines or any exception give an empty Poly2.
    /// </summary>
    private static Poly2 CreateParallelIntersectionRectangleMakro(Line2 L1, double L1_w, Line2 L2, double L2_w, double rec_h, bool revert)
    {
      try
      {
        Line2 L1_parallel = L1.CreateParallel(L1_w); /* plus */
        Line2 L2_parallel = L2.CreateParallel(L2_w); /* plus */
        IntersectionResult res1 = L1.Intersection(L2);
        IntersectionResult res2 = L1_parallel.Intersection(L2_parallel);
        if (!res1.IsIntersecting) return new Poly2();
        if (!res2.IsIntersecting) return new Poly2();
        if (revert) return CreateParallelIntersectionRectangle(res1.Intersection2, res2.Intersection2, rec_h, 0);
        return CreateParallelIntersectionRectangle(res2.Intersection2, res1.Intersection2, rec_h, 0);
      }
      catch
      {
        return new Poly2();
      }
    }

    /// <summary>
    /// Example: v1 (0,0), v2 (2,0), h 1, d 0 give dir (1,0) and norm (0,1), so the result is
    /// (-1,0), (3,0), (3,1), (-1,1). Points closer than 1e-5 yield an empty polygon.
    /// </summary>
    private static Poly2 CreateParallelIntersectionRectangle(Vector2 v1, Vector2 v2, double h, double d)
    {
      Poly2 res = new Poly2();
      Vector2 dir = v2 - v1;
      double length = dir.Length;
      if (length < 1e-05)
        return res;
      dir = dir * (1.0 / length);
      // norm is dir turned 90° counter-clockwise, so the rectangle lies on the left of v1→v2.
      Vector2 norm = new Vector2(-dir.y, dir.x);
      v1 = v1 - dir * h;
      v2 = v2 + dir * h;
      v1 = v1 + norm * d;
      v2 = v2 + norm * d;
      res.AddPoint(new Vector2(v1));
      res.AddPoint(new Vector2(v2));
      res.AddPoint(v2 + norm * h);
      res.AddPoint(v1 + norm * h);
      res.Closed = true;
      return res;
    }

    /// <summary>
    /// Builds the zone strip of depth b along one roof edge, clipped to the roof outline. Where the
    /// outline turns, it trims the strip at each end with a mitre cut. It then splits the strip
    /// into the middle part (edgePolyInnerList) and the end parts of length b_t1 and b_t2
    /// (edgePolyOutList). Null lists are skipped.
    /// </summary>
    private static void UpdatePolyZones(FlatRoofWindZoneProperties windProps, double b, double b_t1, double b_t2, double height, Poly2Ex roofRegion, RayXYZ rayEdge, CyRoofSurface roof, List<Poly2Ex> edgePolyInnerList, List<Poly2Ex> edgePolyOutList)
    {
      Poly2 roofPoly = new Poly2(roof, AxisType.XY);

      Vector2 dir = new Vector2(rayEdge.Dir.x, rayEdge.Dir.y);
      double length = dir.Length;
      if (length < 1e-05)
        return;
      dir = dir * (1.0 / length);
      // n is the left normal of the edge direction; the strip is built toward +n and the outline
      // clip keeps the part inside the roof.
      Vector2 n = new Vector2(-dir.y, dir.x);
      Vector2 ext = dir * height;
      Vector2 v1 = new Vector2(rayEdge.Org.x, rayEdge.Org.y) - ext;
      // The strip is extended by height beyond both ends so the outline clip and corner cuts, not
      // the rectangle, decide where it ends.
      Vector2 v2 = new Vector2(rayEdge.Org.x + rayEdge.Dir.x, rayEdge.Org.y + rayEdge.Dir.y) + ext;

      //Windzone Rechteck
      {
        Poly2 rec = new Poly2();
        // The strip starts 0.01 on the far side of the edge so the edge itself lies strictly
        // inside the rectangle before clipping.
        rec.AddPoint(v1 - n * 0.01);
        rec.AddPoint(v2 - n * 0.01);
        rec.AddPoint(v2 + n * b);
        rec.AddPoint(v1 + n * b);
        rec.Closed = true;

        Poly2ExList polyResults = new Poly2ExList();

        //Windzone Rechteck
        Poly2List clipped = Poly2Clipper.Clip(Poly2Clipper.OperationType.CLIP_INTERSECTION, roofPoly, rec);

        if (clipped != null && clipped.Count > 0)
        {

          Vector2 ev1 = new Vector2(rayEdge.Org.x, rayEdge.Org.y);
          Vector2 ev2 = new Vector2(rayEdge.Org.x + rayEdge.Dir.x, rayEdge.Org.y + rayEdge.Dir.y);

          // If clipping splits the strip, only the piece that has this edge as one of its sides is
          // kept; if none matches, the list becomes empty.
          if (clipped.Count > 1)
          {
            Poly2 particularPoly = null;
            foreach (Poly2 cp in clipped)
            {
              int max = cp.Points.Count;
              for (int i = 0; i < max; ++i)
              {
                int j = (i + 1) % max;

                if ((ev1.NearEqual(cp.Points[i]) && ev2.NearEqual(cp.Points[j])) || (ev1.NearEqual(cp.Points[j]) && ev2.NearEqual(cp.Points[i])))
                {
                  particularPoly = cp;
                  break;
                }
              }
              if (particularPoly != null)
                break;
            }
            clipped = new Poly2List();
            if (particularPoly != null)
              clipped.Add(particularPoly);
          }

          foreach (Poly2 windArea in clipped)
          {
            {
              CyRoofEdge edge = roof.FindEdge(rayEdge.Tag as CyRoofEdge, rayEdge.Org, 1e-05);
              if (edge != null)
              {
                Line2 edge1 = new Line2(ev1, ev2);
                Vector2 edgePoint1 = new Vector2(edge.x, edge.y);
                double dist = edge1.GetDistanceTo(edgePoint1);
                // The corner cut applies only when the neighbouring vertex lies more than 1e-4 off
                // this edge's line, i.e. the outline really turns there.
                if ((dist < -0.0001) || (dist > +0.0001))
                {
                  // A type-8 neighbour leaves the method at once, so this edge adds nothing to
                  // either list.
                  if (edge.Info.TypeID == 8)
                    return;
                  Line2 edge2 = new Line2(edgePoint1, ev1);
                  int ptIdx1 = roof.Points.IndexOf(edge);
                  double width1 = windProps.GetWindZonePara(edge.Info.TypeID, ptIdx1);
                  CyRoofEdge rayRoofEdge = rayEdge.Tag as CyRoofEdge;
                  int ptIdx2 = roof.Points.IndexOf(rayRoofEdge);
                  double width2 = windProps.GetWindZonePara(rayRoofEdge.Info.TypeID, ptIdx2);
                  Poly2 clipRec = CreateParallelIntersectionRectangleMakro(edge2, width1, edge1, width2, height, false);
                  // Subtracts the mitre rectangle so this strip stops on the diagonal from the
                  // outline corner to where both offset strips' inner sides cross. The result is
                  // used only if the difference is exactly one polygon.
                  Poly2List clipRes = Poly2Clipper.Clip(Poly2Clipper.OperationType.CLIP_DIFFERENCE, windArea, clipRec);

                  if ((clipRes != null) && (clipRes.Count == 1))
                  {
                    windArea.CopyValuesFrom(clipRes[0]);
                    windArea.RemoveDuplicates();
                  }
                }
              }
            }

            {
              // Same cut at the end point, using the vertex after the edge found there; revert =
              // true puts the rectangle on the other side.
              CyRoofEdge edge = roof.FindEdge(rayEdge.Tag as CyRoofEdge, rayEdge.End, 1e-05);
              CyRoofEdge nextedge = null;
              if (edge != null)
                nextedge = edge.NextEdge;
              if (nextedge != null)
              {
                Line2 edge1 = new Line2(ev1, ev2);
                Vector2 edgePoint1 = new Vector2(nextedge.x, nextedge.y);
                double dist = edge1.GetDistanceTo(edgePoint1);
                if ((dist < -0.0001) || (dist > +0.0001))
                {
                  if (edge.Info.TypeID == 8)
                    return;
                  CyRoofEdge rayRoofEdge = rayEdge.Tag as CyRoofEdge;
                  int ptIdx2 = roof.Points.IndexOf(rayRoofEdge);
                  double width2 = windProps.GetWindZonePara(rayRoofEdge.Info.TypeID, ptIdx2);
                  Line2 edge2 = new Line2(ev2, edgePoint1);
                  int ptIdx1 = roof.Points.IndexOf(edge);
                  double width1 = windProps.GetWindZonePara(edge.Info.TypeID, ptIdx1);
                  Poly2 clipRec = CreateParallelIntersectionRectangleMakro(edge1, width2, edge2, width1, height, true);
                  Poly2List clipRes = Poly2Clipper.Clip(Poly2Clipper.OperationType.CLIP_DIFFERENCE, windArea, clipRec);

                  if ((clipRes != null) && (clipRes.Count == 1))
                  {
                    windArea.CopyValuesFrom(clipRes[0]);
                    windArea.RemoveDuplicates();
                  }
                }
              }
            }

            Poly2Ex polyResult = new Poly2Ex(windArea.Clone() as Poly2);
            polyResults.Add(polyResult);
          }

        }

        //Check usage settings
        if ((length - b_t1 - b_t2 < 1e-3) || (b_t1 < 1e-4 && b_t2 < 1e-4))
        {
          if (edgePolyOutList != null)
            foreach (Poly2Ex polyResult in polyResults)
            {
              edgePolyOutList.Add(polyResult);
            }
          return;
        }

        // A zeroed end is replaced by -height, pushing the middle rectangle past that end by the
        // extension length so no end piece is left there.
        if (b_t1 < 1e-4)
          b_t1 = -height;
        if (b_t2 < 1e-4)
          b_t2 = -height;

        // Example: length 10 and end lengths 1.5 give a middle piece from 1.5 to 8.5 and end
        // pieces of 1.5 at each side.
        v1 = new Vector2(rayEdge.Org.x, rayEdge.Org.y, 0.0) + dir * b_t1;
        v2 = new Vector2(rayEdge.Org.x + rayEdge.Dir.x, rayEdge.Org.y + rayEdge.Dir.y, 0.0) - dir * b_t2;

        {
          rec = new Poly2();
          // The 0.02 margin and the extra depth b + 1 make the middle rectangle fully enclose the
          // strip across its depth, so only the end cuts split it.
          rec.AddPoint(v1 - n * 0.02); // Breite
          rec.AddPoint(v2 - n * 0.02); // Breite
          rec.AddPoint(v2 + n * (b + 1)); // Breite
          rec.AddPoint(v1 + n * (b + 1)); // Breite
          rec.Closed = true;

          foreach (Poly2Ex areaPolyResult in polyResults)
          {

            if (edgePolyInnerList != null)
            {
              Poly2Ex clippedPoly = Poly2Clipper.Clip(Poly2Clipper.OperationType.CLIP_INTERSECTION, areaPolyResult, new Poly2Ex(rec));
              if (clippedPoly != null && clippedPoly.Contours.Count > 0)
              {
                clippedPoly.Contours.RemoveUnnecessaryPoints();
                edgePolyInnerList.Add(clippedPoly);
              }
            }

            if (edgePolyOutList != null)
            {
              Poly2Ex clippedPoly = Poly2Clipper.Clip(Poly2Clipper.OperationType.CLIP_DIFFERENCE, areaPolyResult, new Poly2Ex(rec));
              if (clippedPoly != null && clippedPoly.Contours.Count > 0)
              {
                clippedPoly.Contours.RemoveUnnecessaryPoints();
                edgePolyOutList.Add(clippedPoly);
              }
            }

          }
        }
      }
    }

    private static void UpdatePolyZones(FlatRoofWindZoneProperties windProps, double b, double height, Poly2Ex roofRegion, RayXYZ rayEdge, CyRoofSurface roof, List<Poly2Ex> edgePolyInnerList, List<Poly2Ex> edgePolyOutList)
    {
      // Example: b 6 gives depth 0.6 and end lengths 1.5; height stays the extension length.
      double b_t = b / 4.0;
      double height2 = b / 10.0;
      UpdatePolyZones(windProps, height2, b_t, b_t, height, roofRegion, rayEdge, roof, edgePolyInnerList, edgePolyOutList);
    }

    //Konvertiert das Poly2 -> Poly3 in der Ebene
    private static Poly3Ex Intersect(Torvolio.CyMath.PlanePN plane, Poly2Ex val)
    {
      Poly3Ex tmp = new Poly3Ex();
      foreach (Poly2 item in val.Contours)
      {
        tmp.AddContour(Intersect(plane, item));
      }
      return tmp;
    }
    //Konvertiert das Poly2 -> Poly3 in der Ebene
    private static Poly3 Intersect(PlanePN plane, Poly2 val)
    {
      Poly3 polyTmp = new Poly3();
      foreach (Vector2 p in val.Points)
      {
        // Each XY point becomes a 3D point on the plane, keeping point order and contour
        // structure.
        Vector3 res = Vector3.PiercingVertialWidthPlane(new Vector3(p), plane.Point, plane.Normal);
        polyTmp.Points.Add(res);
      }
      return polyTmp;
    }

    private static void Intersect2(PlanePN plane, List<Poly2Ex> list, Poly3ExList areaList)
    {
      // Appends without clearing; the caller clears the target first. A null source list adds
      // nothing.
      if (list != null)
        foreach (Poly2Ex item in list)
        {
          areaList.Add(Intersect(plane, item));
        }
    }

    internal void UpdatePolyGeometry()
    {
      try
      {
        ClearWindAreas();

        // A horizontal plane at MaxH is used only when there is no roof surface; otherwise the
        // plane is rebuilt from the surface as the point Normal * D with the same normal.
        PlanePN plane = new PlanePN(new Vector3(0, 0, WindProperties.MaxH), new Vector3(0, 0, 1));
        if (this.RoofSurface != null)
        {
          Plane otmp = this.RoofSurface.GetPolygonPlane();
          plane = new PlanePN(otmp.Normal * otmp.D, otmp.Normal);
        }

        // Each 2D list feeds its own 3D list, so an empty 2D list leaves its zone empty.
        Intersect2(plane, edgesAreaF, areaF);
        Intersect2(plane, edgesAreaG, areaG);
        Intersect2(plane, edgesAreaH, areaH);
        Intersect2(plane, edgesAreaK, areaK);
        Intersect2(plane, edgesAreaL, areaL);
      }
      catch
      {
        this.ClearWindAreas();
      }
    }

    /// <summary>
    /// Builds a two-sided solid from the face and a reversed copy, stores the zone colour in Tag
    /// for GetVisualizationObject, and lifts it by VIEW_OFFSET_Z. Returns null on failure.
    /// </summary>
    internal Solid CreateOneSolid(Poly3 face, Color color, int order)
    {
      try
      {
        Solid newSolid = new Solid();

        Poly3List facePolyList = new Poly3List();

        Torvolio.CaltaRa.Elements.Roof.AECRoofElement.AddFacePoly(facePolyList, face);
        Poly3 oderPoli = new Poly3(face);
        oderPoli.Points.Reverse();
        Torvolio.CaltaRa.Elements.Roof.AECRoofElement.AddFacePoly(facePolyList, oderPoli);

        newSolid.Construct(facePolyList, order);
        newSolid.Tag = color;
        newSolid.TextureMatrixInverted = null;
        newSolid.Translate(0, 0, FlatRoofWindZoneElement.VIEW_OFFSET_Z);
        return newSolid;
      }
      catch
      {
        return null;
      }
    }

    /// <summary>
    /// Each outer contour becomes its own solid; hole contours are skipped, and contours whose
    /// solid fails are left out.
    /// </summary>
    internal List<Solid> CreateSolid(Poly3Ex face, Color color, int order)
    {
      List<Solid> solidResult = new List<Solid>();

      for (int i = 0; i < face.ContourCount; i++)
      {
        if (!face.ContourIsHole(i))
        {
          Solid test = CreateOneSolid(face.Contours[i], color, order);

          if (test != null)
          {
            solidResult.Add(test);
          }
        }
      }
      return solidResult;
    }
    
    /// <summary>
    /// Appends to the shared solids list; ConstructSolidGeometry clears it first.
    /// </summary>
    internal void AddSolidToSolids(Poly3ExList poly3ExList, Color color, int order)
    {
      foreach (Poly3Ex ePoly in poly3ExList)
      {
        foreach (Solid item in CreateSolid(ePoly, color, order))
        {
          solids.Add(item);
        }
      }
    }

    /// <summary>
    /// Disposes the cached scene node so the next GetVisualizationObject builds from the new
    /// solids. The order values passed are F 0, G 1, H 2, L 3, K 4.
    /// </summary>
    public override void ConstructSolidGeometry()
    {
      try
      {
        if (this.visualizationObject != null)
          DisposeVisualizationObject(false);

        this.solids.Clear();

        AddSolidToSolids( this.areaF, COLOR_F, 0);
        AddSolidToSolids( this.areaG, COLOR_G, 1);
        AddSolidToSolids( this.areaH, COLOR_H, 2);
        AddSolidToSolids( this.areaK, COLOR_K, 4);
        AddSolidToSolids( this.areaL, COLOR_L, 3);
      }
      catch { }
    }

    /// <summary>
    /// Rebuilds visualizationMaterials from the property materials; with no properties it does
    /// nothing.
    /// </summary>
    public void CreateVisuMaterials()
    {
      FlatRoofWindZoneProperties props = this.WindProperties;
      if (props != null)
      {
        this.visualizationMaterials.Clear();

        props.Materials.CloneOrInstantiateVisuMaterials();
        props.Materials.ResetVisuMaterialIndices();
        props.Materials.UpdateVisuMaterials(this.visualizationMaterials);
      }
    }

    /// <summary>
    /// Builds the scene group once and caches it until disposed. Each solid's Tag colour is mapped
    /// from 0..255 to 0..1, e.g. (255, 90, 0) becomes (1.0, 0.353, 0.0), replacing texture and
    /// transparency so zones show flat and opaque. A solid that throws is left out.
    /// </summary>
    public override ISceneNode GetVisualizationObject()
    {
      if (visualizationObject == null && solids !=null)
      {
        IGroupNode group = SceneManager.CreateGroupNode() ;
        group.GUID = this.ObjectGuid;
        foreach (Solid sol in this.Solids)
        {
          try
          {
            Color tmp = (Color)sol.Tag;

            // At least two materials must exist before solids are converted; defaults are created
            // first if the properties hold fewer.
            if(visualizationMaterials.Count <2)
            {
              if(WindProperties.Materials.Count<2)
              {
                WindProperties.CreateDefaultMaterials();
              }
              CreateVisuMaterials();
            }

            ISceneNode test = sol.VisualizationObject(this.VisualizationMaterials);
            if (test.Material != null)
            {
              double tmpr = tmp.R / 255.0;
              double tmpg = tmp.G / 255.0;
              double tmpb = tmp.B / 255.0;
              test.Material.BaseColor = new Torvolio.CyVisu.Color4(tmpr, tmpg, tmpb);
              test.Material.BaseTexture = null;
              test.Material.Transparency = 0.0;
            }
            group.AddChild(test);
          }
          catch { }
        }
        visualizationObject = group;
        group.Selectable = true;
        group.LockDispose = true;
      }

      return visualizationObject;
    }

    /// <summary>
    /// Combines a lift to the shape's level with the roof WCS and clones the surface through it;
    /// the result is tagged with this element. A null source returns null.
    /// </summary>
    internal CyRoofSurface ApplyWcs(BaseRoofShape shape, CyRoofSurface srcPoly, Matrix34 roofWcs)
    {
      if (srcPoly == null)
        return null;

      Matrix34 tstMat = Matrix34.Translation(0, 0, shape.GetLevelZ());
      tstMat *= roofWcs;
      CyRoofSurface result = AECRoofSurface.SurfacePolyCloneFrom(srcPoly, tstMat);

      result.Tag = this;
      return result;
    }

    public override void FinalizeUpdate(bool initializeResult)
    {
      if (!initializeResult)
      {
        FlatRoofElement elem = this.FindParent(typeof(FlatRoofElement)) as FlatRoofElement;
        if (elem != null)
        {
          // Only when initializeResult is false are the final wind settings copied back to the
          // parent flat roof before the base finishes.
          elem.WindZoneProps.CopyValuesFrom(this.WindProperties);
        }
      }
      base.FinalizeUpdate(initializeResult);
    }
    #region Events

    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences();
      try
      {
        // Materials are rebuilt once references are restored; failures are ignored.
        CreateVisuMaterials();

      }
      catch { }
    }
    #endregion Events

    #endregion

    #endregion Update

    #region Update - Strukture

    /// <summary>
    /// Under a FlatRoofElement and for any reason except None, undo, update and update-data
    /// delegates point at this element while rebuilds go to the parent; the transformed-tree
    /// delegate is cleared.
    /// </summary>
    public override void InitDelegates(TreeMutationReason reason)
    {
      FlatRoofElement elem = this.FindParent(typeof(FlatRoofElement)) as FlatRoofElement;

      if (elem != null)
      {
        if (reason == TreeMutationReason.None)
        {
          base.InitDelegates(reason);
          return;
        }

        Tree.SetUndoEntryDelegate = this;
        Tree.SetUpdateDelegates = this;
        Tree.SetRebuildDelegates = elem;
        Tree.SetTransformedTreeDelegate = null;

        Tree.SetGetUpdateDataDelegate = this;

        return;
      }
      base.InitDelegates(reason);
    }

    //Reaktion wird ausgeführt wenn es Aenderung im Modell gibt, z.B. eine Property wird geaendert
    protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
    {
      base.OnBaseObjectNotification(eventArgs);
    }

    //Reaktion wird ausgeführt wenn es Aenderung im Modell gibt, z.B. eine Property wird geaendert
    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      base.UpdateModified(eventArgs);
    }
    
    //Reaktion wird ausgeführt wen es neues Update aus dem Elementbaum von oben kommt
    public override void UpdateBough(AECElement treeElement, Document.UndoMode undoMode)
    {
      base.UpdateBough(treeElement, undoMode);
    }

    #endregion Update - Structure

    #region 2D/3D

    /// <summary>
    /// Draws F, G, L and K with a solid outline and a fill of alpha 125 out of 255; areaH is not
    /// drawn here.
    /// </summary>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      base.Insert2DRep(viewMan);

      int alpha = 125;

      if (areaF != null)
      {
        LineProperties lProps = new LineProperties();
        lProps.LineStyle = LineStyle.Solid;
        lProps.LineColor = COLOR_F;
        HatchFillProperties hProps = new HatchFillProperties();
        hProps.FillStyle = FillStyle.Solid;
        hProps.FillColor = Color.FromArgb(alpha, COLOR_F);

        foreach (Poly3Ex poly in areaF)
            viewMan.InsertPoly3Ex(this, poly, lProps, hProps, V2DObjectBehaviorFlags.CAN_MOVE);
      }
      if (areaG != null)
      {
        LineProperties lProps = new LineProperties();
        lProps.LineStyle = LineStyle.Solid;
        lProps.LineColor = COLOR_G;
        HatchFillProperties hProps = new HatchFillProperties();
        hProps.FillStyle = FillStyle.Solid;
        hProps.FillColor = Color.FromArgb(alpha, COLOR_G);

        foreach (Poly3Ex poly in areaG)
          viewMan.InsertPoly3Ex(this, poly, lProps, hProps, V2DObjectBehaviorFlags.CAN_MOVE);
      }
      if (areaL != null)
      {
        LineProperties lProps = new LineProperties();
        lProps.LineStyle = LineStyle.Solid;
        lProps.LineColor = COLOR_L;
        HatchFillProperties hProps = new HatchFillProperties();
        hProps.FillStyle = FillStyle.Solid;
        hProps.FillColor = Color.FromArgb(alpha, COLOR_L);
        
        foreach (Poly3Ex poly in areaL)
          viewMan.InsertPoly3Ex(this, poly, lProps, hProps, V2DObjectBehaviorFlags.CAN_MOVE);
      }
      if (areaK != null)
      {
        LineProperties lProps = new LineProperties();
        lProps.LineStyle = LineStyle.Solid;
        lProps.LineColor = COLOR_K;
        HatchFillProperties hProps = new HatchFillProperties();
        hProps.FillStyle = FillStyle.Solid;
        hProps.FillColor = Color.FromArgb(alpha, COLOR_K);

        foreach (Poly3Ex poly in areaK)
          viewMan.InsertPoly3Ex(this, poly, lProps, hProps, V2DObjectBehaviorFlags.CAN_MOVE);
      }
    }

    public override void Insert3DRep(ViewMan3D viewMan)
    {
      base.Insert3DRep(viewMan);
    }
    #endregion 2D/3D
    #region Properties

    /// <summary>
    /// Returns the first FlatRoofWindZoneProperties in objectProps, or null, scanning the list on
    /// each access.
    /// </summary>
    public FlatRoofWindZoneProperties WindProperties
    {
      get
      {
        foreach (Object obj in objectProps)
        {
          if (obj is FlatRoofWindZoneProperties)
            return obj as FlatRoofWindZoneProperties;
        }
        return null;
      }
    }
    #endregion properties
  }
}
