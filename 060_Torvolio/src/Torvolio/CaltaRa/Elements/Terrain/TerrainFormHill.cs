/*
 * Shapes the terrain as a hill over a rectangle. It fills a square grid of Segments × Segments
 * vertices, and each vertex height is Height times the product of two one-dimensional profiles,
 * lifted to the terrain's top level. Each profile is interpolated through seven fixed control
 * points. ConstructSolidGeometry builds that grid into geomPoints. HeightPoints hands the grid to
 * the terrain, and GetVisualizationObject turns it into a triangulated top surface plus a flat
 * bottom. dataPoints must be set by InitDataPoints before ConstructSolidGeometry runs. Move,
 * Reshape, OnAppliedData and OnReconstructSolidGeometry rebuild the grid after the rectangle or
 * properties change.
 */
using System;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
  #region class 'TerrainFormHill'

  /// <summary>
  /// This class implements the terrain object 'Hill' derived from 'TerrainShaper' which should enables a terrain shaping
  /// with this object.
  /// </summary>
  [Serializable()]
  public class TerrainFormHill : BaseTerrainShaper
  {
    #region Fields

    /// <summary>
    /// Row-major vertex grid: the vertex for column i (along x) and row j (along y) sits at index
    /// i*dimension + j, with dimension = Props.Segments.
    /// </summary>
    private Vertex3List geomPoints;
    /// <summary>
    /// Control points of the one-dimensional hill profile as (parameter, relative height) pairs.
    /// </summary>
    private Vector2[] dataPoints;

    #endregion

    #region Constructors

    public TerrainFormHill(Document doc, TerrainFormHillProperties defaultProperties): base(doc)
    {
      // The defaults are cloned so that this object owns its own properties. InitDataPoints must
      // run before ConstructSolidGeometry, because the geometry is interpolated through
      // dataPoints.
      TerrainFormHillProperties localProps = (TerrainFormHillProperties) defaultProperties.Clone();
      this.objectProps.Add (localProps);
      localProps.Materials.CloneOrInstantiateVisuMaterials();
      this.InitDataPoints();
      this.ConstructSolidGeometry();
    }

    internal TerrainFormHill(TerrainFormHillProperties newProps): base((Document)null)
    {
      // The given properties are added as they are, without a clone.
      this.objectProps.Add(newProps);
      newProps.Materials.InstantiateVisuMaterials(true);
      this.InitDataPoints();
      this.ConstructSolidGeometry();
    }

    /// <summary>
    /// Copy/Clone constructor
    /// </summary>
    /// <param name="source">The source object.</param>    
    public TerrainFormHill(TerrainFormHill source): base(source)
    {
      // Only the profile points are set up here; geomPoints stays unset until
      // ConstructSolidGeometry runs, for example via OnReconstructSolidGeometry.
      this.InitDataPoints();
    }

    protected TerrainFormHill(SerializationInfo info, StreamingContext context): base(info, context)
    {
      this.InitDataPoints();
    }

    #endregion

    #region Methods
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      if(viewMan is ViewManTopView)
      {
        Poly2	poly = new Poly2();
        poly.Closed = true;
        // Corners are added in ring order leftTop, rightTop, RightBottom, leftBottom, and Closed
        // joins the last corner back to the first.
        poly.Points.Add(new Vector2(Props.Rect.leftTop));
        poly.Points.Add(new Vector2(Props.Rect.rightTop));
        poly.Points.Add(new Vector2(Props.Rect.RightBottom));
        poly.Points.Add(new Vector2(Props.Rect.leftBottom));
        viewMan.InsertPoly2(this, poly, Props.LineProps, Props.FillProps, V2DObjectBehaviorFlags.Default);
      }
      else
        base.Insert2DRep(viewMan);
    }

    public override void  Insert3DRep(ViewMan3D viewMan)
    {
    }

    /// <summary>
    /// Override of 'IBaseObject.Clone', creates a deep copy of the object.
    /// </summary>
    /// <returns>A new instance of the object</returns>
    public override object Clone()
    {
      // Unlike CloneUndo, Clone gives the copy a fresh objectGuid so that it counts as a separate
      // object.
      return new TerrainFormHill(this){ objectGuid = Guid.NewGuid() };
    }

    /// <summary>
    /// Override of 'IBaseObject.CloneUndo', creates a copy of the object to be used for undo.
    /// </summary>
    /// <returns>A new instance of the object</returns>
    public override object CloneUndo()
    {
      return new TerrainFormHill(this);
    }
    
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      base.OnAppliedData(eventArgs);
      // Without dialog event details, the change is handled like a property change: the grid and
      // the scene node are both rebuilt.
      if(eventArgs == null || eventArgs.EventArgs == null)
      {
        this.ConstructSolidGeometry();
        this.visualizationObject = this.CreateVisualizationObject();
        return;
      }

      switch(eventArgs.EventArgs.Reason)
      {
        case DialogChangeReason.PROPERTY_CHANGED:
        {
          this.ConstructSolidGeometry();
          this.visualizationObject = this.CreateVisualizationObject();
          break;
        }

        case DialogChangeReason.VALIDATE:
        {
          // Validation only refreshes the existing visualization and leaves geomPoints as it is.
          this.UpdateVisualizationObject();
          break;
        }
      }
    }
    /// <summary>
    /// Returns the object's type name to use in the GUI.
    /// </summary>
    public override string GetTypeName(TypeNameCase nameCase)
    {
      // Only the singular name has a resource of its own here; every other case uses the base
      // name.
      if(nameCase == TypeNameCase.Singular)
        return ResourceHelper.GetString("strTerrainFormHill");
      else
        return base.GetTypeName(nameCase);
    }

    /// <summary>
    /// Prepares the 'CyDialog'
    /// </summary>
    public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
    {
      if (args == null)
        return null;
      args.PageDialog.Text = ResourceHelper.GetString ("strTerrainDlgTitle");
      System.Collections.IList pageExtenders = this.AddDialogPages (args);
      args.PageDialog.DataEventHandling = PageEventHandlingType.CONFIRMED | PageEventHandlingType.FIRE_APPLIED_DATA;
      return pageExtenders;
    }

    private void InitDataPoints()
    {
      // The profile is 0 at parameters 0 and 1, 0.5 at 0.25 and 0.75, and 1 at 0.5. The entries at
      // -0.25 and 1.25 lie outside the sampled range 0..1 and only shape the interpolated curve.
      int	n = 7;
      dataPoints = new Vector2[n];
      dataPoints[0] = new Vector2(-0.25,0.0);
      dataPoints[1] = new Vector2( 0.0,	0.0);
      dataPoints[2] = new Vector2( 0.25,0.5);
      dataPoints[3] = new Vector2( 0.5,	1.0);
      dataPoints[4] = new Vector2( 0.75,0.5);
      dataPoints[5] = new Vector2( 1.0,	0.0);
      dataPoints[6] = new Vector2( 1.25,0.0);
    }

    /// <summary>
    /// Returns the instance of the class which represents the 3D geometry of this object in the scene.
    /// </summary>
    public override Torvolio.CyVisu.Public.ISceneNode GetVisualizationObject()
    {
      TerrainFormHillProperties props = this.Props;
      // No scene node is returned unless the properties are edited in the dialog.
      if (props == null || !props.EditInDialog)
        return null;
      // Child 0 is the grass top surface and child 1 the ground bottom. Both are created only when
      // no node exists; ConstructSolidGeometry disposes the node, so a rebuilt grid gets fresh
      // nodes here.
      if (this.visualizationObject == null)
      {
        this.visualizationObject = Torvolio.CyVisu.Public.SceneManager.CreateGroupNode();
        this.visualizationObject.AddChild(Torvolio.CyVisu.Public.SceneManager.CreateGeometryNode());
        this.visualizationObject.AddChild(Torvolio.CyVisu.Public.SceneManager.CreateGeometryNode());
        this.visualizationObject.GetChild(0).Material = Torvolio.CyVisu.Public.SceneManager.LoadMaterial("*\\AEC\\Grass01.mat");
        this.visualizationObject.GetChild(1).Material = Torvolio.CyVisu.Public.SceneManager.LoadMaterial("*\\AEC\\Ground01.mat");
      }
      Torvolio.CyVisu.Public.IGeometryNode geoNode = this.visualizationObject.GetChild(0) as Torvolio.CyVisu.Public.IGeometryNode;
      Torvolio.CyVisu.Public.IGeometryNode bottomGeoNode = this.visualizationObject.GetChild(1) as Torvolio.CyVisu.Public.IGeometryNode;
      geoNode.ClearGeometry();
      bottomGeoNode.ClearGeometry();

      int	dimension = props.Segments;
      double	topLevel = 0;
      if (this.Document != null)
        topLevel = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;

      // The top surface is the Delaunay triangulation of the grid vertices, with one face per
      // triangle.
      VertexTriangle3List	tris=TerrainMath.DelauneyTriangulate(this.geomPoints);
      foreach(VertexTriangle3	tri in tris)
      {
        geoNode.AddVertex(tri.p1);
        geoNode.AddVertex(tri.p2);
        geoNode.AddVertex(tri.p3);
        geoNode.AddFace();
      }

      // The bottom adds one quad per grid cell, flattened to topLevel with normal (0,0,-1) and
      // texture coordinates equal to x and y. The corners are ordered v, vy, vxy, vx.
      for (int index1 = 0; index1<dimension-1; ++index1)
        for (int index2 = 0; index2<dimension-1; ++index2)
        {
          Vector3	v, vx, vy, vxy;
          v = this.geomPoints[index1*dimension+index2].Position;
          vx = this.geomPoints[(index1+1)*dimension+index2].Position;
          vy = this.geomPoints[index1*dimension+index2+1].Position;
          vxy = this.geomPoints[(index1+1)*dimension+index2+1].Position;

          bottomGeoNode.AddVertex(v.x, v.y, topLevel, 0.0, 0.0, -1.0, v.x, v.y);
          bottomGeoNode.AddVertex(vy.x, vy.y, topLevel, 0.0, 0.0, -1.0, vy.x, vy.y);
          bottomGeoNode.AddVertex(vxy.x, vxy.y, topLevel, 0.0, 0.0, -1.0, vxy.x, vxy.y);
          bottomGeoNode.AddVertex(vx.x, vx.y, topLevel, 0.0, 0.0, -1.0, vx.x, vx.y);
          bottomGeoNode.AddFace();
        }
      return this.visualizationObject;
    }

    /// <summary>
    /// Builds the height grid of the hill from its properties.
    /// </summary>
    public override void ConstructSolidGeometry()
    {
      // Old geometry and the old scene node are dropped first, so nothing built from the previous
      // rectangle survives.
      this.ClearSolidGeometry();
      if (this.visualizationObject != null)
        this.DisposeVisualizationObject(true);

      TerrainFormHillProperties props = this.Props;
      if (props == null)
        return;

      double	topLevel = 0;
      if (this.Document != null)
        topLevel = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;

      double	height = props.Height;
      int	dimension = props.Segments;
      double[]	points = new double[dimension];
      for (int index1 = 0; index1<dimension; ++index1)
      {
        // The parameter runs from 0 to 1 in dimension-1 steps. With 5 segments it takes 0, 0.25,
        // 0.5, 0.75 and 1, which pick the profile values 0, 0.5, 1, 0.5 and 0.
        double	param = ((double) index1) / ((double) (dimension-1));
        double	height1D = TerrainMath.LagrangeInterpolate(this.dataPoints, param);
        points[index1] = height1D;
      }

      this.geomPoints = new Vertex3List(dimension*dimension);
      // The step divides by dimension-1, so the last row reaches the rectangle's right and top
      // edges. For example, width 10 with 5 segments gives x =
      // 0,2.5,5,7.5,10.
      double	stepX = props.Rect.Width / (dimension-1);
      double	stepY = props.Rect.Height / (dimension-1);
      for(int index1 = 0; index1<dimension; ++index1)
        for(int index2 = 0; index2<dimension; ++index2)
        {
          double	x = index1 * stepX + props.Rect.leftBottom.x;
          double	y = index2 * stepY + props.Rect.leftBottom.y;
          // Height is the product of the x and y profiles, so the full Height is reached only at
          // the centre and the edges stay at topLevel. For example, with Height 10 and 5 segments:
          // vertex (2,2) gives 10, (1,2) gives 5 and (1,1) gives 2.5.
          double	z = height * points[index1] * points[index2] + topLevel;
          this.geomPoints.Add(new Vertex3(x, y, z, x, y, 0.0, 0.0, 0.0));
        }

      // For each cell, the cross product of the +x edge and the +y edge gives a face normal. It is
      // added to all four corners of the cell, so inner vertices collect the normals of every cell
      // around them.
      for(int i = 0; i<dimension-1; ++i)
      {
        for(int j = 0; j<dimension-1; ++j)
        {
          Vector3	v, vx, vy, temp1, temp2, normal;
          v = this.geomPoints[i*dimension+j].Position;
          vx = this.geomPoints[(i+1)*dimension+j].Position;
          vy = this.geomPoints[i*dimension+j+1].Position;

          temp1 = vx - v;
          temp2 = vy - v;
          normal = Vector3.CrossProduct(temp1, temp2);
          normal.Normalize();
          this.geomPoints[i*dimension+j].Normal.Translate(normal);
          this.geomPoints[(i+1)*dimension+j].Normal.Translate(normal);
          this.geomPoints[(i+1)*dimension+j+1].Normal.Translate(normal);
          this.geomPoints[i*dimension+j+1].Normal.Translate(normal);
        }
      }
      for(int i = 0; i<dimension; ++i)
      {
        for(int j = 0; j<dimension; ++j)
        {
          // Border vertices are forced to point straight up. Every sum is then normalized, which
          // averages the face normals of inner vertices.
          if(i == 0 || i == dimension - 1 || j == 0 || j == dimension - 1)
            this.geomPoints[i*dimension+j].Normal.SetValues(0.0, 0.0, 1.0);
          this.geomPoints[i*dimension+j].Normal.Normalize();
        }
      }
    }


    #region Translation

    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      // Only x and y move the rectangle; z comes from the terrain top level at rebuild, so
      // translation.z does not change the hill height.
      this.Props.Rect.Translate(translation.x, translation.y);
      this.ConstructSolidGeometry();
      base.Move(translation, createUndoEntry);
    }

    #endregion // Translation

    #region Reshape
    public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
    {
      base.Reshape(reshapeData, createUndoEntry);
      if(reshapeData != null && reshapeData.newGeo != null)
      {
        TerrainFormHillProperties	props = this.Props;
        // Only the x and y of leftTop, leftBottom and rightTop are taken from the new rectangle.
        // The hill is then rebuilt and the whole terrain is rebuilt, so the new footprint takes
        // effect.
        Rect3	rect = reshapeData.newGeo as Rect3;
        if(rect != null && props != null)
        {
          props.Rect.leftTop.x	= rect.leftTop.x;
          props.Rect.leftTop.y	= rect.leftTop.y;
          props.Rect.leftBottom.x	= rect.leftBottom.x;
          props.Rect.leftBottom.y	= rect.leftBottom.y;
          props.Rect.rightTop.x	= rect.rightTop.x;
          props.Rect.rightTop.y	= rect.rightTop.y;
          this.ConstructSolidGeometry();
          Model.BEnvironment	env = AECManager.GetEnvironment(this.objectDocument);
          if (env != null)
            env.Terrain.TerrainObject.Rebuild(false);
        }
      }
    }
    #endregion // Reshape

    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences ();
    }

    public override void OnReconstructSolidGeometry()
    {
      base.OnReconstructSolidGeometry ();
      // The grid is rebuilt after the base step.
      this.ConstructSolidGeometry ();
    }
    #endregion // Methods

    #region Properties
    public override Vertex3List HeightPoints
    {
      get
      {
        // Returns the same list that ConstructSolidGeometry fills, not a copy; each rebuild
        // replaces it with a new list.
        return this.geomPoints;
      }
    }

    public override TerrainOp  CombineMode
    {
      get
      {
        // The hill uses the combine mode stored in its properties.
        return this.Props.CombineMode;
      }
    }

    public override Poly2 GetClipPoly()
    {
      // Corners are listed leftTop, leftBottom, RightBottom, rightTop, the opposite direction to
      // Insert2DRep, and Closed is not set here.
      Poly2	poly = new Poly2();
      poly.Points.Add(new Vector2(this.Props.Rect.leftTop));
      poly.Points.Add(new Vector2(this.Props.Rect.leftBottom));
      poly.Points.Add(new Vector2(this.Props.Rect.RightBottom));
      poly.Points.Add(new Vector2(this.Props.Rect.rightTop));
      return poly;
    }

    public override IGeo3D GeometricData
    {
      get
      {
        TerrainFormHillProperties	props = this.Props;
        // Reports the hill's rectangle as its geometry; Reshape expects a Rect3 back in newGeo.
        // Without properties, the base geometry is used.
        if (props != null)
          return new Rect3(props.Rect);
        return base.GeometricData;
      }
    }
    
    public TerrainFormHillProperties Props
    {
      get
      {
        // Finds the hill properties by type among the object's properties; yields null when none
        // are present.
        return this.objectProps.GetTypedObject(typeof (TerrainFormHillProperties)) as TerrainFormHillProperties;
      }
    }
    #endregion // Properties	
  }
  #endregion // end of class 'TerrainFormHill'
}
