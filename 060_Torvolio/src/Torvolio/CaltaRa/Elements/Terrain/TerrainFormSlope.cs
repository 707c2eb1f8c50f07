/*
 * Builds a rectangular slope-shaped terrain form as a square grid of height points over its
 * property rectangle. It hands this grid to the terrain system as height points, a clip polygon
 * and a combine mode. Init fills a seven-point profile table that ConstructSolidGeometry samples
 * by Lagrange interpolation. The direction setting picks the rising or falling half of that
 * profile and the axis it runs along, the border is pinned to ground level, and vertex normals are
 * averaged from the grid cells. ConstructSolidGeometry must run after Init and again whenever
 * properties, position or shape change. GetVisualizationObject turns the grid into a triangulated
 * surface plus a flat floor, but only while the properties are edited in a dialog.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyVisu.Public;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
    /// <summary>
    /// This terrain shaper class defines a shaper using a slope.
    /// </summary>
    /// <seealso cref="CyCore.BaseObject3D"/>
    [Serializable()]
    public class TerrainFormSlope : BaseTerrainShaper
    {
        #region data protagonists

        /// <summary>
        /// The height points forming the slope
        /// </summary>
        private Vertex3List heightPoints;

        /// <summary>
        /// Table with cubic Lagrange polynomial interpolation, which gives the basic shape for all terrain forms
        /// </summary>
        private Vector2[] shapePoints;

        #endregion

        #region constructors

        /// <summary>
        /// Standard Constructor
        /// </summary>
        /// <param name="doc">Owner of this object.</param>
        /// <param name="defaultProperties">Default properties.</param>
        public TerrainFormSlope(Document doc, TerrainFormSlopeProperties defaultProperties)
            : base(doc)
        {
            // The given defaults are cloned so this object owns its properties and materials; Init
            // must come before ConstructSolidGeometry because the geometry is sampled from the
            // shape table.
            TerrainFormSlopeProperties dp = ((ICloneable)defaultProperties).Clone() as TerrainFormSlopeProperties;
            objectProps.Add(dp);
            dp.Materials.CloneOrInstantiateVisuMaterials();
            this.Init();
            ConstructSolidGeometry();
        }

        /// <summary>
        /// Internal constructor (for cloning only!)
        /// </summary>
        /// <param name="fromProps"></param>
        internal TerrainFormSlope(TerrainFormSlopeProperties fromProps)
            : base((Document)null)
        {
            // The passed properties are added as they are, without cloning, and there is no
            // document, so the ground level used for the geometry is 0.
            this.objectProps.Add(fromProps);
            fromProps.Materials.InstantiateVisuMaterials(true);
            this.Init();
            ConstructSolidGeometry();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="source">Source object.</param>
        public TerrainFormSlope(TerrainFormSlope source)
            : base(source)
        {
            // This constructor itself only rebuilds the shape table; the height grid comes from
            // ConstructSolidGeometry.
            this.Init();
        }

        /// <summary>
        /// Deserialization Constructor
        /// </summary>
        /// <param name="info">info object</param>
        /// <param name="context">streaming context</param>
        protected TerrainFormSlope(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            this.Init();
        }

        #endregion

        #region CyCore.BaseObject3D

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // Only the top view draws the footprint, as a closed rectangle with the object's line
            // and fill styles; other views use the base drawing.
            if (viewMan is ViewManTopView)
            {
                Poly2 poly = new Poly2();
                poly.Closed = true;
                poly.Points.Add(new Vector2(Props.Rect.leftTop));
                poly.Points.Add(new Vector2(Props.Rect.rightTop));
                poly.Points.Add(new Vector2(Props.Rect.RightBottom));
                poly.Points.Add(new Vector2(Props.Rect.leftBottom));
                viewMan.InsertPoly2(this, poly, Props.LineProps, Props.FillProps, V2DObjectBehaviorFlags.Default);
            }
            else
                base.Insert2DRep(viewMan);
        }

        /// <summary>
        /// Creates a 3D-representation of this object.
        /// </summary>
        /// <param name="viewMan">The viewman managing the container this object lives in.</param>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
        }

        public override object Clone()
        {
            TerrainFormSlope clone = new TerrainFormSlope(this);
            // Clone gives the copy a fresh Guid, while CloneUndo below does not, so an undo copy
            // keeps whatever identity the copy constructor leaves it.
            clone.objectGuid = Guid.NewGuid();
            return clone;
        }

        public override object CloneUndo()
        {
            return new TerrainFormSlope(this);
        }

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            // Without change details, geometry and visualization are fully rebuilt; StateChanged
            // only updates the existing visualization, DataValueChanged rebuilds both, and other
            // reasons change nothing.
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                ConstructSolidGeometry();
                this.visualizationObject = this.CreateVisualizationObject();
                return;
            }
            switch (eventArgs.EventArgs.Reason)
            {
                case DialogChangeReason.StateChanged:
                    this.UpdateVisualizationObject();
                    return;

                case DialogChangeReason.DataValueChanged:
                    ConstructSolidGeometry();
                    this.visualizationObject = this.CreateVisualizationObject();
                    break;
            }
        }

        /// <summary>
        /// Gets the type name of this object in a given syntax.
        /// </summary>
        /// <param name="nameCase">The syntax of the typename.</param>
        /// <returns>A name determining the type of this object.</returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            if (nameCase == TypeNameCase.LocalizedUserName)
                return ResourceHelper.GetString("strTerrainFormSlope");
            else
                return base.GetTypeName(nameCase);
        }

        #endregion

        #region ICyDialogPageProvider Members

        /// <summary>
        /// Prepares a dialog by adding one or more property pages.
        /// </summary>
        /// <param name="args">Arguments for the dialog preparation.</param>
        /// <returns></returns>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            // A null argument yields null; otherwise the dialog gets the terrain title, the pages
            // from AddDialogPages and custom data event handling.
            if (args == null)
                return null;
            args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
            IList pages = AddDialogPages(args);
            args.PageDialog.DataEventHandling = PageEventHandlingType.Custom;
            return pages;
        }

        #endregion

        #region methods

        /// <summary>
        /// Initializes the data
        /// </summary>
        private void Init()
        {
            // The profile is 0 at 0, rises to 1 at 0.5 and falls back to 0 at 1, with extra zero
            // points at -0.25 and 1.25; ConstructSolidGeometry samples only its [0, 0.5] or [0.5,
            // 1] half.
            int segs = 7;
            shapePoints = new Vector2[segs];
            shapePoints[0] = new Vector2(-0.25, 0.0);
            shapePoints[1] = new Vector2(0.0, 0.0);
            shapePoints[2] = new Vector2(0.25, 0.5);
            shapePoints[3] = new Vector2(0.5, 1.0);
            shapePoints[4] = new Vector2(0.75, 0.5);
            shapePoints[5] = new Vector2(1.0, 0.0);
            shapePoints[6] = new Vector2(1.25, 0.0);
        }

        public override ISceneNode GetVisualizationObject()
        {
            TerrainFormSlopeProperties tProps = Props;
            // Returns null unless properties exist and EditInDialog is set; the group with a
            // surface node and a floor node is created once, and its geometry is cleared and
            // refilled on every call.
            if (tProps == null || !tProps.EditInDialog)
                return null;
            if (visualizationObject == null)
            {
                visualizationObject = SceneManager.CreateGroupNode();

                visualizationObject.AddChild(SceneManager.CreateGeometryNode());
                visualizationObject.AddChild(SceneManager.CreateGeometryNode());

                visualizationObject.GetChild(0).Material = SceneManager.LoadMaterial("*\\AEC\\Grass01.mat");
                visualizationObject.GetChild(1).Material = SceneManager.LoadMaterial("*\\AEC\\Ground01.mat");
            }
            IGeometryNode tri = visualizationObject.GetChild(0) as IGeometryNode;
            IGeometryNode floor = visualizationObject.GetChild(1) as IGeometryNode;
            if (tri != null) tri.ClearGeometry();
            if (floor != null) floor.ClearGeometry();
            int segs = tProps.Segments;
            // The ground level is the environment terrain's TopLevel when the form belongs to a
            // document, otherwise 0.
            double ground = 0.0;
            if (this.Document != null)
                ground = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;

            // triangles
            foreach (Torvolio.CyMath.Geo3D.VertexTriangle3 tri1 in TerrainMath.DelauneyTriangulate(heightPoints))
            {
                // The surface comes from a Delaunay triangulation of all height points, with one
                // face per triangle.
                if (tri != null)
                {
                    tri.AddVertex(tri1.p1);
                    tri.AddVertex(tri1.p2);
                    tri.AddVertex(tri1.p3);
                    tri.AddFace();
                }
            }
            // ground plate
            for (int v = 0; v < segs - 1; v++)
            {
                for (int u = 0; u < segs - 1; u++)
                {
                    // Grid indices run v * segs + u, so p2 is the next point in x, p4 the next in
                    // y and p3 the diagonal; with 11 segments the floor gets 10 × 10 quads.
                    Vector3 p1 = heightPoints[v * segs + u].Position;
                    Vector3 p2 = heightPoints[(v + 1) * segs + u].Position;
                    Vector3 p3 = heightPoints[(v + 1) * segs + u + 1].Position;
                    Vector3 p4 = heightPoints[v * segs + u + 1].Position;

                    // Floor quads sit at ground height, are emitted in reversed order p1, p4, p3,
                    // p2 with (0, 0, -1) normals, and use x and y as texture coordinates.
                    if (floor != null)
                    {
                        // normal point down
                        floor.AddVertex(p1.x, p1.y, ground, 0.0, 0.0, -1.0, p1.x, p1.y);
                        floor.AddVertex(p4.x, p4.y, ground, 0.0, 0.0, -1.0, p4.x, p4.y);
                        floor.AddVertex(p3.x, p3.y, ground, 0.0, 0.0, -1.0, p3.x, p3.y);
                        floor.AddVertex(p2.x, p2.y, ground, 0.0, 0.0, -1.0, p2.x, p2.y);
                        floor.AddFace();
                    }
                }
            }
            return visualizationObject;
        }

        public override void ConstructSolidGeometry()
        {
            // Drops the previous geometry and any visualization built from the old grid.
            this.ClearSolidGeometry();
            if (this.visualizationObject != null)
                this.DisposeVisualizationObject(true);

            // Create rectangle data
            TerrainFormSlopeProperties tProps = Props;
            if (tProps == null)
                return;
            double ground = 0.0;
            if (this.Document != null)
                ground = AECManager.GetEnvironment(this.Document).Terrain.TopLevel;
            double height = tProps.Height;
            int segs = tProps.Segments;
            // dir is true when either direction component is positive and picks the rising half of
            // the profile; odir is true when x dominates and makes the profile vary along x (v)
            // rather than y (u); e.g. direction (-1, 0.2) gives both true.
            bool dir = tProps.Direction.x > 0.0 || tProps.Direction.y > 0.0;
            bool odir = System.Math.Abs(tProps.Direction.x) > System.Math.Abs(tProps.Direction.y);

            double[] hs = new double[segs];
            // Interior entries sample the profile at u = i / (segs - 2); with 11 segments and dir
            // true, hs[1] is taken at 0 and hs[9] at 8/9 × 0.5 ≈ 0.444, and the last sample lands
            // on hs[segs - 1], which is then reset to 0 along with hs[0].
            for (int i = 0; i < tProps.Segments - 1; i++)
            {
                double u = (double)i / (double)(tProps.Segments - 2);
                if (dir == true)
                    hs[i + 1] = TerrainMath.LagrangeInterpolate(shapePoints, u * 0.5);
                else
                    hs[i + 1] = TerrainMath.LagrangeInterpolate(shapePoints, u * 0.5 + 0.5);
            }
            hs[0] = 0.0;
            hs[tProps.Segments - 1] = 0.0;

            // the height points and height normals
            heightPoints = new Vertex3List(segs * segs);
            // Steps divide by segs-1, so the last grid line lies on the rectangle's far edge;
            // e.g. width 6 with 11 segments gives steps of 0.6 and a last x at left + 6.
            double rectLeft = tProps.Rect.leftBottom.x, rectDown = tProps.Rect.leftBottom.y,
                rectUStep = tProps.Rect.Width / (double)(segs - 1), rectVStep = tProps.Rect.Height / (double)(segs - 1);
            for (int v = 0; v < segs; v++)
            {
                for (int u = 0; u < segs; u++)
                {
                    // set coordinates
                    double x = rectLeft + (double)v * rectUStep;
                    double y = rectDown + (double)u * rectVStep;
                    // x steps with v and y with u; z is height times this row's or column's
                    // profile value plus ground, e.g. height 2, profile 0.5 and ground 10 give 12.
                    double z = height * hs[odir ? v : u] + ground;
                    // Every edge point is pinned to ground level whatever the profile says.
                    if (u == 0 || u == segs - 1 || v == 0 || v == segs - 1)
                        z = ground;
                    heightPoints.Add(new Vertex3(x, y, z, x, y, 0.0, 0.0, 0.0)); // only init vertices
                }
            }
            // Each cell's normal is the cross product of its x edge and y edge, pointing to +z
            // because x × y = z, and is added to all four corners; a flat cell with 0.6 steps
            // gives (0, 0, 0.36), normalized to (0, 0, 1).
            for (int v = 0; v < segs - 1; v++)
            {
                for (int u = 0; u < segs - 1; u++)
                {
                    Vector3 p1 = heightPoints[v * segs + u].Position;
                    Vector3 p2 = heightPoints[(v + 1) * segs + u].Position;
                    Vector3 p4 = heightPoints[v * segs + u + 1].Position;
                    Vector3 d1 = p2 - p1;
                    Vector3 d2 = p4 - p1;
                    Vector3 normal = Vector3.CrossProduct(d1, d2);
                    normal.Normalize();
                    heightPoints[v * segs + u].Normal.Translate(normal);
                    heightPoints[(v + 1) * segs + u].Normal.Translate(normal);
                    heightPoints[(v + 1) * segs + u + 1].Normal.Translate(normal);
                    heightPoints[v * segs + u + 1].Normal.Translate(normal);
                }
            }
            // Border normals are forced straight up, and each accumulated sum of up to four cell
            // normals is normalized into an average direction.
            for (int v = 0; v < segs; v++)
            {
                for (int u = 0; u < segs; u++)
                {
                    if (u == 0 || u == segs - 1 || v == 0 || v == segs - 1)
                        heightPoints[v * segs + u].Normal.SetValues(0.0, 0.0, 1.0);
                    heightPoints[v * segs + u].Normal.Normalize();
                }
            }
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // Only the x and y of the translation move the rectangle, and the grid is rebuilt
            // before the base move runs.
            Props.Rect.Translate(translation.x, translation.y);
            ConstructSolidGeometry();
            base.Move(translation, createUndoEntry);
        }

        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
        }

        #endregion

        #region properties

        public override Vertex3List HeightPoints
        {
            get { return heightPoints; }
        }

        public override TerrainOp CombineMode
        {
            get { return Props.CombineMode; }
        }

        public override Poly2 GetClipPoly()
        {
            // Lists the corners leftTop, leftBottom, RightBottom, rightTop, the reverse of the
            // outline order in Insert2DRep, and does not set Closed.
            Poly2 poly = new Poly2();
            poly.Points.Add(new Vector2(Props.Rect.leftTop));
            poly.Points.Add(new Vector2(Props.Rect.leftBottom));
            poly.Points.Add(new Vector2(Props.Rect.RightBottom));
            poly.Points.Add(new Vector2(Props.Rect.rightTop));
            return poly;
        }

        public TerrainFormSlopeProperties Props
        {
            get
            {
                // Looked up on each access; it is null if no TerrainFormSlopeProperties is
                // attached, which ConstructSolidGeometry and GetVisualizationObject check for.
                return objectProps.GetTypedObject(typeof(TerrainFormSlopeProperties)) as TerrainFormSlopeProperties;
            }
        }

        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);
            // Only Rect3 geometry is applied: x and y of leftTop, leftBottom and rightTop are
            // copied while z is dropped and RightBottom is not assigned; then the grid is rebuilt,
            // followed by the environment's whole terrain.
            if (reshapeData != null && reshapeData.newGeo != null)
            {
                TerrainFormSlopeProperties p = this.Props;
                Torvolio.CyMath.Geo3D.Rect3 rect = reshapeData.newGeo as Torvolio.CyMath.Geo3D.Rect3;
                if (rect != null && p != null)
                {
                    p.Rect.leftTop.x = rect.leftTop.x;
                    p.Rect.leftTop.y = rect.leftTop.y;

                    p.Rect.leftBottom.x = rect.leftBottom.x;
                    p.Rect.leftBottom.y = rect.leftBottom.y;

                    p.Rect.rightTop.x = rect.rightTop.x;
                    p.Rect.rightTop.y = rect.rightTop.y;

                    this.ConstructSolidGeometry();

                    // recalc terrain
                    Torvolio.CaltaRa.Model.BEnvironment env = Torvolio.CaltaRa.AECManager.GetEnvironment(objectDocument);
                    if (env != null)
                        env.Terrain.TerrainObject.Rebuild(false);
                }
            }
        }

        public override IGeo3D GeometricData
        {
            get
            {
                // Reports the footprint as a Rect3 built from the property rectangle, falling back
                // to the base data when there are no properties.
                TerrainFormSlopeProperties p = this.Props;
                if (p != null)
                    return new Rect3(p.Rect);
                return base.GeometricData;
            }
        }

        #endregion
    }
}
