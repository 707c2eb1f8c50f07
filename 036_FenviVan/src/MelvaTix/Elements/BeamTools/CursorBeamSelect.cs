/*
 * Draws the selection feedback of a beam-picking cursor, both as 2D polylines through the
 * inherited line helpers and as 3D scene geometry under one group node. Callers fill the public
 * list theObjects through the Add methods with beams, target and transparent beams, triangle-list
 * planes, PlanePN planes, lines, nodes and axis rays, and empty it by type through the Clear
 * methods. On each Draw or Draw3D call, the bits of cursorFlags pick which drawing passes run, and
 * each pass picks its own object type out of the mixed list and ignores the rest. Drawing happens
 * only when Tool is a ToolNestable, and the 3D path wipes its geometry before rebuilding it, so
 * nothing builds up across frames. Beam boxes come from scaling a unit solid to each beam's box
 * size and placing it with the beam's matrix. Adding a transparent beam also removes it from the
 * document's view until ClearTransparentBeams puts it back.
 */
using System;
using System.Collections;
using System.Collections.Generic;
namespace FenviVan.MelvaTix.Elements.BeamTools {
    using static System.Math;
    using System.Drawing;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyVisu.Public;
    using Torvolio.PrilaZo;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CySolid;
    using Beams;
    using Tools;
    using Torvolio.CyNcStruct.Lib3D;
    using Torvolio.CyVisu;
    using Torvolio.CyCore;

    /// <summary>
    /// Klasse fuer den Balken Pick-Cursor (Auswahl an Stabkopf)
    /// </summary>
    public class CursorBeamSelect : Cursor
    {
        /// <summary>
        /// By default only beam boxes are shown. The flags are read with FlagSet.AnyFlagsSet on
        /// every draw, so a change takes effect on the next Draw or Draw3D without any other call.
        /// </summary>
        private CursorBeamSelectFlags cursorFlags_ = CursorBeamSelectFlags.boxed;

        //Darstellungsmodus
        /// <summary>
        /// Darstellungsflags fuer den Cursor
        /// </summary>
        public CursorBeamSelectFlags cursorFlags
        {
            get { return cursorFlags_; }
            set { cursorFlags_ = value; }
        }

        /// <summary>
        /// Each list holds four arrow triangles built once by fillTriUnitBox. The front set lies
        /// between x=0 and x=1 with its tips at x=0, and the back set lies between x=-1 and x=0
        /// with its tips at x=0. Once scaled to 0.25 in x, they become the direction arrows drawn
        /// at the start of reversed beams and at the end of all other beams.
        /// </summary>
        private Triangle3List triUnitBoxFront = null;
        private Triangle3List triUnitBoxBack = null;

        /// <summary>
        /// These are children of the group node visuObject, each with its own material, so plain
        /// boxes, arrows, surfaces, target boxes and transparent boxes get different colours.
        /// Draw3D clears all five before filling them again, which lets the nodes be reused instead
        /// of recreated.
        /// </summary>
        private IGeometryNode visuGrid = null;
        private IGeometryNode visuArrows = null;
        private IGeometryNode visuSurfaceUnderCursor = null;
        private IGeometryNode visuTargetBeams = null;
        private IGeometryNode visuTransparentBeams = null;
        /// <summary>
        /// This solid is the source shape for every box drawing. The constructor makes it a box of
        /// size 1 on each axis, so scaling its faces by a beam's size gives a box of exactly that
        /// size.
        /// </summary>
        private Solid theUnitBox = new Solid();

        /// <summary>
        /// Einheitswuerfel
        /// </summary>
        public Solid TheUnitBox
        {
            // There is a setter only. A replacement solid is used by every later draw and scaled
            // per beam, while the arrow triangles stay as fillTriUnitBox built them.
            set { theUnitBox = value; }
        }

        /// <summary>
        /// These are the beams that AddTransparentBeam removed from the document view.
        /// ClearTransparentBeams puts each one back and empties this list, so the two calls must
        /// stay paired; clearing theObjects alone leaves these beams hidden.
        /// </summary>
        List<TransparentBeam> itsTransparentBeams = new List<TransparentBeam>();

        /// <summary>
        /// Alle Markierten Objekte
        /// </summary>
        public ArrayList theObjects = new ArrayList();

        /// <summary>
        /// Konstruktor fuer die Klasse 
        /// </summary>
        /// <param name="tool">Tool</param>
        public CursorBeamSelect(Tool tool) :
            base(tool)
        {
            // This single group node is handed to the 3D view in Draw3D. All five geometry
            // children and every ColoredLine3 built here hang from it.
            visuObject = SceneManager.CreateGroupNode();
            visuObject.LockDispose = true;
            visuGrid = SceneManager.CreateGeometryNode();
            visuArrows = SceneManager.CreateGeometryNode();
            visuSurfaceUnderCursor = SceneManager.CreateGeometryNode();
            visuTargetBeams = SceneManager.CreateGeometryNode();
            visuTransparentBeams = SceneManager.CreateGeometryNode();

            // Parenting every child to the group puts them under the one node that Draw3D adds to
            // the view each frame.
            visuGrid.Parent = visuObject;
            visuArrows.Parent = visuObject;
            visuSurfaceUnderCursor.Parent = visuObject;
            visuTargetBeams.Parent = visuObject;
            visuTransparentBeams.Parent = visuObject;

            visuGrid.Material = SceneManager.CreateBaseMaterial();
            visuArrows.Material = SceneManager.CreateBaseMaterial();
            visuTargetBeams.Material = SceneManager.CreateBaseMaterial();
            visuTransparentBeams.Material = SceneManager.CreateBaseMaterial();

            // Colours are RGB fractions: plain boxes red, arrows blue, target boxes blue and
            // transparent boxes white. The 0.75 transparency makes the box fills translucent,
            // while the arrow faces keep the default.
            visuGrid.Material.BaseColor = new Color4(1, 0, 0);
            visuGrid.Material.Transparency = 0.75;
            visuArrows.Material.BaseColor = new Color4(0, 0, 1);
            visuTargetBeams.Material.BaseColor = new Color4(0, 0, 1);
            visuTargetBeams.Material.Transparency = 0.75;
            visuTransparentBeams.Material.BaseColor = new Color4(1, 1, 1);
            visuTransparentBeams.Material.Transparency = 0.75;

            // This opaque green node is shared by the surface under the cursor and the hip bird
            // mouth symbol, which both write faces into it.
            visuSurfaceUnderCursor.Material.BaseColor = new Color4(0, 1, 0);
            visuSurfaceUnderCursor.Material.Transparency = 0;

            // The size must be 1 on each axis, because every box drawing scales this solid
            // directly by the beam's size and the shifts assume unscaled extents of 1.
            theUnitBox.Box(new Vector3(1, 1, 1));
            fillTriUnitBox();

            // If the tool already holds a beam-select cursor and has a document, that cursor's
            // transparent beams go back into the document view and leave its list. Otherwise beams
            // it had hidden would stay hidden after the cursor is replaced.
            if (tool.Cursor != null && tool.Cursor is CursorBeamSelect && tool.Document != null)
                ((CursorBeamSelect)tool.Cursor).ClearTransparentBeams(tool.Document);
        }

