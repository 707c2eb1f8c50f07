/*
 * Draws a preview of a rotation for the objects held by this cursor. Draw builds a cache of 3D
 * segments once. These are the twelve box edges of each construction element, plus the closed
 * outlines of other objects when drawn in a 2D view. Each frame, Draw rotates the cache about the
 * tool's start point by the tool's angle for the cursor position and projects it to pixels. It
 * then draws the segments with a cross wire, two angle legs and an arc. Draw3D rotates a shared
 * scene group instead, undoing the rotation it applied on its previous call.
 */
namespace Torvolio.CyCore.Cursors {
    using System;
    using System.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyVisu.Public;

    /// <summary>
    /// Cursor for rotation tool
    /// </summary>
    public class CursorRotate : CursorBaseObject {
        /// <summary>
        /// Holds the rotation Draw3D applied last time, stored already negated (-angle), so that
        /// rotating by -lastAngle undoes it. For example, the first call with angle 30 applies -30
        /// and stores -30; the next call with angle 45 first rotates by +30, back to the start,
        /// then by -45. The initial 0 makes the first undo a no-op.
        /// </summary>
        double lastAngle = 0;
        /// <summary>
        /// Pivot of the rotation stored in lastAngle; Draw3D updates it in place after each
        /// rotation so the next undo turns about the same point.
        /// </summary>
        Vector3 lastCenter = new Vector3(0, 0, 0);
        public CursorRotate(Tool tool, BaseObject baseObject, Vector3 refPoint) : base(tool, baseObject, refPoint) {
        }
        public CursorRotate(Tool tool, BaseObjectCollList baseObjects, Vector3 refPoint) : base(tool, baseObjects, refPoint) {
        }
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point) {
            using (Cursor.GdiXorDrawing gdixor = new Cursor.GdiXorDrawing(graphics, this.lineWidth, this.lineColor)) {
                Point pc = viewMap.WCtoDC(point);
                ToolRotate tool = this.tool as ToolRotate;
                if (tool != null) {
                    switch (tool.State) {
                        default:
                            // Without a start point nothing is drawn at all, not even the cross
                            // wire.
                            if (tool.StartPoint == null)
                                return;
                            Vector3 p1 = (Vector3)tool.StartPoint.Clone();
                            double angle = tool.CalculateAngle(point);
                            Matrix4 moveMatrix = new Matrix4();
                            // The rotation is combined with translations by -p1 and +p1 so that it
                            // pivots on the start point instead of the world origin; the sign is
                            // negated to match the angle Draw3D applies.
                            moveMatrix.InitAxisRotated(tool.Axis, -angle);
                            moveMatrix.PreTranslate(p1.Inverted());
                            moveMatrix.PostTranslate(p1);
                            // The cache is filled only while empty, so it keeps the geometry and
                            // the view of the first drawn frame. Later frames only transform the
                            // cached segments.
                            if (this.Lines3D.Count == 0) {
                                foreach (BaseObject bo in baseObjects) {
                                    // A construction element contributes the twelve edges of its
                                    // world bounding box, or nothing if it has no visualization
                                    // node. In views that are not 2D, other objects add nothing.
                                    if (bo is BConstructionalElement) {
                                        ISceneNode node = (bo as BConstructionalElement).GetVisualizationObject();
                                        if (node != null) {
                                            IBounds nodeBounds = node.WorldBounds;
                                            Vector3 min = nodeBounds.BoxMin;
                                            Vector3 max = nodeBounds.BoxMax;
                                            // Four edges of the face at min.z, walked around the
                                            // rectangle.
                                            int il1 = this.Lines3D.Add(new Line3(min.x, min.y, min.z, max.x, min.y, min.z));
                                            int il2 = this.Lines3D.Add(new Line3(max.x, min.y, min.z, max.x, max.y, min.z));
                                            int il3 = this.Lines3D.Add(new Line3(max.x, max.y, min.z, min.x, max.y, min.z));
                                            int il4 = this.Lines3D.Add(new Line3(min.x, max.y, min.z, min.x, min.y, min.z));

                                            // The same four edges on the face at max.z.
                                            int il7 = this.Lines3D.Add(new Line3(min.x, min.y, max.z, max.x, min.y, max.z));
                                            int il8 = this.Lines3D.Add(new Line3(max.x, min.y, max.z, max.x, max.y, max.z));
                                            int il9 = this.Lines3D.Add(new Line3(max.x, max.y, max.z, min.x, max.y, max.z));
                                            int il10 = this.Lines3D.Add(new Line3(min.x, max.y, max.z, min.x, min.y, max.z));

                                            // The four vertical edges joining the two faces at
                                            // each corner.
                                            int il13 = this.Lines3D.Add(new Line3(min.x, min.y, max.z, min.x, min.y, min.z));
                                            int il14 = this.Lines3D.Add(new Line3(max.x, max.y, max.z, max.x, max.y, min.z));
                                            int il15 = this.Lines3D.Add(new Line3(max.x, min.y, max.z, max.x, min.y, min.z));
                                            int il16 = this.Lines3D.Add(new Line3(min.x, max.y, max.z, min.x, max.y, min.z));
                                        }
                                    } else if (viewMap is ViewMap2D) {
                                        Poly2 poly = bo.GetPoly2D((ViewMan2D)viewMap.ViewMan);
                                        // Treats the outline as closed: the last point wraps to
                                        // index 0. With 4 points the edges are 0-1, 1-2, 2-3 and
                                        // 3-0; a single point gives one zero-length segment, and
                                        // an empty outline gives none.
                                        for (int i = 0; i < poly.PointCount; i++) {
                                            int i2 = i + 1;
                                            if (i2 >= poly.PointCount)
                                                i2 = 0;
                                            Vector3 p2 = (viewMap as ViewMap2D).F(poly.Points[i]);
                                            Vector3 p3 = (viewMap as ViewMap2D).F(poly.Points[i2]);
                                            int il = Lines3D.Add(new Line3(p2.x, p2.y, p2.z, p3.x, p3.y, p3.z));
                                        }
                                    }
                                }
                            }// if (Lines3D == 0)
                            // Rebuilt every frame. Pixel segments that coincide after projection,
                            // such as edges of a flattened box or outlines shared by objects, are
                            // kept only once, so each is drawn a single time.
                            LinePixList linesPix = new LinePixList();
                            foreach (Line3 l in Lines3D) {
                                Vector3 p2 = l.p1.Transformed(moveMatrix);
                                Vector3 p3 = l.p2.Transformed(moveMatrix);
                                Point sp = viewMap.WCtoDC(p2);
                                Point ep = viewMap.WCtoDC(p3);
                                LinePix lp = new LinePix(sp.X, sp.Y, ep.X, ep.Y);
                                bool found = false;
                                foreach (LinePix l1 in linesPix) {
                                    found = l1.Equals(lp);
                                    if (found)
                                        break;
                                }
                                if (!found)
                                    linesPix.Add(lp);
                            }
                            foreach (LinePix line in linesPix)
                                gdixor.DrawLine(line.p1, line.p2);
                            // Cross wire of 10 pixels to each side of the cursor.
                            Point p1PointC = new Point(pc.X, pc.Y - 10);
                            Point p2PointC = new Point(pc.X, pc.Y + 10);
                            gdixor.DrawLine(p1PointC, p2PointC);
                            p1PointC.X = pc.X - 10; p1PointC.Y = pc.Y;
                            p2PointC.X = pc.X + 10; p2PointC.Y = pc.Y;
                            gdixor.DrawLine(p1PointC, p2PointC);
                            // Linie vom StartPoint zum Cursorpunkt
                            Point p01PC = viewMap.WCtoDC(p1);
                            gdixor.DrawLine(p01PC, pc);
                            // The radius is the 3D distance from the start point to the cursor
                            // point. It sets the length of the reference leg and the size of the
                            // arc.
                            double radius = p1.GetDistanceTo(point);
                            // Point at the same radius along the tool's base axis; it marks the
                            // zero-angle direction. Its leg and the leg to the cursor enclose the
                            // angle.
                            Point pNull = viewMap.WCtoDC(p1 + tool.BaseAxis * radius);
                            gdixor.DrawLine(pNull, p01PC);
                            // The arc's circle is built from p1's x and y only, at 0.75 of the
                            // radius. A radius of 100 gives an arc of radius 75, inside both legs.
                            Circle2 circ = new Circle2(new Vector2(p1.x, p1.y), radius * 0.75);
                            Vector2 c1 = null, c2 = null;
                            circ.GetCorners(ref c1, ref c2);
                            Point sp1 = viewMap.WCtoDC(new Vector3(c1));
                            Point sp2 = viewMap.WCtoDC(new Vector3(c2));
                            Point a1 = pNull;
                            Point a2 = pc;
                            // The arc is bounded by the circle's corner points and runs between
                            // the directions to the cursor and to the zero-angle point.
                            gdixor.DrawArc(sp1, sp2, a2, a1);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Method to draw the visual cursor object in 3D-mode.
        /// </summary>
        /// <param name="point">Reference point of cursor</param>
        /// <param name="viewMap">Area of view which is to draw</param>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point) {
            // The group node is built only once and kept in visuObject. For each object, the view
            // manager's cursoring node is preferred. Otherwise a clone of the element's
            // visualization node is used, so the rotation below acts on the clone instead of the
            // model's own node.
            if (this.visuObject == null) {
                IGroupNode visuRoot = SceneManager.CreateGroupNode();
                ViewMan3D viewMan = viewMap.ViewMan as ViewMan3D;
                foreach (BaseObject bo in baseObjects) {
                    ISceneNode node = viewMan.GetCursoringObject(bo);
                    if (node != null)
                        visuRoot.AddChild(node);
                    else {
                        BConstructionalElement bconst = bo as BConstructionalElement;
                        if (bconst != null) {
                            node = bconst.GetVisualizationObject();
                            if (node != null) {
                                node = (ISceneNode)((ICloneable)node).Clone();
                                visuRoot.AddChild(node);
                            }
                        }
                    }
                }
                // If no object yielded a node, visuObject stays null and the next call tries to
                // build the group again.
                if (visuRoot.ChildCount > 0)
                    visuObject = visuRoot;
            }
            if (visuObject == null)
                return;
            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D != null) {
                ToolRotate tool = this.tool as ToolRotate;
                if (tool != null) {
                    switch (tool.State) {
                        default:
                            if (tool.StartPoint == null)
                                return;
                            Vector3 p1 = (Vector3)tool.StartPoint.Clone();
                            Vector3 axis = tool.Axis;
                            double angle = tool.CalculateAngle(point);
                            // Undoes the previous frame's rotation before applying the new one, so
                            // rotations do not pile up on the shared group. The undo uses the axis
                            // of the current call.
                            visuObject.TransformControl.Rotate(lastCenter, axis, -lastAngle);
                            visuObject.TransformControl.Rotate(p1, axis, -angle);
                            // The group is handed to the 3D view on every call, after its
                            // transform has been updated.
                            viewMap3D.AddVisuObject(visuObject);
                            lastAngle = -angle;
                            lastCenter.CopyValuesFrom(p1);
                            break;
                    }
                }
            }
        }
    }
}
