using System;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Terrain;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

namespace Torvolio.PlugIns.Terrain.PathConstruction
{
    /// <summary>
    /// Cursor for the fence tool. It keeps the clicked route as lines, a copy of the route that
    /// follows the ground (DrawPoly), and the preview faces swept along that copy.
    /// </summary>
    public class FenceCursor : CursorPolygon
    {

        private List<Line3> m_paths = new List<Line3>();

        private  Poly3ExList m_collCubeList;
        private Poly2 m_poly2;
        private  Font m_font = new Font("Arial", 10);

        private Vector3 m_previewPoint1;
        private  Vector3 m_previewPoint2;

        private SceneNodeList m_colliders;



        internal Poly3 DrawPoly { get; private set; }



        /// <summary>
        /// The face is created when missing so that its 2D profile can be read. Colliders start
        /// with the tool's terrain node, and every outer wall with a scene node is added to them.
        /// </summary>
        public FenceCursor(FenceToolPolygon tool, BaseRailingProperties props)
          : base(tool, true)
        {
          if (props.Face == null)
            props.CreateFace(true);

          m_poly2 = props?.Face.GetPoly2(true);

            SceneNodeList colliders = new SceneNodeList();

            colliders.Add(tool.VisuAlignment);   
            m_colliders = colliders;
            
            // Go through all outer walls in model
          foreach (var outerWall in tool.Document.FindBaseObjectsByType<Torvolio.CaltaRa.Elements.Terrain.OuterWall>(false))
            {
                // Get visu object
                SceneNode visuNode = outerWall.GetVisualizationObject() as SceneNode;
                if (visuNode != null)
                {
                  // And add it as collider
                  m_colliders.Add(visuNode);
                }

            }
        }



        public List<Line3> Paths
        {
            get { return m_paths; }
        }

        internal ISceneNode VisuObject
        {
            get { return visuObject; }
        }

