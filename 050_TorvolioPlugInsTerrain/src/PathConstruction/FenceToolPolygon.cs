using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Fence;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Torvolio.Plugins.Terrain;
using ResourceHelper = Torvolio.Plugins.Terrain.ResourceHelper;

namespace Torvolio.PlugIns.Terrain.PathConstruction
{

  /// <summary>
  ///     Fence polygon creation tool
  /// </summary>
  public class FenceToolPolygon : ToolPolygon3D
    {

        #region Fields/Properties

        /// <summary>
        /// ToggleInputMode cycles these values Axis, Left, Right and back to Axis.
        /// </summary>
        public enum InputMode
        {
            /// <summary>
            ///     Fence Path moves over axis
            /// </summary>
            Axis,

            /// <summary>
            ///     Fence Path moves to the left of axis
            /// </summary>
            Left,

            /// <summary>
            ///     Fence Path moves to the right of axis
            /// </summary>
            Right,
        }

        private readonly bool _ShowParamDialog;

        private readonly PathPlaneType _PathPlaneType;
        private readonly BasePropertiesCollList basePropsCollList;

        public override BasePropertiesCollList Properties
        {
            get { return basePropsCollList; }
        }

        private bool leaveCursor = true;


        private List<Plane> m_planes = new List<Plane>();

    public List<CyMath.Plane> Planes
    {
      get { return m_planes; }
    }

        private bool m_LeaveCursor = true;

        private InputMode mode;

        public InputMode Mode
        {
            get { return mode; }
        }


        public BaseFenceProperties FenceProps { get; set; }
      private Poly2 m_projectedPoly;
    internal Poly2 ProjectedPoly
    {
      get { return m_projectedPoly; }
      set { m_projectedPoly = value; }
    }
    private SceneNode collider;
    internal CyVisu.Geometry.SceneNode VisuAlignment
    {
      get { return this.collider; }
    }

    private double distance = 0;
        public double Distance
        {
            get { return distance; }
            set { distance = value; }
        }
        #endregion // Fields/Properties

        #region Constructor

        /// <summary>
        /// Properties come from list 1 for PathPlaneType.Location and from list 0 otherwise.
        /// FenceProps is always the first entry, and a default entry is added when the list is
        /// empty.
        /// </summary>
        public FenceToolPolygon(Document doc, BFoil foil, bool closedPoly, bool showParamDialog, PathPlaneType pathPlaneType)
          : base(doc,
                 foil,
                 ResourceHelper.GetString("strInsertOuterWall"),
                 null,
                 ExclusiveMode.ByType,
                 (closedPoly ? PolyType.Closed : PolyType.Open))

        {
            _ShowParamDialog = showParamDialog;

            _PathPlaneType = pathPlaneType;

            adjustAtObjectFlags = SnapOnObjectFlags.Wall;

            leaveCursor = m_LeaveCursor;

            restrictToWorkingPlane = false;

            FreezeDirection = showParamDialog;

            basePropsCollList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseFence),
                (int)(pathPlaneType == PathPlaneType.Location ? 1 : 0));


            // Create default props
            if (basePropsCollList.Count == 0)
            basePropsCollList.Add(new BaseFenceProperties(typeof(BaseFence), true));

            m_planes = new List<Plane>();

            // Get terrain
            BEnvironment env = AECManager.GetEnvironment(Document);

            // Terrain scene node. The cursor collides with it, and TransferPoint puts it into its
            // exclusion list.
            collider = (env.Terrain.TerrainObject.GetVisualizationObject() as SceneNode);

