/*
 * Builds and maintains a rectangular terrain block as a solid and keeps the terrain elements,
 * buildings and foundations of the same environment cut into it. ConstructSolidGeometry is the
 * central rebuild. It clears the solids, orders the texture transforms by material index and calls
 * GetSolidForTerrain, which triangulates a height grid shaped by the environment's terrain shapers
 * and closes it with a bottom and side walls. The same method then carves excavation pits for the
 * elements and subtracts building outlines and foundations. Afterwards it asks the elements to
 * rebuild their own solids. The lockUpdate flag is shared by ConstructSolidGeometry and Rebuild to
 * stop this chain from re-entering itself. The dialog, deserialization and undo hooks all end in
 * the same rebuild.
 */
namespace Torvolio.CaltaRa.Elements.Terrain
{
  #region Using

using System;

using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Collections;

using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;

using Torvolio.CaltaRa.Model;
using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

#endregion

  /// <summary>
  /// BaseTerrain is class to create a terrain.
  /// </summary>
  [Serializable]
  [ClassVersion(2)]
  public class BaseTerrain : AECElement, ISnapable, IVolumeProvider
  {
    #region Fields

    /// <summary>
    /// Re-entrancy guard: while true, ConstructSolidGeometry and Rebuild return at once. It is set
    /// around the element rebuild in ConstructSolidGeometry and by LockUpdate, and cleared by
    /// UnlockUpdate.
    /// </summary>
    private bool lockUpdate;

    /// <summary>
    /// Texture transforms indexed by visualization material index. TextureTransform looks up each
    /// scene node's SolidMaterialIndex here, so the order of entries must match the order of
    /// visualizationMaterials.
    /// </summary>
    private readonly Transform3DList TextureTransformList = new Transform3DList();

    #endregion

    #region Constructors

    /// <summary>
    /// Constructor of class
    /// </summary>
    /// <param name="doc">Document to which the BaseTerrain shall belong</param>
    /// <param name="defaultProperties">Initial properties of the BaseTerrain</param>
    public BaseTerrain(Document doc, BaseTerrainProperties defaultProperties) : this(doc, defaultProperties, false)
    { }

    /// <summary>
    /// Constructor for "unfair operations" without cloning parameters or objects
    /// </summary>
    /// <param name="doc">Document to which the BaseTerrain shall belong</param>
    /// <param name="defaultProperties">Initial properties of the BaseTerrain</param>
    /// <param name="useConstants">if <c>true</c> pointers of used objects are "mapped"</param>
    internal BaseTerrain(Document doc, BaseTerrainProperties defaultProperties, bool useConstants)
      : base(doc)
    {
      // New objects are written as version 2, so the version-1 migration in
      // OnDeserializationFinished never runs for them.
      ObjectVersion = 2;

      // With useConstants the caller's properties object itself is stored and later changes to it
      // affect this terrain; otherwise a clone is stored.
      BaseTerrainProperties props;

      if (!useConstants)
        // clone properties since useConstants is not set.
        props = (BaseTerrainProperties)defaultProperties.Clone();
      else
        props = defaultProperties;

      // The properties are registered before the material setup because TerrainProps, used by the
      // rebuild below, reads them back from objectProps.
      objectProps.Add(props);

      // Each path fills the visualization materials for the stored properties: cloned or newly
      // instantiated normally, or instantiated in place for the shared-object case.
      if (!useConstants)
        props.Materials.CloneOrInstantiateVisuMaterials();
      else
        // Clone material from defaultProperties and update index
        // needed to be done in "unfair operation" to keep visualization material
        // in sync with BaseTerrease material.
        props.Materials.InstantiateVisuMaterials(true);

      // Links base and top materials to this object's visualizationMaterials so their
      // VisuMaterialIndex values are valid before ConstructSolidGeometry reads them.
      props.BaseMaterial.UpdateVisuMaterials(visualizationMaterials);
      props.TopMaterial.UpdateVisuMaterials(visualizationMaterials);

      // Must run last: it needs the registered properties and the material indices set above.
      ConstructSolidGeometry();
    }

    /// <summary>
    /// Copy ctor
    /// </summary>
    /// <param name="source">Source BaseTerrain to be copied from</param>
    public BaseTerrain(BaseTerrain source)
      : base(source)
    {
      // The copy's material indices are re-pointed at its own visualizationMaterials list rather
      // than those of source.
      this.TerrainProps.BaseMaterial.UpdateVisuMaterials(visualizationMaterials);
      this.TerrainProps.TopMaterial.UpdateVisuMaterials(this.visualizationMaterials);
    }


    #endregion

    #region Serialization

    /// <summary>
    /// Constructor to initialize from serialized data
    /// </summary>
    /// <param name="info">Serialized info to initialize from</param>
    /// <param name="context">Streaming context</param>
    protected BaseTerrain(SerializationInfo info, StreamingContext context)
      : base(info, context)
    { }

    #endregion

    #region BaseObject overrides

    /// <summary>
    /// Inherited from BaseObject
    /// </summary>
    /// <param name="modification"></param>
    /// <returns></returns>
    public override bool IsMutableBy(Modifications modification)
    {
      // No modification type is accepted; the terrain is changed only through its dialog and
      // rebuilds.
      return false;
    }

    /// <summary>
    /// This method is overridden to proceed depending on the kind
    /// of changes in the data.
    /// </summary>
    /// <param name="eventArgs"></param>
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      // Material links are refreshed before any rebuild so the material indices used in
      // GetSolidForTerrain match the current properties.
      base.OnAppliedData(eventArgs);

      TerrainProps.BaseMaterial.UpdateVisuMaterials(visualizationMaterials);
      TerrainProps.TopMaterial.UpdateVisuMaterials(visualizationMaterials);

      if (eventArgs != null && eventArgs.EventArgs != null)
      {
        // Reasons other than Mutation and TransformationOnly only get the material refresh above.
        switch (eventArgs.EventArgs.Reason)
        {
          case DialogChangeReason.Mutation:
            // Either new input parameters (i.e. new geometry) or transformation changed.
            ConstructSolidGeometry();
            // The old visualization object was disposed in ConstructSolidGeometry, so a new one is
            // created from the new solids.
            visualizationObject = CreateVisualizationObject();
            break;

          case DialogChangeReason.TransformationOnly:
            // Transformation only for visualization changed.
            this.UpdateVisualizationObject();
            break;
        }
      }
      else
      {
        // The dialog's OK and Apply give no change args: a full apply, rebuilt as the terrain elements do.
        ConstructSolidGeometry();
        visualizationObject = CreateVisualizationObject();
      }
    }