        /// <summary>
        /// Rebuilds the ground-following route and the preview faces for the current mouse point.
        /// It runs on fast geometry changes.
        /// </summary>
        public void Update(ViewMap3D viewMap3D)
        {
            // Reset first, so that every early return below leaves an empty preview rather than
            // faces from an earlier point.
            m_collCubeList = null;

            m_collCubeList = new Poly3ExList();

            FenceToolPolygon toolPolygon = tool as FenceToolPolygon;

            if (toolPolygon == null)
                return;


            // If no point was defined, return 
            if (toolPolygon.Poly == null || toolPolygon.Poly.PointCount == 0)
                return;


            // When the cursor is back on the first point, DrawPoly and the paths keep their
            // previous values.
            if (toolPolygon.Poly.Points[0].NearEqual(tool.CurrentPoint))
                return;


            // Get polygon points
            m_paths.Clear();

            DrawPoly = new Poly3();

            // Create the paths between the polygon points and from the last point to the cursor position
            for (int j = 0; j < toolPolygon.Poly.Points.Count; j++)
            {
                // Each clicked point gives one path: to the next point, or, for the last point, to
                // the cursor. Three points give three paths.
                if (j < toolPolygon.Poly.Points.Count - 1)
                {
                    m_paths.Add(new Line3(toolPolygon.Poly.Points[j], toolPolygon.Poly.Points[j + 1]));
                }
                else
                {
                    m_paths.Add(new Line3(toolPolygon.Poly.Points[j], toolPolygon.CurrentPoint));
                }
            }

            // Create segments of each path following the surface
            foreach (Line3 itPath in m_paths)
            {
              // Splits the path into pieces of 0.5 that follow the surface and hit the terrain and
              // outer-wall colliders.
              Poly3 ItemPoly = ViewMap3D.CreateSegments(viewMap3D, itPath, tool.Document, 0.5,
                null, true, m_colliders, true, false, true);

                ItemPoly.Points.RemoveDuplicates();
                ItemPoly.RemoveUnnecessaryPoints();

                DrawPoly.Points.AddRange(ItemPoly.Points);
            }

            // Neighbouring paths share an end point, so the joined list repeats points. Clean-up
            // only runs while more than two points remain.
            if (DrawPoly.PointCount > 2)
            {
                DrawPoly.RemoveDuplicates();

                if (DrawPoly.PointCount > 2)
                    DrawPoly.RemoveUnnecessaryPoints();
            }

            // Calculate projections for the poly to get a closed shape
            Torvolio.PrilaZo.Collections.BaseList<Torvolio.CyMath.Plane> projectionPlanes = new Torvolio.PrilaZo.Collections.BaseList<Torvolio.CyMath.Plane>();

            // One plane per edge, through the edge and an edge copy moved 0.2 sideways. The copy
            // keeps the edge's heights, and the planes are passed to the sweep.
            var edges = DrawPoly.GetEdges();
            for (int i = 0; i < edges.Count; i++)
            {
                var edge = edges[i];
                var lineMoved = edge.CreateParallel3D(0.2);

                // This is required as CreateParallel3D has some weird behaviour if the line marks a right angle
                lineMoved.p1.z = edge.p1.z;
                lineMoved.p2.z = edge.p2.z;

                projectionPlanes.Add(new Torvolio.CyMath.Plane(edge.p1, edge.p2, lineMoved.p2));
            }


            // Create cubes for each path
            for (int i = 0;  i < m_paths.Count; i++)
            {
              // Stops once DrawPoly has no point i + 1.
              if (this.DrawPoly.PointCount < i + 2)
                break;

                Poly3 cubePoly = new Torvolio.CyMath.Geo3D.Poly3();
                cubePoly.Points.Add(new Vector3(this.DrawPoly.Points[i]));
                cubePoly.Points.Add(new Vector3(this.DrawPoly.Points[i + 1]));

                FenceToolPolygon toolPoly = tool as FenceToolPolygon;

                // Create Solid
                Solid solid1 = new Solid();
                // Should not check the integrity because of some errors
                solid1.IgnoreIntegrity = true;


                Poly2 poly2 = new Poly2(toolPoly.FenceProps.Face.GetPoly2(true));

                // Each pass sweeps the fence profile along the whole DrawPoly, not only along edge
                // i.
                solid1.Sweep(poly2, DrawPoly, projectionPlanes, 0, 0, 0, 0);


                if (i > 0)
                {

                  // Extend cube to be sure to get a solid body i.e. no visible seam
                  Line3 firstEdge = new Line3(cubePoly.Points[0], cubePoly.Points[1]);

                  // Not every path has a length
                  if (firstEdge.Length > 0)
                  {
                    firstEdge.Extend(1.0, 0);

                    cubePoly = new Torvolio.CyMath.Geo3D.Poly3();
                    cubePoly.Points.Add(firstEdge.p2);
                    cubePoly.Points.Add(firstEdge.p1);

                    Solid solid2 = new Solid();
                    solid2.Sweep(new Torvolio.CyMath.Geo3D.Poly3(m_poly2), cubePoly, 0, 0, 0, 0);

                    cubePoly = new Torvolio.CyMath.Geo3D.Poly3();
                    cubePoly.Points.Add(new Vector3(m_paths[i - 1].p1));
                    cubePoly.Points.Add(new Vector3(m_paths[i - 1].p2));

                    // Copy end points of the previous path
                    firstEdge.p1.CopyValuesFrom(cubePoly.FirstPoint);
                    firstEdge.p2.CopyValuesFrom(cubePoly.LastPoint);

                    // Check if a there is a length
                    if (firstEdge.Length < 1e-05)
                      return;

                    firstEdge.Extend(0, 1);

                    cubePoly = new Torvolio.CyMath.Geo3D.Poly3();
                    cubePoly.Points.Add(firstEdge.p1);
                    cubePoly.Points.Add(firstEdge.p2);

                    Solid solid3 = new Solid();
                    solid3.Sweep(new Torvolio.CyMath.Geo3D.Poly3(m_poly2), cubePoly, 0, 0, 0, 0);

                    SolidCollList solidColl = new CySolid.Collections.SolidCollList();

                    solidColl.Add(solid2);
                    solidColl.Add(solid3);

                    solid2.Intersection(new Solid(solid3));

                    m_collCubeList.AddRange(solid2.FacesPolys());
                  }
                }

                // The faces of solid1 reach the 3D preview, after those of the joints.
                m_collCubeList.AddRange(solid1.FacesPolys());
            }


        }

        /// <summary>
        /// 2D preview: two outlines one fence depth apart, joined by a line at each end.
        /// </summary>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            var fenceToolPolygon = Tool as FenceToolPolygon;

            if (fenceToolPolygon == null)
                return;

            if (fenceToolPolygon == null) return;
            if (fenceToolPolygon.Poly.PointCount <= 0) return;

