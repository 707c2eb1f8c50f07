/*
 * Builds and restyles 3D scene content for construction and super elements: edge lines traced from
 * solid face contours, faceted geometry nodes built from solids or macro mesh elements, and
 * visible-surface polygons inserted into a 2D view manager. AddSolidEdges is the shared primitive;
 * the visibility updaters, DrawOutline and ReplaceWithEdges pair child scene nodes with solids by
 * index and hang edge lines on them, varying color, material transparency and whether old lines
 * are cleared first. The node builders share one pattern: one geometry node per material, faces
 * written into the first, and a single node or a group returned. Wire-frame state and the
 * representation mode, read from the element, a detail or a plot element, decide which path runs,
 * and many methods catch every exception and return a neutral result.
 */
using System;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.V2D;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Collections;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CySolid;
using Brivelin.CySolid.Collections;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.SceneKit;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.CyGUI.Drawing;
using DortaRo.Elements;
using Brivelin.PlugIns.PsiTherm3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Superelements;
using Brivelin.PlugIns.PsiTherm3D.MathTools;
using Brivelin.PlugIns.PsiTherm3D.Mesh;
using Brivelin.PlugIns.PsiTherm3D.MathTools.VisibleSurfaceDetection;
using Repositories = Brivelin.PlugIns.PsiTherm3D.PsiTherm3D;

namespace A
{
    /// <summary>
    /// Stateless collection of static helpers; the constructor creates an instance with no fields,
    /// so all work goes through the static members.
    /// </summary>
    internal class VisualizationHelper
    {
        public VisualizationHelper()
        {
        }

        /// <summary>
        /// Visual representation of a solid body
        /// </summary>
        /// <param name="super">the solid body node</param>
        /// <param name="solid">the solid body</param>
        /// <param name="color">node color</param>
        /// <param name="width">edge thickness</param>
        /// <param name="stayontop">edge will be visible even if lying behind an object when set to true</param>
        internal static void AddSolidEdges(ISceneNode super, Solid solid, System.Drawing.Color color, float width, bool stayontop)
        {
            // Converts the GDI color to Color4 and delegates, so both overloads produce identical
            // lines.
            VisualizationHelper.AddSolidEdges(super, solid, new Color4(color), width, stayontop);
        }