    /// <summary>
    /// Called for insertion into a 2D view. Inherited from BaseObject
    /// </summary>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      // Only the top view gets the custom outline; other 2D views use the base representation.
      if (viewMan is ViewManTopView)
      {
        // Outline of the terrain rectangle centred on the translation. Example: Width 20, Depth
        // 10, TranslationX 5, TranslationY 0 gives corners (-5,-5), (15,-5), (15,5) and (-5,5)
        // before the object transformation is applied.
        Poly2 p = new Poly2();
        p.Closed = true;
        double x1 = TerrainProps.TranslationX + (-0.5 * TerrainProps.Width);
        double y1 = TerrainProps.TranslationY + (-0.5 * TerrainProps.Depth);
        double x2 = x1 + TerrainProps.Width;
        double y2 = y1 + TerrainProps.Depth;

        p.Points.Add(new Vector2(x1, y1));
        p.Points.Add(new Vector2(x2, y1));
        p.Points.Add(new Vector2(x2, y2));
        p.Points.Add(new Vector2(x1, y2));
        p.Transform(transformation.Matrix);

        viewMan.InsertPoly2(this,
                            p,
                            TerrainProps.LineProps,
                            HatchFillProperties.Empty,
                            V2DObjectBehaviorFlags.Movable |
                            V2DObjectBehaviorFlags.Default);
      }
      else
      {
        base.Insert2DRep(viewMan);
      }
    }
    
    /// <summary>
    /// No tooltip is offered for the terrain.
    /// </summary>
    public override ObjectToolTipInfo GetToolTipInfo()
    {
      return null;
    }

    /// <summary>
    /// Inherited from BaseObject
    /// </summary>
    /// <returns></returns>
    public override object Clone()
    {
      // A regular clone is a new object and gets its own GUID.
      BaseTerrain newTerrain = new BaseTerrain(this);
      newTerrain.objectGuid = System.Guid.NewGuid();

      return newTerrain;
    }

    /// <summary>
    /// Cloning for undo/redo. Inherited from BaseObject
    /// </summary>
    /// <returns></returns>
    public override object CloneUndo()
    {
      // Unlike Clone, the undo copy keeps the source's objectGuid.
      BaseTerrain newTerrain = new BaseTerrain(this);

      return newTerrain;
    }
    
    /// <summary>
    /// Retrieve the name of the Element.
    /// This name is different from the name property of the AECElement.
    /// It is a language related description of the type of the concrete
    /// AEC Element.
    /// </summary>
    /// <param name="nameCase">Requested case of the type name</param>
    /// <returns>Type name of the Element</returns>
    public override string GetTypeName(TypeNameCase nameCase)
    {
      // Only the upper singular case has a terrain-specific string; every other case falls back to
      // the base name.
      if (nameCase == TypeNameCase.UpperSingular)
        return ResourceHelper.GetString("strTerrain");

      return base.GetTypeName(nameCase);
    }
    
    #region Page dialog

    /// <summary>
    /// Returns null when no dialog arguments are given; otherwise sets the title, adds the pages
    /// and asks for pre- and post-processing of data events.
    /// </summary>
    public override IList PreparePageDialog(CyDialogPageArgs args)
    {
      if (args == null)
      {
        return null;
      }

      args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
      IList addedPages = AddDialogPages(args);
      args.PageDialog.DataEventHandling = (PageEventHandlingType.PreProcessData | PageEventHandlingType.PostProcessData);

      return addedPages;
    }

    #endregion Page dialog

    /// <summary>
    /// Recursively copies the transform for each node's material index onto the node's texture
    /// transform. Nodes with a negative index are skipped, but their children are still visited.
    /// </summary>
    private void TextureTransform(ISceneNode vis)
    {
      // An empty list means no geometry has been built yet, so there is nothing to map.
      if (vis == null || this.TextureTransformList.Count == 0)
        return;

      if (vis.SolidMaterialIndex >= 0)
      {
        vis.TextureTransform.CopyValuesFrom(this.TextureTransformList[vis.SolidMaterialIndex]);
      }

      for (int i = 0; i < vis.ChildCount; ++i)
        TextureTransform(vis.GetChild(i));
    }

    /// <summary>
    /// Texture setup runs only when the base call has just created the node, not on every request.
    /// </summary>
    public override Torvolio.CyVisu.Public.ISceneNode GetVisualizationObject()
    {
      // Captured before the base call, because that call creates visualizationObject when it is
      // missing.
      bool newObject = visualizationObject == null;

      ISceneNode node = base.GetVisualizationObject();

      if (newObject)
      {
        TextureTransform(node);
        UpdateVisualizationObject();
        // Texture coordinates are recalculated after the per-material transforms are applied, so
        // the transforms take effect.
        visualizationObject.RecalcTexcoords(TextureMode.Trilinear);
      }
      return node;
    }

    /// <summary>
    /// Returns the ground height at (x, y) on the given triangles by casting a ray straight down
    /// from z = 1000. The first triangle hit gives the result and the rest are not tested. If no
    /// triangle is hit, the result is 0.
    /// </summary>
    private static double GetPlaneIntersection(VertexTriangle3List triangles, double x, double y)
    {
      const double minZ = 0;

      // Although named as a normal, this is the ray direction pointing down; rayDir below is the
      // ray's start point above (x, y).
      Vector3 planeNormal = new Vector3(0, 0, -1);
      Vector3 rayDir = new Vector3(x, y, minZ + 1000);
      double result = 0;

      foreach (VertexTriangle3 tri in triangles)
      {
        Vector3 edge1 = tri.p2.Position - tri.p1.Position;
        Vector3 edge2 = tri.p3.Position - tri.p1.Position;

        // u and v are the barycentric coordinates of the hit; a hit counts only when u, v and u +
        // v all lie in [0, 1].
        Vector3 pVec = Vector3.CrossProduct(planeNormal, edge2); // Vektor senkrecht auf Normale und Kante 2
        double det = Vector3.DotProduct(edge1, pVec);
        
        // if determinant is near zero, ray lies in plane of triangle or no triangle found
        if (det > -5E-324 && det < double.Epsilon)
          continue;

        double invDet = 1 / det;

        Vector3 tVec = (rayDir - tri.p1.Position);
        double u = Vector3.DotProduct(tVec, pVec) * invDet;
        if (u < 0.0f || u > 1.0f)
          continue;

        // prepare to test V parameter
        Vector3 qVec = Vector3.CrossProduct(tVec, edge1);

        // calculate V parameter and test bound
        double v = Vector3.DotProduct(planeNormal, qVec) * invDet;

        // The intersection lies outside of the triangle
        if ((v < 0.0f) || ((u + v) > 1.0f))
          continue;

        // t is the distance travelled down from z = 1000, so the hit height is 1000 - t. Example:
        // a flat triangle at z = 3 gives t = 997 and a result of 3.
        double t = Vector3.DotProduct(edge2, qVec) * invDet;
        result = (minZ + 1000) - t;
        break;
      }

      return result;
    }

    public override void ConstructSolidGeometry()
    {
      // Skipped while locked, which also cuts off calls that come back here from the element
      // rebuild further down.
      if (lockUpdate)
        return;

      BaseTerrainProperties props = TerrainProps;

      if (props == null)
        return;

      // The visualization object is dropped so the next GetVisualizationObject builds one from the
      // new solids and reapplies the textures.
      if (this.visualizationObject != null)
        DisposeVisualizationObject(false);

      ClearSolidGeometry();
      TextureTransformList.Clear();

      // textures are sorted by index,
      // so we need to add transform in sorted order
      int baseMat = props.BaseMaterial.VisuMaterialIndex;
      int topMat = props.TopMaterial.VisuMaterialIndex;
      if (baseMat < topMat)
      {
        TextureTransformList.Add(props.TextureTransformBase);
        TextureTransformList.Add(props.TextureTransformTop);
      }
      else
      {
        TextureTransformList.Add(props.TextureTransformTop);
        TextureTransformList.Add(props.TextureTransformBase);
      }
      // Builds the clipped terrain; this also recalculates the solids, volumes and areas of the
      // terrain elements.
      this.Solids.AddRange(GetSolidForTerrain(true));

      #region Update all cutouts

      try
      {
        // lockUpdate stops RebuildMaterialsAndSolids from calling back into ConstructSolidGeometry or Rebuild
        // while the elements are updated; the finally block releases it even if an update throws.
        lockUpdate = true;

        var env = Document != null ? AECManager.GetEnvironment(Document) : null;

        // Without a resolvable environment there are no terrain elements to update.
        if (env != null)
        foreach (BaseTerrainElement element in env.Terrain.TerrainElements)
        {
          // Only elements with area and volume data rebuild their materials and solids here.
          if (element is ITerrainAreaAndVolumeProvider)
            element.RebuildMaterialsAndSolids();
        }
      }
      finally
      {
        lockUpdate = false;
      }

      #endregion
    }

    /// <summary>
    /// Construct terrain solid.
    /// </summary>
    /// <param name="doClipAgainstBuildings">Terrain should be clipped against building.</param>
    /// <returns></returns>
    private SolidCollList GetSolidForTerrain(bool doClipAgainstBuildings)
    {
      // Without a document or environment, the terrain is built flat at height 0 with no shapers,
      // cutouts or clipping.
      var env = Document != null ? AECManager.GetEnvironment(Document) : null;
      BaseTerrainProperties props = TerrainProps;

      #region Calc cell dimensions

      // The bottom height starts from the environment's top level. With AutoHeight it is lowered
      // to sit below every AEC foil plane and element pit; otherwise it is the top level minus
      // Height.
      double height = env?.Terrain?.TopLevel ?? 0;
      if (props.AutoHeight && env != null)
      {
        foreach (IBaseObject obj in Document.DocumentGroup.BaseObjectList)
        {
          BFoil foil = (BFoil)obj;
          if (foil.WorkingPlane != null && foil is BFoilAEC)
          {
            if (foil.WorkingPlane.PlanePoint.z < height)
              height = foil.WorkingPlane.PlanePoint.z;
          }
        }
        foreach (BaseTerrainElement element in env.Terrain.TerrainElements)
        {
          if (element is ITerrainAreaAndVolumeProvider ev)
          {
            if (-ev.HeightBelowGround < height)
              height = -ev.HeightBelowGround;
          }
        }
        // Keeps the bottom 0.5 below the lowest level found. Example: top level 0 and a lowest
        // foil plane at -3 give a bottom height of -3.5.
        height -= 0.5;
      }
      else
      {
        height -= props.Height;
      }
      // The regular grid and the top edge of the side walls lie at the top level; only shaper
      // points change the surface height.
      double TOP_LEVEL_STOREY = env?.Terrain.TopLevel ?? 0;
      // Example: Width 20 and Segments 4 give cells 5 wide and a grid of 5 × 5 = 25 points.
      double cellWidth = props.Width / props.Segments;
      double cellDepth = props.Depth / props.Segments;
      double startX = props.TranslationX + (-0.5 * props.Width);
      double startY = props.TranslationY + (-0.5 * props.Depth);
      double endX = startX + props.Width;
      double endY = startY + props.Depth;
      double maxZ = TOP_LEVEL_STOREY;
      double minZ = height;

      #endregion

      #region Grid points

      Vertex3List points = new Vertex3List();
      for (var i = 0; i <= props.Segments; ++i)
      {
        for (var j = 0; j <= props.Segments; ++j)
        {
          double x = startX + i * cellWidth;
          double y = startY + j * cellDepth;
          // Grid vertex at the top level, with texture coordinates equal to its x and y and an
          // upward normal.
          points.Add(new Vertex3(x, y, TOP_LEVEL_STOREY, x, y, 0, 0, 1));
        }
      }

      #endregion

      #region Extract ClipPolygon

      // Terrain rectangle in plan view, used to limit each shaper's clip polygon to the terrain
      // area.
      Poly2 clipPoly = new Poly2();
      clipPoly.Points.Add(new Vector2(startX, startY));
      clipPoly.Points.Add(new Vector2(startX, endY));
      clipPoly.Points.Add(new Vector2(endX, endY));
      clipPoly.Points.Add(new Vector2(endX, startY));
      Poly2Ex clipEx = new Poly2Ex(clipPoly);

      #endregion

      #region Apply shapes

      // Shapers are applied in list order, so later shapers work on the points left by earlier
      // ones.
      if (env != null)
      foreach (BaseTerrainShaper shaper in env.Terrain.TerrainShaper)
      {
        Vertex3List heightPoints = shaper.HeightPoints;
        if (heightPoints == null)
          continue;

        // Replace uses the shaper heights as absolute values. Add adds them to the current surface
        // height. Insert adds the points without removing any grid points.
        if (shaper.CombineMode == BTerrain.TerrainOp.Replace)
        {
          #region Replace mode

          #region 1. Delete points inside of which ever polygon

          Poly2 toClip = shaper.GetClipPoly();  // Poly to check
          if (toClip != null)
          {
            // Only the part of the shaper polygon inside the terrain rectangle removes grid
            // points.
            Poly2Ex deleteArea = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(toClip), clipEx);

            // Delete points inside of which ever polygon
            Vector2 tmp = new Vector2();
            // Runs backwards so RemoveAt does not shift the indices still to be visited.
            for (int i = points.Count - 1; i >= 0; --i)
            {
              tmp.SetValues(points[i].Position.x, points[i].Position.y);
              foreach (Poly2 p in deleteArea.Contours)
              {
                if (p.IsPointInside(tmp, false, false))
                  points.RemoveAt(i);
              }
            }
          }

          #endregion

          #region 2. Add points with shaped height

          foreach (Vertex3 point in heightPoints)
          {
            Vector3 pos = point.Position;
            // Strict bounds: shaper points on or outside the terrain border are not added.
            if ((pos.x > startX && pos.x < endX) && (pos.y > startY && pos.y < endY))
            {
              points.Add(
                new Vertex3(pos.x, pos.y, pos.z, point.TextureCoordinate.x, point.TextureCoordinate.y,
                  point.Normal.x, point.Normal.y, point.Normal.z));

              // With AutoHeight the bottom follows the lowest shaper point, so the solid stays
              // closed below it.
              if (pos.z < minZ && props.AutoHeight)
              {
                minZ = pos.z;
              }
            }
          }

          #endregion

          #endregion
        }
        else if (shaper.CombineMode == BTerrain.TerrainOp.Add)
        {
          #region Add mode

          #region 1. Delauney old Grid Points

          // The current points, including the results of earlier shapers, are triangulated before
          // any deletion so each new point can be placed on the existing surface.
          VertexTriangle3List curTriangles = TerrainMath.DelauneyTriangulate(points);
          // triangulate current mesh to calculate the 
          // correct z-position for new meshes vertices.
          if (curTriangles != null)
          {
            #region 1.1 Calc new Grid Point Z according to old Grid Points

            Vertex3List newShapePoints = new Vertex3List();

            foreach (Vertex3 point in heightPoints)
            {
              Vector3 pos = point.Position;

              // parameter points we have to delete
              if (!((pos.x > startX && pos.x < endX) && (pos.y > startY && pos.y < endY)))
                continue;

              Vertex3 grid = new Vertex3(pos.x, pos.y, pos.z, point.TextureCoordinate.x,
                                         point.TextureCoordinate.y,
                                         point.Normal.x, point.Normal.y, point.Normal.z);

              // The shaper's z is an offset on the current surface. Example: ground at 2.0 and a
              // shaper z of 0.5 give 2.5.
              grid.Position.z = grid.Position.z + GetPlaneIntersection(curTriangles, pos.x, pos.y);
              newShapePoints.Add(grid);

              if (grid.Position.z < minZ && props.AutoHeight)
                minZ = grid.Position.z;
            }

            #endregion

            #region 1.2 Delete old grid points

            Poly2 clipPolyTopview = shaper.GetClipPoly();  // Poly to check
            if (clipPolyTopview != null)
            {
              Poly2Ex deleteArea = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(clipPolyTopview), clipEx);

              // Delete points inside of which ever polygon
              Vector2 tmp = new Vector2();
              for (int i = points.Count - 1; i >= 0; --i)
              {
                tmp.SetValues(points[i].Position.x, points[i].Position.y);
                foreach (Poly2 p in deleteArea.Contours)
                {
                  if (p.IsPointInside(tmp, false, false))
                    points.RemoveAt(i);
                }
              }
            }
            #endregion

            #region 1.3 Add new grid points

            // New points are added only after the old ones in the clip area are removed, so they
            // are not deleted themselves.
            points.AddRange(newShapePoints);

            #endregion

          }
          #endregion
          #endregion
        }
        else if (shaper.CombineMode == BTerrain.TerrainOp.Insert)
        {
          #region Insert mode
          foreach (Vertex3 point in heightPoints)
          {
            Vector3 pos = point.Position;
            if ((pos.x > startX && pos.x < endX) && (pos.y > startY && pos.y < endY))
            {
              points.Add(new Vertex3(pos.x, pos.y, pos.z,
                point.TextureCoordinate.x,
                point.TextureCoordinate.y,
                point.Normal.x, point.Normal.y, point.Normal.z));

              if (pos.z < minZ && props.AutoHeight)
              {
                minZ = pos.z;
              }
            }
          }
          #endregion
        }
      }

      #endregion

      VertexTriangle3List triangleList = TerrainMath.DelauneyTriangulate(points);
      // If triangulation fails an empty list is returned, so no solids are added.
      if (triangleList == null)
        return new SolidCollList();

      #region TerrainRep

      #region Calc normals
      IBounds box = new BoundingBox();
      box.Reset();

      // The normals are reset, then each triangle's face normal is added to its three corners and
      // the result normalized, giving averaged vertex normals.
      for (var i = 0; i < points.Count; ++i)
      {
        points[i].Normal.SetValues(0, 0, 0);
        box.AddPoint(points[i].Position.x, points[i].Position.y, points[i].Position.z);
      }

      foreach (VertexTriangle3 t in triangleList)
      {
        Vector3 normal = t.CalcNormal();
        t.p1.Normal.Translate(normal);
        t.p2.Normal.Translate(normal);
        t.p3.Normal.Translate(normal);
      }

      foreach (Vertex3 t in points)
      {
        t.Normal.Normalize();
      }


      #endregion

      VertexPoly3List polys = new VertexPoly3List(triangleList.Count);
      foreach (VertexTriangle3 tri in triangleList)
      {
        // Triangles with two coincident corners are left out; their normal and area are
        // degenerate.
        if (tri.p1.Position.NearEqual(tri.p2.Position) ||
            tri.p1.Position.NearEqual(tri.p3.Position) ||
            tri.p2.Position.NearEqual(tri.p3.Position))
          continue;
        VertexPoly3 poly = new VertexPoly3();

        poly.Points.Add(tri.p1);
        poly.Points.Add(tri.p2);
        poly.Points.Add(tri.p3);
        box.AddPoint(tri.p1.Position.x, tri.p1.Position.y, tri.p1.Position.z);
        box.AddPoint(tri.p2.Position.x, tri.p2.Position.y, tri.p2.Position.z);
        box.AddPoint(tri.p3.Position.x, tri.p3.Position.y, tri.p3.Position.z);
        poly.Closed = true;
        polys.Add(poly);
      }
      // The first noTris polygons are the surface triangles; the material assignment below depends
      // on this split.
      int noTris = polys.Count;

      // Create cuboid to make A Solid with a bottom
      for (var i = 0; i < props.Segments; ++i)
      {
        for (var j = 0; j < props.Segments; ++j)
        {
          double a = startX + i * cellWidth;
          double b = startY + j * cellDepth;
          double c = startX + (i + 1) * cellWidth;
          double d = startY + (j + 1) * cellDepth;

          VertexPoly3 p = new VertexPoly3();

          p.Points.Add(new Vertex3(a, b, minZ, a, b, 0, 0, -1));
          p.Points.Add(new Vertex3(a, d, minZ, a, d, 0, 0, -1));
          p.Points.Add(new Vertex3(c, d, minZ, c, d, 0, 0, -1));
          p.Points.Add(new Vertex3(c, b, minZ, c, b, 0, 0, -1));

          box.AddPoint(a, b, minZ);
          box.AddPoint(a, d, minZ);
          box.AddPoint(c, d, minZ);
          box.AddPoint(c, b, minZ);

          p.Closed = true;
          polys.Add(p);
        }
      }

      // Front and back walls, one quad per column, from minZ up to the top level. Texture
      // coordinates are taken from x and z.
      for (var i = 0; i < props.Segments; ++i)
      {
        double startX2 = startX + i * cellWidth;
        double startY2 = startY;
        double endX2 = startX + (i + 1) * cellWidth;
        double endY2 = endY;

        VertexPoly3 p = new VertexPoly3();

        p.Points.Add(new Vertex3(endX2, startY2, minZ, endX2, minZ, 0, -1, 0));
        p.Points.Add(new Vertex3(endX2, startY2, maxZ, endX2, maxZ, 0, -1, 0));
        p.Points.Add(new Vertex3(startX2, startY2, maxZ, startX2, maxZ, 0, -1, 0));
        p.Points.Add(new Vertex3(startX2, startY2, minZ, startX2, minZ, 0, -1, 0));

        p.Closed = true;
        polys.Add(p);

        p = new VertexPoly3();
        p.Points.Add(new Vertex3(startX2, endY2, minZ, startX2, minZ, 0, 1, 0));
        p.Points.Add(new Vertex3(startX2, endY2, maxZ, startX2, maxZ, 0, 1, 0));
        p.Points.Add(new Vertex3(endX2, endY2, maxZ, endX2, maxZ, 0, 1, 0));
        p.Points.Add(new Vertex3(endX2, endY2, minZ, endX2, minZ, 0, 1, 0));

        p.Closed = true;
        polys.Add(p);

        box.AddPoint(endX2, startY2, minZ);
        box.AddPoint(endX2, startY2, maxZ);
        box.AddPoint(startX2, startY2, maxZ);
        box.AddPoint(startX2, startY2, minZ);

        box.AddPoint(startX2, endY2, minZ);
        box.AddPoint(startX2, endY2, maxZ);
        box.AddPoint(endX2, endY2, maxZ);
        box.AddPoint(endX2, endY2, minZ);
      }

      // Left and right walls, one quad per row. Texture coordinates are taken from y and z.
      for (var i = 0; i < props.Segments; ++i)
      {
        double startX2 = startX;
        double startY2 = startY + i * cellDepth;
        double endX2 = endX;
        double endY2 = startY + (i + 1) * cellDepth;

        VertexPoly3 p = new VertexPoly3();

        p.Points.Add(new Vertex3(startX2, startY2, minZ, startY2, minZ, -1, 0, 0));
        p.Points.Add(new Vertex3(startX2, startY2, maxZ, startY2, maxZ, -1, 0, 0));
        p.Points.Add(new Vertex3(startX2, endY2, maxZ, endY2, maxZ, -1, 0, 0));
        p.Points.Add(new Vertex3(startX2, endY2, minZ, endY2, minZ, -1, 0, 0));

        p.Closed = true;
        polys.Add(p);

        p = new VertexPoly3();
        p.Points.Add(new Vertex3(endX2, endY2, minZ, endY2, minZ, 1, 0, 0));
        p.Points.Add(new Vertex3(endX2, endY2, maxZ, endY2, maxZ, 1, 0, 0));
        p.Points.Add(new Vertex3(endX2, startY2, maxZ, startY2, maxZ, 1, 0, 0));
        p.Points.Add(new Vertex3(endX2, startY2, minZ, startY2, minZ, 1, 0, 0));

        p.Closed = true;
        polys.Add(p);

        box.AddPoint(startX2, startY2, minZ);
        box.AddPoint(startX2, startY2, maxZ);
        box.AddPoint(startX2, endY2, maxZ);
        box.AddPoint(startX2, endY2, minZ);

        box.AddPoint(endX2, endY2, minZ);
        box.AddPoint(endX2, endY2, maxZ);
        box.AddPoint(endX2, startY2, maxZ);
        box.AddPoint(endX2, startY2, minZ);
      }

      #endregion

      int baseMat = props.BaseMaterial.VisuMaterialIndex;
      int topMat = props.TopMaterial.VisuMaterialIndex;

      // Surface triangles get the top material; bottom and wall quads get the base material.
      int[] matID = new int[polys.Count];

      for (int i = 0; i < noTris; ++i)
      {
        matID[i] = topMat;
      }

      for (int i = noTris; i < polys.Count; ++i)
      {
        matID[i] = baseMat;
      }

      #region SolidCreation
      Solid rep = new Solid();
      rep.ConstructEx(polys, matID);

      Solid solidForComp = rep;

      #endregion

      SolidCollList solids = new SolidCollList();
      #region Update visual materials ids
      // Keeps the first two entries, which match the two transforms at the start of
      // TextureTransformList, and drops the element materials from the previous build.
      if (visualizationMaterials != null)
        for (int i = visualizationMaterials.Count - 1; i > 1; --i)
          visualizationMaterials.RemoveAt(i);

      #endregion

      var terrain = env?.Terrain;

      #region Excavation Pits and Hole for elements
      if (env != null)
      {
        foreach (BaseTerrainElement element in terrain.TerrainElements)
        {
          // Estate solids are not disposed in this first pass, and the loop below only clears them.
          if (element is BEstate)
            // Special case: Do not dispose any solids from collection!
            continue;

          // First pass: the old solids of every element that is not an estate are disposed.
          element.Solids.ClearAndDispose();
        }

        for (int i = 0; i < terrain.TerrainElements.Count; i++)
        {
          BaseTerrainElement element = terrain.TerrainElements[i];
          if (element is BEstate)
            element.Solids.Clear();
          else
            element.Solids.ClearAndDispose();
          // The first AECProperties in the element's property list supplies the surface material.
          AECProperties elementProps = null;
          foreach (BaseProperties b in element.Properties)
          {
            AECProperties ap = b as AECProperties;
            if (ap != null)
            {
              elementProps = ap;
              break;
            }
          }

          if (elementProps != null)
          {
            ////////////////////////////////////////////////
            // Visualization material for Element surface //
            ////////////////////////////////////////////////
            IMaterial visMaterial = elementProps.Materials[0].VisuMaterial;
            if (visMaterial != null)
              visualizationMaterials.Add(visMaterial);

            // Stays in step with visualizationMaterials, so index 2 onward maps each element's
            // material to its texture transform.
            TextureTransformList.Add(element.TextureTransform);

            // the element polygon need to have the z-position of the terrain!
            Poly3 elePoly = new Poly3();
            Vector3 vec = new Vector3();
            // project the points on the ground plane and add some size before and after that
            // plane to clip it with the terrain.
            foreach (Vector3 v in element.ElementPolygon.Points)
            {
              vec.CopyValuesFrom(v);
              elePoly.Points.Add(new Vector3(vec.x, vec.y, minZ));
            }

            var targaTerrainEle = element as ITerrainAreaAndVolumeProvider;
            // Elements without area and volume data use fixed heights of 0.04 above ground and
            // 0.05 for the offset.
            double extrudeHeightAboveGround = targaTerrainEle != null ? targaTerrainEle.Height : 0.04;
            if (targaTerrainEle is BEstate)
              extrudeHeightAboveGround = box.BoxHeight - DefaultOpeningExtrudeFaces;

            Solid eleSolid = new Solid();
            elePoly.Winding = WindingRule.FillNonZero;

            // The sweep height is 1 plus twice the bounding box height, so the prism passes
            // through the whole terrain. Example: a box from -3.5 to 2 gives a sweep of 12.
            eleSolid.Sweep(elePoly, new Vector3(0, 0, 1 + (Math.Abs(box.BoxMax.z - box.BoxMin.z)) * 2));
            double extrudeHeight = targaTerrainEle != null ? targaTerrainEle.Height + targaTerrainEle.HeightBelowGround : 0.05;
            // not zero, otherwise the curves might disappear.
            if (extrudeHeight < 1e-05)
              extrudeHeight = 0.001;

            // This is the terrain column under the element, from the bottom up to the surface.
            Solid plane = Solid.Intersection(rep, eleSolid); // cut curves to fit the terrain bounds
            plane.Translate(0, 0, extrudeHeight);

            if (plane.IsComputable)
            {
              if (!(element is BEstate)) // no estate
              {
                // Raising the column by Height + HeightBelowGround and removing the terrain leaves
                // a slab above the surface. Example over flat ground: with HeightBelowGround 2 and
                // Height 0.5 the slab runs from the surface up by 2.5.
                Solid toRemove = Solid.Difference(plane, rep);  // the solid to remove from terrain
                plane.Dispose();

                // We need copy in case of cut out excavation pit with slope on side.
                toRemove.MaterialInfo = (IMaterial)element.VisualizationMaterials[0].Clone(true);
                toRemove.TextureMatrixInverted = new Matrix34(element.ElementPolygon.Points[0], element.ElementPolygon.Points[1],true);
                element.Solids.Add(toRemove);

                Solid overTerrain = null;
                if (targaTerrainEle != null)
                {
                  // Lowering it by HeightBelowGround puts the slab 2 below and 0.5 above the
                  // surface in that example; the parts inside and outside the terrain give the pit
                  // and the volume above ground.
                  toRemove.Translate(0, 0, -targaTerrainEle.HeightBelowGround);
                  // bottom part of the excavation pit (part in earth or the complete under ground pit
                  overTerrain = Solid.Intersection(toRemove, rep);
                  targaTerrainEle.VolumeBelowGround = overTerrain.Volume();
                  if (targaTerrainEle.ExcavationSolid != null)
                    targaTerrainEle.ExcavationSolid.Dispose();
                  // The element keeps its own copy of the pit; the previous excavation solid is
                  // disposed first.
                  targaTerrainEle.ExcavationSolid = new Solid(overTerrain);

                  // above the ground part of an excavation pit.
                  Solid pRest = Solid.Difference(toRemove, rep);
                  targaTerrainEle.VolumeAboveGround = pRest.Volume();
                  pRest.Dispose();

                  extrudeHeight = -extrudeHeightAboveGround + 1e-06; // cut this part also out before adding the base shape
                }

                // base of existing pit, from the bottom of the pit.
                toRemove.Translate(0, 0, extrudeHeight);  // plane added to avoid errors in diffnoncoplanar
                Solid curElementSolid = Solid.Difference(toRemove, rep);
                toRemove.Translate(0, 0, extrudeHeightAboveGround);

                // calculate element base area
                if (targaTerrainEle != null)
                {
                  // The area is half the total surface area of this slab.
                  targaTerrainEle.Area = curElementSolid.Area() / 2.0;

                  IBounds b = curElementSolid.GetBounds();
                  double sc = (b.BoxHeight + targaTerrainEle.Height) / b.BoxHeight;
                  curElementSolid.Scale(sc);
                }
                curElementSolid.Dispose();


                if (targaTerrainEle != null)
                {
                  // Cuts the pit into the terrain; later elements are then intersected with the
                  // terrain that already has this pit.
                  rep.Difference(overTerrain);  // terrain with excavation pit for the given element
                  overTerrain.Dispose();
                }
              }
              else // estate
              {
                // Estates keep the raised terrain column itself as their solid, with a texture
                // matrix along their first outline edge.
                plane.TextureMatrixInverted =
                  new Matrix34(element.ElementPolygon.Points[0], element.ElementPolygon.Points[1], true);
                element.Solids.Add(plane);
              }
            }
          }
        }
      }

      #endregion

      #region Clip against building
      // Only here is the excavated solid clipped further and put in the result list.
      if (env != null && doClipAgainstBuildings)
      {
        foreach (BBuilding building in env.Buildings)
        {
          // Only buildings that ask for it are cut out; those without an outline solid are
          // skipped.
          if (building.Props.ClipAgainstTerrain)
          {
            Solid shape = building.GetOutlineSolid();
            if (shape != null)
            {
              shape.SetMaterialID(baseMat);
              // The previous solid is kept because a failed difference is replaced by it.
              Solid backup = rep;
              rep = Solid.Difference(rep, shape);
              // clipping against one building may result in an invalid solid,
              // we restore the previous solid then to avoid undefined behavior
              if (!rep.IsComputable)
              {
                rep.Dispose();
                rep = backup;
              }
              else
              {
                backup.Dispose();
                // After a successful cut, every element with area and volume data is clipped by
                // the same building outline.
                foreach (BaseTerrainElement bte in terrain.TerrainElements)
                {
                  if (bte is ITerrainAreaAndVolumeProvider)
                  {
                    BaseTerrainElement curBte = bte;
                    SolidCollList drillPlatformSolids = new SolidCollList();
                    drillPlatformSolids.Add(shape);
                    curBte.ClipAgainstSolids(drillPlatformSolids);
                  }
                }
              }

              shape.Dispose();
            }
          }
        }
        try
        {
          // Aligns the texture with the first edge of the first surface triangle; any exception
          // here leaves the matrix unchanged.
          rep.TextureMatrixInverted = new Matrix34(polys[0].Points[0].Position, polys[0].Points[1].Position, true);
        }
        catch { }
        #endregion

        #region Clip against foundations

        // Foundations cut the terrain when they have no story or building, or when their building
        // clips against the terrain.
        var foundations = this.Document.FindBaseObjectsByType<BaseFoundation>(false, null, true);
        int tmp = 0;
        foreach (BaseFoundation foundation in foundations)
        {
          var story = AECManager.GetStoryFromFoil(foundation.Document, foundation.Foil);
          if (story == null || story.Building == null
              || story.Building.Props.ClipAgainstTerrain)
          {
            tmp++;
            if (foundation.ClipSolid != null)
            {
              // Only the first 25 foundations counted above are subtracted. Each one is cut from a
              // copy, which replaces rep only when it is computable and keeps a volume above
              // 1e-05.
              if (tmp <= 25 && rep.IsComputable)
              {
                Solid tmpRep = new Solid(rep);
                Solid foundationSolid = new Solid(foundation.ClipSolid);
                tmpRep.Difference(foundationSolid);
                try
                {
                  if (tmpRep.IsComputable && tmpRep.Volume() > 1e-05)
                  {
                    rep = tmpRep;
                  }
                  else
                  {
                    tmpRep.Dispose();
                  }
                }
                finally
                {
                  foundationSolid.Dispose();
                }
              }
            }
          }
        }

        // Strip foundations use the same rules but have no count limit; only a hull that is
        // computable is subtracted.
        foreach (BaseStripFoundation foundation in this.Document.FindBaseObjectsByType<BaseStripFoundation>(false, null, true))
        {
          if (foundation.ParentStory == null || foundation.ParentStory.Building == null
              || foundation.ParentStory.Building.Props.ClipAgainstTerrain)
          {
            if (foundation.HullSolid != null)
            {
              if (foundation.HullSolid.IsComputable)
              {
                Solid tmpRep = new Solid(rep);
                Solid foundationSolid = new Solid(foundation.HullSolid);
                tmpRep.Difference(foundationSolid);
                try
                {
                  if (tmpRep.Volume() > 1e-05)
                  {
                    rep = tmpRep;
                  }
                  else
                  {
                    tmpRep.Dispose();
                  }
                }
                finally
                {
                  foundationSolid.Dispose();
                }
              }
            }
          }
        }
        // rep is added to the list after the foundation clipping, so the returned solid includes
        // the foundation cuts.
        solids.Add(rep);
        #endregion
      }
      else
      {
        rep = solidForComp;
        solids.Add(solidForComp);
      }

      return solids;
    }

    /// <summary>
    /// handle the change of the top level storey over which BaseTerrain will be created.
    /// </summary>
    public override void OnNewStoryInserted(BStory story, double offset)
    {
      // A new story can change the top level and the foils, so the geometry is rebuilt.
      base.OnNewStoryInserted(story, offset);
      ConstructSolidGeometry();
    }

    /// <summary>
    /// The terrain that Undo or Redo puts in place of a changed one is the environment's terrain,
    /// built with its elements.
    /// </summary>
    public override void FinalizeInsert(bool sendEvents)
    {
      base.FinalizeInsert(sendEvents);
      // Registers this object as the environment's terrain before the rebuild, so the elements
      // find it when they recalculate.
      AECManager.GetEnvironment(Document).Terrain.TerrainObject = this;
      Rebuild(false);
    }

    public override void OnReconstructReferences()
    {
      // After references are restored, the base and top materials are linked to
      // visualizationMaterials again.
      base.OnReconstructReferences();

      TerrainProps.BaseMaterial.UpdateVisuMaterials(visualizationMaterials);
      TerrainProps.TopMaterial.UpdateVisuMaterials(visualizationMaterials);
    }

    public override void OnReconstructSolidGeometry()
    {
      base.OnReconstructSolidGeometry();
      ConstructSolidGeometry();
    }

    public override void OnDeserializationFinished()
    {
      base.OnDeserializationFinished();

      // Only files written before version 2 need the foil migration, which must wait until the
      // whole document is loaded.
      if (ObjectVersion < 2)
        Application.DocManager.DocumentDeserialized += new DocumentEventHandler(OnDocumentDeserialized);
    }

    private void OnDocumentDeserialized(DocumentEventArgs e)
    {
      // Moves a terrain that is not on a shell foil onto the document's foil shell, first creating
      // and adding that shell if it is missing.
      BFoilShell foilShell = this.Foil as BFoilShell;
      if (foilShell == null)
      {
        if (e.Document.FoilShell == null)
        {
          foilShell = new BFoilShell(e.Document, new WorkingPlane(ResourceHelper.GetString("strFoil")));
          e.Document.AddFoil(foilShell, true);
        }
        this.Foil.RemoveBaseObject(this);
        this.Document.FoilShell.AddBaseObject(this);
      }

      // Delegates are equal when target and method match, so this removes the handler added in
      // OnDeserializationFinished and the migration runs once.
      Application.DocManager.DocumentDeserialized -= new DocumentEventHandler(OnDocumentDeserialized);
    }

    public void Rebuild(bool fireChangedEvent)
    {
      if (lockUpdate)
        return;

      // View updates are suspended during the rebuild; they are enabled again in finally only if
      // DisableAllViewMans returned true.
      bool wasDisabled = Document.DisableAllViewMans(ViewManUpdateFlags);

      // Force recreation of vis object
      try
      {
        // Removing and reinserting the terrain in the views forces its representation to be built
        // again from the new solids.
        Document.ViewManRemove(this, false);

        ConstructSolidGeometry();
        DoMutation();

        if(fireChangedEvent)
          FireBaseObjectModifiedEvent(BaseObjectEventDescription.Unspecified, null);

        Document.ViewManInsert(this, false);
      }
      finally
      {
        if (wasDisabled)
          Document.EnableAllViewMans(true);
      }

      // The terrain elements are reinserted afterwards because their solids changed during
      // ConstructSolidGeometry.
      var env = Document != null ? AECManager.GetEnvironment(Document) : null;
      if (env != null)
      foreach (BaseTerrainElement bte in env.Terrain.TerrainElements)
      {
        Document.ViewManRemove(bte, false);
        Document.ViewManInsert(bte, false);
      }
    }

    /// <summary>
    /// Use with UnlockUpdate to batch changes; rebuilds requested in between are skipped.
    /// </summary>
    public void LockUpdate()
    {
      lockUpdate = true;
    }
    public void UnlockUpdate()
    {
      // One rebuild catches up on all changes made while locked.
      lockUpdate = false;
      Rebuild(false);
    }

    #endregion

    #region Properties

    public BaseTerrainProperties TerrainProps
    {
      get
      {
        // Null when objectProps holds no BaseTerrainProperties; ConstructSolidGeometry returns
        // early in that case.
        return objectProps.GetTypedObject(typeof(BaseTerrainProperties)) as BaseTerrainProperties;
      }
    }

    public bool ClipAll { get; set; }
    #endregion

    #region Public methods

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // Files are always saved as version 2, so reloading them skips the foil migration.
      ObjectVersion = 2;
      base.GetObjectData(info, context);
    }

    public bool CheckValid(ISnapable otherSnabObject)
    {
      // Accepts every other snap object.
      return true;
    }

    public virtual SnapOptions SnapOptions
    {
      // The terrain is not snapped to automatically.
      get { return SnapOptions.NoAutoSnap; }
    }

    public Vector3List RestrictedDirs
    {
      get { return null; }
    }

    /// <summary>
    /// Snap geometry exists only in 2D views, as the view's 2D outline raised into 3D; other views
    /// get null.
    /// </summary>
    public IGeo3D GetSnapGeo(ViewMan viewMan)
    {
      if (viewMan is ViewMan2D)
      {
        return new Poly3(GetPoly2D((ViewMan2D)viewMan));
      }
      return null;
    }

    public List<Type> IncludeSnapTypes
    {
      get { return null; }
    }

    public bool IgnoreSnapRadius
    {
      get { return false; }
    }

    #region IVolumeProvider Members

    public double GetVolume(params object[] options)
    {
      // Adds up the volumes of all current solids; the result is 0 when there are none.
      double retValue = 0;
      if (Solids != null)
        foreach (Solid s in Solids)
          retValue += s.Volume();
      return retValue;
    }

    public VolumeResult GetVolumeResult(params object[] options)
    {
      // The first option, if it is a bool, chooses between the current clipped solids (true, the
      // default) and an unclipped terrain built fresh without the building cut (false).
      bool clipAgainstElerments = true;
      if (options != null && options.Length > 0)
      {
        if (options[0] is bool)
          clipAgainstElerments = (bool)options[0];
      }

      SolidCollList tmp;
      if (clipAgainstElerments)
      {
        if (solids == null || solids.Count == 0)
          return null;
        tmp = solids;
      }
      else
      {
        tmp = GetSolidForTerrain(false);
        if (tmp.Count == 0)
          return null;
      }

      // Starts from a copy of the first solid and joins the others to it, so the solid list itself
      // is not changed by the union.
      Solid res = new Solid(tmp[0]);
      for (int i = 1; i < tmp.Count; ++i)
      {
        Solid s = Solids[i];
        res.Union(s);
      }
      return FormulaCreator.CreateVolumeResult(res);
    }

    #endregion IVolumeProvider Members

    #endregion
  }
}