        FenceProps = (BaseFenceProperties)basePropsCollList[0];
            cursor = new FenceCursor(this, FenceProps);
        }

        #endregion // Constructor

        #region Event Handling


        private Poly3 polyToolPoly;

    /// <summary>
    /// When not aborted, the fence is built through CreateToolPoly2, which shows the dialog, and
    /// the result is Finished whatever the base returned. When aborted, the 3D cursor is cleared
    /// and the base result is returned.
    /// </summary>
    public override Result Finish(bool aborted)
    {
      // Redraw views
      UpdateAllViews(ViewUpdateReason.GeometryChanged);

      // Regular Finish
      Result res = base.Finish(aborted);
      if (!aborted)
      {

        // Without changing poly2 throws an error 
        CreateToolPoly2();

        // Cleared only after CreateToolPoly2 has read the points.
        this.Poly.Points.Clear();

        suppressSnapping = false;
        ToolConstraintStack.Clear();
        return Result.Finished;
      }
      // Clear visu cursor

      cursor.ClearCursor3D();

      return res;
    }

        /// <summary>
        /// A Plane becomes the reference plane. A Poly3 replaces the tool polygon, takes its plane
        /// from the polygon's Tag, and creates the fence at once.
        /// </summary>
        public override void OnDataReceived(Result result)
        {
            // Handle received plane objects
            if (resultingObject is Torvolio.CyMath.Plane)
            {
                referencePlane = resultingObject as Torvolio.CyMath.Plane;

                if (_ShowParamDialog)
                    CreateOptionsControl();

            }
            // Handle received poly objects
            else if (resultingObject is Poly3)
            {

                // Use reference poly (with new properties) from resulting object
                polyToolPoly = resultingObject as Poly3;

                if (polyToolPoly != null)
                {
                    Poly.CopyValuesFrom(polyToolPoly);
                    Poly.RemoveUnnecessaryPoints();

                    // Use reference plane from resulting object
                    referencePlane = polyToolPoly.Tag as Torvolio.CyMath.Plane;

                    m_planes.Clear();

                    // Fills m_planes until it holds one entry per point, all the same plane.
                    while (Poly.PointCount > m_planes.Count)
                    {
                        m_planes.Add(referencePlane);
                    }


                    CreateToolPoly2();
                }
            }

            base.OnDataReceived(result);
        }

        protected override Result TransferPoint(Vector3 point)
        {
            leaveCursor = true;

            // Identify stair objects to exclude from intersection testings
            List<BaseStair> stairsList = Document.FindBaseObjectsByType<BaseStair>(false);

            SceneNodeList excludedSceneNodeList = new SceneNodeList();

            foreach (BaseStair baseStair in stairsList)
            {
                // Forget stair objects of other foils
                if (baseStair.Foil != Foil)
                    continue;

                // Add visualization object
                excludedSceneNodeList.Add(baseStair.GetVisualizationObject());

            }

            // Omit terrain collider
            excludedSceneNodeList.Add(collider);

            // First press
            Result intermediateRes = base.TransferPoint(point);

            // When the base has dropped points so that planes outnumber them, the list is emptied
            // rather than trimmed.
            if (m_planes.Count > Poly.PointCount)
            {
                m_planes.Clear();
            }

            // Polygon finished - create fence
            if (ToolStack.Kind(intermediateRes) == ToolStack.Kind(Result.Finished) && Poly.IsValid)
            {
                // Use this to create new hardcopy once transferred 
                CreateToolPoly2();

                return Result.Finished;
            }

            // after the first point create the options control
            if (Poly.Points.Count == 1)
            {
              optionsControl = new FenceDistanceOptionsControl(this);
            }

      if (Poly.PointCount > 1)
            {
                if (_ShowParamDialog)
                    CreateOptionsControl();
            }

      // One plane entry per transferred point.
      m_planes.Add(referencePlane);

      return Result.InProgress;

    }

        #endregion // Event Handling

        /// <summary>
        /// Inserts points every SegmentLength along the last segment, before its end point. The
        /// polygon needs at least two points. For a length of 2.5 and SegmentLength 1, points at 1
        /// and 2 are inserted, and the step to 3 ends the loop.
        /// </summary>
        void AddPoints()
        {
            Line3 lastLine;

            lastLine = new Line3(Poly.Points[Poly.Points.Count - 2], Poly.Points[Poly.Points.Count - 1]);

            // Create all points
            Line2 line2 = new Line2(lastLine);

            double currentDistance = 0;

            // Throw a ray at each point to get the correct height above terrain
            ViewMap3D viewMap3D = null;

            // The first 3D view found is used. Without one, no points are inserted.
            foreach (IView view in Document.Views)
            {
                if (view.ViewMap is ViewMap3D)
                {
                    viewMap3D = (ViewMap3D)view.ViewMap;
                    break;
                }
            }

            if (viewMap3D == null)
                return;

            SceneNodeList coll = ViewMap3D.GetExcludedSceneNodes(document, viewMap3D, null, null);

            while (currentDistance < line2.Length)
            {
                if (currentDistance + SegmentLength > line2.Length)
                {

                    ViewMap3D.GetTopInterSectionPoint(new Vector3(line2.p2), viewMap3D, coll, null, collider);

                    Poly.Points[Poly.PointCount - 1].CopyValuesFrom(lastLine.p2);

                    return;
                }

                currentDistance += SegmentLength;

                Vector3 point = new Vector3(line2.CreateCollinearPoint(currentDistance));

                ViewMap3D.GetTopInterSectionPoint(point, viewMap3D, coll, null, null);

                // New point
                Poly.Points.Insert(Poly.PointCount - 1, point);


            }
        }

        #region Overrides
        public override void UpdateAllViews(ViewUpdateReason reason)
        {
            if (reason == ViewUpdateReason.FastGeometryChanged)
            {
                // Update extended cursor
                FenceCursor fenceCursor = cursor as FenceCursor;

                if (fenceCursor != null)
                {
                    // Get view map
                    ViewMap3D viewMap = null;

                    // Here the last 3D view found wins.
                    foreach (IView view in Document.Views)
                    {
                        ViewMap3D view3D = view.ViewMap as ViewMap3D;
                        if (view3D != null)
                            viewMap = view3D;
                    }

                    fenceCursor.Update(viewMap);
                }
            }

            base.UpdateAllViews(reason);
        }

        protected override void UpdateCurrentFields(IViewMapGeo newViewMap, int newMousePosX, int newMousePosY)
        {
            base.UpdateCurrentFields(newViewMap, newMousePosX, newMousePosY);
        }

        #endregion // Overrides

        /// <summary>
        /// Finishing by keyboard adds intermediate points when SegmentLength &gt; 0 and then
        /// creates the fence. A failed result or an empty polygon clears the constraints.
        /// </summary>
        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            leaveCursor = false;


            if (e.KeyData == Keys.Escape)
            {
                leaveCursor = false;
            }

            Result result = base.OnKeyDown(sender, e, viewMap);


            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {

                // Insert intermediate points along the last segment
                if (SegmentLength > 0)
                {
                    AddPoints();
                }

                // Use this to create new hardcopy once transferred 
                CreateToolPoly2();

                return Torvolio.CyCore.Tools.Tool.Result.Finished;
            }

            // Cancelled via keyboard
            if (ToolStack.Kind(result) == ToolStack.Kind(Torvolio.CyCore.Tools.Tool.Result.Failed))
            {
                ToolConstraintStack.Clear();
            }
            else if (Poly.Points.Count == 0)
            {
                suppressSnapping = false;
                ToolConstraintStack.Clear();
            }

            return result;

        }

        /// <summary>
        ///     Copies ToolPolygon information to polyNew member to
        ///		1.) Create hardcopies which can be used after tool was finished 
        ///		    (Poly Member of ToolPoly gets changed after Finish() is called) and
        ///		2.) transfers projected coordinates for creating BRepNode 
        /// </summary>
        private void CreateToolPoly2()
        {
          BaseFenceProperties props = FenceProps;

          if (props == null)
            return;

          // Remove Default Segment added in ToolPoly1.CreateFenceProps
          props.Path.Clear();

          // Move edges by depth /2 so the drawn line is in the middle
          // In case of multiple layers the drawn line should display the torrain line and not the outline
          m_projectedPoly?.MoveEdgesParallel(props.Depth / 2);

          // In case the distance is changed this variable can be used to calculate the correct distance for creation of the final object
          props.Distance = distance;

          double actualOffset = (props.Distance - this.distance);

          // Copy variable
          m_projectedPoly = new Poly2(Poly, Util.AxisType.XY);

          // Ensure the railing path is correctly calculated
          m_projectedPoly.MoveEdgesParallel(distance + ((distance < 0) ? 0 : 0));
          m_projectedPoly.MoveEdgesParallel(actualOffset);


          // For Location paths, the handrail height is added to the pole size and the filling
          // frame is set to void. A pole of 1.0 with a handrail of 0.1 becomes 1.1.
          if (_PathPlaneType == PathPlaneType.Location)
          {
            if (props.WithHandrail == true)
            {
              props.WithHandrail = false;

              RailingPole pole = props.DefaultSegment.Pole;
              pole.Size.z = pole.Size.z + props.DefaultSegment.Handrail.Height;

              props.DefaultSegment.Filling.CreateOrUpdateGrid();
            }

            // Fill in whole space to simulate a solid object
            props.DefaultSegment.Filling.HorizontalGrid.FrameLayout = FrameType.Void;
          }


            // One line per edge. XY comes from the moved projection and z from the Poly point at
            // the same index, so both need the same point count.
            for (int i = 0; i < Poly.Points.Count - 1; i++)
          {
            props.Path.Add(new Line3(new Vector3(m_projectedPoly.Points[i].x, m_projectedPoly.Points[i].y, this.Poly.Points[i].z),
            new Vector3(m_projectedPoly.Points[i + 1].x, m_projectedPoly.Points[i + 1].y, this.Poly.Points[i + 1].z)));
          }

          props.CreateDefaultSegment();


            if (props.ShowDialog() == DialogResult.OK)
            {
                BaseFence baseFence = new BaseFence(document, props, _PathPlaneType);
                // InputPoly keeps the clicked points unmoved, while Path holds the moved ones.
                baseFence.FenceProps.InputPoly.CopyValuesFrom(this.Poly);

                // RebuildAll is true only while the geometry is built and inserted.
                baseFence.RebuildAll = true;
                // Create all necessary types needed to calc geometry
                baseFence.ConstructSolidGeometry();

                // Insert into document tree
                BEnvironment env = AECManager.GetEnvironment(document);

                // Use foil of Terrain
                BFoil foil = (env.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil) ? Foil : env.Terrain.TerrainObject.Foil);

                // Insert object
                document.Insert(baseFence, foil, undoText);

                baseFence.RebuildAll = false;
            }

            cursor.ClearCursor3D();
        }

        /// <summary>
        /// Empty so that the base options control is not created.
        /// </summary>
        protected override void CreateOptionsControl()
        {
        }



        /// <summary>
        /// The cursor's scene node is emptied and disposed after the base deactivation.
        /// </summary>
        public override void OnDeactivate(Result result)
        {
            base.OnDeactivate(result);

            // Remove visualization
            FenceCursor extCursor = cursor as FenceCursor;
            if (extCursor != null && extCursor.VisuObject != null)
            {
                extCursor.VisuObject.Lines3D.Clear();
                extCursor.VisuObject.RemoveChildren();
                SceneManager.DisposeSceneNode(extCursor.VisuObject);
            }

            UpdateAllViews(ViewUpdateReason.ClearVisualElements);
        }



        /// <summary>
        ///     Toggles input mode
        /// </summary>
        public override void ToggleInputMode()
        {

            // Determine next input mode
            mode = (InputMode)((int)mode + 1);
            // Wraps after Right, so Right goes back to Axis.
            if ((int)mode > (int)InputMode.Right)
            {
                mode = InputMode.Axis;
            }

            // Redraw cursor
            UpdateAllViews(ViewUpdateReason.FastGeometryChanged);
        }
    }
}