        void fillTriUnitBox()
        {
            // Both arrow lists are rebuilt from fixed coordinates. Each front triangle has its tip
            // at the middle of an x=0 edge and its base along the matching x=1 edge, one on each
            // of the faces z=1, y=0, z=0 and y=1. The back set mirrors this with its base at x=-1,
            // so once placed, front arrows point toward local x=0 and back arrows point toward +x.
            triUnitBoxFront = new Triangle3List();
            triUnitBoxBack = new Triangle3List();

            triUnitBoxFront.Add(new Triangle3(new Vector3(0, 0.5, 1), new Vector3(1, 0, 1), new Vector3(1, 1, 1)));
            triUnitBoxFront.Add(new Triangle3(new Vector3(0, 0, 0.5), new Vector3(1, 0, 0), new Vector3(1, 0, 1)));
            triUnitBoxFront.Add(new Triangle3(new Vector3(0, 0.5, 0), new Vector3(1, 1, 0), new Vector3(1, 0, 0)));
            triUnitBoxFront.Add(new Triangle3(new Vector3(0, 1, 0.5), new Vector3(1, 1, 1), new Vector3(1, 1, 0)));

            triUnitBoxBack.Add(new Triangle3(new Vector3(-1, 1, 1), new Vector3(-1, 0, 1), new Vector3(0, 0.5, 1)));
            triUnitBoxBack.Add(new Triangle3(new Vector3(-1, 0, 1), new Vector3(-1, 0, 0), new Vector3(0, 0, 0.5)));
            triUnitBoxBack.Add(new Triangle3(new Vector3(-1, 0, 0), new Vector3(-1, 1, 0), new Vector3(0, 0.5, 0)));
            triUnitBoxBack.Add(new Triangle3(new Vector3(-1, 1, 0), new Vector3(-1, 1, 1), new Vector3(0, 1, 0.5)));
        }

        /// <summary>Zeichnung in Grafik-Fenster</summary>
        /// <param name="graphics">GDI+-Zeichenflaeche</param>
        /// <param name="viewMap">View-Info</param>
        /// <param name="point">Cursor-Position</param>
        /// <remarks>Wird (ueber Callback-Event des Views) durch Tool aufgerufen</remarks>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            // The inherited 2D line buffer is emptied first, so each call draws only the current
            // contents of theObjects.
            Lines3DClear();

