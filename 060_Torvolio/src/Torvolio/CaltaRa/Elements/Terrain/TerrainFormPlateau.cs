/*
 * Builds a plateau-shaped terrain patch: a raised rectangle surrounded by a slope band of width
 * height × tan(slope), sampled as a square grid of height points exposed through HeightPoints,
 * CombineMode and GetClipPoly. ConstructSolidGeometry turns the properties and the fixed
 * seven-point profile from InitShape into that grid and its normals. InitShape therefore has to
 * run first, and a change to rect, segments, height or slope needs a rebuild, which Move, Reshape,
 * OnAppliedData and OnReconstructSolidGeometry perform. GetVisualizationObject meshes the grid for
 * dialog editing, while the top view draws only the inner rectangle.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CaltaRa.Model;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;


using Torvolio.CyVisu.Public;

using C = Torvolio.CyMath.Collections;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
  [Serializable]
  public class TerrainFormPlateau : BaseTerrainShaper
  {
    /// <summary>
    /// Grid of gridN × gridN height points stored row by row as i * gridN + j, where i picks the x
    /// sample and j the y sample. Only ConstructSolidGeometry assigns it.
    /// </summary>
    Vertex3List vertices;
    /// <summary>
    /// Profile of (parameter, height factor) points that ConstructSolidGeometry interpolates for
    /// the slope bands.
    /// </summary>
    Vector2[] shape;

    public TerrainFormPlateau(Document doc, TerrainFormPlateauProperties defaultProperties)
      : base(doc)
    {
      // The defaults are cloned so this form owns its properties; materials are then cloned or
      // instantiated for that copy.
      TerrainFormPlateauProperties props = (TerrainFormPlateauProperties)((defaultProperties).Clone());

			this.objectProps.Add(props);
			props.Materials.CloneOrInstantiateVisuMaterials(); 

      // The profile must exist before ConstructSolidGeometry, which interpolates it.
      InitShape();

      ConstructSolidGeometry();
    }

    internal TerrainFormPlateau(TerrainFormPlateauProperties props)
      : base((Document)null)
    {
      // The properties are added as given, not cloned. With no document the base level used in
      // geometry building stays 0.
      this.objectProps.Add(props);

      props.Materials.InstantiateVisuMaterials(true);

      InitShape();

      ConstructSolidGeometry();
    }

    public TerrainFormPlateau(TerrainFormPlateau source)
      : base(source)
    {
      // Only the profile is set up here; the height grid is left unset until a rebuild such as
      // OnReconstructSolidGeometry or OnAppliedData.
      InitShape();
    }
    //------------------------------------------------------------------------
    protected TerrainFormPlateau(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      InitShape();
    }
    //------------------------------------------------------------------------
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      // The top view draws the rect as a closed quad using the form's line and fill styles; the
      // slope band is not drawn, and other views fall back to the base drawing.
      if (viewMan is ViewManTopView)
      {
        Poly2 poly = new Poly2();
        poly.Closed = true;
        poly.Points.Add(new Vector2(this.Props.Rect.leftTop));
        poly.Points.Add(new Vector2(this.Props.Rect.rightTop));
        poly.Points.Add(new Vector2(this.Props.Rect.RightBottom));
        poly.Points.Add(new Vector2(this.Props.Rect.leftBottom));
        viewMan.InsertPoly2(this, poly, this.Props.LineProps, this.Props.FillProps, V2DObjectBehaviorFlags.Default);
        return;
      }
      base.Insert2DRep(viewMan);
    }

    public override void Insert3DRep(ViewMan3D viewMan)
    {
    }
    //------------------------------------------------------------------------
    public override object Clone()
    {
      TerrainFormPlateau clone = new TerrainFormPlateau(this);
      // Clone gets a fresh guid, while CloneUndo keeps whatever the copy constructor gives.
      clone.objectGuid = Guid.NewGuid();
      
      return (object)clone;
    }

    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      if ((eventArgs != null) && (eventArgs.EventArgs != null))
      {
        // A value change rebuilds the grid and replaces the visualization, and a refresh only
        // updates it. Missing event data also triggers a full rebuild.
        switch (eventArgs.EventArgs.Reason)
        {
          case DialogChangeReason.ValueChange:
            ConstructSolidGeometry();
            this.visualizationObject = this.CreateVisualizationObject();
            break;

          case DialogChangeReason.Refresh:
            this.UpdateVisualizationObject();
            break;
        }
      }
      else
      {
        ConstructSolidGeometry();
        this.visualizationObject = this.CreateVisualizationObject();
      }
    }
    //------------------------------------------------------------------------
    public override object CloneUndo()
    {
      TerrainFormPlateau clone = new TerrainFormPlateau(this);
      return (object)clone;
    }
    //------------------------------------------------------------------------
    public override string GetTypeName(TypeNameCase nameCase)
    {
      // Only the Undefined case uses the plateau's own resource name; every other case goes to the
      // base.
      if (nameCase == TypeNameCase.Undefined)
        return ResourceHelper.GetString("strTerrainFormPlateau");

      return base.GetTypeName(nameCase);
    }
    //------------------------------------------------------------------------
    public override IList PreparePageDialog(CyDialogPageArgs args)
    {
      if (args == null)
        return null;

      args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");

      IList pages = this.AddDialogPages(args);

      // The event handling mode is set after the pages have been added.
      args.PageDialog.DataEventHandling = PageEventHandlingType.OnlyReceive | PageEventHandlingType.SendReceive;

      return pages;
    }

    private void InitShape()
    {
      // The x values run from -0.25 to 1.25 in steps of 0.25, with height 0 at 0 and 1 and height
      // 1 at 0.5. The slope bands sample parameters 0 to 0.5 on the near side and 0.5 to 1 on the
      // far side.
      int segs = 7;

      this.shape = new Vector2[segs];

      this.shape[0] = new Vector2(-0.25f, 0.0f);
      this.shape[1] = new Vector2(0.0f, 0.0f);

      this.shape[2] = new Vector2(0.25f, 0.5f);
      this.shape[3] = new Vector2(0.5f, 1.0f);
      this.shape[4] = new Vector2(0.75f, 0.5f);
      
      this.shape[5] = new Vector2(1.0f, 0.0f);
      this.shape[6] = new Vector2(1.25f, 0.0f);
    }
    
    public override ISceneNode GetVisualizationObject()
    {
      TerrainFormPlateauProperties p = this.Props;
      // Returns null unless the properties exist and EditInDialog is set.
      if ((p == null) || (p.EditInDialog == false))
        return null;

      // The group is built once, with child 0 (grass material) for the top surface and child 1
      // (ground material) for the underside; later calls reuse both nodes and clear their
      // geometry.
      if (this.visualizationObject == null)
      {
        this.visualizationObject = SceneManager.CreateGroupNode();
        this.visualizationObject.AddChild(SceneManager.CreateGeometryNode());
        this.visualizationObject.AddChild(SceneManager.CreateGeometryNode());
        this.visualizationObject.GetChild(0).Material = SceneManager.LoadMaterial(@"*\AEC\Grass01.mat");
        this.visualizationObject.GetChild(1).Material = SceneManager.LoadMaterial(@"*\AEC\Ground01.mat");
      }

      IGeometryNode solidNode = this.visualizationObject.GetChild(0) as IGeometryNode;
      IGeometryNode coverNode = this.visualizationObject.GetChild(1) as IGeometryNode;
      
      if (solidNode != null)
        solidNode.ClearGeometry();

      if (coverNode != null)
        coverNode.ClearGeometry();

      // gridN is recomputed from the current Segments. It must match the value the vertices grid
      // was built with, so ConstructSolidGeometry has to run after Segments changes and before
      // this.
      int gridN = p.Segments * 3;
      double baseLevel = 0.0f;
      if (this.Document != null)
        baseLevel = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;

      // The top surface comes from the triangles TerrainMath.DelauneyTriangulate returns for the
      // height points, each added as three vertices and a face.
      var coverFaces = TerrainMath.DelauneyTriangulate(vertices);
      foreach (VertexTriangle3 t in coverFaces)
      {
        if (solidNode != null)
        {
          solidNode.AddVertex(t.p1); solidNode.AddVertex(t.p2); solidNode.AddVertex(t.p3);
          solidNode.AddFace();
        }
      }

      // Bottom faces
      for (int i = 0; i < gridN - 1; i++)
      {
        for (int j = 0; j < gridN - 1; j++)
        {
          // Corners of grid cell (i, j) in the order (i,j), (i+1,j), (i+1,j+1), (i,j+1).
          double x0 = vertices[i * gridN + j].Position.x;
          double y0 = vertices[i * gridN + j].Position.y;
          double x1 = vertices[(i + 1) * gridN + j].Position.x;
          double y1 = vertices[(i + 1) * gridN + j].Position.y;
          double x2 = vertices[(i + 1) * gridN + j + 1].Position.x;
          double y2 = vertices[(i + 1) * gridN + j + 1].Position.y;
          double x3 = vertices[i * gridN + j + 1].Position.x;
          double y3 = vertices[i * gridN + j + 1].Position.y;

          if (coverNode != null)
          {
            // A flat quad at baseLevel with normal (0, 0, -1) and texture coordinates equal to x
            // and y, emitted in the reverse of the order above.
            coverNode.AddVertex(x0, y0, baseLevel, 0, 0, -1, x0, y0);
            coverNode.AddVertex(x3, y3, baseLevel, 0, 0, -1, x3, y3);
            coverNode.AddVertex(x2, y2, baseLevel, 0, 0, -1, x2, y2);
            coverNode.AddVertex(x1, y1, baseLevel, 0, 0, -1, x1, y1);
            coverNode.AddFace();
          }
        }
      }

      return this.visualizationObject;
    }

    public override void ConstructSolidGeometry()
    {
      // Existing solid geometry and visualization are dropped first, so the next visualization
      // request builds fresh nodes.
      this.ClearSolidGeometry();

      if (this.visualizationObject != null)
        this.DisposeVisualizationObject(true);

      TerrainFormPlateauProperties p = this.Props;
      // With no properties the method returns after clearing, leaving vertices as it was.
      if (p == null)
        return;

      double baseLevel = 0.0f;
      if (this.Document != null)
        baseLevel = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;
      double height = p.Height;
      // With Segments 4, gridN is 12: four samples across the near slope band, four across the
      // rect and four across the far band.
      int gridN = p.Segments * 3;
      int offset = 0;
      // Horizontal width of each slope band; Slope goes to Math.Tan, so it is in radians. For
      // example, height 2 and slope 0.5 give l ≈ 2 × 0.546 ≈ 1.09.
      double l = p.Height * System.Math.Tan(p.Slope);

      // Interpolate
      double[] x_a = new double[gridN];
      double[] y_a = new double[gridN];
      double[] z_a = new double[gridN];

      // Interpolate Slope
      {
        {
          // The near band starts l before the rect's left-bottom corner in x and y and steps
          // l/Segments, so its last sample lies one step short of the rect edge. With Segments 4,
          // t is 0, 1/3, 2/3, 1 and the profile parameter is 0, 1/6, 1/3, 0.5.
          double x = p.Rect.leftBottom.x - l;
          double y = p.Rect.leftBottom.y - l;
          double inc = l / p.Segments;
          double inc_y = l / p.Segments;
          for (int i = 0; i < p.Segments; i++)
          {
            // With a single segment the divisor is kept at one, so t stays finite.
            double t = i / (double)System.Math.Max(1, p.Segments - 1);

            x_a[offset] = x + i * inc;
            y_a[offset] = y + i * inc_y;
            z_a[offset] = TerrainMath.LagrangeInterpolate(shape, t * 0.5);
            offset++;
          }
        }
        {
          // The band across the rect uses a factor of 1 and steps Width/Segments in x and
          // Height/Segments in y, ending one step short of the far edge.
          double x = p.Rect.leftBottom.x;
          double y = p.Rect.leftBottom.y;
          double inc = p.Rect.Width / p.Segments;
          double inc_y = p.Rect.Height / p.Segments;
          for (int i = 0; i < p.Segments; i++)
          {

            x_a[offset] = x + i * inc;
            y_a[offset] = y + i * inc_y;
            z_a[offset] = 1.0f;
            offset++;
          }
        }
        {
          // The far band starts at the rect's far corner and steps outward by l/Segments, with the
          // profile parameter rising from 0.5 to 1.
          double x = p.Rect.leftBottom.x + p.Rect.Width;
          double y = p.Rect.leftBottom.y + p.Rect.Height;
          double inc = l / p.Segments;
          double inc_y = l / p.Segments;
          for (int i = 0; i < p.Segments; i++)
          {
            double t = i / (double)System.Math.Max(1, p.Segments - 1);
            x_a[offset] = x + i * inc;
            y_a[offset] = y + i * inc_y;
            z_a[offset] = TerrainMath.LagrangeInterpolate(shape, t * 0.5 + 0.5);
            offset++;
          }
        }
      }

      // Generate height points
      {
        // The grid is the outer product of the x and y samples, so the list is sized gridN
        // squared.
        this.vertices = new C.Vertex3List(gridN * gridN);

        for (int i = 0; i < gridN; i++)
        {
          for (int j = 0; j < gridN; j++)
          {
            double x = x_a[i];
            double y = y_a[j];
            // The height is the product of the two factors, so a point with either factor 0 sits
            // at baseLevel and a point where both are 1 reaches height above it.
            double z = height * z_a[i] * z_a[j] + baseLevel;
            this.vertices.Add(new Vertex3(x, y, z, x, y, 0, 0, 0));

          }
        }
      }

      // Compute normals for each vertex
      {
        // For each cell, the cross product of the edges toward the next x sample and the next y
        // sample is normalized and added (via Translate) to all four corners, summing the normals
        // of neighbouring cells.
        for (int i = 0; i < gridN - 1; i++)
        {
          for (int j = 0; j < gridN - 1; j++)
          {
            Vector3 v1 = this.vertices[i * gridN + j].Position;
            Vector3 v2 = this.vertices[(i + 1) * gridN + j].Position;
            Vector3 v3 = this.vertices[i * gridN + j + 1].Position;

            Vector3 a = (v2 - v1);
            Vector3 b = (v3 - v1);
            Vector3 n = Vector3.CrossProduct( a, b );
            n.Normalize();

            this.vertices[i * gridN + j].Normal.Translate(n);
            this.vertices[(i + 1) * gridN + j].Normal.Translate(n);
            this.vertices[(i + 1) * gridN + j + 1].Normal.Translate(n);
            this.vertices[i * gridN + j + 1].Normal.Translate(n);
          }
        }
        for (int i = 0; i < gridN; i++)
        {
          for (int j = 0; j < gridN; j++)
          {
            // Border vertices are forced to point straight up; every normal is then normalized, so
            // only interior vertices keep the summed direction.
            if ((i == 0) || (i == (gridN - 1)) || (j == 0) || (j == (gridN - 1)))
              this.vertices[i * gridN + j].Normal.SetValues(0, 0, 1);

            this.vertices[i * gridN + j].Normal.Normalize();
          }
        }
      }
    }

		public override void Move(Vector3 translation, bool createUndoEntry)
    {
      // Only x and y of the translation move the rect; the grid is rebuilt before the base move
      // runs.
      this.Props.Rect.Translate(translation.x, translation.y);
      this.ConstructSolidGeometry();

      base.Move(translation, createUndoEntry);
    }

    public override void OnReconstructSolidGeometry()
    {
      // The base handling runs before the grid is rebuilt.
      base.OnReconstructSolidGeometry();
      this.ConstructSolidGeometry();
    }

    public override C.Vertex3List HeightPoints
    {
      // Null until ConstructSolidGeometry has run at least once.
      get { return vertices; }
    }

    public override TerrainOp CombineMode
    {
      get { return this.Props.CombineMode; }
    }

    public override Poly2 GetClipPoly()
    {
      // Uses the same l as ConstructSolidGeometry, so the clip polygon is the rect grown by l on
      // every side. For example, a 6 by 6 rect with l = 1 gives an 8 by 8 square.
      double l = this.Props.Height * System.Math.Tan(this.Props.Slope);
      Poly2 clipPoly = new Poly2();

      clipPoly.Points.Add(new Vector2(this.Props.Rect.leftBottom.x - l, this.Props.Rect.leftBottom.y - l));
      clipPoly.Points.Add(new Vector2(this.Props.Rect.leftBottom.x - l, this.Props.Rect.leftBottom.y + this.Props.Rect.Height + l));
      clipPoly.Points.Add(new Vector2(this.Props.Rect.leftBottom.x + this.Props.Rect.Width + l, this.Props.Rect.leftBottom.y + this.Props.Rect.Height + l));
      clipPoly.Points.Add(new Vector2(this.Props.Rect.leftBottom.x + this.Props.Rect.Width + l, this.Props.Rect.leftBottom.y - l));

      return clipPoly;
    }

    public TerrainFormPlateauProperties Props
    {
      get
      {
        // Looked up by type in objectProps on every access; returns null when no matching
        // properties object is present.
        return this.objectProps.GetTypedObject(typeof(TerrainFormPlateauProperties)) as TerrainFormPlateauProperties;
      }
    }

    public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
    {
      base.Reshape(reshapeData, createUndoEntry);

      if ((reshapeData != null) && (reshapeData.newGeo != null))
      {
        TerrainFormPlateauProperties prop = this.Props;

        Rect3 transGeo = reshapeData.newGeo as Rect3;
        if (transGeo != null && prop != null)
        {
          // Only x and y of three corners are copied from the reshaped Rect3. The grid is rebuilt,
          // and if the document has an environment its terrain object is rebuilt as well.
          prop.Rect.leftTop.x = transGeo.leftTop.x;
          prop.Rect.leftTop.y = transGeo.leftTop.y;
          prop.Rect.leftBottom.x = transGeo.leftBottom.x;
          prop.Rect.leftBottom.y = transGeo.leftBottom.y;
          prop.Rect.rightTop.x = transGeo.rightTop.x;
          prop.Rect.rightTop.y = transGeo.rightTop.y;
          this.ConstructSolidGeometry();

          BEnvironment env = AECManager.GetEnvironment(this.objectDocument);
          if (env != null)
          {
            env.Terrain.TerrainObject.Rebuild(false);
          }
        }
      }
    }

		public override IGeo3D GeometricData
		{
			get 
			{
        TerrainFormPlateauProperties prop = this.Props;
        if (prop == null)
          return base.GeometricData;

        // Wraps the properties' rect in a Rect3; without properties the base geometric data is
        // returned.
        return new Rect3(prop.Rect);
			}
		}
	}
}
