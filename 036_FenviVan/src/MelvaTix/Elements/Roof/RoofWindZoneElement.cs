/*
 * Splits one roof surface into wind-load zones F, G, H, K and L and turns them into coloured
 * solids and zone names. ComputePolygonWindWidth measures the roof polygons in the section's
 * reference-edge frame and may store widths in WindProperties. ComputePolygons reads those widths,
 * walks the surface edges twice and cuts strips into the 2D lists for F, G, L and K.
 * ComputeWindAreas passes those lists to a VisibleSurfaceDetectionCpp run, clears them and lifts
 * the results onto the roof plane into the 3D lists. Solids, visualization, GetZoneName and the
 * tooltip all read the 3D lists, so the calls must run in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System.Runtime.Serialization;
using Torvolio.CyRoof;
using Torvolio.CaltaRa.Elements;
using System.Windows.Forms;
using Torvolio.CySolid;
using System.Drawing;
using Torvolio.CaltaRa.Materials;
using FenviVan.MelvaTix.Tools.VisualSurfaceDectetion;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.Elements.FlatRoof;
using FenviVan.MelvaTix.IxreTia;

namespace FenviVan.MelvaTix.Elements.Roof
{
  [Serializable]
  public class RoofWindZoneElement : BaseRoofSurface
  {
    /// <summary>
    /// Zone colours picked by index in ConstructSolidGeometry: F takes entry 0, G entry 1, H entry
    /// 2, L entry 3 and K entry 4. The chosen colour is stored in each solid's Tag and later
    /// becomes the material's base colour in GetVisualizationObject, so reordering this array
    /// recolours the zones.
    /// </summary>
    private static Color[] colors = new Color[] { Color.FromArgb(255, 90, 0), Color.FromArgb(255, 216, 0), Color.FromArgb(255, 216, 0),
                                          Color.FromArgb(0, 255, 0), Color.FromArgb(58, 196, 255)};

    /// <summary>
    /// The five public lists expose the 3D zone polygons that ComputeWindAreas fills and that
    /// GetZoneName, the tooltip and ConstructSolidGeometry read. A setter replaces the list object
    /// itself, so a caller that assigns null here makes the later Clear and foreach calls throw.
    /// </summary>
    public Poly3ExList AreaH
    {
      get { return areaH; }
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

    /// <summary>
    /// 3D zone polygons lying on the roof plane; each Poly3Ex may carry hole contours, which
    /// BuildSolid skips.
    /// </summary>
    private Poly3ExList areaH = new Poly3ExList();
    private Poly3ExList areaG = new Poly3ExList();
    private Poly3ExList areaF = new Poly3ExList();
    private Poly3ExList areaL = new Poly3ExList();
    private Poly3ExList areaK = new Poly3ExList();

    /// <summary>
    /// 2D zone strips in XY coordinates, written by ComputePolygons through its GetRayn and SetRayn
    /// helpers and read once by ComputeWindAreas, which clears them right after registering them.
    /// </summary>
    private List<Poly2Ex> areaH2D = new List<Poly2Ex>();
    private List<Poly2Ex> AreaG2D = new List<Poly2Ex>();
    private List<Poly2Ex> AreaF2D = new List<Poly2Ex>();
    private List<Poly2Ex> AreaL2D = new List<Poly2Ex>();
    private List<Poly2Ex> AreaK2D = new List<Poly2Ex>();

    /// <summary>
    /// Builds the visualization materials at once from the RoofWindZoneProperties found in the
    /// element's properties; if none are found, CreateVisuMaterials does nothing.
    /// </summary>
    public RoofWindZoneElement(Document doc, RoofWindZoneProperties props, CyRoofSurface surPoly)
      : base(doc, props, surPoly)
    {
      this.CreateVisuMaterials();
    }

    /// <summary>
    /// Deep-copies the five 3D zone lists by cloning them. The 2D strip lists keep their field
    /// initializers, so a copy starts with empty strips and needs a new ComputePolygons run before
    /// ComputeWindAreas.
    /// </summary>
    public RoofWindZoneElement(RoofWindZoneElement src)
      : base(src)
    {
      areaH = src.areaH.Clone() as Poly3ExList;
      areaG = src.areaG.Clone() as Poly3ExList;
      areaF = src.areaF.Clone() as Poly3ExList;
      areaL = src.areaL.Clone() as Poly3ExList;
      areaK = src.areaK.Clone() as Poly3ExList;
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="RoofWindZoneElement">RoofWindZoneElement</see> class from
    /// serialization data.
    /// </summary>
    /// <param name="info">Serialization info</param>
    /// <param name="context">Serialization info</param>
    public RoofWindZoneElement(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    /// <summary>
    /// Only the base data is written here; this override adds no entries of its own.
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
    }

    /// <summary>
    /// A clone gets a fresh object GUID so it does not collide with the source in the document.
    /// </summary>
    public override object Clone()
    {
      var obj = new RoofWindZoneElement(this);
      obj.objectGuid = Guid.NewGuid();
      return obj;
    }

    /// <summary>
    /// Undo copies go through CloneWithChildren instead of Clone.
    /// </summary>
    public override object CloneUndo()
    {
      return this.CloneWithChildren() as RoofWindZoneElement;
    }

    /// <summary>
    /// ComputePolygons clears these together with the 2D lists, while ComputeWindAreas clears only
    /// these before refilling them.
    /// </summary>
    internal void ResetAreaLists()
    {
      areaF.Clear();
      areaG.Clear();
      areaH.Clear();
      areaK.Clear();
      areaL.Clear();
    }

    /// <summary>
    /// Called after the strips have been registered for detection in ComputeWindAreas, and at the
    /// start and on failure of ComputePolygons.
    /// </summary>
    internal void Reset2DLists()
    {
      AreaF2D.Clear();
      AreaG2D.Clear();
      areaH2D.Clear();
      AreaL2D.Clear();
      AreaK2D.Clear();
    }
    /// <summary>
    /// Effective width is the smaller of twice the height and the width. For example, h = 5 and b =
    /// 12 give min(10, 12) = 10, while h = 8 and b = 12 give 12.
    /// </summary>
    public static double CalcEffectWidth(double topLevel_h, double width_b)
    {
      return Math.Min(topLevel_h * 2, width_b);
    }

    /// <summary>
    /// Berechnet die Windbreite des DP-Elementes.
    /// </summary>
    internal void ComputePolygonWindWidth(Poly3List roofPolyList)
    {
      // Every exception is swallowed, so a failure part way through can leave LocalCoordSys set
      // while the widths keep their old values.
      try
      {
        // Without an enclosing section there is no reference edge, and the properties stay
        // untouched.
        var section = FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
        if (section == null)
          return;

        Line3 refEdge = section.SectionProperties.Data.ReferenceEdge;
        // MultPointUV of secSectionMatrix yields the u,v coordinates of a point in the frame built
        // from the reference edge, and the inverse matrix maps u,v back, which is how the
        // rectangle corners below return to model space.
        var secSectionMatrix = Matrix34.FromTwoPointsInvers(refEdge.p1, refEdge.p2);
        var secSectionMatrixInvert = Matrix34.Invert(secSectionMatrix);

        var windProperties = this.WindProperties;

        // Polygonbegrenzungen in secSection-Koordinaten
        Vector2 boundingBegin = new Vector2(double.MaxValue, double.MaxValue);
        // The bounds start at the opposite extremes so the first point sets both corners. With an
        // empty roofPolyList they stay there, and the width differences come out as negative
        // infinity.
        Vector2 boundingEnd = new Vector2(double.MinValue, double.MinValue);

        foreach (var poly in roofPolyList)
        {
          foreach (var point in poly.Points)
          {
            Vector2 uvPoint = secSectionMatrix.MultPointUV(point);
            boundingBegin.x = Math.Min(uvPoint.x, boundingBegin.x);
            boundingBegin.y = Math.Min(uvPoint.y, boundingBegin.y);

            boundingEnd.x = Math.Max(uvPoint.x, boundingEnd.x);
            boundingEnd.y = Math.Max(uvPoint.y, boundingEnd.y);
          }
        }

        double distanceToRafterEnd = 0;

        // LocalCoordSys gets three corners of the u,v bounding rectangle mapped back: (minU,
        // minV), (maxU, minV) and (maxU, maxV). This gives an origin, a point along the u axis and
        // the far corner. With distanceToRafterEnd at 0 the v values are not shifted.
        windProperties.LocalCoordSys = new Poly2();
        windProperties.LocalCoordSys.AddPoint(secSectionMatrixInvert.MultPointUV(boundingBegin.x, boundingBegin.y - distanceToRafterEnd, 0.0));
        windProperties.LocalCoordSys.AddPoint(secSectionMatrixInvert.MultPointUV(boundingEnd.x, boundingBegin.y - distanceToRafterEnd, 0.0));
        windProperties.LocalCoordSys.AddPoint(secSectionMatrixInvert.MultPointUV(boundingEnd.x, boundingEnd.y - distanceToRafterEnd, 0.0));

        // Only automatic mode overwrites the widths; otherwise the stored values are kept. For
        // example, a u span of 12, a v span of 8 and MaxH = 5 give Width_0 = 12, Width_90 = 8,
        // EffectWidth_0 = min(10, 12) = 10 and EffectWidth_90 = min(10, 8) = 8.
        if (windProperties.Automatic)
        {
          windProperties.Width_0 = boundingEnd.x - boundingBegin.x;
          windProperties.Width_90 = boundingEnd.y - boundingBegin.y;

          windProperties.EffectWidth_0 = CalcEffectWidth(windProperties.MaxH, windProperties.Width_0);
          windProperties.EffectWidth_90 = CalcEffectWidth(windProperties.MaxH, windProperties.Width_90);
        }
      }
      catch
      {
      }
    }

    /// <summary>
    /// Hit test for a view ray. Each zone polygon's plane is intersected with the ray, then the hit
    /// point and the polygon are moved into that plane's local frame so the inside test can run in
    /// 2D. The first contour that contains the point returns true, and any exception counts as a
    /// miss.
    /// </summary>
    private bool IsPointInListXY(Poly3ExList list, Ray viewRay)
    {
      try
      {
        foreach (var poly3 in list)
        {
          var plane = poly3.GetPolygonPlane();
          var intersectionPoint = plane.Intersection(viewRay);

          if (intersectionPoint != null && intersectionPoint.IsIntersecting)
          {
            // The same inverse plane matrix is applied to both the point and a clone of the
            // polygon, so their XY coordinates share one frame and the stored polygon is not
            // changed.
            var polyMatrix = plane.CreateInverseMatrix();
            var pointXZ = new Vector3(intersectionPoint.Intersection3);
            pointXZ.Transform(polyMatrix);

            var intersection2XY = new Vector2(pointXZ);
            var poly3Transform = poly3.Clone() as Poly3Ex;
            poly3Transform.Transform(polyMatrix);
            var poly2Ex = new Poly2Ex(poly3Transform);

            foreach (var poly2 in poly2Ex.Contours)
            {
              if (poly2.IsPointInside(intersection2XY))
                return true;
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

    /// <summary>
    /// Point overload used by GetZoneName. It tests the 3D point against every contour of every
    /// zone polygon and returns true on the first hit; exceptions count as a miss.
    /// </summary>
    private bool IsPointInListXY(Poly3ExList list, Vector3 point)
    {
      try
      {
        foreach (var poly3Ex in list)
        {
          foreach (var poly3 in poly3Ex.Contours)
          {
            if (poly3.IsPointInside(point))
              return true;
          }
        }

        return false;
      }
      catch
      {
        return false;
      }
    }

    /// <summary>
    /// Returns null when the point lies outside the roof surface. Otherwise the zone lists are
    /// tried in the fixed order F, G, L, K, and anything not found falls back to H, so a point
    /// inside both F and G reports F.
    /// </summary>
    internal string GetZoneName(Vector2 point)
    {
      Vector3 checkPoint3 = new Vector3(point);

      if (!RoofSurface.IsPointInside(checkPoint3))
        return null;

      if (IsPointInListXY(areaF, checkPoint3))
        return "F";
      if (IsPointInListXY(areaG, checkPoint3))
        return "G";
      if (IsPointInListXY(areaL, checkPoint3))
        return "L";
      if (IsPointInListXY(areaK, checkPoint3))
        return "K";

      return "H";
    }

    public override ObjectToolTipInfo GetToolTipInfo()
    {
      return base.GetToolTipInfo();
    }


    /// <summary>
    /// Builds the hover text from the current mouse position. The cursor's screen position becomes
    /// client coordinates, then world coordinates, then a view ray, which is tested against the
    /// zone lists in the same order as GetZoneName. Without a ViewMapGeo view or a Form host, the
    /// base text is returned.
    /// </summary>
    public override string GetToolTipInfoObjectText()
    {
      var viewman = Torvolio.CyCore.Application.ActiveViewMap as ViewMapGeo;
      if (viewman == null) return base.GetToolTipInfoObjectText();

      var parentform = Torvolio.CyCore.Application.ActiveViewMap.ViewForm as Form;
      if (parentform == null) return base.GetToolTipInfoObjectText();

      var mouseScreen = Cursor.Position;
      var mouseClient = parentform.PointToClient(mouseScreen);
      var mouse3D = viewman.DCtoWC(mouseClient);

      Ray viewRay = viewman.GetViewRay(mouse3D);

      var zoneName = ResourceHelper.GetString("strRoofWindZone");
      var strGradient = "";
      // The pitch suffix is added only when a crease ancestor exists; otherwise strGradient stays
      // empty.
      var creaseBough = FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
      if (creaseBough != null)
      {
        // The pitch is stored in radians; for example 0.5236 converts to 30.0 degrees and is shown
        // as "30.00" in a six-wide field.
        double gradient = creaseBough.CreaseProperties.Data.Pitch * 180.0 / Math.PI;
        gradient = Math.Round(gradient, 2);

        strGradient = string.Format("  {0}{1,6:F2} °", ResourceHelper.GetString("strRoofPitch"), gradient); 
      }

      if (IsPointInListXY(areaF, viewRay))
        return zoneName + " F" + strGradient;
      if (IsPointInListXY(areaG, viewRay))
        return zoneName + " G" + strGradient;
      if (IsPointInListXY(areaL, viewRay))
        return zoneName + " L" + strGradient;
      if (IsPointInListXY(areaK, viewRay))
        return zoneName + " K" + strGradient;

      return zoneName + " H" + strGradient;
    }

    /// <summary>
    /// Liniensegment wird in Segmentrichtung auf die Ausdehnung der Polygone gesetzt.
    /// </summary>
    internal Line2 GetBoundingLine2D(Poly3ExList poly, Line2 segment)
    {
      // Projects every contour point onto the segment's line and keeps the smallest and largest
      // projection parameters. The parameters are then applied along the unit direction from p1,
      // so the result spans the polygons' extent in the segment direction. Any exception, or a
      // result shorter than 0.001, returns a copy of the input segment.
      try
      {
        Vector3 org = new Vector3(segment.p1);
        Vector3 end = new Vector3(segment.p2);

        double minBB = double.MaxValue;
        double maxBB = double.MinValue;

        foreach (var poly3 in poly)
        {
          foreach (var contour in poly3.Contours)
          {
            foreach (var point in contour.Points)
            {
              var lamb = Vector3.GetLambdaPlumb(org, end, point);
              minBB = Math.Min(minBB, lamb);
              maxBB = Math.Max(maxBB, lamb);
            }
          }
        }

        var dir = segment.GetDirection(true);
        var boundingLine = new Line2(segment.p1 + dir * minBB, segment.p1 + dir * maxBB);
        // A near-zero span would give a degenerate line, so the original segment is kept instead.
        if (boundingLine.Length < 0.001)
          return new Line2(segment);

        return boundingLine;
      }
      catch
      {
        return new Line2(segment);
      }
    }


    /// <summary>
    /// Berechnet das DP-Polygon für die Windlasten-Zonen.
    /// </summary>
    internal void ComputePolygons(Poly3List roofPolyList)
    {
      // Rebuilds the 2D strips from scratch. It needs a crease ancestor, a section ancestor, and
      // either a roof shape or a flat-roof ancestor above the section. With a flat roof, shape
      // stays null, so the neighbour lookups for edge types 7, 6 and 2 fail inside their own try
      // and yield depth 0.
      try
      {
        ResetAreaLists();
        Reset2DLists();

        var crease = FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if (crease == null)
          return;

        var section = FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
        if (section == null)
          return;

        var shape = section.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
        if (shape == null)
        {
          if (section.FindParent(typeof(FenviVan.MelvaTix.Elements.FlatRoof.FlatRoofElement)) as FenviVan.MelvaTix.Elements.FlatRoof.FlatRoofElement != null)
          {
          }
          else
            return;
        }

        // WindProperties scans the property list on each access, so it is read once here.
        var windProperties = this.WindProperties;

        // Half the diagonal of the width rectangle serves as the overhang of every strip past its
        // edge ends. For example, widths 6 and 8 give sqrt(36 + 64) / 2 = 5.
        var windwidth_half = Math.Sqrt(windProperties.Width_0 * windProperties.Width_0 + windProperties.Width_90 * windProperties.Width_90) * 0.5;

        // Collects the surface holes projected to XY; the edge helpers receive this object
        // alongside the strip data.
        Poly2Ex polygonEx = new Poly2Ex();

        // Löcher der Projektion
        if ((RoofSurface.Holes != null) && (RoofSurface.Holes.Count > 0))
        {
          foreach (CyRoofSurface hole in RoofSurface.Holes)
          {
            polygonEx.AddContour(new Poly2(hole, AxisType.XY));
          }
        }

        // The pass index must line up with surface.Points, because GetRayn later looks heights up
        // with surface.Points.IndexOf on the edge. The array has one spare slot beyond the edge
        // count.
        RayXYZArray edges = RoofSurface.GetEdges(true);
        int index = 0;
        double[] bJump = new double[edges.Rays.Count + 1];
        foreach (RayXYZ ray in edges.Rays)
        {
          CyRoofEdge edge = ray.Tag as CyRoofEdge;
          CyRoofEdgeInfo edgeInfo = edge.Info;

          double localH = 0;

          // First pass: the strip depth per edge. Type 4 takes EffectWidth_90 / 10, types 3 and 1
          // take EffectWidth_0 / 10, types 7, 6 and 2 take a value from the neighbouring wind
          // zone, and type 8 or any other type keeps 0. For example, EffectWidth_0 = 10 gives
          // depth 1.0.
          switch (edgeInfo.TypeID)
          {
            case 4:
              {
                localH = windProperties.EffectWidth_90 / 10;
              }
              break;
            case 3:
              {
                localH = windProperties.EffectWidth_0 / 10;
              }
              break;
            case 1:
              {
                localH = windProperties.EffectWidth_0 / 10;
              }
              break;
            case 7:
              {
                localH = GetNeighbourEdgeHeights(shape, section, crease, null, ray, edgeInfo, polygonEx, windwidth_half);
              }
              break;
            case 6:
              {
                localH = GetNeighbourEdgeHeights(shape, section, crease, null, ray, edgeInfo, polygonEx, windwidth_half);
              }
              break;
            case 2:
              {
                localH = GetNeighbourEdgeHeights1(shape, section, crease, null, ray, edgeInfo, polygonEx, windwidth_half);
              }
              break;
            case 8:
              break;
          }
          // All depths must exist before the second pass, because corner trimming in GetRayn reads
          // the depths of the neighbouring edges.
          bJump[index] = localH;
          index++;
        }

        // Second pass: types 4, 3 and 1 split their strip into a middle G part and F end pieces,
        // types 7 and 6 put the whole strip into L, type 2 puts it into K, and type 8 adds
        // nothing.
        index = 0;
        foreach (RayXYZ ray in edges.Rays)
        {
          CyRoofEdge edge = ray.Tag as CyRoofEdge;
          CyRoofEdgeInfo edgeInfo = edge.Info;

          switch (edgeInfo.TypeID)
          {
            case 8:
              // Keine Zonen
              break;
            // For type 4 both end pieces are EffectWidth_90 / 4 long, for example 8 / 4 = 2. An
            // end that touches a type 2 edge of the surface gets 0, and GetRayn then extends the G
            // part past that end, so no F piece forms there.
            case 4:
              {
                double addWidth1 = windProperties.EffectWidth_90 / 4;
                double addWidth2 = windProperties.EffectWidth_90 / 4;

                if (RoofSurface.FindEdge(2, ray.Org, useTol: 0.000001) != null)
                  addWidth1 = 0;
                if (RoofSurface.FindEdge(2, ray.End, useTol: 0.000001) != null)
                  addWidth2 = 0;

                GetRayn(bJump, index, addWidth1, addWidth2, windwidth_half, polygonEx, ray, RoofSurface, AreaG2D, AreaF2D);
              }
              break;
            case 3:
              {
                // This overload derives the end-piece length from the stored depth: depth × 10 /
                // 4, which is EffectWidth_0 / 4.
                GetRayn(bJump, index, windwidth_half, polygonEx, ray, RoofSurface, AreaG2D, AreaF2D);
              }
              break;
            case 1:
              {
                GetRayn(bJump, index, windwidth_half, polygonEx, ray, RoofSurface, AreaG2D, AreaF2D);
              }
              break;
            case 7:
              {
                // With zero end pieces, GetRayn puts the whole clipped strip into AreaL2D.
                GetRaynAreaL(bJump, index, ray, edgeInfo, polygonEx, windwidth_half);
              }
              break;
            case 6:
              {
                GetRaynAreaL(bJump, index, ray, edgeInfo, polygonEx, windwidth_half);
              }
              break;
            case 2:
              {
                GetRaynAreaK(bJump, index, ray, edgeInfo, polygonEx, windwidth_half);
              }
              break;
            default:
              break;
          }
          index++;
        }
      }
      catch
      {
        // On any failure both list sets are cleared, so a partial run never reaches
        // ComputeWindAreas.
        ResetAreaLists();
        Reset2DLists();
      }
    }


    /// <summary>
    /// Variant that builds an L strip directly instead of returning a depth. It finds the neighbour
    /// zone over the shared edge, takes the first wind zone under that neighbour's crease, and
    /// calls SetRayn with zero end pieces into AreaL2D. The depth is the neighbour's EffectWidth_0
    /// / 10 scaled by |sin| of the edge angle in this element's section frame.
    /// </summary>
    private void GetNeighbourEdgeHeights2(BaseRoofShape shape, BaseRoofSection section, BaseRoofCrease crease, BaseObjectCollList collList, RayXYZ ray, CyRoofEdgeInfo edgeInfo, Poly2Ex polygonEx, double windwidth_half)
    {
      var neighbourWindZone = GetNeighbourWindZone(shape, crease, collList, ray, edgeInfo);

      if (neighbourWindZone != null)
      {
        var creaseBough = neighbourWindZone.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if (creaseBough == null)
          return;

        var childElementsList = creaseBough.FindChildren(typeof(RoofWindZoneElement), true);
        if (childElementsList != null && childElementsList.Count > 0)
        {
          var neighbourElem = childElementsList[0] as RoofWindZoneElement;

          // The neighbour section is only checked for existence; the angle below is measured in
          // this element's own section frame.
          var neighbourSection = creaseBough.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
          if (neighbourSection == null)
            return;

          Line3 refEdge = section.SectionProperties.Data.ReferenceEdge;
          var secSectionMatrix = Matrix34.FromTwoPointsInvers(refEdge.p1, refEdge.p2);

          // The edge direction is turned into the section frame; a length of 0.001 or less means
          // the edge is nearly parallel to the frame's z axis, and nothing is built.
          var dir3 = secSectionMatrix.MultNormal(ray.Dir);

          if (dir3.Length <= 0.001)
            return;

          var borderDir = Math.Atan2(dir3.y, dir3.x);

          var addWidth = 0.0;

          // Example: EffectWidth_0 = 10 and an edge at 30 degrees in the section frame give 10 /
          // 10 × 0.5 = 0.5.
          var localH = neighbourElem.WindProperties.EffectWidth_0 / 10 * Math.Abs(Math.Sin(borderDir));

          List<Poly2Ex> roofPolys = null;

          SetRayn(
              windProperties: neighbourElem.WindProperties,
              localH: localH,
              addWidth1: addWidth,
              addWidth2: addWidth,
              windwidth_half: windwidth_half,
              polygonEx: polygonEx,
              ray: ray,
              surface: RoofSurface,
              roofPolys: roofPolys,
              zonePolys: this.AreaL2D);
        }
      }
    }

    /// <summary>
    /// Both end-piece widths are zero, so the whole clipped strip lands in AreaL2D and none in G.
    /// </summary>
    private void GetRaynAreaL(double[] heights, int index, RayXYZ ray, CyRoofEdgeInfo edgeInfo, Poly2Ex polygonEx, double windwidth_half)
    {
      double addWidth = 0;
      GetRayn(heights, index, addWidth, addWidth, windwidth_half, polygonEx, ray, RoofSurface, null, this.AreaL2D);
    }

    /// <summary>
    /// Returns the depth for an edge shared with another wind zone: the neighbour crease's first
    /// wind zone's EffectWidth_0 / 10, scaled by |sin| of the edge angle in this section's frame.
    /// It returns 0 when no neighbour is found, a link in the hierarchy is missing, or the edge is
    /// nearly vertical in that frame. An edge along the frame's u axis gives sin 0 and so depth 0.
    /// </summary>
    private double GetNeighbourEdgeHeights(BaseRoofShape shape, BaseRoofSection section, BaseRoofCrease crease, BaseObjectCollList collList, RayXYZ ray, CyRoofEdgeInfo edgeInfo, Poly2Ex polygonEx, double windwidth_half)
    {
      var localH = 0.0;
      var neighbourWindZone = GetNeighbourWindZone(shape, crease, collList, ray, edgeInfo);

      if (neighbourWindZone != null)
      {
        var creaseBough = neighbourWindZone.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if (creaseBough == null)
          return 0.0;

        var childElementsList = creaseBough.FindChildren(typeof(RoofWindZoneElement), true);
        if (childElementsList != null && childElementsList.Count > 0)
        {
          // The width comes from the first wind zone under the neighbour's crease, which need not
          // be the neighbour zone found above.
          var neighbourElem = childElementsList[0] as RoofWindZoneElement;

          var neighbourSection = creaseBough.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
          if (neighbourSection == null)
            return 0.0;

          Line3 refEdge = section.SectionProperties.Data.ReferenceEdge;
          var secSectionMatrix = Matrix34.FromTwoPointsInvers(refEdge.p1, refEdge.p2);

          var dir3 = secSectionMatrix.MultNormal(ray.Dir);

          if (dir3.Length <= 0.001)
            return 0.0;

          var borderDir = Math.Atan2(dir3.y, dir3.x);
          localH = neighbourElem.WindProperties.EffectWidth_0 / 10 * Math.Abs(Math.Sin(borderDir));
        }
      }

      return localH;
    }

    /// <summary>
    /// Finds the wind zone on the other side of an edge. The edge info's neighbour crease reference
    /// supplies a GUID, which is looked up among all crease descendants of the shape. Under that
    /// crease, a zone matches when it has an edge running from a point at this edge's end to a
    /// point at this edge's origin, within 0.001. Any exception, including a null shape, returns
    /// null.
    /// </summary>
    private static RoofWindZoneElement GetNeighbourWindZone(BaseRoofShape shape, BaseRoofCrease crease, BaseObjectCollList collList, RayXYZ ray, CyRoofEdgeInfo edgeInfo)
    {
      RoofWindZoneElement neighbourWindZone = null;

      try
      {
        var dachkante = edgeInfo.NeighbourSurface.Crease.CreaseDataReference as FenviVan.MelvaTix.IxreTia.Crease;
        if (dachkante == null)
          return null;

        var creaseGuid = dachkante.BaseObjectReference;

        // The crease collection is gathered from the shape only when the caller passes none;
        // ComputePolygons always passes null.
        if (collList == null)
          collList = shape.FindChildren(typeof(BaseRoofCrease), true);

        var creaseBough = collList[creaseGuid] as BaseRoofCrease;
        if (creaseBough == null)
          return null;

        var children = creaseBough.FindChildren(typeof(RoofWindZoneElement), true);
        var edgeOrg = ray.Org;
        var edgeEnd = ray.End;

        foreach (IBaseObject wzObj in children)
        {
          RoofWindZoneElement wz = wzObj as RoofWindZoneElement;

          for (int i = 0; i < wz.RoofSurface.Points.Count; i++)
          {
            int nextIndex = (i + 1) % wz.RoofSurface.Points.Count;
            var p1 = wz.RoofSurface.Points[i];
            var p2 = wz.RoofSurface.Points[nextIndex];

            // The shared edge runs the opposite way in the neighbour: for example, this edge from
            // A to B matches a neighbour edge from B to A, and never one from A to B.
            if (edgeOrg.GetDistanceTo(p2) < 0.001 && edgeEnd.GetDistanceTo(p1) < 0.001)
            {
              return wz;
            }
          }
        }
      }
      catch
      {
        neighbourWindZone = null;
      }
      return neighbourWindZone;
    }

    /// <summary>
    /// K-strip builder that works from the neighbour's geometry. It finds the neighbour's type 2
    /// edge at this edge's origin, or else at its end, and checks whether both of that edge's ends
    /// lie on type 4 edges of this surface. Only when they do not, it takes the larger |cos|-scaled
    /// depth of the two adjacent neighbour edges and calls SetRayn1 into AreaK2D.
    /// </summary>
    private void GetRayn1(BaseRoofShape shape, BaseRoofSection section, BaseRoofCrease crease, BaseObjectCollList collList, RayXYZ ray, CyRoofEdgeInfo edgeInfo, Poly2Ex polygonEx, double windwidth_half)
    {
      RoofWindZoneElement neighbourWindZone = GetNeighbourWindZone(shape, crease, collList, ray, edgeInfo);

      if (neighbourWindZone != null)
      {
        var creaseBough = neighbourWindZone.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if (creaseBough == null)
          return;

        var sectionBough = creaseBough.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
        if (sectionBough == null)
          return;

        var childElementsList = creaseBough.FindChildren(typeof(RoofWindZoneElement), true);
        if (childElementsList != null && childElementsList.Count > 0)
        {
          var neighbourElem = childElementsList[0] as RoofWindZoneElement;

          // The tolerance 0.001 here is looser than the 0.000001 used to test this surface's type
          // 4 edges below.
          var edge = neighbourWindZone.RoofSurface.FindEdge(2, ray.Org, useTol: 0.001);
          if (edge == null)
            edge = neighbourWindZone.RoofSurface.FindEdge(2, ray.End, useTol: 0.001);
          var edgeRay = new RayXYZ(true, edge, edge.NextEdge);
          var begin = RoofSurface.FindEdge(4, edgeRay.Org, 0.000001) != null;
          var end = RoofSurface.FindEdge(4, edgeRay.End, 0.000001) != null;

          if (!(begin && end))
          {
            var edge1 = neighbourWindZone.RoofSurface.FindEdge(edge, edgeRay.Org, 0.00001);
            var edge2 = neighbourWindZone.RoofSurface.FindEdge(edge, edgeRay.End, 0.00001);
            double locH1 = 0, locH2 = 0;

            Line3 refEdge = sectionBough.SectionProperties.Data.ReferenceEdge;
            var secSectionMatrix = Matrix34.FromTwoPointsInvers(refEdge.p1, refEdge.p2);

            if (edge1 != null && edge1.NextEdge != null)
            {
              Vector3 diff = edge1.NextEdge - edge1;
              Vector2 dir = new Vector2(secSectionMatrix.MultNormal(diff));

              if (dir.Length > 0.001)
              {
                double borderDir = Math.Atan2(dir.y, dir.x);
                locH1 = neighbourElem.WindProperties.EffectWidth_0 / 10 * Math.Abs(Math.Cos(borderDir));
              }
            }
            if (edge2 != null && edge2.NextEdge != null)
            {
              Vector3 diff = edge2.NextEdge - edge2;
              Vector2 dir = new Vector2(secSectionMatrix.MultNormal(diff));

              if (dir.Length > 0.001)
              {
                double borderDir = Math.Atan2(dir.y, dir.x);
                locH2 = neighbourElem.WindProperties.EffectWidth_0 / 10 * Math.Abs(Math.Cos(borderDir));
              }
            }

            // The larger of the two end depths is used for the whole strip; zero end pieces then
            // send it entirely into AreaK2D.
            double locH = Math.Max(locH1, locH2);
            double addWidth = 0;
            List<Poly2Ex> roofPolys = null;

            SetRayn1(WindProperties, locH, addWidth, addWidth, windwidth_half, polygonEx, ray, RoofSurface, roofPolys, this.AreaK2D);
          }
        }
      }
    }

    /// <summary>
    /// Both end-piece widths are zero, so the whole clipped strip lands in AreaK2D.
    /// </summary>
    private void GetRaynAreaK(double[] heights, int index, RayXYZ ray, CyRoofEdgeInfo edgeInfo, Poly2Ex polygonEx, double windwidth_half)
    {
      double addWidth = 0;
      GetRayn(heights, index, addWidth, addWidth, windwidth_half, polygonEx, ray, RoofSurface, null, this.AreaK2D);
    }

    /// <summary>
    /// Depth for a type 2 edge. If either end of the neighbour's type 2 edge lies on a type 4 edge
    /// of this surface, the full neighbour EffectWidth_0 / 10 is used. Otherwise the larger of the
    /// |cos|-scaled depths of the two adjacent neighbour edges, measured in the neighbour section's
    /// frame, is used. Missing links return 0.
    /// </summary>
    private double GetNeighbourEdgeHeights1(BaseRoofShape shape, BaseRoofSection section, BaseRoofCrease crease, BaseObjectCollList collList, RayXYZ ray, CyRoofEdgeInfo edgeInfo, Poly2Ex polygonEx, double windwidth_half)
    {
      double localH = 0.0;
      RoofWindZoneElement neighbourWindZone = GetNeighbourWindZone(shape, crease, collList, ray, edgeInfo);

      if (neighbourWindZone != null)
      {
        var creaseBough = neighbourWindZone.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if (creaseBough == null)
          return 0.0;

        var sectionBough = creaseBough.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
        if (sectionBough == null)
          return 0.0;

        var childElementsList = creaseBough.FindChildren(typeof(RoofWindZoneElement), true);
        if (childElementsList != null && childElementsList.Count > 0)
        {
          var neighbourElem = childElementsList[0] as RoofWindZoneElement;


          // The neighbour's type 2 edge is looked up first at this edge's origin and then at its
          // end.
          var edge = neighbourWindZone.RoofSurface.FindEdge(2, ray.Org, useTol: 0.001);
          if (edge == null)
            edge = neighbourWindZone.RoofSurface.FindEdge(2, ray.End, useTol: 0.001);
          var edgeRay = new RayXYZ(true, edge, edge.NextEdge);
          var begin = RoofSurface.FindEdge(4, edgeRay.Org, 0.000001) != null;
          var end = RoofSurface.FindEdge(4, edgeRay.End, 0.000001) != null;

          // Example: EffectWidth_0 = 10 gives 1.0 when an end lies on a type 4 edge.
          if (begin || end)
          {
            localH = neighbourElem.WindProperties.EffectWidth_0 / 10;
          }
          else
          {
            // Example for the other branch: adjacent edges at 0 and 60 degrees give 1.0 and 0.5,
            // and the maximum is 1.0.
            var edge1 = neighbourWindZone.RoofSurface.FindEdge(edge, edgeRay.Org, 0.00001);
            var edge2 = neighbourWindZone.RoofSurface.FindEdge(edge, edgeRay.End, 0.00001);
            localH = 0;
            double locH1 = 0, locH2 = 0;

            Line3 refEdge = sectionBough.SectionProperties.Data.ReferenceEdge;
            var secSectionMatrix = Matrix34.FromTwoPointsInvers(refEdge.p1, refEdge.p2);

            if (edge1 != null && edge1.NextEdge != null)
            {
              Vector3 diff = edge1.NextEdge - edge1;
              Vector2 dir = new Vector2(secSectionMatrix.MultNormal(diff));

              if (dir.Length > 0.001)
              {
                double borderDir = Math.Atan2(dir.y, dir.x);
                locH1 = neighbourElem.WindProperties.EffectWidth_0 / 10 * Math.Abs(Math.Cos(borderDir));
              }
            }
            if (edge2 != null && edge2.NextEdge != null)
            {
              Vector3 diff = edge2.NextEdge - edge2;
              Vector2 dir = new Vector2(secSectionMatrix.MultNormal(diff));

              if (dir.Length > 0.001)
              {
                double borderDir = Math.Atan2(dir.y, dir.x);
                locH2 = neighbourElem.WindProperties.EffectWidth_0 / 10 * Math.Abs(Math.Cos(borderDir));
              }
            }

            localH = Math.Max(locH1, locH2);
          }
        }
      }

      return localH;
    }

    #region method GetRayn

    /// <summary>
    /// Builds the region cut out of a strip at a corner. Both edges are offset by their strip
    /// depths, the original edges are intersected, and the offset edges are intersected. The
    /// diagonal between the two intersection points then becomes a rectangle via the point
    /// overload. Parallel edges or an exception return an empty polygon.
    /// </summary>
    private static Poly2 GetPoly2(Line2 edge1, double width1, Line2 edge2, double width2, double windhalfwidth, bool isRightSide)
    {
      try
      {
        Line2 edge1Translate = edge1.CreateParallel(width1);
        Line2 edge2Translate = edge2.CreateParallel(width2);

        var intersect1 = edge1.Intersection(edge2);
        var intersect2 = edge1Translate.Intersection(edge2Translate);

        if (!intersect1.IsIntersecting)
          return new Poly2();

        if (!intersect2.IsIntersecting)
          return new Poly2();

        // Swapping the diagonal's ends flips the left normal used by the point overload, so the
        // rectangle lies on the side that matches the begin or end corner.
        if (isRightSide)
        {
          return GetPoly2(intersect1.Intersection2, intersect2.Intersection2, windhalfwidth, 0.0);
        }
        else
        {
          return GetPoly2(intersect2.Intersection2, intersect1.Intersection2, windhalfwidth, 0.0);
        }
      }
      catch
      {
        return new Poly2();
      }
    }

    /// <summary>
    /// Builds a rectangle on the segment from aBegin to aEnd. The segment is extended by
    /// windhalfwidth at both ends, shifted addFactorStartEnd along its left normal, and extruded
    /// windhalfwidth along that normal. Example: (0,0) to (4,0) with windhalfwidth 1 and shift 0
    /// gives (-1,0), (5,0), (5,1), (-1,1). A segment shorter than 0.00001 returns an empty polygon.
    /// </summary>
    private static Poly2 GetPoly2(Vector2 aBegin, Vector2 aEnd, double windhalfwidth, double addFactorStartEnd)
    {
      Poly2 polygon = new Poly2();

      Vector2 dir = aEnd - aBegin;

      double dirLength = dir.Length;

      if (dirLength < 0.00001)
      {
        return polygon;
      }

      dir *= 1.0 / dirLength;

      // A 90-degree counter-clockwise turn of the unit direction, so the normal points to the left
      // of aBegin to aEnd.
      Vector2 normaleDir = new Vector2(-dir.y, dir.x);

      aBegin -= dir * windhalfwidth;
      aEnd += dir * windhalfwidth;

      aBegin += normaleDir * addFactorStartEnd;
      aEnd += normaleDir * addFactorStartEnd;

      polygon.AddPoint(new Vector2(aBegin));
      polygon.AddPoint(new Vector2(aEnd));
      polygon.AddPoint(aEnd + normaleDir * windhalfwidth);
      polygon.AddPoint(aBegin + normaleDir * windhalfwidth);

      polygon.Closed = true;
      return polygon;
    }

    private enum eEdgeAreaTyp
    {
      F_onBegin,
      F_onEnd,
      F_onBeginEnd,
    }

    /// <summary>
    /// Core strip builder. It clips a band along the edge against the surface in XY, trims the band
    /// at corners where the neighbouring edge bends, and then splits it along the edge. The middle
    /// part goes to roofPolys and the end pieces of lengths addWidth1 and addWidth2 go to
    /// zonePolys, or the whole band goes to zonePolys when no split applies. For types 4, 3 and 1
    /// that means G in the middle and F at the ends.
    /// </summary>
    private static void GetRayn(double[] heights, int index, double addWidth1, double addWidth2, double windwidth_half, Poly2Ex polygonEx, RayXYZ ray, CyRoofSurface surface, List<Poly2Ex> roofPolys, List<Poly2Ex> zonePolys)
    {
      // Only the XY projection is used, so lengths and depths below are measured in plan.
      Poly2 polygon = new Poly2(surface, AxisType.XY);
      CyRoofEdge rayEdge = ray.Tag as CyRoofEdge;

      Vector2 dir = new Vector2(ray.Dir.x, ray.Dir.y);
      double dirLength = dir.Length;

      // An edge with no extent in XY yields no strip at all.
      if (dirLength < 0.00001)
      {
        return;
      }

      dir *= 1.0 / dirLength;

      Vector2 normaleDir = new Vector2(-dir.y, dir.x);

      // The band overhangs both edge ends by windwidth_half so the clip against the surface, not
      // the band, decides where the strip ends.
      Vector2 dirOffset = dir * windwidth_half;

      Vector2 rayOrg = new Vector2(ray.Org.x, ray.Org.y) - dirOffset;
      Vector2 rayEnd = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y) + dirOffset;

      double localH = heights[index];

      Poly2 polyRay = new Poly2();

      // The band starts 0.01 to the right of the edge so the edge itself lies strictly inside it,
      // and reaches localH to the left.
      polyRay.AddPoint(rayOrg - normaleDir * 0.01);
      polyRay.AddPoint(rayEnd - normaleDir * 0.01);
      polyRay.AddPoint(rayEnd + normaleDir * (localH));
      polyRay.AddPoint(rayOrg + normaleDir * (localH));

      polyRay.Closed = true;

      Poly2ExList clippedRayPolylist = new Poly2ExList();

      Poly2List andList = Poly2Clipper.Clip(Poly2Clipper.OperationType.AND, polygon, polyRay);

      if (andList != null && andList.Count > 0)
      {
        Vector2 org = new Vector2(ray.Org.x, ray.Org.y);
        Vector2 end = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y);

        // When the clip splits into several pieces, only the piece having the edge as one of its
        // sides, in either direction, is kept. If none has it, the list becomes empty and nothing
        // is added.
        if (andList.Count > 1)
        {
          Poly2 andPoly = null;
          foreach (Poly2 poly in andList)
          {
            for (int i = 0; i < poly.Points.Count; i++)
            {
              int nextIndex = (i + 1) % poly.Points.Count;
              if ((org.NearEqual(poly.Points[i]) && end.NearEqual(poly.Points[nextIndex]))
               || (org.NearEqual(poly.Points[nextIndex]) && end.NearEqual(poly.Points[i])))
              {
                andPoly = poly;
                break;
              }
            }
            if (andPoly != null)
              break;
          }
          andList = new Poly2List();
          if (andPoly != null)
            andList.Add(andPoly);
        }

        foreach (Poly2 rayed in andList)
        {
          // Corner trimming at the start. The adjacent vertex that FindEdge returns is tested for
          // lying on the edge's line. When it is more than 0.0001 off that line and the two edge
          // types belong to the same group, the corner region built from both edges and their
          // depths is subtracted. The result is kept only if exactly one polygon remains.
          var edgeBegin = surface.FindEdge(ray.Tag as CyRoofEdge, ray.Org, useTol: 0.00001);
          if (edgeBegin != null && IsRayNextEdgeCorrect(rayEdge, edgeBegin))
          {
            var g = new Line2(org, end);
            var s_line2 = new Vector2(edgeBegin.x, edgeBegin.y);
            var d = g.GetDistanceTo(s_line2);

            if (d < -0.0001 || d > 0.0001)
            {
              var beginLine = new Line2(s_line2, org);
              // Depths are looked up by the vertex position in surface.Points, which is why the
              // first pass in ComputePolygons must index edges in point order.
              double beginH = heights[surface.Points.IndexOf(edgeBegin)];
              double rayH = heights[surface.Points.IndexOf(rayEdge)];

              var poly21 = GetPoly2(beginLine, beginH, g, rayH, windwidth_half, false);
              if (rayed.IsValid && poly21.IsValid)
              {
                var and1 = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, rayed, poly21);
                if (and1 != null && and1.Count == 1)
                {
                  rayed.CopyValuesFrom(and1[0]);
                  rayed.RemoveDuplicates();
                }
              }
            }
          }

          // Corner trimming at the end uses the vertex after this edge's end and the depth stored
          // for that end vertex's edge.
          var edgeEnd1 = surface.FindEdge(ray.Tag as CyRoofEdge, ray.End, useTol: 0.00001);
          CyRoofEdge edgeEnd2 = null;
          if (edgeEnd1 != null)
            edgeEnd2 = edgeEnd1.NextEdge;

          if (edgeEnd2 != null && IsRayNextEdgeCorrect(rayEdge, edgeEnd1))
          {
            var h = new Line2(org, end);
            var ee2_o = new Vector2(edgeEnd2.x, edgeEnd2.y);
            var dist2 = h.GetDistanceTo(ee2_o);

            if (dist2 < -0.0001 || dist2 > 0.0001)
            {
              double rayH = heights[surface.Points.IndexOf(rayEdge)];
              var endLine = new Line2(end, ee2_o);
              double endH = heights[surface.Points.IndexOf(edgeEnd1)];

              var poly22 = GetPoly2(h, rayH, endLine, endH, windwidth_half, true);
              var and2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, rayed, poly22);
              if (and2 != null && and2.Count == 1)
              {
                rayed.CopyValuesFrom(and2[0]);
                rayed.RemoveDuplicates();
              }
            }
          }

          Poly2Ex clippedPoly = new Poly2Ex(rayed.Clone() as Poly2);
          clippedRayPolylist.Add(clippedPoly);
        }
      }

      // No split when the two end pieces use up the plan length or are both zero. For example, an
      // edge 4 long with end pieces of 2.5 gives 4 - 5 < 0.001, so the whole strip goes to
      // zonePolys, which is F for types 4, 3 and 1.
      if (dirLength - addWidth1 - addWidth2 < 0.001 || (addWidth1 < 0.0001 && addWidth2 < 0.0001))
      {
        if (zonePolys != null)
        {
          foreach (var poly in clippedRayPolylist)
          {
            zonePolys.Add(poly);
          }
        }

        return;
      }

      // An end with no piece is pushed windwidth_half beyond the edge end, so the middle box
      // covers the strip there and no end piece forms on that side.
      if (addWidth1 < 0.0001)
        addWidth1 = -windwidth_half;
      if (addWidth2 < 0.0001)
        addWidth2 = -windwidth_half;

      // Example: an edge 12 long with end pieces of 2.5 gives a middle box from 2.5 to 9.5 along
      // the edge; that part goes to roofPolys, and the two 2.5 ends go to zonePolys.
      rayOrg = new Vector2(ray.Org.x, ray.Org.y, 0.0) + dir * addWidth1;
      rayEnd = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y, 0.0) - dir * addWidth2;

      polyRay = new Poly2();
      polyRay.AddPoint(rayOrg - normaleDir * 0.02);
      polyRay.AddPoint(rayEnd - normaleDir * 0.02);
      // The box reaches 0.02 to the right and localH + 1 to the left, so it fully covers the band
      // depth, which reaches 0.01 to the right and localH to the left.
      polyRay.AddPoint(rayEnd + normaleDir * (localH + 1.0));
      polyRay.AddPoint(rayOrg + normaleDir * (localH + 1.0));
      polyRay.Closed = true;

      foreach (var polyhulp in clippedRayPolylist)
      {
        if (roofPolys != null)
        {
          var and = Poly2Clipper.Clip(Poly2Clipper.OperationType.AND, polyhulp, new Poly2Ex(polyRay));

          if (and != null && and.Contours.Count > 0)
          {
            and.Contours.RemoveUnnecessaryPoints();
            roofPolys.Add(and);
          }
        }

        if (zonePolys != null)
        {
          var andNot = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, polyhulp, new Poly2Ex(polyRay));

          if (andNot != null && andNot.Contours.Count > 0)
          {
            andNot.Contours.RemoveUnnecessaryPoints();

            zonePolys.Add(andNot);
          }
        }
      }
    }

    /// <summary>
    /// Allows corner trimming only between edges of the same group: types 1, 3 and 4 form one
    /// group, and types 2, 6, 7 and 8 form the other. A pair across the groups returns false; any
    /// type ID outside both groups returns true.
    /// </summary>
    private static bool IsRayNextEdgeCorrect(CyRoofEdge edge, CyRoofEdge nextEdge)
    {
      bool isCorrect = true;

      switch (edge.Info.TypeID)
      {
        case 1:
        case 3:
        case 4:
          switch (nextEdge.Info.TypeID)
          {
            case 2:
            case 6:
            case 7:
            case 8:
              isCorrect = false;
              break;
          }
          break;
        case 2:
        case 6:
        case 7:
        case 8:
          switch (nextEdge.Info.TypeID)
          {
            case 1:
            case 3:
            case 4:
              isCorrect = false;
              break;
          }
          break;
      }

      return isCorrect;
    }

    /// <summary>
    /// Derives equal end-piece lengths from the stored depth: depth × 10 / 4. For example, a depth
    /// of 1.0, which comes from EffectWidth 10, gives 2.5.
    /// </summary>
    private static void GetRayn(double[] heights, int index, double windwidth_half, Poly2Ex poly2Ex, RayXYZ ray, CyRoofSurface surface, List<Poly2Ex> roofPolys, List<Poly2Ex> zonePolys)
    {
      double localH = heights[index] * 10.0 / 4.0;
      GetRayn(heights, index, localH, localH, windwidth_half, poly2Ex, ray, surface, roofPolys, zonePolys);
    }

    /// <summary>
    /// Same strip steps as GetRayn, with three differences. The corner depths come from
    /// windProperties.GetEffWidth by edge type instead of the heights array. Trimming runs without
    /// the edge-group check. The start corner is trimmed without checking IsValid first.
    /// </summary>
    private static void SetRayn(RoofWindZoneProperties windProperties, double localH, double addWidth1, double addWidth2, double windwidth_half, Poly2Ex polygonEx, RayXYZ ray, CyRoofSurface surface, List<Poly2Ex> roofPolys, List<Poly2Ex> zonePolys)
    {
      Poly2 polygon = new Poly2(surface, AxisType.XY);

      Vector2 dir = new Vector2(ray.Dir.x, ray.Dir.y);
      double dirLength = dir.Length;

      if (dirLength < 0.00001)
      {
        return;
      }

      dir *= 1.0 / dirLength;

      Vector2 normaleDir = new Vector2(-dir.y, dir.x);

      Vector2 dirOffset = dir * windwidth_half;

      Vector2 rayOrg = new Vector2(ray.Org.x, ray.Org.y) - dirOffset;
      Vector2 rayEnd = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y) + dirOffset;

      Poly2 polyRay = new Poly2();

      polyRay.AddPoint(rayOrg - normaleDir * 0.01);
      polyRay.AddPoint(rayEnd - normaleDir * 0.01);
      polyRay.AddPoint(rayEnd + normaleDir * (localH));
      polyRay.AddPoint(rayOrg + normaleDir * (localH));

      polyRay.Closed = true;

      Poly2ExList clippedRayPolylist = new Poly2ExList();

      Poly2List andList = Poly2Clipper.Clip(Poly2Clipper.OperationType.AND, polygon, polyRay);

      if (andList != null && andList.Count > 0)
      {
        Vector2 org = new Vector2(ray.Org.x, ray.Org.y);
        Vector2 end = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y);

        if (andList.Count > 1)
        {
          Poly2 andPoly = null;
          foreach (Poly2 poly in andList)
          {
            for (int i = 0; i < poly.Points.Count; i++)
            {
              int nextIndex = (i + 1) % poly.Points.Count;
              if ((org.NearEqual(poly.Points[i]) && end.NearEqual(poly.Points[nextIndex]))
               || (org.NearEqual(poly.Points[nextIndex]) && end.NearEqual(poly.Points[i])))
              {
                andPoly = poly;
                break;
              }
            }
            if (andPoly != null)
              break;
          }
          andList = new Poly2List();
          if (andPoly != null)
            andList.Add(andPoly);
        }


        foreach (Poly2 rayed in andList)
        {
          var edgeBegin = surface.FindEdge(ray.Tag as CyRoofEdge, ray.Org, useTol: 0.00001);
          if (edgeBegin != null)
          {
            var g = new Line2(org, end);
            var s_line2 = new Vector2(edgeBegin.x, edgeBegin.y);
            var d = g.GetDistanceTo(s_line2);

            if (d < -0.0001 || d > 0.0001)
            {
              var beginLine = new Line2(s_line2, org);
              // Both the neighbouring edge and this edge get their corner depth from GetEffWidth
              // of their type ID.
              double beginH = windProperties.GetEffWidth(edgeBegin.Info.TypeID);
              CyRoofEdge edgeBegin2 = ray.Tag as CyRoofEdge;
              double rayH = windProperties.GetEffWidth(edgeBegin2.Info.TypeID);

              var poly21 = GetPoly2(beginLine, beginH, g, rayH, windwidth_half, false);
              var and1 = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, rayed, poly21);
              if (and1 != null && and1.Count == 1)
              {
                rayed.CopyValuesFrom(and1[0]);
                rayed.RemoveDuplicates();
              }
            }
          }
          var edgeEnd1 = surface.FindEdge(ray.Tag as CyRoofEdge, ray.End, useTol: 0.00001);
          CyRoofEdge edgeEnd2 = null;
          if (edgeEnd1 != null)
            edgeEnd2 = edgeEnd1.NextEdge;

          if (edgeEnd2 != null)
          {
            var h = new Line2(org, end);
            var ee2_o = new Vector2(edgeEnd2.x, edgeEnd2.y);
            var dist2 = h.GetDistanceTo(ee2_o);

            if (dist2 < -0.0001 || dist2 > 0.0001)
            {
              CyRoofEdge edgeEnd3 = ray.Tag as CyRoofEdge;
              double rayH = windProperties.GetEffWidth(edgeEnd3.Info.TypeID);
              var endLine = new Line2(end, ee2_o);
              double endH = windProperties.GetEffWidth(edgeEnd1.Info.TypeID);

              var poly22 = GetPoly2(h, rayH, endLine, endH, windwidth_half, true);
              var and2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, rayed, poly22);
              if (and2 != null && and2.Count == 1)
              {
                rayed.CopyValuesFrom(and2[0]);
                rayed.RemoveDuplicates();
              }
            }
          }

          Poly2Ex clippedPoly = new Poly2Ex(rayed.Clone() as Poly2);
          clippedRayPolylist.Add(clippedPoly);
        }
      }

      if (dirLength - addWidth1 - addWidth2 < 0.001 || (addWidth1 < 0.0001 && addWidth2 < 0.0001))
      {
        if (zonePolys != null)
        {
          foreach (var poly in clippedRayPolylist)
          {
            zonePolys.Add(poly);
          }
        }

        return;
      }

      if (addWidth1 < 0.0001)
        addWidth1 = -windwidth_half;
      if (addWidth2 < 0.0001)
        addWidth2 = -windwidth_half;

      rayOrg = new Vector2(ray.Org.x, ray.Org.y, 0.0) + dir * addWidth1;
      rayEnd = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y, 0.0) - dir * addWidth2;

      polyRay = new Poly2();
      polyRay.AddPoint(rayOrg - normaleDir * 0.02);
      polyRay.AddPoint(rayEnd - normaleDir * 0.02);
      polyRay.AddPoint(rayEnd + normaleDir * (localH + 1.0));
      polyRay.AddPoint(rayOrg + normaleDir * (localH + 1.0));
      polyRay.Closed = true;

      foreach (var polyhulp in clippedRayPolylist)
      {
        if (roofPolys != null)
        {
          var and = Poly2Clipper.Clip(Poly2Clipper.OperationType.AND, polyhulp, new Poly2Ex(polyRay));

          if (and != null && and.Contours.Count > 0)
          {
            and.Contours.RemoveUnnecessaryPoints();
            roofPolys.Add(and);
          }
        }

        if (zonePolys != null)
        {
          var andNot = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, polyhulp, new Poly2Ex(polyRay));

          if (andNot != null && andNot.Contours.Count > 0)
          {
            andNot.Contours.RemoveUnnecessaryPoints();

            zonePolys.Add(andNot);
          }
        }
      }
    }

    /// <summary>
    /// Takes an effective width and derives both end pieces as effectWidth / 4 and the depth as
    /// effectWidth / 10; for example, 10 gives 2.5 and 1.0.
    /// </summary>
    private static void SetRayn(RoofWindZoneProperties windProperties, double effectWidth, double windwidth_half, Poly2Ex polygonEx, RayXYZ ray, CyRoofSurface surface, List<Poly2Ex> roofPolys, List<Poly2Ex> zonePolys)
    {
      double addWidth = effectWidth / 4;
      double localH = effectWidth / 10;
      SetRayn(windProperties, localH, addWidth, addWidth, windwidth_half, polygonEx, ray, surface, roofPolys, zonePolys);
    }

    /// <summary>
    /// Variant of SetRayn for K strips with a different corner rule. A corner is trimmed only when
    /// the adjacent vertex lies more than 0.0001 on the negative side of the edge line. The cut is
    /// a rectangle on the adjacent edge, shifted by that edge type's effective width. Duplicate and
    /// redundant points are not removed afterwards.
    /// </summary>
    private static void SetRayn1(RoofWindZoneProperties windProperties, double localH, double addWidth1, double addWidth2, double windwidth_half, Poly2Ex polygonEx, RayXYZ ray, CyRoofSurface surface, List<Poly2Ex> roofPolys, List<Poly2Ex> zonePolys)
    {
      Poly2 polygon = new Poly2(surface, AxisType.XY);

      Vector2 dir = new Vector2(ray.Dir.x, ray.Dir.y);
      double dirLength = dir.Length;

      if (dirLength < 0.00001)
      {
        return;
      }

      dir *= 1.0 / dirLength;

      Vector2 normaleDir = new Vector2(-dir.y, dir.x);

      Vector2 dirOffset = dir * windwidth_half;

      Vector2 rayOrg = new Vector2(ray.Org.x, ray.Org.y) - dirOffset;
      Vector2 rayEnd = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y) + dirOffset;

      Poly2 polyRay = new Poly2();

      polyRay.AddPoint(rayOrg - normaleDir * 0.01);
      polyRay.AddPoint(rayEnd - normaleDir * 0.01);
      polyRay.AddPoint(rayEnd + normaleDir * (localH));
      polyRay.AddPoint(rayOrg + normaleDir * (localH));

      polyRay.Closed = true;

      Poly2ExList clippedRayPolylist = new Poly2ExList();

      Poly2List andList = Poly2Clipper.Clip(Poly2Clipper.OperationType.AND, polygon, polyRay);

      if (andList != null && andList.Count > 0)
      {
        Vector2 org = new Vector2(ray.Org.x, ray.Org.y);
        Vector2 end = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y);

        if (andList.Count > 1)
        {
          Poly2 andPoly = null;
          foreach (Poly2 poly in andList)
          {
            for (int i = 0; i < poly.Points.Count; i++)
            {
              int nextIndex = (i + 1) % poly.Points.Count;
              if ((org.NearEqual(poly.Points[i]) && end.NearEqual(poly.Points[nextIndex]))
               || (org.NearEqual(poly.Points[nextIndex]) && end.NearEqual(poly.Points[i])))
              {
                andPoly = poly;
                break;
              }
            }
            if (andPoly != null)
              break;
          }
          andList = new Poly2List();
          if (andPoly != null)
            andList.Add(andPoly);
        }

        foreach (Poly2 rayed in andList)
        {
          var edgeBegin = surface.FindEdge(ray.Tag as CyRoofEdge, ray.Org, useTol: 0.00001);
          if (edgeBegin != null)
          {
            var g = new Line2(org, end);
            var s_line2 = new Vector2(edgeBegin.x, edgeBegin.y);

            if (g.GetDistanceTo(s_line2) < -0.0001)
            {
              // When the adjacent edge at the start is type 8, the method returns at once and adds
              // nothing to either list.
              if (edgeBegin.Info.TypeID == 8)
                return;

              Vector2 v1 = new Vector2(s_line2);
              Vector2 v2 = new Vector2(org);
              // The cut rectangle lies on the segment from the previous vertex to the edge origin,
              // shifted by GetEffWidth of the previous edge's type.
              var poly21 = GetPoly2(v1, v2, windwidth_half, windProperties.GetEffWidth(edgeBegin.Info.TypeID));
              var and1 = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, rayed, poly21);
              if (and1 != null && and1.Count == 1)
                rayed.CopyValuesFrom(and1[0]);
            }
          }
          var edgeEnd1 = surface.FindEdge(ray.Tag as CyRoofEdge, ray.End, useTol: 0.00001);
          CyRoofEdge edgeEnd2 = null;
          if (edgeEnd1 != null)
            edgeEnd2 = edgeEnd1.NextEdge;

          if (edgeEnd2 != null)
          {
            var h = new Line2(org, end);
            var ee2_o = new Vector2(edgeEnd2.x, edgeEnd2.y);

            if (h.GetDistanceTo(ee2_o) < -0.0001)
            {
              if (edgeEnd1.Info.TypeID == 8)
                return;

              Vector2 v2 = new Vector2(end);
              Vector2 v3 = new Vector2(ee2_o);

              var poly22 = GetPoly2(v2, v3, windwidth_half, windProperties.GetEffWidth(edgeEnd1.Info.TypeID));
              var and2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, rayed, poly22);
              // As at the start, the trimmed polygon is kept only when the subtraction leaves
              // exactly one piece.
              if (and2 != null && and2.Count == 1)
                rayed.CopyValuesFrom(and2[0]);
            }
          }

          Poly2Ex clippedPoly = new Poly2Ex(rayed.Clone() as Poly2);
          clippedRayPolylist.Add(clippedPoly);
        }
      }

      // Split rules are the same as in GetRayn: no split when the end pieces use up the plan
      // length or both are zero.
      if (dirLength - addWidth1 - addWidth2 < 0.001 || (addWidth1 < 0.0001 && addWidth2 < 0.0001))
      {
        if (zonePolys != null)
        {
          foreach (var poly in clippedRayPolylist)
          {
            zonePolys.Add(poly);
          }
        }

        return;
      }

      if (addWidth1 < 0.0001)
        addWidth1 = -windwidth_half;
      if (addWidth2 < 0.0001)
        addWidth2 = -windwidth_half;

      rayOrg = new Vector2(ray.Org.x, ray.Org.y, 0.0) + dir * addWidth1;
      rayEnd = new Vector2(ray.Org.x + ray.Dir.x, ray.Org.y + ray.Dir.y, 0.0) - dir * addWidth2;

      polyRay = new Poly2();
      polyRay.AddPoint(rayOrg - normaleDir * 0.02);
      polyRay.AddPoint(rayEnd - normaleDir * 0.02);
      polyRay.AddPoint(rayEnd + normaleDir * (localH + 1.0));
      polyRay.AddPoint(rayOrg + normaleDir * (localH + 1.0));
      polyRay.Closed = true;

      foreach (var polyhulp in clippedRayPolylist)
      {
        if (roofPolys != null)
        {
          var and = Poly2Clipper.Clip(Poly2Clipper.OperationType.AND, polyhulp, new Poly2Ex(polyRay));

          if (and != null && and.Contours.Count > 0)
            roofPolys.Add(and);
        }

        if (zonePolys != null)
        {
          var andNot = Poly2Clipper.Clip(Poly2Clipper.OperationType.SUBTRACT, polyhulp, new Poly2Ex(polyRay));

          if (andNot != null && andNot.Contours.Count > 0)
            zonePolys.Add(andNot);
        }
      }
    }

    private static void SetRayn1(RoofWindZoneProperties windProperties, double effectWidth, double windwidth_half, Poly2Ex polygonEx, RayXYZ ray, CyRoofSurface surface, List<Poly2Ex> roofPolys, List<Poly2Ex> zonePolys)
    {
      double addWidth = effectWidth / 4;
      double localH = effectWidth / 10;
      SetRayn1(windProperties, localH, addWidth, addWidth, windwidth_half, polygonEx, ray, surface, roofPolys, zonePolys);
    }

    #endregion

    /// <summary>
    /// Lifts every contour of a 2D polygon onto the plane, keeping the contour order of the 2D
    /// polygon.
    /// </summary>
    private static Poly3Ex VerticalWidthPlane(PlanePN plane, Poly2Ex poly2Ex)
    {
      Poly3Ex polyEx = new Poly3Ex();

      foreach (var poly2 in poly2Ex.Contours)
      {
        polyEx.AddContour(VerticalWidthPlane(plane, poly2));
      }
      return polyEx;
    }

    private static Poly3 VerticalWidthPlane(PlanePN plane, Poly2 poly2)
    {
      Poly3 poly3 = new Poly3();

      foreach (var point in poly2.Points)
      {
        // Each XY point is turned into a Vector3 and pierced onto the plane through the plane's
        // point and normal by Vector3.PiercingVertialWidthPlane.
        var piercingPoint = Vector3.PiercingVertialWidthPlane(new Vector3(point), plane.Point, plane.Normal);
        poly3.Points.Add(piercingPoint);
      }
      return poly3;
    }

    /// <summary>
    /// A null source list adds nothing.
    /// </summary>
    private static void AddToPoly3ExList(PlanePN plane, List<Poly2Ex> onPlane, Poly3ExList target)
    {
      if (onPlane != null)
      {
        foreach (var poly in onPlane)
        {
          target.Add(VerticalWidthPlane(plane, poly));
        }
      }
    }

    /// <summary>
    /// Turns the 2D strips into the 3D zone lists. It builds the roof plane raised by
    /// roofbeginwind, registers each 2D list with VisibleSurfaceDetectionCpp together with its
    /// target 3D list, and runs the detection. Each returned outline is then lifted onto the plane
    /// and added to the list named by its ParentObject. On any exception the 3D lists are cleared.
    /// </summary>
    internal void ComputeWindAreas(double roofbeginwind)
    {
      try
      {
        ResetAreaLists();

        Matrix34 xfm = null;

        PlanePN plane;
        // The crease matrix gives the roof plane. Without a crease, the section reference edge is
        // used; if there is no section either, the null cast throws and the catch clears the
        // lists.
        if (RoofSurface.Crease != null)
        {
          xfm = RoofSurface.Crease.ComputeMatrix();
          xfm *= Matrix34.Translation(0.0, 0.0, roofbeginwind);
        }
        else
        {
          Line3 refEdge = (FindParent(typeof(BaseRoofSection)) as BaseRoofSection).SectionProperties.Data.ReferenceEdge;
          xfm = Matrix34.FromTwoPoints(refEdge.p1, refEdge.p2);
          xfm *= Matrix34.Translation(0.0, 0.0, roofbeginwind);
        }

        // The plane normal is the matrix's transformed z axis, left unnormalized.
        plane = new PlanePN(xfm.Origin, xfm.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0)));

        // For a rung surface the normal is replaced by the surface polygon's own plane normal when
        // that normal is not near zero.
        if (RoofSurface.IsRung)
        {
          Plane polyPlane = ((Poly3)RoofSurface).GetPolygonPlane();
          if (polyPlane != null && polyPlane.Normal.Length > 0.0001)
          {
            plane.Normal.CopyValuesFrom(polyPlane.Normal);
          }
        }

        var visibleFaceDetectioncpp = new VisibleSurfaceDetectionCpp();

        // Each zone gets its own level value, and the target list passed as third argument comes
        // back as ParentObject on the results; swapping pairs here would move results into the
        // wrong 3D list.
        double zLowId_F = -10;
        double zLowId_G = -9;
        double zLowId_L = -8;
        double zLowId_K = -7;

        visibleFaceDetectioncpp.AddFace(AreaF2D, zLowId_F, areaF);
        visibleFaceDetectioncpp.AddFace(AreaG2D, zLowId_G, areaG);
        visibleFaceDetectioncpp.AddFace(AreaK2D, zLowId_K, areaK);
        visibleFaceDetectioncpp.AddFace(AreaL2D, zLowId_L, areaL);
        // The 2D lists are cleared right after registration, so ComputePolygons must run again
        // before the next call.
        Reset2DLists();

        var result = visibleFaceDetectioncpp.Compute();
        foreach (var visibleSurface in result)
        {
          var poly3ExList = visibleSurface.ParentObject as Poly3ExList;
          if (poly3ExList != null && visibleSurface.Conturs.ContourCount > 0)
          {
            var poly2Ex = new Poly2Ex(visibleSurface.Conturs);
            poly3ExList.Add(VerticalWidthPlane(plane, poly2Ex));
          }
        }
      }
      catch
      {
        ResetAreaLists();
      }
    }

    public override void DoMutation()
    {
    }


    /// <summary>
    /// Builds a two-sided solid from one contour: the polygon and a reversed copy form the two
    /// faces. Fewer than 3 points or any exception returns null. The colour is kept in Tag, and the
    /// texture matrix is cleared.
    /// </summary>
    internal Solid BuildSolid(Poly3 polyStructure, Color color, int correctCount)
    {
      try
      {
        if (polyStructure.Points.Count < 3)
          return null;

        var roofShell = new Solid();
        var roofSurface = new Poly3List();


        AECRoofElement.AddFacePoly(roofSurface, polyStructure);
        var normalSurface = new Poly3(polyStructure);
        // The reversed copy faces the opposite way, so the zone shows from both sides.
        normalSurface.Points.Reverse();
        AECRoofElement.AddFacePoly(roofSurface, normalSurface);

        roofShell.Construct(roofSurface, correctCount);
        roofShell.Tag = color;
        roofShell.TextureMatrixInverted = null;

        return roofShell;
      }
      catch
      {
        return null;
      }
    }

    internal List<Solid> BuildSolid(Poly3Ex polyEx, Color color, int correctCount)
    {
      var solidList = new List<Solid>();

      for (int i = 0; i < polyEx.ContourCount; i++)
      {
        // Hole contours are skipped; each outer contour becomes its own solid.
        if (polyEx.ContourIsHole(i))
          continue;

        var solid = BuildSolid(polyEx.Contours[i], color, correctCount);
        if (solid != null)
          solidList.Add(solid);
      }

      return solidList;
    }

    /// <summary>
    /// Solids are appended to the element's solid list; ConstructSolidGeometry clears that list
    /// first.
    /// </summary>
    internal void BuildSolids(Poly3ExList list, Color color, int correctCount)
    {
      foreach (var polyEx in list)
      {
        foreach (var solid in BuildSolid(polyEx, color, correctCount))
        {
          solids.Add(solid);
        }
      }
    }

    /// <summary>
    /// Rebuilds all solids from the 3D lists. An existing visualization is disposed first so
    /// GetVisualizationObject rebuilds it from the new solids. Each zone passes its colour index as
    /// correctCount too: F 0, G 1, H 2, K 4, L 3. An exception stops the build and keeps the solids
    /// already added.
    /// </summary>
    public override void ConstructSolidGeometry()
    {
      try
      {
        if (visualizationObject != null)
          DisposeVisualizationObject(false);

        solids.Clear();


        BuildSolids(areaF, colors[0], 0);
        BuildSolids(areaG, colors[1], 1);
        BuildSolids(areaH, colors[2], 2);
        BuildSolids(areaK, colors[4], 4);
        BuildSolids(areaL, colors[3], 3);


      }
      catch { }
    }


    /// <summary>
    /// Dachzone wird in Visustruktur gesteckt.
    /// </summary>
    public void CreateVisuMaterials()
    {
      // Without wind properties the existing materials are kept unchanged.
      var windProp = WindProperties;
      if (windProp != null)
      {
        visualizationMaterials.Clear();

        windProp.Materials.CloneOrInstantiateVisuMaterials();
        windProp.Materials.ResetVisuMaterialIndices();
        windProp.Materials.UpdateVisuMaterials(visualizationMaterials);
      }
    }

    /// <summary>
    /// Builds the scene group once and caches it until ConstructSolidGeometry disposes it. Each
    /// solid's material is overridden with the colour from its Tag, no texture and no transparency.
    /// A solid that fails is left out of the group.
    /// </summary>
    public override ISceneNode GetVisualizationObject()
    {
      if (visualizationObject == null && solids != null)
      {
        var gravity = SceneManager.CreateGroupNode();
        gravity.GUID = this.ObjectGuid;

        foreach (var solid in Solids)
        {
          try
          {
            var solidColor = (Color)solid.Tag;

            // At least two materials must exist before solids can be visualized, so defaults are
            // created and the visualization materials are rebuilt when fewer are present.
            if (visualizationMaterials.Count < 2)
            {
              if (WindProperties.Materials.Count < 2)
                WindProperties.CreateDefaultMaterials();
              CreateVisuMaterials();
            }

            var solidSide = solid.VisualizationObject(VisualizationMaterials);

            if (solidSide.Material != null)
            {
              // Colour bytes 0 to 255 are scaled to 0 to 1; for example, a red byte of 255 becomes
              // 1.0.
              double red = solidColor.R / 255.0;
              double green = solidColor.G / 255.0;
              double blue = solidColor.B / 255.0;

              solidSide.Material.BaseColor = new Color4(red, green, blue);
              solidSide.Material.BaseTexture = null;
              solidSide.Material.Transparency = 0.0;
            }

            gravity.AddChild(solidSide);
          }
          catch
          {
          }
        }

        visualizationObject = gravity;
        gravity.Selectable = true;
        gravity.LockDispose = true;
      }
      return visualizationObject;
    }

    /// <summary>
    /// Die Zonenfläche wird mit der Ebenenhöhe des Daches und der Matrix der Dachfläche transformiert.
    /// </summary>
    /// <param name="baseRoofElement">Dach</param>
    /// <param name="windPolyList">Zonenfläche</param>
    /// <param name="xfm">Transformationsmatrix der Dachfläche</param>
    internal CyRoofSurface GetRigdeWindProjectedPolygon(BaseRoofShape baseRoofElement, CyRoofSurface windPolyList, Matrix34 xfm)
    {
      // Moves the zone surface to the roof's level: a z translation by GetLevelZ combined with the
      // roof surface matrix. A null surface returns null.
      if (windPolyList == null)
        return null;

      var secXfm = Matrix34.Translation(0.0, 0.0, baseRoofElement.GetLevelZ());

      var dpMatrix = secXfm * xfm;

      CyRoofSurface surfaceTransformed = AECRoofSurface.SurfacePolyCloneFrom(windPolyList, dpMatrix);

      // Tagging the copy with this element lets a consumer of the surface find its wind zone
      // again.
      surfaceTransformed.Tag = this;

      return surfaceTransformed;
    }

    /// <summary>
    /// Materials are rebuilt after references are restored, for example after loading; errors are
    /// ignored so loading continues.
    /// </summary>
    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences();

      try
      {
        this.CreateVisuMaterials();
      }
      catch
      {
      }
    }

    /// <summary>
    /// Initiiert die Delegatfunktionen des Bauelements, denen das geschehen von Objekt(änderungen angezeigt
    /// werden soll.
    /// </summary>
    public override void InitDelegates(TreeMutationReason reason)
    {
      // The roof-rooted setup is tried first; the base setup runs only when that returns false.
      if (!BaseRoofShape.InitDelegatesWithRoofAsRoot(true, this, reason))
        base.InitDelegates(reason);
    }

    /// <summary>
    /// Called when a base object notification event occurs.
    /// </summary>
    /// <param name="eventArgs">Event arguments.</param>
    protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
    {
      base.OnBaseObjectNotification(eventArgs);
    }

    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      base.UpdateModified(eventArgs);
    }

    /// <summary>
    /// Default method, may be overwritten by the implemented element.
    /// </summary>
    /// <param name="treeElement">The treeelement on wich the method is called.</param>
    public override void UpdateBough(AECElement treeElement, Document.UndoMode undoMode)
    {
      base.UpdateBough(treeElement, undoMode);
    }

    public override void Insert2DRep(ViewMan2D viewMan)
    {
    }

    public override void Insert3DRep(ViewMan3D viewMan)
    {
    }

    /// <summary>
    /// Die Eigenschaften des RoofWindZoneElements.
    /// </summary>
    public RoofWindZoneProperties WindProperties
    {
      // Returns the first RoofWindZoneProperties in the property list, or null if there is none.
      // The list is scanned on every access.
      get
      {
        foreach (object prop in objectProps)
        {
          if (prop is RoofWindZoneProperties)
            return prop as RoofWindZoneProperties;
        }
        return null;
      }
    }

    public override bool HideInGroup
    {
      get
      {
        return true;
      }
    }

    public enum eAreaType
    {
      AreaF,
      AreaG,
      AreaH,
      AreaL,
      AreaK,
    }
  }
}