            // For tools that are not ToolNestable, only the base drawing below runs.
            if (Tool is ToolNestable)
            {
                lineWidth = 2;
                // In this 2D path the boxed flag enables both the beam outlines and the Line3
                // objects; Draw3D draws lines under the line flag instead. DrawBeams and DrawLines
                // both set lineColor to red.
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.boxed))
                    DrawBeams();
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.boxed))
                    DrawLines();
                // DrawPlanes sets no colour, so plane outlines take whatever lineColor the pass
                // before left. If boxed is off, that can be the blue or red set during the
                // previous call.
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.plane))
                    DrawPlanes();
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.systemAxis))
                    DrawSystemAxis();
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.systemNodes))
                    DrawSystemNodes();
            }

            // The base drawing runs for every tool type, after the passes above have filled the
            // line buffer.
            base.Draw(graphics, viewMap, new Vector3());
        }

        private void DrawPlanes()
        {
            // Objects that are not a Triangle3List become null here, and DrawTriangleList2D
            // ignores them. An exception ends the loop and is logged under the name DrawPlane2D.
            try
            {
                foreach (object o in theObjects)
                {
                    Triangle3List triList = o as Triangle3List;
                    DrawTriangleList2D(triList);
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawPlane2D", exc, LoggingType.Error);
            }
        }

        private void DrawTriangleList2D(Triangle3List triList)
        {
            // Each kept triangle becomes a three-point polyline in the current lineColor. An
            // exception partway through leaves the lines added before it in the buffer.
            try
            {
                if (triList != null)
                {
                    foreach (Triangle3 tri in triList)
                    {
                        // A vector at the origin marks an unset corner, but only p1 and p2 are
                        // compared with it; p2 equal to p3 marks a degenerate triangle. For
                        // example, (0,0,0),(1,0,0),(1,1,0) is skipped because p1 is at the origin,
                        // while (1,0,0),(1,1,0),(0,0,0) is drawn.
                        Vector3 noPoint = new Vector3(0, 0, 0);

                        if (tri.p1 != noPoint && tri.p2 != noPoint && tri.p2 != tri.p3)
                        {
                            Poly3 poly = new Poly3();
                            poly.Points.Add(tri.p1);
                            poly.Points.Add(tri.p2);
                            poly.Points.Add(tri.p3);
                            Lines3DAddPoly(poly);
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawTriangleList2D", exc, LoggingType.Error);
            }
        }

        private void DrawSystemAxis()
        {
            // For every RayXYZ, the ray is drawn as a line in blue. When the ray's Tag is a beam,
            // the beam's box cross-section is also drawn, stretched along the ray. The unit-box
            // face polygons are fetched lazily, once per call, on the first ray that carries a
            // beam.
            Poly3ExList polys = null;

            lineColor = Color.Blue;
            foreach (object o in theObjects)
            {
                RayXYZ ray = o as RayXYZ;
                if (ray != null)
                {
                    AECNcNodeElement beam = ray.Tag as AECNcNodeElement;
                    if (beam != null)
                    {
                        if (polys == null)
                            polys = (theUnitBox.Clone() as Solid).FacesPolys();

                        bool reversed = false;
                        Matrix34 mtx = null;
                        Vector3 size = null;

                        // If box parameters cannot be found for a beam, the whole method ends, so
                        // later rays in the list are not drawn in this call. beam.Bough.Tag is
                        // passed as the node, as in every box drawing in this class.
                        if (!beam.GetBoxParameter(out mtx, out size, beam.Bough.Tag as Vector3, ref reversed))
                            return;

                        // lambda is the ray parameter that GetLambdaPlumb returns for the beam
                        // matrix origin. The box length is replaced by the ray length, while the
                        // cross-section keeps the beam's size.y and size.z; size is changed in
                        // place.
                        double lambda = RayXYZ.GetLambdaPlumb(ray, mtx.Origin);
                        size.x = ray.Dir.Length;

                        // The y and z shifts are in scaled units, half the cross-section, and the
                        // x shift of -lambda moves the box start along the ray. For example, a ray
                        // 2 long and a beam 0.1 by 0.2 give a 2 by 0.1 by 0.2 box, shifted by
                        // -lambda, -0.05 and -0.1 before mtx places it.
                        Matrix34 mt = Matrix34.Scaling(size.x, size.y, size.z) *
                                        Matrix34.Translation(-lambda, -0.5 * size.y, -0.5 * size.z) *
                                        mtx;
                        foreach (Poly3Ex poly3Ex in polys)
                        {
                            foreach (Poly3 poly in poly3Ex.Contours)
                            {
                                Poly3 newPoly = new Poly3();

                                foreach (Vector3 pt in poly.Points)
                                    newPoly.Points.Add(mt.MultPoint(pt));

                                Lines3DAddPoly(newPoly);
                            }
                        }
                    }
                    // The ray itself is drawn even when its Tag carries no beam.
                    Lines3DAddLine(new Line3(ray.Org, ray.End));
                }
            }
        }

        private void DrawSystemNodes()
        {
            // Each Vector3 in the list gets a four-point polyline running from the corner at node
            // minus 0.05 to the corner at node plus 0.05, spanning 0.1 on each axis. For example,
            // node (1,2,3) gives (0.95,1.95,2.95), (1.05,1.95,2.95), (1.05,2.05,3.05) and
            // (0.95,2.05,3.05).
            double size = 0.05;

            lineColor = Color.Red;
            foreach (object o in theObjects)
            {
                Vector3 node = o as Vector3;
                if (node != null)
                {
                    Poly3 poly = new Poly3();
                    poly.Points.Add(new Vector3(node.x - size, node.y - size, node.z - size));
                    poly.Points.Add(new Vector3(node.x + size, node.y - size, node.z - size));
                    poly.Points.Add(new Vector3(node.x + size, node.y + size, node.z + size));
                    poly.Points.Add(new Vector3(node.x - size, node.y + size, node.z + size));
                    Lines3DAddPoly(poly);
                }
            }
        }

        private void DrawLines()
        {
            // Every Line3 in the list is added in red; other object types are ignored.
            lineColor = Color.Red;
            foreach (object o in theObjects)
            {
                Line3 line = o as Line3;
                if (line != null)
                    Lines3DAddLine(line);
            }
        }

        private void DrawBoxesPlane(AECNcNodeElement beam, Poly3ExList polys, bool targetBeam)
        {
            // This draws the 2D outline of one beam's box, plus an optional arrow and node plane.
            // Unlike DrawBoxes3D, the box gets no padding and starts at local x=0. If box
            // parameters are not found, nothing is drawn for this beam and the caller moves on.
            bool reversed = false;
            Matrix34 mtx = null;
            Vector3 size = null;

            if (!beam.GetBoxParameter(out mtx, out size, beam.Bough.Tag as Vector3, ref reversed))
                return;

            // For example, a beam 3 by 0.1 by 0.2 is scaled to that size and shifted by 0, -0.05
            // and -0.1, so its cross-section is centred on the local x axis before mtx places it.
            Matrix34 mt = Matrix34.Scaling(size.x, size.y, size.z) *
                            Matrix34.Translation(0, -0.5 * size.y, -0.5 * size.z) *
                            mtx;

            // Target beams and other beams are outlined the same way here: each contour of every
            // unit-box face is mapped through mt and added as a polyline in the lineColor set by
            // DrawBeams.
            if (targetBeam)
            {
                foreach (Poly3Ex poly3Ex in polys)
                {
                    foreach (Poly3 poly in poly3Ex.Contours)
                    {
                        Poly3 newPoly = new Poly3();

                        foreach (Vector3 pt in poly.Points)
                            newPoly.Points.Add(mt.MultPoint(pt));

                        Lines3DAddPoly(newPoly);
                    }
                }
            }
            else
            {
                foreach (Poly3Ex poly3Ex in polys)
                {
                    foreach (Poly3 poly in poly3Ex.Contours)
                    {
                        Poly3 newPoly = new Poly3();

                        foreach (Vector3 pt in poly.Points)
                            newPoly.Points.Add(mt.MultPoint(pt));

                        Lines3DAddPoly(newPoly);
                    }
                }
            }

            // The arrow is 0.25 long along the beam's local x axis. Its cross-section is 0.01
            // larger than the box, so its faces lie just outside the box faces and are not hidden
            // by them.
            if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.boxArrow))
            {
                double epsilon = 0.01;
                Vector3 arrowSize = null;

                // A reversed beam gets the front arrow, spanning local x from 0 to 0.25 with its
                // tip at 0. Any other beam gets the back arrow with its tip at size.x minus 0.02;
                // for a beam 3 long, the arrow spans 2.73 to 2.98.
                if (reversed)
                {
                    arrowSize = new Vector3(size.x, size.y + epsilon, size.z + epsilon);
                    // The 2D reversed arrow is centred on the beam axis, as in DrawBoxes3D.
                    mt = Matrix34.Scaling(0.25, arrowSize.y, arrowSize.z) *
                            Matrix34.Translation(0, -0.5 * arrowSize.y, -0.5 * arrowSize.z) *
                            mtx;

                    // Each arrow triangle is transformed corner by corner and added as a
                    // three-point polyline.
                    foreach (Triangle3 tri in triUnitBoxFront)
                    {
                        Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));

                        Poly3 poly = new Poly3();
                        poly.Points.Add(triB.p1);
                        poly.Points.Add(triB.p2);
                        poly.Points.Add(triB.p3);
                        Lines3DAddPoly(poly);
                    }
                }
                else
                {
                    arrowSize = new Vector3(size.x, size.y + epsilon, size.z + epsilon);
                    mt = Matrix34.Scaling(0.25, arrowSize.y, arrowSize.z) *
                            Matrix34.Translation(size.x - 0.02, -0.5 * arrowSize.y, -0.5 * arrowSize.z) *
                            mtx;

                    foreach (Triangle3 tri in triUnitBoxBack)
                    {
                        Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));

                        Poly3 poly = new Poly3();
                        poly.Points.Add(triB.p1);
                        poly.Points.Add(triB.p2);
                        poly.Points.Add(triB.p3);
                        Lines3DAddPoly(poly);
                    }
                }
            }


            // The plane is found through a chain: Bough.Tag as a node, the node's Tag as a
            // PlanePN, and that plane's Point.Tag as a triangle list. A missing link anywhere in
            // the chain draws nothing.
            if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.boxPlane))
            {
                Vector3 node = beam.Bough.Tag as Vector3;
                if (node != null)
                {
                    PlanePN pn = node.Tag as PlanePN;
                    if (pn != null)
                    {
                        Triangle3List triList = pn.Point.Tag as Triangle3List;
                        DrawTriangleList2D(triList);
                    }
                }
            }
        }

        private void DrawBeams()
        {
            // The unit-box face polygons are extracted once per call from a clone, and then reused
            // for every beam.
            lineColor = Color.Red;
            Poly3ExList polys = (theUnitBox.Clone() as Solid).FacesPolys();
            foreach (object o in theObjects)
            {
                AECNcNodeElement beam = null;
                TargetBeam targetBeam = null;
                TransparentBeam transparentBeam = null;

                // Plain beams are drawn directly, and TargetBeam and TransparentBeam wrappers are
                // unwrapped to their beam. Any other object type is skipped, so planes, lines,
                // nodes and rays in the same list do not reach DrawBoxesPlane.
                if (o is AECNcNodeElement)
                {
                    beam = o as AECNcNodeElement;
                }
                else if (o is TargetBeam)
                {
                    targetBeam = o as TargetBeam;
                    if (targetBeam != null)
                        beam = targetBeam.beam;
                }
                else if (o is TransparentBeam)
                {
                    transparentBeam = o as TransparentBeam;
                    if (transparentBeam != null)
                        beam = transparentBeam.beam;
                }
                else
                    continue;

                // A wrapper whose beam is null is skipped. Only target beams pass true as the
                // third argument.
                if (beam != null)
                    DrawBoxesPlane(beam, polys, targetBeam != null);
            }
        }

        /// <summary>
        /// Zeichnung im Grafik-Fenster
        /// </summary>
        /// <param name="viewMap">ViewMap3D-Datenstruktur, di Transformationen fuer 3D enthaelt</param>
        /// <param name="point">Cursor-Punkt in WCS</param>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            // Without a ViewMap3D or a group node, the method returns before clearing anything, so
            // the previous frame's geometry is left untouched.
            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D == null) return;

            if (visuObject == null) return;

            // Alte Geometrie zuruecksetzen
            visuObject.Lines3D.Clear();
            // The lines and all five child nodes are cleared before any pass runs. Without this,
            // each call would add a second copy of every box and arrow.
            visuGrid.ClearGeometry();
            visuArrows.ClearGeometry();
            visuSurfaceUnderCursor.ClearGeometry();
            visuTargetBeams.ClearGeometry();
            visuTransparentBeams.ClearGeometry();

            // Neue Geometrie hinzufuegen (Voller Parameter)
            ToolNestable toolN = Tool as ToolNestable;
            // For tools that are not ToolNestable, the emptied group node is still added below.
            if (toolN != null)
            {
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.boxed))
                    DrawBoxes3D(toolN);
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.line))
                    DrawLine3D();
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.plane))
                {
                    DrawPlane3D();
                    // Corner markers on planes are drawn only while the tool reports IsCursor.
                    if (toolN.IsCursor)
                        DrawPlaneLineOnPlane();
                }
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.systemAxis))
                    DrawSystemAxis3D();
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.systemNodes))
                    DrawSystemNodes3D();

                // The hip bird mouth faces go into visuSurfaceUnderCursor before the surface pass
                // runs. If the surface pass fails, it clears that node, which removes these faces
                // as well.
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.hipBirdMouthFree))
                    DrawHipBirdMouthSymbol3D();

                // The surface under the cursor is drawn only when IsPlaneExsisting returns false
                // for the cursor point.
                if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.surfaceUnderCursor))
                    if (!toolN.IsPlaneExsisting(point))
                        DrawSurfaceUnderCursor3D(toolN, point);
            }

            // The group node is added on every call, whether or not any pass drew something.
            viewMap3D.AddVisuObject(visuObject);
        }

        private void DrawSurfaceUnderCursor3D(ToolNestable toolN, Vector3 point)
        {
            // The triangles come from CursorMulti3D.SurfaceUnderCursor; a null result draws
            // nothing. As in every AddVertex call in this class, the second argument is the
            // point's own x and y.
            try
            {
                Triangle3List tris = CursorMulti3D.SurfaceUnderCursor(toolN, point);

                if (tris == null)
                    return;

                foreach (Triangle3 tri in tris)
                {
                    visuSurfaceUnderCursor.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                    visuSurfaceUnderCursor.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                    visuSurfaceUnderCursor.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                    visuSurfaceUnderCursor.AddFace();
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawSurfaceUnderCursor3D", exc, LoggingType.Error);
                // Clearing the node on failure leaves no partial surface, but it also removes
                // anything DrawHipBirdMouthSymbol3D put there earlier in the same frame.
                visuSurfaceUnderCursor.ClearGeometry();
            }
        }

        private void DrawSystemAxis3D()
        {
            // This is the filled 3D counterpart of DrawSystemAxis. For each ray with a beam in its
            // Tag, it adds tessellated box faces to visuGrid and white edges, and it adds a red
            // line for every ray.
            try
            {
                Poly3ExList polys = null;
                Triangle3List tris = null;

                lineColor = Color.Blue;
                foreach (object o in theObjects)
                {
                    RayXYZ ray = o as RayXYZ;
                    if (ray != null)
                    {
                        AECNcNodeElement beam = ray.Tag as AECNcNodeElement;
                        if (beam != null)
                        {
                            // The unit box is tessellated only once per call, on the first ray
                            // that carries a beam. Faces whose tessellation returns null
                            // contribute no triangles.
                            if (polys == null)
                            {
                                polys = (theUnitBox.Clone() as Solid).FacesPolys();
                                tris = new Triangle3List();

                                foreach (Poly3Ex poly3Ex in polys)
                                {
                                    Triangle3List tris2 = Tesselator.Tesselate(poly3Ex);
                                    if (tris2 != null)
                                        tris.AddRange(tris2);
                                }
                            }

                            bool reversed = false;
                            Matrix34 mtx = null;
                            Vector3 size = null;

                            // As in the 2D version, a beam without box parameters ends the whole
                            // method. Boxes and lines already added for earlier rays stay, and
                            // later rays are not drawn.
                            if (!beam.GetBoxParameter(out mtx, out size, beam.Bough.Tag as Vector3, ref reversed))
                                return;

                            // The box is stretched to the ray length and shifted back by lambda
                            // along x; the same derivation is used in DrawSystemAxis.
                            double lambda = RayXYZ.GetLambdaPlumb(ray, mtx.Origin);
                            size.x = ray.Dir.Length;

                            Matrix34 mt = Matrix34.Scaling(size.x, size.y, size.z) *
                                            Matrix34.Translation(-lambda, -0.5 * size.y, -0.5 * size.z) *
                                            mtx;
                            foreach (Triangle3 tri in tris)
                            {
                                Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));
                                visuGrid.AddVertex(triB.p1, new Vector2(triB.p1.x, triB.p1.y));
                                visuGrid.AddVertex(triB.p2, new Vector2(triB.p2.x, triB.p2.y));
                                visuGrid.AddVertex(triB.p3, new Vector2(triB.p3.x, triB.p3.y));
                                visuGrid.AddFace();
                            }

                            // The edge lines carry their own white Color4. The blue lineColor
                            // field set above does not apply to these ColoredLine3 objects.
                            Color4 lineColor = new Color4(1, 1, 1);
                            foreach (Poly3Ex poly3Ex in polys)
                            {
                                foreach (Poly3 poly in poly3Ex.Contours)
                                {
                                    // Segments join consecutive contour points, so a contour of n
                                    // points gives n-1 segments. No segment is added from the last
                                    // point back to the first unless the contour repeats its first
                                    // point.
                                    for (int i = 0; i < poly.Points.Count - 1; i++)
                                    {
                                        ColoredLine3 line = new ColoredLine3();
                                        line.Line.p1.CopyValuesFrom(mt.MultPoint(poly.Points[i]));
                                        line.Line.p2.CopyValuesFrom(mt.MultPoint(poly.Points[i + 1]));
                                        line.Color = lineColor;
                                        line.Endless = false;
                                        line.ParentNode = visuObject;

                                        visuObject.Lines3D.Add(line);
                                    }
                                }
                            }
                        }
                        // The ray line is added for every RayXYZ, including rays whose Tag is not
                        // a beam.
                        ColoredLine3 lineNormal = new ColoredLine3();
                        lineNormal.Color = new Color4(255, 0, 0);
                        lineNormal.Line.p1.CopyValuesFrom(ray.Org);
                        lineNormal.Line.p2.CopyValuesFrom(ray.End);
                        lineNormal.Endless = false;
                        lineNormal.ParentNode = visuObject;
                        visuObject.Lines3D.Add(lineNormal);
                    }
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawSystemAxis3D", exc, LoggingType.Error);
            }
        }

        private void DrawSystemNodes3D()
        {
            // Only the first Vector3 in the list gets a red cross, because the method returns
            // right after drawing it; the 2D DrawSystemNodes marks every node.
            foreach (object o in theObjects)
            {
                Vector3 node = o as Vector3;
                if (node != null)
                {
                    DrawMarker(node, new Color4(1, 0, 0));
                    return;
                }
            }
        }

        private List<PlanePN> towHipBirdMouthPlanes()
        {
            // Collects PlanePN objects in list order and stops as soon as it has three. Any
            // further planes are ignored, and fewer than three gives a shorter list.
            List<PlanePN> pns = new List<PlanePN>();

            foreach (object o in theObjects)
            {
                PlanePN pn1 = o as PlanePN;
                if (pn1 != null)
                {
                    pns.Add(pn1);
                    if (pns.Count > 2)
                        return pns;
                }
            }

            return pns;
        }

        private void DrawHipBirdMouthSymbol3D()
        {
            try
            {
                List<PlanePN> pns = towHipBirdMouthPlanes();

                // The symbol needs three planes; with fewer, nothing is drawn.
                if (pns.Count < 3)
                    return;

                PlanePN pn1 = pns[0];
                PlanePN pn2 = pns[1];
                PlanePN pn3 = pns[2];

                // line1 lies in both pn1 and pn2, and line2 in both pn2 and pn3. org is where
                // line1 meets pn3, the corner shared by all three planes.
                RayXYZ line1 = RayXYZ.GetInterRay(pn1, pn2);
                RayXYZ line2 = RayXYZ.GetInterRay(pn2, pn3);

                Vector3 org = line1.InterSection(pn3);

                // The directions are normalised, so the 0.1 factors below give legs exactly 0.1
                // long.
                Vector3 dir12 = Vector3.Normalize(line1.Dir);
                Vector3 dir23 = Vector3.Normalize(line2.Dir);

                // Bringt die 2 Richtungsvektoren in die selbe Richtung
                if (Vector3.DotProduct(dir12, pn3.Normal) > 0)
                    dir12 *= -1;
                // Each leg is flipped if it points toward the normal side of the plane it does not
                // lie in: dir12 is tested against pn3, and dir23 against pn1.
                if (Vector3.DotProduct(dir23, pn1.Normal) > 0)
                    dir23 *= -1;

                // Kreuzprodukt
                Vector3 dir13 = Vector3.CrossProduct(dir12, dir23);
                // dir13 is perpendicular to both legs and is flipped by the same rule against pn2.
                if (Vector3.DotProduct(dir13, pn2.Normal) > 0)
                    dir13 *= -1;

                // Ref-Punk fuer Kreuzprodukt
                Vector3 org12 = org + dir12 * 0.1;
                Vector3 org23 = org + dir23 * 0.1;
                Vector3 org13 = org + dir13 * 0.1;

                // The three triangles meet at org and form a small corner symbol. The middle one,
                // org, org12, org23, lies in pn2, because both intersection lines lie in that
                // plane.
                Triangle3List tris = new Triangle3List();

                tris.Add(new Triangle3(org, org13, org12));
                tris.Add(new Triangle3(org, org12, org23));
                tris.Add(new Triangle3(org, org23, org13));

                foreach (Triangle3 tri in tris)
                {
                    // Each triangle is moved along its own normal scaled by 0.002, so its face is
                    // drawn slightly off the plane it sits on. The corners are changed in place on
                    // the triangles just built.
                    Vector3 normal = tri.Normal * 0.002;

                    tri.p1 += normal;
                    tri.p2 += normal;
                    tri.p3 += normal;

                    visuSurfaceUnderCursor.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                    visuSurfaceUnderCursor.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                    visuSurfaceUnderCursor.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                    visuSurfaceUnderCursor.AddFace();

                    // The three edges p1-p2, p2-p3 and p3-p1 close each triangle as green outline
                    // lines.
                    for (int i = 0; i < 3; i++)
                    {
                        ColoredLine3 line = new ColoredLine3();
                        if (i == 0)
                        {
                            line.Line.p1.CopyValuesFrom(tri.p1);
                            line.Line.p2.CopyValuesFrom(tri.p2);
                        }
                        if (i == 1)
                        {
                            line.Line.p1.CopyValuesFrom(tri.p2);
                            line.Line.p2.CopyValuesFrom(tri.p3);
                        }
                        if (i == 2)
                        {
                            line.Line.p1.CopyValuesFrom(tri.p3);
                            line.Line.p2.CopyValuesFrom(tri.p1);
                        }

                        line.Color = new Color4(0, 255, 0);
                        line.Endless = false;
                        line.ParentNode = visuObject;

                        visuObject.Lines3D.Add(line);
                    }
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawHipBirdMouthSymbol3D", exc, LoggingType.Error);
            }
        }

        private void DrawLine3D()
        {
            // Only the first Line3 in the list is drawn. Without the cross flag the loop breaks
            // after it; with the flag, both end points get red crosses and the method returns.
            foreach (object o in theObjects)
            {
                Line3 line = o as Line3;
                if (line != null)
                {
                    ColoredLine3 drawLine = new ColoredLine3();

                    drawLine.Color = new Color4(255, 0, 0);
                    drawLine.Line.p1.CopyValuesFrom(line.p1);
                    drawLine.Line.p2.CopyValuesFrom(line.p2);
                    drawLine.Endless = false;
                    drawLine.ParentNode = visuObject;

                    visuObject.Lines3D.Add(drawLine);

                    if (!FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.cross))
                        break;

                    DrawMarker(line.p1, new Color4(1, 0, 0));
                    DrawMarker(line.p2, new Color4(1, 0, 0));
                    return;
                }
            }
        }

        private void DrawVector3D(Vector3 p1, Vector3 p2)
        {
            // Adds a single red segment from p1 to p2 under the group node.
            ColoredLine3 drawLine = new ColoredLine3();

            drawLine.Color = new Color4(255, 0, 0);
            drawLine.Line.p1.CopyValuesFrom(p1);
            drawLine.Line.p2.CopyValuesFrom(p2);
            drawLine.Endless = false;
            drawLine.ParentNode = visuObject;

            visuObject.Lines3D.Add(drawLine);
        }

        private void DrawBoxes3D(ToolNestable toolN)
        {
            // Builds every beam box as filled, tessellated unit-box faces plus white edges, with
            // the unit box tessellated once per call. Target beams go to visuTargetBeams,
            // transparent beams to visuTransparentBeams and plain beams to visuGrid. An exception
            // is logged and stops the remaining objects, but geometry already added stays.
            try
            {
                Poly3ExList polys1 = (theUnitBox.Clone() as Solid).FacesPolys();
                Triangle3List tris = new Triangle3List();

                foreach (Poly3Ex poly3Ex in polys1)
                {
                    Triangle3List tris1 = Tesselator.Tesselate(poly3Ex);
                    if (tris1 != null)
                        tris.AddRange(tris1);
                }

                Matrix34 mtx = null;
                Vector3 size = null;
                bool reversed = false;

                // epsilon pads all three box sizes. The x shift of -0.5 times epsilon splits the
                // extra length, so the box overhangs each beam end by half of it.
                double epsilon = 0.02;

                foreach (object o in theObjects)
                {
                    epsilon = 0.02;
                    AECNcNodeElement beam = null;
                    TargetBeam targetBeam = null;
                    TransparentBeam transparenBeam = null;

                    if (o is AECNcNodeElement)
                    {
                        beam = o as AECNcNodeElement;
                    }
                    else if (o is TargetBeam)
                    {
                        targetBeam = o as TargetBeam;
                        if (targetBeam != null)
                            beam = targetBeam.beam;
                    }
                    else if (o is TransparentBeam)
                    {
                        transparenBeam = o as TransparentBeam;
                        if (transparenBeam != null)
                        {
                            beam = transparenBeam.beam;
                            // Transparent boxes are drawn at their true size with no padding. Note
                            // that epsilon is reset for every object in this loop, so beams and
                            // target beams after a transparent beam are still padded.
                            epsilon = 0;
                        }

                    }
                    else
                        continue;

                    // A beam without box parameters is skipped, and the loop goes on to the next
                    // object, unlike the system axis passes.
                    if (beam != null)
                        if (beam.GetBoxParameter(out mtx, out size, beam.Bough.Tag as Vector3, ref reversed))
                    {
                        // size comes from GetBoxParameter and is padded in place. Every later step
                        // for this beam uses the padded values.
                        size.x += epsilon;
                        size.y += epsilon;
                        size.z += epsilon;

                        // For example, a beam 4 by 0.1 by 0.2 with epsilon 0.02 becomes a 4.02 by
                        // 0.12 by 0.22 box, shifted by -0.01, -0.06 and -0.11 before mtx places
                        // it.
                        Matrix34 mt = Matrix34.Scaling(size.x, size.y, size.z) *
                                        Matrix34.Translation(-0.5 * epsilon, -0.5 * size.y, -0.5 * size.z) *
                                        mtx;

                        if (targetBeam != null)
                        {
                            foreach (Triangle3 tri in tris)
                            {
                                Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));
                                visuTargetBeams.AddVertex(triB.p1, new Vector2(triB.p1.x, triB.p1.y));
                                visuTargetBeams.AddVertex(triB.p2, new Vector2(triB.p2.x, triB.p2.y));
                                visuTargetBeams.AddVertex(triB.p3, new Vector2(triB.p3.x, triB.p3.y));
                                visuTargetBeams.AddFace();
                            }
                        }
                        else if (transparenBeam != null)
                        {
                            foreach (Triangle3 tri in tris)
                            {
                                Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));
                                visuTransparentBeams.AddVertex(triB.p1, new Vector2(triB.p1.x, triB.p1.y));
                                visuTransparentBeams.AddVertex(triB.p2, new Vector2(triB.p2.x, triB.p2.y));
                                visuTransparentBeams.AddVertex(triB.p3, new Vector2(triB.p3.x, triB.p3.y));
                                visuTransparentBeams.AddFace();
                            }
                        }
                        else
                        {
                            foreach (Triangle3 tri in tris)
                            {
                                Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));
                                visuGrid.AddVertex(triB.p1, new Vector2(triB.p1.x, triB.p1.y));
                                visuGrid.AddVertex(triB.p2, new Vector2(triB.p2.x, triB.p2.y));
                                visuGrid.AddVertex(triB.p3, new Vector2(triB.p3.x, triB.p3.y));
                                visuGrid.AddFace();
                            }
                        }

                        // Every box gets white edge lines, whatever its type. Segments join
                        // consecutive contour points, as in DrawSystemAxis3D.
                        Color4 color = new Color4(1, 1, 1);
                        foreach (Poly3Ex poly3Ex in polys1)
                        {
                            foreach (Poly3 poly in poly3Ex.Contours)
                            {
                                for (int i = 0; i < poly.Points.Count - 1; i++)
                                {
                                    ColoredLine3 line = new ColoredLine3();
                                    line.Line.p1.CopyValuesFrom(mt.MultPoint(poly.Points[i]));
                                    line.Line.p2.CopyValuesFrom(mt.MultPoint(poly.Points[i + 1]));
                                    line.Color = color;
                                    line.Endless = false;
                                    line.ParentNode = visuObject;

                                    visuObject.Lines3D.Add(line);
                                }
                            }
                        }

                        // In 3D the arrows are filled faces on visuArrows, 0.25 long and 0.01
                        // larger in cross-section than the padded box.
                        if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.boxArrow))
                        {
                            // A reversed beam gets the front arrow at its start, spanning local x
                            // from 0 to 0.25 with its tip at 0.
                            if (reversed)
                            {
                                double tmpEpsilon = 0.01;
                                Vector3 arrowSize = new Vector3(size.x, size.y + tmpEpsilon, size.z + tmpEpsilon);

                                mt = Matrix34.Scaling(0.25, arrowSize.y, arrowSize.z) *
                                        Matrix34.Translation(0, -0.5 * arrowSize.y, -0.5 * arrowSize.z) *
                                        mtx;

                                foreach (Triangle3 tri in triUnitBoxFront)
                                {
                                    Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));
                                    visuArrows.AddVertex(triB.p1, new Vector2(triB.p1.x, triB.p1.y));
                                    visuArrows.AddVertex(triB.p2, new Vector2(triB.p2.x, triB.p2.y));
                                    visuArrows.AddVertex(triB.p3, new Vector2(triB.p3.x, triB.p3.y));
                                    visuArrows.AddFace();
                                }
                            }
                            else
                            {
                                // The shift is size.x minus epsilon, and size.x already includes
                                // epsilon, so the tip lands at the unpadded beam length. For
                                // example, a beam 4 long is padded to 4.02, and its arrow spans
                                // 3.75 to 4.00; for a transparent beam epsilon is 0, so the tip is
                                // at 4 as well.
                                double tmpEpsilon = 0.01;
                                Vector3 arrowSize = new Vector3(size.x, size.y + tmpEpsilon, size.z + tmpEpsilon);

                                mt = Matrix34.Scaling(0.25, arrowSize.y, arrowSize.z) *
                                        Matrix34.Translation(size.x - epsilon, -0.5 * arrowSize.y, -0.5 * arrowSize.z) *
                                        mtx;

                                foreach (Triangle3 tri in triUnitBoxBack)
                                {
                                    Triangle3 triB = new Triangle3(mt.MultPoint(tri.p1), mt.MultPoint(tri.p2), mt.MultPoint(tri.p3));
                                    visuArrows.AddVertex(triB.p1, new Vector2(triB.p1.x, triB.p1.y));
                                    visuArrows.AddVertex(triB.p2, new Vector2(triB.p2.x, triB.p2.y));
                                    visuArrows.AddVertex(triB.p3, new Vector2(triB.p3.x, triB.p3.y));
                                    visuArrows.AddFace();
                                }
                            }
                        }

                        // The plane is found through the same Tag chain as in DrawBoxesPlane, but
                        // here it is drawn filled through DrawTriangleList3D.
                        if (FlagSet.AnyFlagsSet(cursorFlags_, CursorBeamSelectFlags.boxPlane))
                        {
                            Vector3 node = beam.Bough.Tag as Vector3;
                            if (node != null)
                            {
                                PlanePN pn = node.Tag as PlanePN;
                                if (pn != null)
                                {
                                    Triangle3List triList = pn.Point.Tag as Triangle3List;
                                    DrawTriangleList3D(triList);
                                }
                            }
                        }
                    }

                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawBeams3D", exc, LoggingType.Error);
            }
        }

        private void DrawTriangleList3D(Triangle3List triList)
        {
            // Uses the same skip rule as DrawTriangleList2D. Each kept triangle is added twice,
            // the second time with p1 and p3 swapped, which reverses the winding so the face
            // exists facing both ways.
            try
            {
                if (triList != null)
                {
                    foreach (Triangle3 tri in triList)
                    {
                        Vector3 noPoint = new Vector3(0, 0, 0);

                        if (tri.p1 != noPoint && tri.p2 != noPoint && tri.p2 != tri.p3)
                        {
                            // Flache Seite, die angezeigt wird
                            visuArrows.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                            visuArrows.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                            visuArrows.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                            visuArrows.AddFace();

                            // Flache Seite, die verdeckt liegt
                            Triangle3 tri2 = tri.Clone() as Triangle3;
                            Vector3 tmp = tri2.p1;
                            tri2.p1 = tri2.p3;
                            tri2.p3 = tmp;
                            visuArrows.AddVertex(tri2.p1, new Vector2(tri2.p1.x, tri2.p1.y));
                            visuArrows.AddVertex(tri2.p2, new Vector2(tri2.p2.x, tri2.p2.y));
                            visuArrows.AddVertex(tri2.p3, new Vector2(tri2.p3.x, tri2.p3.y));
                            visuArrows.AddFace();
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawTriangleList3D", exc, LoggingType.Error);
                // On failure all of visuArrows is cleared, including arrows and planes that
                // earlier passes added in the same Draw3D.
                visuArrows.ClearGeometry();
            }
        }

        private void DrawPlane3D()
        {
            // Objects that are not a Triangle3List become null here and are ignored. A failure
            // outside DrawTriangleList3D also clears visuArrows.
            try
            {
                foreach (object o in theObjects)
                {
                    Triangle3List triList = o as Triangle3List;
                    DrawTriangleList3D(triList);
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, "DrawPlane3D", exc, LoggingType.Error);
                visuArrows.ClearGeometry();
            }
        }

        private void DrawMarker(Vector3 p, Color4 color)
        {
            // Draws a cross of three axis-aligned segments, each 0.2 long and centred on p. For
            // example, p=(1,2,3) gives x from 0.9 to 1.1, y from 1.9 to 2.1 and z from 2.9 to 3.1.
            // A null point draws nothing.
            if (p == (Vector3)null) return;

            ColoredLine3 drawLine = new ColoredLine3();

            drawLine.Color = color;
            drawLine.Line.p1.CopyValuesFrom(p);
            drawLine.Line.p1.x -= 0.1;
            drawLine.Line.p2.CopyValuesFrom(p);
            drawLine.Line.p2.x += 0.1;
            drawLine.Endless = false;
            drawLine.ParentNode = visuObject;
            visuObject.Lines3D.Add(drawLine);

            drawLine = new ColoredLine3();
            drawLine.Color = color;
            drawLine.Line.p1.CopyValuesFrom(p);
            drawLine.Line.p1.y -= 0.1;
            drawLine.Line.p2.CopyValuesFrom(p);
            drawLine.Line.p2.y += 0.1;
            drawLine.Endless = false;
            drawLine.ParentNode = visuObject;
            visuObject.Lines3D.Add(drawLine);

            drawLine = new ColoredLine3();
            drawLine.Color = color;
            drawLine.Line.p1.CopyValuesFrom(p);
            drawLine.Line.p1.z -= 0.1;
            drawLine.Line.p2.CopyValuesFrom(p);
            drawLine.Line.p2.z += 0.1;
            drawLine.Endless = false;
            drawLine.ParentNode = visuObject;
            visuObject.Lines3D.Add(drawLine);
        }

        private void DrawPlaneLineOnPlane()
        {
            // In every Triangle3List, each triangle whose Tag is null gets a red cross at every
            // corner that is not at the origin; triangles with a Tag get no markers.
            foreach (Object obj in theObjects)
            {
                Triangle3List triList = obj as Triangle3List;
                if (triList != null)
                    foreach (Triangle3 tri in triList)
                    {
                        if (tri.Tag == null)
                        {
                            Vector3 noPointCoord = new Vector3(0, 0, 0);
                            if (tri.p1 != noPointCoord)
                                DrawMarker(tri.p1, new Color4(1, 0, 0));
                            if (tri.p2 != noPointCoord)
                                DrawMarker(tri.p2, new Color4(1, 0, 0));
                            if (tri.p3 != noPointCoord)
                                DrawMarker(tri.p3, new Color4(1, 0, 0));
                        }
                    }
            }
        }

        /// <summary>
        /// Loesche alle Objekte
        /// </summary>
        public void ClearObjects()
        {
            // This empties the list but leaves itsTransparentBeams as it is. Beams hidden by
            // AddTransparentBeam stay hidden until ClearTransparentBeams runs, and that call still
            // puts them back after this one.
            theObjects.Clear();
        }

        private void ClearDerivedClassOf(Type type)
        {
            // Matches are collected first and removed afterwards, because removing from an
            // ArrayList during its foreach would throw. An entry matches when its runtime type is
            // the given type or derives from it. Entries must be non-null, since GetType is called
            // on each one.
            ArrayList tmp = new ArrayList();
            foreach (object o in theObjects)
            {
                Type typeO = o.GetType();
                if (typeO == type || typeO.IsSubclassOf(type))
                    tmp.Add(o);
            }

            // Every occurrence was collected, so an object that was added twice is removed twice
            // and none of its copies remain.
            foreach (object o in tmp)
                theObjects.Remove(o);
        }

        /// <summary>
        /// Loesche alle Zielbalken
        /// </summary>
        public void ClearTargetBeams()
        {
            // Only the list entries are removed; target beams have no view state to restore.
            ClearDerivedClassOf(typeof(TargetBeam));
        }

        /// <summary>
        /// Loesche alle transparente Balken
        /// </summary>
        public void ClearTransparentBeams(Document doc)
        {
            // The list entries are removed first, then each tracked beam is put back into the
            // view, and then the tracking list is emptied, so a second call puts nothing back. doc
            // must be non-null whenever beams are tracked.
            ClearDerivedClassOf(typeof(TransparentBeam));
            foreach (TransparentBeam b in itsTransparentBeams)
                doc.ViewManInsert(b.beam, false);
            itsTransparentBeams.Clear();
        }

        /// <summary>
        /// Loesche alle Balken
        /// </summary>
        public void ClearBeams()
        {
            ClearDerivedClassOf(typeof(AECNcNodeElement));
        }

        /// <summary>
        /// Loesche alle Ebenen
        /// </summary>
        public void ClearPlanes()
        {
            ClearDerivedClassOf(typeof(Triangle3List));
        }

        /// <summary>
        /// Loesche alle PlanePNs
        /// </summary>
        public void ClearPlanePNs()
        {
            ClearDerivedClassOf(typeof(PlanePN));
        }

        /// <summary>
        /// Loesche alle Linien
        /// </summary>
        public void ClearLines()
        {
            ClearDerivedClassOf(typeof(Line3));
        }

        /// <summary>
        /// Loesche alle Systemachsen
        /// </summary>
        public void ClearSystemAxis()
        {
            ClearDerivedClassOf(typeof(RayXYZ));
        }

        /// <summary>
        /// Loesche alle Knoten
        /// </summary>
        public void ClearSystemNodes()
        {
            // This removes every Vector3 entry, so all system nodes go at once, along with any
            // other entry whose type is Vector3 or derived from it.
            ClearDerivedClassOf(typeof(Vector3));
        }

        /// <summary>
        /// Fuege den Balken zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="beam">Balken, der hinzugefuegt werd</param>
        public void AddBeam(AECNcNodeElement beam)
        {
            // Adding the same beam twice draws its box twice.
            theObjects.Add(beam);
        }

        /// <summary>
        /// Fuege den Zielbalken zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="tBeam">Zielbalke, der hinzugefuegt werd</param>
        public void AddTargetBeam(TargetBeam tBeam)
        {
            // Target beams are drawn in blue in 3D, and in red outline like other beams in 2D.
            theObjects.Add(tBeam);
        }

        /// <summary>
        /// Fuege den transparenten Balken zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="tBeam">Transparenter Zielbalken, der hinzugefuegt werd</param>
        public void AddTransparentBeam(Document doc, TransparentBeam tBeam)
        {
            // The beam goes into the list, is removed from the document view and is tracked for
            // ClearTransparentBeams. Adding the same wrapper twice tracks it twice, so it is
            // inserted into the view twice when cleared.
            theObjects.Add(tBeam);
            doc.ViewManRemove(tBeam.beam, false);
            itsTransparentBeams.Add(tBeam);
        }

        /// <summary>
        /// Fuege die Ebene zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="triList">Ebene, die hinzugefuegt werd</param>
        public void AddPlane(Triangle3List triList)
        {
            // Planes are drawn only while the plane flag is set, and their corners are marked in
            // 3D when the tool reports IsCursor.
            theObjects.Add(triList);
        }

        /// <summary>
        /// Fuege die Ebene (PlanePN) zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="pl1">Ebene, die hinzugefuegt werd</param>
        public void AddHipBirdMouthPlane(PlanePN pl1)
        {
            // Only the first three PlanePN entries in list order are used for the hip bird mouth
            // symbol.
            theObjects.Add(pl1);
        }

        /// <summary>
        /// Fuege die Linie zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="line">Linie, die hinzugefuegt werd</param>
        public void AddLine(Line3 line)
        {
            // In 3D only the first Line3 in the list is drawn, while the 2D pass draws them all.
            theObjects.Add(line);
        }

        /// <summary>
        /// Fuege den Systemknoten zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="node">Systemknoten, der hinzugefuegt werd</param>
        public void AddSystemNode(Vector3 node)
        {
            // The 2D pass marks every node, while the 3D pass marks only the first.
            theObjects.Add(node);
        }

        /// <summary>
        /// Fuege die Systemachse zu den markierten Objekte hinzu
        /// </summary>
        /// <param name="axis">Systemachse, die hinzugefuegt werd</param>
        public void AddSystemAxis(RayXYZ axis)
        {
            // An axis is drawn with a box only when its Tag is a beam; otherwise it appears as a
            // line alone.
            theObjects.Add(axis);
        }
    }
}