        /// <summary>
        /// Visual representation of a solid body
        /// </summary>
        /// <param name="super">the solid body node</param>
        /// <param name="solid">the solid body</param>
        /// <param name="color">node color</param>
        /// <param name="width">edge thickness</param>
        /// <param name="stayontop">edge will be visible even if lying behind an object when set to true</param>
        internal static void AddSolidEdges(ISceneNode super, Solid solid, Color4 color, float width, bool stayontop)
        {
            // Each contour becomes a closed loop of segments: a contour with n points yields n
            // lines, the last joining point n-1 back to point 0. For a square with points 0..3
            // that is 0-1, 1-2, 2-3 and 3-0. A single-point contour yields one zero-length line
            // and an empty contour yields none. Lines are appended to super.Lines3D without
            // clearing, so callers that want fresh edges clear the list first.
            Vector3 next;
            int index;
            ColoredLine3 line;

            foreach (Poly3Ex face in solid.FacesPolys())
            {
                if (face.Contours.Count >= 1)
                {

                    foreach (Poly3 contour in face.Contours)
                    {
                        next = null;

                        for (index = 0; index < contour.Points.Count; index++)
                        {
                            // Every point but the last pairs with its successor; the last wraps to
                            // the first point to close the loop.
                            if (index < contour.Points.Count - 1)
                            {
                                next = contour.Points[index + 1];
                            }
                            else
                            {
                                next = contour.Points[0];
                            }

                            line = new ColoredLine3();
                            line.Color = color;
                            line.Line.p1.CopyValuesFrom(contour.Points[index]);
                            line.Line.p2.CopyValuesFrom(next);
                            // Each line records super as its parent node as well as being added to
                            // its Lines3D, and carries the caller's color, width and stay-on-top
                            // flag.
                            line.ParentNode = super;
                            line.Width = width;
                            line.StayOnTop = stayontop;
                            super.Lines3D.Add(line);

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Restyles the children of node, paired with element.Solids by index: child i gets the
        /// edges of solid i, and children past the last solid only have their lines cleared.
        /// Wire-frame NC elements get Transparency 1 on the first visualization material and every
        /// child material, plus red edges. Other elements get Transparency 0, with red edges when
        /// TransparentVisualization is set and black otherwise. Any exception stops the update
        /// silently wherever it occurred.
        /// </summary>
        internal static void UpdateEdgeVisualization(BConstructionalElement element, ISceneNode node)
        {
            try
            {
                INcElement ncElement = element as INcElement;
                if (ncElement != null)
                {
                    // The wire-frame branch returns early, so the Transparency 0 settings below
                    // never overwrite it.
                    if (ncElement.IsWireFrame)
                    {
                        element.VisualizationMaterials[0].Transparency = 1;
                        for (int i = 0; i < node.ChildCount; i++)
                        {
                            ISceneNode child = node.GetChild(i);
                            if (child != null)
                            {
                                // Child.Transparent is cleared in every branch of this method;
                                // only the material Transparency value differs between modes.
                                child.Transparent = false;
                                if (child.Material != null)
                                {
                                    child.Material.Transparency = 1;
                                }
                            }
                        }
                        // Clearing before adding keeps repeated calls from stacking duplicate
                        // edges, since AddSolidEdges only appends.
                        for (int i = 0; i < node.ChildCount; i++)
                        {
                            ISceneNode child = node.GetChild(i);
                            if (child != null)
                            {
                                child.Lines3D.Clear();
                                // The bound check keeps a node with more children than solids from
                                // indexing past the solid list.
                                if (i < element.Solids.Count)
                                    AddSolidEdges(child, element.Solids[i], System.Drawing.Color.Red, 2, false);
                            }
                        }
                        return;
                    }
                }
                // Reached by non-NC elements and by NC elements not in wire-frame mode.
                element.VisualizationMaterials[0].Transparency = 0;
                for (int i = 0; i < node.ChildCount; i++)
                {
                    ISceneNode child = node.GetChild(i);
                    if (child != null)
                    {
                        child.Transparent = false;
                        if (child.Material != null)
                        {
                            child.Material.Transparency = 0;
                        }
                    }
                }
                // The two branches differ only in edge color, red for transparent visualization
                // and black otherwise; both clear old lines first.
                if (element.TransparentVisualization)
                {
                    for (int i = 0; i < node.ChildCount; i++)
                    {
                        ISceneNode child = node.GetChild(i);
                        if (child != null)
                        {
                            child.Lines3D.Clear();
                            if (i < element.Solids.Count)
                                AddSolidEdges(child, element.Solids[i], System.Drawing.Color.Red, 2, false);
                        }
                    }
                }else
                {
                    for (int i = 0; i < node.ChildCount; i++)
                    {
                        ISceneNode child = node.GetChild(i);
                        if (child != null)
                        {
                            child.Lines3D.Clear();
                            if (i < element.Solids.Count)
                                AddSolidEdges(child, element.Solids[i], System.Drawing.Color.Black, 2, false);
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Wire-frame NC elements lose all child nodes and get the edges of every solid drawn
        /// directly on node in red, width 2; the true result tells the caller to stop there. Non-NC
        /// elements, elements not in wire-frame mode and any exception give false.
        /// </summary>
        internal static bool ApplyWireFrame(BConstructionalElement element, ISceneNode node)
        {
            try
            {
                INcElement ncElement = element as INcElement;
                if (ncElement != null)
                {
                    if (ncElement.IsWireFrame)
                    {
                        element.VisualizationMaterials[0].Transparency = 1;
                        // Removing the children means the edges replace the solid geometry instead
                        // of overlaying it, unlike UpdateEdgeVisualization, which keeps the
                        // children.
                        node.RemoveChildren();
                        for (int i = 0; i < element.Solids.Count; i++)
                        {
                            AddSolidEdges(node, element.Solids[i], System.Drawing.Color.Red, 2, false);
                        }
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
        /// Checks run in a fixed order: wire-frame first, then collision-solid drawing, then the
        /// detail's representation mode; the first match returns or breaks, so later rules never
        /// run. The detail comes from Repositories.acf(), not from element, and when it or its
        /// properties are null nothing changes. Exceptions are swallowed.
        /// </summary>
        internal static void UpdateSuperElementVisualization(BConstructionalElement element, SuperElement3DProperties props, ISceneNode node)
        {
            try
            {
                if (ApplyWireFrame(element, node))
                {
                    return;
                }
                PsiDetail3DElement detail = Repositories.acf();
                if (detail != null)
                {
                    PsiDetail3DProperties detailProps = detail.DetailProps;
                    if (detailProps != null)
                    {
                        // When collision solids are drawn and exist, the element is only outlined
                        // in black, with material transparency 0.8 for replacement representation
                        // and 1 otherwise, and the mode switch below is skipped.
                        if (detailProps.DrawCollisionSolids)
                        {
                            if (detail.CollisionSolids.Count > 0)
                            {
                                switch (detailProps.RepMode)
                                {
                                    case eDrawingElementRepresentationMode.onlyOutline:
                                        DrawOutline(element, node, System.Drawing.Color.Black, 1);
                                        break;
                                    case eDrawingElementRepresentationMode.replacementRepresentation:
                                        DrawOutline(element, node, System.Drawing.Color.Black, 0.8);
                                        break;
                                    default:
                                        DrawOutline(element, node, System.Drawing.Color.Black, 1);
                                        break;
                                }
                                return;
                            }
                        }
                        // boundarys and adiabat outline with transparency 1; onlyOutline uses 0.5
                        // through the three-argument DrawOutline, or 0.85 when U-value area
                        // elements are drawn. In other modes holes are outlined at 0.5.
                        switch (detailProps.RepMode)
                        {
                            case eDrawingElementRepresentationMode.boundarys:
                            case eDrawingElementRepresentationMode.adiabat:
                                DrawOutline(element, node, System.Drawing.Color.Black,1);
                                break;
                            case eDrawingElementRepresentationMode.onlyOutline:
                                if (detailProps.DrawUValueAreaElements == false)
                                {
                                    DrawOutline(element, node, System.Drawing.Color.Black);
                                }
                                else
                                {
                                    DrawOutline(element, node, System.Drawing.Color.Black, 0.85);
                                }
                                break;
                            default:
                                if (props.IsHole)
                                {
                                    DrawOutline(element, node,System.Drawing.Color.Black);
                                }
                                else
                                {
                                    // Non-hole elements in the remaining modes are shown as plain
                                    // geometry with material transparency 0, and edge lines from
                                    // an earlier outline are removed.
                                    for (int i = 0; i < node.ChildCount; i++)
                                    {
                                        ISceneNode child = node.GetChild(i);
                                        if (child != null)
                                        {
                                            child.Transparent = false;
                                            if (child.Material != null)
                                            {
                                                child.Material.Transparency = 0;
                                            }
                                            child.Lines3D.Clear();
                                        }
                                    }
                                }
                                break;
                        }
                    }
                }
            }
            catch
            {
            }
        }


        /// <summary>
        /// Builds a node from the plane faces among the boundary surfaces of the super element's
        /// macro elements, each shrunk to 90% around its own centroid so a gap appears between
        /// neighbouring faces. Surfaces whose type lacks the PlaneFace flag are skipped. Any
        /// exception yields an empty geometry node, so callers always get a node back.
        /// </summary>
        internal static ISceneNode CreateBoundarySurfaceNode(ISuperElement3D superElement, Brivelin.CyVisu.Collections.IMaterialList materials)
        {
            try
            {
                ISceneNode result = SceneManager.CreateGeometryNode();
                // A null or empty list is replaced by a fresh list with one base material, so
                // materials[0] below always exists.
                if ((materials == null) || (materials.Count <= 0))
                {
                    materials = new Brivelin.CyVisu.Collections.MaterialList();
                    materials.Add(SceneManager.CreateBaseMaterial());
                }
                // The first material is changed in place; when element.VisualizationMaterials is
                // passed in, as AddMeshLines does, the element's own material becomes Transparency
                // 0 and one-sided.
                IMaterial material = materials[0];
                material.Transparency = 0;
                material.TwoSided = false;
                // Every geometry node shares the first material but gets its own
                // SolidMaterialIndex; faces are written only into geometryNodes[0].
                IGeometryNode[] geometryNodes = new IGeometryNode[materials.Count];
                for (int i = 0; i < materials.Count; i++)
                {
                    geometryNodes[i] = SceneManager.CreateGeometryNode();
                    geometryNodes[i].Material = material;
                    geometryNodes[i].SolidMaterialIndex = i;
                }
                IGeometryNode geometry = geometryNodes[0];
                MacroMesh mesh = superElement.ParentDetail.DataMacroMesh;
                int count = 0;
                foreach (MacroBaseEle macroElement in superElement.MeshMacroEleList)
                {
                    foreach (MacroSolidSurface surface in macroElement.GetBoundarySurfaces())
                    {
                        // Caps processing at 100000 surfaces; the break leaves only the inner
                        // loop, and since count keeps growing, each later macro element stops at
                        // its first surface.
                        if (++count > 100000)
                        {
                            break;
                        }
                        if (FlagSet.AnyFlagsSet(surface.type, (byte)MacroSolidSurface.ObjectTypeFlags.PlaneFace))
                        {
                            Plane plane = surface.GetPlane(mesh);
                            if (plane != null)
                            {
                                // The plane's inverse matrix maps mesh points into the plane's 2D
                                // UV frame; after shrinking, Invert turns the same matrix into a
                                // plane-to-world map, so the 2D points go back to 3D with plane
                                // coordinate z set to 0.
                                Matrix34 matrix = plane.CreateInverseMatrix().GetMatrix34();
                                Poly2 outline = new Poly2();
                                foreach (int index in surface.indexList)
                                {
                                    outline.Points.Add(matrix.MultPointUV(mesh.coords[index].coord));
                                }
                                // Shrinks about the centroid: move it to the origin, scale by 0.9,
                                // move back. For a unit square with centroid (0.5, 0.5), corner
                                // (1, 1) becomes (0.5, 0.5), then (0.45, 0.45), then (0.95, 0.95).
                                Vector2 centroid = outline.GetCentroid();
                                outline.Translate(-centroid.x, -centroid.y);
                                outline.Scale(0.9, 0.9);
                                outline.Translate(centroid.x, centroid.y);
                                matrix.Invert();
                                foreach (Vector2 point in outline.Points)
                                {
                                    // The 2D plane coordinates also serve as each vertex's texture
                                    // coordinates.
                                    geometry.AddVertex(matrix.MultPoint(point.x, point.y,0), point);
                                }
                                geometry.AddFace();
                            }
                            else
                            {
                                // When the surface yields no plane, its mesh points are added
                                // unshrunk, with their x and y as texture coordinates.
                                foreach (int index in surface.indexList)
                                {
                                    Vector3 coord = mesh.coords[index].coord;
                                    geometry.AddVertex(coord.x, coord.y, coord.z, coord.x, coord.y);
                                }
                                geometry.AddFace();

                            }
                        }
                    }
                }
                // With one material the lone geometry node is returned; otherwise a group node
                // holding all geometry nodes replaces the node created at the start.
                if (geometryNodes.Length == 1)
                {
                    result = geometryNodes[0];
                }
                else
                {
                    result = SceneManager.CreateGroupNode();
                    for (int i = 0; i < materials.Count; i++)
                    {
                        if (geometryNodes[i] != null)
                        {
                            result.AddChild(geometryNodes[i]);
                        }
                    }
                }
                return result;
            }
            catch
            {
                return SceneManager.CreateGeometryNode();
            }
        }

        /// <summary>
        /// Returns true whenever element is a super element with a non-empty macro element list,
        /// whether or not node had a child to draw on, and false otherwise. Every child is made
        /// non-transparent with material transparency 0.8 and its lines cleared; the first non-null
        /// child receives the new lines.
        /// </summary>
        private static bool AddMeshLines(BConstructionalElement element, ISceneNode node, bool drawEdgePoints, bool boundFacesOnly)
        {
            ISuperElement3D superElement = element as ISuperElement3D;
            if (superElement != null)
            {
                if (superElement.MeshMacroEleList != null)
                {
                    if (superElement.MeshMacroEleList.Count > 0)
                    {
                        ISceneNode target = null;
                        for (int i = 0; i < node.ChildCount; i++)
                        {
                            ISceneNode child = node.GetChild(i);
                            if (child != null)
                            {
                                if (target == null)
                                {
                                    target = child;
                                }
                                child.Transparent = false;
                                if (child.Material != null)
                                {
                                    child.Material.Transparency = 0.8;
                                }
                                child.Lines3D.Clear();
                            }
                        }
                        if (target != null)
                        {
                            Color4 lineColor = new Color4(System.Drawing.Color.Black);
                            Color4 crossColor = new Color4(System.Drawing.Color.HotPink);
                            Color4 boxColor = new Color4(System.Drawing.Color.YellowGreen);
                            // Without edge points, each macro element adds its own lines to the
                            // target child in black.
                            if (!drawEdgePoints)
                            {
                                foreach (MacroBaseEle macroElement in superElement.MeshMacroEleList)
                                {
                                    macroElement.GetColorLines(target, lineColor);
                                }
                            }
                            else
                            {
                                if (superElement.MeshRefList != null)
                                {
                                    // Each edge point gets a marker of half-size 0.002: three
                                    // hot-pink lines through the point (two space diagonals of the
                                    // cube and one line along z) and eight yellow-green lines
                                    // tracing the cube's bottom square at z - 0.002 and top square
                                    // at z + 0.002. A point at the origin gives a cube from
                                    // (-0.002, -0.002, -0.002) to (0.002, 0.002, 0.002).
                                    double size =0.002;
                                    foreach (MeshSuperElement meshElement in superElement.MeshRefList)
                                    {
                                        if (meshElement.PointOnEdgeList != null)
                                        {
                                            foreach (Vector3 point in meshElement.PointOnEdgeList)
                                            {
                                                ColoredLine3 line = new ColoredLine3();
                                                line.Color = crossColor;
                                                line.Line.p1 = point - new Vector3(size,size,size);
                                                line.Line.p2 = point + new Vector3(size, size, size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = crossColor;
                                                line.Line.p1 = point - new Vector3(size, -size, size);
                                                line.Line.p2 = point + new Vector3(size, -size, size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = crossColor;
                                                line.Line.p1 = point - new Vector3(0, 0, size);
                                                line.Line.p2 = point + new Vector3(0, 0, size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(-size, -size, -size);
                                                line.Line.p2 = point + new Vector3(size, -size, -size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(size, -size, -size);
                                                line.Line.p2 = point + new Vector3(size, size, -size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(size, size, -size);
                                                line.Line.p2 = point + new Vector3(-size, size, -size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(-size, size, -size);
                                                line.Line.p2 = point + new Vector3(-size, -size, -size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(-size, -size, size);
                                                line.Line.p2 = point + new Vector3(size, -size, size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(size, -size, size);
                                                line.Line.p2 = point + new Vector3(size, size, size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(size, size, size);
                                                line.Line.p2 = point + new Vector3(-size, size, size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                                line = new ColoredLine3();
                                                line.Color = boxColor;
                                                line.Line.p1 = point + new Vector3(-size, size, size);
                                                line.Line.p2 = point + new Vector3(-size, -size, size);
                                                line.ParentNode = target;
                                                target.Lines3D.Add(line);
                                            }
                                        }
                                    }
                                }
                                // Still within the edge-point branch: unless boundFacesOnly is
                                // set, node's children are replaced by the shrunken-face node from
                                // CreateBoundarySurfaceNode, built with the element's own
                                // materials; otherwise each macro element adds black lines for its
                                // boundary faces.
                                if (!boundFacesOnly)
                                {
                                    ISceneNode surfaceNode = CreateBoundarySurfaceNode(superElement, element.VisualizationMaterials);
                                    if (surfaceNode != null)
                                    {
                                        node.RemoveChildren();
                                        node.AddChild(surfaceNode);
                                    }
                                }
                                else
                                {
                                    foreach (MacroBaseEle macroElement in superElement.MeshMacroEleList)
                                    {
                                        macroElement.GetColorLinesOfBoundFaces(boundFacesOnly, target, lineColor);
                                    }
                                }
                            }

                        }
                        return true;
                    }
                }

            }
            return false;
        }

        /// <summary>
        /// Outlines with the same color for fill and lines and material transparency 0.5.
        /// </summary>
        internal static void DrawOutline(BConstructionalElement element, ISceneNode node, System.Drawing.Color color)
        {
            DrawOutline(element,node, color,0.5);
        }

        /// <summary>
        /// Uses the one color for both roles and an edge width of 1.
        /// </summary>
        internal static void DrawOutline(BConstructionalElement element, ISceneNode node, System.Drawing.Color color, double transparency)
        {
            DrawOutline(element, node,color,color,1, transparency);
        }


        /// <summary>
        /// Ensures node has at least one child, then gives every child the requested material
        /// transparency and, only if it has no lines yet, the edges of the solid at its index.
        /// Existing lines are kept, so a repeated call neither duplicates nor recolors edges. An
        /// exception while building one child's edges is ignored and the loop moves on to the next
        /// child.
        /// </summary>
        internal static void DrawOutline(BConstructionalElement element, ISceneNode node, System.Drawing.Color fillColor, System.Drawing.Color lineColor, float width, double transparency)
        {
             
            if (node.ChildCount < 1)
            {
                // The new geometry child has no lines, so the loop below gives it the edges of
                // solid 0 when the element has one.
                ISceneNode geometry = SceneManager.CreateGeometryNode();
                node.AddChild(geometry);
            }
            for (int i = 0; i < node.ChildCount; i++)
            {
                ISceneNode child = node.GetChild(i);
                if (child != null)
                {
                    child.Transparent = false;
                    if (child.Material != null)
                    {
                        child.Material.Transparency = transparency;
                    }
                    if (child.Lines3D.Count < 1)
                    {
                        try
                        {
                            if (i < element.Solids.Count)
                                AddSolidEdges(child, element.Solids[i], lineColor,width,false);
                        }
                        catch
                        {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Unlike the outline methods, drops all existing children and puts the edges of every
        /// solid on one new geometry node, so no filled geometry remains. Nothing is caught here,
        /// so a failure reaches the caller.
        /// </summary>
        internal static void ReplaceWithEdges(BConstructionalElement element, ISceneNode node, System.Drawing.Color color,float width, bool stayOnTop)
        {

           
             node.RemoveChildren();

            ISceneNode geometry = SceneManager.CreateGeometryNode();
            node.AddChild(geometry);

            for (int i = 0; i < element.Solids.Count; i++)
            {
                AddSolidEdges(geometry, element.Solids[i], color, width,stayOnTop);
            }
        }

        /// <summary>
        /// Returns whether the super element should be drawn and, when it should, prepares the
        /// element's first visualization material. Holes are hidden when the detail's
        /// DrawHoleElements is off, and every element is hidden in mode nothing. If the detail from
        /// Repositories.acf() or its properties are null, the result is true and the material is
        /// left as is; an exception also gives true.
        /// </summary>
        internal static bool PrepareMaterial(BConstructionalElement element, SuperElement3DProperties props)
        {

            try
            {
                bool visible = true;
                PsiDetail3DElement detail = Repositories.acf();
                if (detail != null)
                {
                    PsiDetail3DProperties detailProps = detail.DetailProps;
                    if (detailProps != null)
                    {
                        if (props.IsHole)
                        {
                                if (!detail.DetailProps.DrawHoleElements)
                                {
                                    return false;
                                }
                        }
                        eDrawingElementRepresentationMode mode = detailProps.RepMode;
                        if (mode != eDrawingElementRepresentationMode.nothing)
                        {
                            FillProperties fillProps = props.FillProps;
                            IMaterial material = element.VisualizationMaterials[0];
                            // Non-hole elements take their fill color and holes are always blue;
                            // in both cases diffuse intensity 0.9, no specular intensity and no
                            // base texture are set.
                            if (!props.IsHole)
                            {
                                material.BaseColor = new Color4(fillProps.FillColor);
                            }
                            else
                            {
                                material.BaseColor = new Color4(System.Drawing.Color.Blue);
                            }
                            material.DiffuseIntensity = 0.9;
                            material.SpecularIntensity = 0;
                            material.BaseTexture = null;
                        }
                        else
                        {
                            visible = false;
                        }
                    }
                }
                return visible;
            }
            catch
            {
                return true;
            }
        }
        


        /// <summary>
        /// Builds a faceted node from macro mesh elements, one face per surface returned by
        /// GetFaces, with vertex x and y reused as texture coordinates. A scale within 0.0001 of 1
        /// uses mesh coordinates directly; any other scale transforms each element about the center
        /// from CalcCenter. At most 100000 elements are processed, and any exception yields an
        /// empty geometry node.
        /// </summary>
        internal static ISceneNode CreateMacroElementNode(IMaterialList  materials, BaseList<MacroBaseEle> elements, double scale)
        {
            try
            {
                ISceneNode result = SceneManager.CreateGeometryNode();
                if ((materials == null) || (materials.Count <= 0))
                {
                    materials = new Brivelin.CyVisu.Collections.MaterialList();
                    materials.Add(SceneManager.CreateBaseMaterial());
                }
                // Unlike CreateBoundarySurfaceNode, each geometry node gets its own material from
                // the list, but faces still go only into the first node.
                IGeometryNode[] geometryNodes = new IGeometryNode[materials.Count];
                for (int i = 0; i < materials.Count; i++)
                {
                    geometryNodes[i] = SceneManager.CreateGeometryNode();
                    geometryNodes[i].Material = materials[i];
                    geometryNodes[i].SolidMaterialIndex = i;
                }
                IGeometryNode geometry = geometryNodes[0];

                if (Math.Abs(scale - 1) < 0.0001)
                {
                    int count = 0;
                    foreach (MacroBaseEle macroElement in elements)
                    {
                        if (++count > 100000)
                        {
                            break;
                        }
                        // Each element reads coordinates from the macro mesh of its own parent's
                        // detail, so the list need not come from a single detail.
                        MacroMesh mesh = macroElement.parent.ParentDetail.DataMacroMesh;
                        foreach (MacroSolidSurface surface in macroElement.GetFaces())
                        {
                            foreach (int index in surface.indexList)
                            {
                                Vector3 coord = mesh.coords[index].coord;
                                geometry.AddVertex(coord.x, coord.y, coord.z, coord.x, coord.y);
                            }
                            geometry.AddFace();
                        }
                    }
                }
                else
                {
                    MacroSolidSurface[] faces;
                    int count = 0;
                    foreach (MacroBaseEle macroElement in elements)
                    {
                        if (++count > 100000)
                        {
                            break;
                        }
                        MacroMesh mesh = macroElement.parent.ParentDetail.DataMacroMesh;
                        faces = macroElement.GetFaces();
                        Vector3 center = MacroBaseEle.CalcCenter(mesh, faces);
                        // Built once per element from a translation by minus the center, a uniform
                        // scaling by scale and a translation by the center, then applied to every
                        // point of the element's faces.
                        Matrix34 matrix = Matrix34.Translation(-center.x, -center.y, -center.z) * Matrix34.Scaling(scale, scale, scale) * Matrix34.Translation(center.x, center.y, center.z);
                        foreach (MacroSolidSurface surface in faces)
                        {
                            if (count > 1000000)
                            {
                                Poly3 polygon = new Poly3();
                                foreach (int index in surface.indexList)
                                {
                                    polygon.Points.Add(matrix.MultPoint(mesh.coords[index].coord));
                                }
                                Triangle3List triangles = Tesselator.Tesselate(polygon);
                                if (triangles != null)
                                {
                                    foreach (Triangle3 triangle in triangles)
                                    {
                                        geometry.AddVertex(triangle.p1, new Vector2());
                                        geometry.AddVertex(triangle.p2, new Vector2());
                                        geometry.AddVertex(triangle.p3, new Vector2());
                                        geometry.AddFace();
                                    }
                                }
                                geometry.AddPolygon(polygon);
                            }
                            else
                            {
                                // Each point is transformed first, and its transformed x and y
                                // become the texture coordinates.
                                foreach (int index in surface.indexList)
                                {
                                    Vector3 point = matrix.MultPoint(mesh.coords[index].coord);
                                    geometry.AddVertex(point.x, point.y, point.z, point.x, point.y);
                                }
                                geometry.AddFace();
                            }
                        }
                    }
                }
                // Same single-node or group result as in CreateBoundarySurfaceNode.
                if (geometryNodes.Length == 1)
                {
                    result = geometryNodes[0];
                }
                else
                {
                    result = SceneManager.CreateGroupNode();
                    for (int i = 0; i < materials.Count; i++)
                    {
                        if (geometryNodes[i] != null)
                        {
                            result.AddChild(geometryNodes[i]);
                        }
                    }
                }
                return result;
            }
            catch
            {
                return SceneManager.CreateGeometryNode();
            }
        }

        /// <summary>
        /// Builds a faceted node from solids: every contour of every face becomes its own face
        /// after duplicate and unnecessary points are removed, and contours with two or fewer edges
        /// are dropped. Null or empty solids give an empty geometry node. Scale handling and the
        /// 100000 cap follow CreateMacroElementNode, except that each solid is scaled about its
        /// center of mass.
        /// </summary>
        internal static ISceneNode CreateSolidNode(IMaterialList materials, BaseList<Solid> solids, double scale)
        {
            try
            {
                ISceneNode result = SceneManager.CreateGeometryNode();
                if (solids == null)
                {
                    return result;
                }
                if (solids.Count < 1)
                {
                    return result;
                }
                if (result == null)
                {
                    result = SceneManager.CreateGeometryNode();
                }
                if ((materials == null) || (materials.Count <= 0))
                {
                    materials = new Brivelin.CyVisu.Collections.MaterialList();
                    materials.Add(SceneManager.CreateBaseMaterial());
                }
                IGeometryNode[] geometryNodes = new IGeometryNode[materials.Count];
                int i;
                for (i = 0; i < materials.Count; i++)
                {
                    geometryNodes[i] = SceneManager.CreateGeometryNode();
                    geometryNodes[i].Material = materials[i];
                    geometryNodes[i].SolidMaterialIndex = i;
                }
                IGeometryNode geometry = geometryNodes[0];
                if (Math.Abs(scale - 1) < 0.0001)
                {
                    i = 0;

                    foreach (Solid solid in solids)
                    {
                        if (++i > 100000)
                        {
                            break;
                        }
                        foreach (Poly3Ex face in solid.FacesPolys())
                        {
                            
                            foreach (Poly3 contour in face.Contours)
                            {
                                // Cleaning happens before the edge count test, so a contour left
                                // with two or fewer edges after cleaning is skipped instead of
                                // becoming a face.
                                contour.RemoveDuplicates();
                                contour.RemoveUnnecessaryPoints();
                                if (contour.EdgeCount > 2)
                                {
                                    foreach (Vector3 point in contour.Points)
                                    {
                                        // Texture coordinates reuse x and y, as in the other
                                        // builders.
                                        geometry.AddVertex(point.x, point.y, point.z, point.x, point.y);
                                    }
                                    geometry.AddFace();
                                }
                            }
                        }
                    }
                }
                
                else
                {
                    i = 0;
                    foreach (Solid solid in solids)
                    {
                        if (++i > 100000)
                        {
                            break;
                        }
                        Vector3 center = solid.CenterOfMass();
                        // The center of mass is computed per solid, so each solid scales about its
                        // own center.
                        Matrix34 matrix =Matrix34.Translation(-center.x, -center.y, -center.z) *Matrix34.Scaling(scale, scale, scale) *Matrix34.Translation(center.x, center.y, center.z);
                        foreach (Poly3Ex face in solid.FacesPolys())
                        {
                            foreach (Poly3 contour in face.Contours)
                            {
                                contour.RemoveDuplicates();
                                contour.RemoveUnnecessaryPoints();
                                if (contour.EdgeCount > 2)
                                {
                                    foreach (Vector3 point in contour.Points)
                                    {
                                        Vector3 scaled = matrix.MultPoint(point);
                                        geometry.AddVertex(scaled.x, scaled.y, scaled.z, scaled.x, scaled.y);
                                    }
                                    geometry.AddFace();
                                }
                            }
                        }

                    }
                }


                // With one material the geometry node is returned directly; otherwise all geometry
                // nodes go under a new group node.
                if (geometryNodes.Length == 1)
                {
                    result = geometryNodes[0];
                }
                else
                {
                    result = SceneManager.CreateGroupNode();
                    for (int index = 0; index < materials.Count; index++)
                    {
                        if (geometryNodes[index] != null)
                        {
                            result.AddChild(geometryNodes[index]);
                        }
                    }
                }

                return result;
            }
            catch
            {
                return SceneManager.CreateGeometryNode();
            }
        }

        internal static bool TryCreateNode(BConstructionalElement element, SuperElement3DProperties props,ref ISceneNode node)
        {
            

            return false;

        }

        /// <summary>
        /// Scans the document group's objects for the first BView2D whose view belongs to viewMan,
        /// passes that view's ViewFoil to Plot2DElement.ZL and returns the result; views without a
        /// View object are skipped, and the result is null when no view matches.
        /// </summary>
        internal static Plot2DElement FindPlot2DElement(ViewMan2D viewMan)
        {
            Plot2DElement plotElement = null;
            foreach (IIBaseObject baseObject in viewMan.ViewManDoc.DocumentGroup.BaseObjectList)
            {
                if (baseObject is BView2D)
                {
                    BView2D view = baseObject as BView2D;
                    if (view.View != null)
                    {
                        if (view.View.ViewMap.ViewMan.Equals(viewMan))
                        {
                            plotElement = Plot2DElement.ZL(  (view.View.ViewMap as ViewMap2D).ViewFoil);
                            break;
                        }
                    }
                }
            }
            return plotElement;
            
        }
        /// <summary>
        /// Hole super elements are never drawn; all others are.
        /// </summary>
        internal static bool CanDraw(ISuperElement3D superElement, ViewMan2D viewMan)
        {
            if (superElement.SuperProps.IsHole)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns false as soon as a view map has a form that is not visible; null maps and null
        /// forms are skipped, so a view manager with no maps gives true.
        /// </summary>
        internal static bool AllViewFormsVisible(ViewMan2D viewMan)
        {
            foreach (IViewMap viewMap in viewMan)
            {
                if (viewMap != null)
                {
                    if (viewMap.ViewForm != null)
                    {
                        if (!viewMap.ViewForm.Visible)
                        {
                            return false;
                        }
                    }
                }
            }
            return true;

        }

        /// <summary>
        /// Inserts the super element's visible surfaces that belong to viewMan, matched by view
        /// manager GUID, as filled polygons. The mode comes from the plot element of viewMan's view
        /// when there is one, otherwise from the detail. nothingMode reports whether mode nothing
        /// was met for a matching surface; it stays false when the detail is null, when no surface
        /// matches, and in other modes.
        /// </summary>
        internal static void InsertVisibleSurfaces(ISuperElement3D superElement, ViewMan2D viewMan, out bool nothingMode)
        {
            nothingMode = false;
            // An exception ends the loop quietly, and nothingMode keeps the value reached so far.
            try
            {
                // Every inserted polygon gets new default line properties; only the fill comes
                // from the super element's properties.
                LineProperties lineProps = new LineProperties();
                FillProperties fillProps;
                PsiDetail3DElement detail = superElement.ParentDetail;
                if (detail == null)
                {
                    return;
                }
                eDrawingElementRepresentationMode mode =eDrawingElementRepresentationMode.nothing;
                SuperElement3DProperties superProps = superElement.SuperProps;
                PsiDetail3DProperties detailProps = detail.DetailProps;

                // element is null when the super element is not a BConstructionalElement; it is
                // passed to InsertPoly3Ex as the owning object.
                BConstructionalElement element = superElement as BConstructionalElement;

                Plot2DElement plotElement = FindPlot2DElement(viewMan);
                if (plotElement != null)
                {
                    mode = plotElement.Plot2DProps.RepMode;
                }
                else
                {
                    mode = detailProps.RepMode;
                }

                foreach (VisibleSurface surface in superElement.VisibleSurfaces)
                {
                    if (surface != null)
                    {
                        Guid guid = surface.ViewMan2D.ViewManGuid;
                        if (guid.Equals(viewMan.ViewManGuid))
                        {
                            // In mode nothing the break leaves only the switch and reaches the
                            // nothingMode assignment; the other two cases use continue and skip
                            // it. So onlyOutline inserts nothing and leaves nothingMode unchanged,
                            // while every other mode inserts the surface's contours with hit-test,
                            // move and scale behavior.
                            switch (mode)
                            {
                                case eDrawingElementRepresentationMode.nothing:
                                    break;
                                case eDrawingElementRepresentationMode.onlyOutline:
                                    continue;
                                default:
                                    fillProps = superProps.FillProps;
                                    viewMan.InsertPoly3Ex(element, surface.Conturs, lineProps, fillProps, V2DObjectBehaviorFlags.CanBeCheckedByHitTest | V2DObjectBehaviorFlags.CanMove | V2DObjectBehaviorFlags.CanScale);
                                    continue;
                            }
                            nothingMode = true;
                        }
                    }
                }
            }
            catch
            {
            }
        }

    }
}