            Lines3D.Clear();


            // Always projected on xy plane
            fenceToolPolygon.ProjectedPoly = new Poly2(fenceToolPolygon.Poly, Util.AxisType.XY);

            // Create and move newly created poly to display it accordingly
            Poly2 movedPoly = fenceToolPolygon.ProjectedPoly;

            // The cursor point is added only when it differs from the last point, which avoids a
            // zero-length edge.
            if (!fenceToolPolygon.Poly.LastPoint.NearEqual(fenceToolPolygon.CurrentPoint))
                movedPoly.AddPoint(new Vector2(fenceToolPolygon.CurrentPoint));

            if (movedPoly.PointCount < 2)
                return;

            // Offset new edge so the cursor is in the middle of the created wall
            movedPoly.MoveEdgesParallel(-fenceToolPolygon.FenceProps.Depth / 2 + fenceToolPolygon.Distance + (fenceToolPolygon.Distance < 0 ? 0 : 0));

            // From this line a parallel line will removed by the railing depth to simulate the depth
            Lines3DAddPoly(new Poly3(movedPoly));

            // Copied after the move, so this outline starts from the shifted one. With Depth 0.2
            // and Distance 0, the outlines sit at -0.1 and +0.1 and the route runs between them.
            Poly2 movedPoly2 = new Poly2(fenceToolPolygon.ProjectedPoly);
            movedPoly2.MoveEdgesParallel(fenceToolPolygon.FenceProps.Depth);
            Lines3DAddPoly(new Poly3(movedPoly2));

            // Connect start end end point
            Lines3DAddLine(new Line3(new Vector3(movedPoly.FirstPoint), new Vector3(movedPoly2.FirstPoint)));
            Lines3DAddLine(new Line3(new Vector3(movedPoly.LastPoint), new Vector3(movedPoly2.LastPoint)));

            DrawLines3D(graphics, viewMap, tool.ToggleOffset);
        }

        /// <summary>
        /// 3D preview, drawn only in 3D views. Each call clears the previous geometry, then draws
        /// the crosswire, the route polygon and the swept faces in green with transparency 0.6.
        /// </summary>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {

            // Only in 3d view use this cursor
            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D == null)
                return;

            if (visuObject == null)
                return;
  

            visuObject.Lines3D.Clear();

            // Reset visualized object
            visuObject.Lines3D.Clear();
            visuObject.RemoveChildren();

            // Clear and remove all child nodes
            visuFaces.ClearGeometry();
            visuFaces.RemoveChildren();

            // Without the default drawing flags, the preview stays cleared.
            if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.Default)) return;

            DrawCrosswire3D(point);

            FenceToolPolygon toolPolygon = tool as FenceToolPolygon;

            if (toolPolygon != null && toolPolygon.Poly.PointCount > 0 && !toolPolygon.Poly.Points[0].NearEqual(point))
            {

                // Correct drawing for last point only
                Poly3 childPoly = (Poly3)DrawPoly.Clone();

                // Only add last edge temporarily when it is not mouse aligned
                // This prevents a cursor artefact
                if (!childPoly.LastPoint.NearEqual(point))
                    childPoly.Points.Add(point);

                // Stays null with fewer than three points or when no plane is found.
                Vector3 normalVector = null;

                // Create normal vector for polygon
                if (childPoly.PointCount >= 3)
                {
                    Torvolio.CyMath.Plane p = childPoly.GetPolygonPlane();

                    if (p != null)
                    {
                        normalVector = p.Normal;

                        // Inverse normals if camera has opposite direction
                        if (viewMap3D.Camera.Direction.DotProduct(normalVector) > 0)
                            normalVector.Invert();
                    }
                }

                // Remove duplicates and unnecessary points to create the polygon
                if (childPoly.Points.Count > 1)
                    childPoly.RemoveDuplicates();

                DrawPolygon3D(childPoly, normalVector);
            }


            visuFaces.Material.Transparency = 0.6;
            visuFaces.Material.BaseColor = new Torvolio.CyVisu.Color4(Color.Green);


            if (m_collCubeList != null)
            {
                Lines3DAddPolys(m_collCubeList);
                visuFaces.AddPolygons(m_collCubeList);
            }

            // visuFaces was detached by RemoveChildren above and is attached again on every call.
            visuObject.AddChild(visuFaces);

            viewMap3D.AddVisuObject(visuObject);

        }
    }
}
