/*
 * Draws and edits the frame of a plan child inside a plan: an axis-aligned rectangle spanned by
 * the two corners of a Line2, with line properties for its outline. Drawing asks the owner's
 * composed child view map to render its content into the rectangle's device bounds, then adds
 * black corner handles and gray edges if the owner is the view map's active plan child, or else a
 * frame in the line properties when the owner's DrawFrame is set. Snapping, selection and
 * FrameHitTest work on the same four corners and edges, and FrameHitTest reports which corner
 * handle was hit. V2DObjects and Transformation expose the child's objects and the matrix that
 * maps them into the plan. Serialization stores the line and line properties under fixed keys.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition.Plan;

namespace Torvolio.PlugIns.PlanComposition.PlanChild
{
    /// <summary>
    /// V2D-Objekt eines Plan Childs.
    /// </summary>
    [Serializable()]
    public class V2DPlanChild : V2DObject, IV2DObjectContainer
    {
        /// <summary>
        /// Size in device pixels of the active frame's handles and edge bands; DrawChild and
        /// FrameHitTest both build their rectangles from it, and GetDrawingRect converts it to view
        /// units.
        /// </summary>
        public static readonly int ActiveFrameWidth = 5;


        #region --- Properties ---

        /// <summary>
        /// Builds a new list on each get by concatenating the object lists of every entry in the
        /// child view manager's dictionary; it is empty when the owner is not a BPlanChild or its
        /// ViewMapChild is not a ViewMapComp.
        /// </summary>
        public V2DObjectList V2DObjects
        {
            get
            {
                V2DObjectList v2dObjectList = new V2DObjectList();

                BPlanChild basePlanChild = owner as BPlanChild;

                if (basePlanChild != null)
                {
                    ViewMapComp plan = basePlanChild.ViewMapChild as ViewMapComp;

                    if (plan != null)
                    {
                        foreach (BaseObjectV2DObjectListPair pair in plan.ViewMan2D.ObjectV2DDictionary)
                        {
                            v2dObjectList.AddRange(pair.Value);
                        }
                    }
                }

                return v2dObjectList;
            }
        }

        /// <summary>
        /// Scales uniformly in x and y, then translates to the frame's first corner, so child
        /// coordinates map into the plan; a non-BPlanChild2D owner gets translation only.
        /// </summary>
        public Matrix4 Transformation
        {
            get
            {
                BPlanChild2D planchild = owner as BPlanChild2D;

                if (planchild != null)
                {
                    ViewMapComp plan = planchild.ViewMapChild as ViewMapComp;

                    // Ratio of the plan's view scale to the child's view scale; e.g. plan 100 and
                    // child 50 give 2.
                    double scale =
                        planchild.PlanViewMap.ViewMan2D.Scale / ((ViewMan2D)(planchild.ViewMapChild).ViewMan).Scale;

                    // Unless FixedScale is set, the ratio of the coordinate scales also applies:
                    // with child ScaleX 1 and plan ScaleX 2, the 2 above becomes 1.
                    if (!planchild.FixedScale && plan != null)
                    {
                        scale *= plan.CoordinateTransformation.ScaleX / planchild.PlanViewMap.CoordinateTransformation.ScaleX;
                    }

                    Matrix4 matrix = Matrix4.Scaling(scale, scale, 1.0);

                    // The translation starts at p1, then adds the child's x offset and subtracts
                    // its y offset, each divided by the plan's scale; e.g. p1 (10, 20), offsets
                    // (4, 6) and plan scales 2 give (12, 17).
                    Vector3 trans = new Vector3(line.p1.x, line.p1.y, 0);

                    if (plan != null)
                    {
                        trans.x += plan.CoordinateTransformation.OffsetX / planchild.PlanViewMap.CoordinateTransformation.ScaleX;
                        trans.y -= plan.CoordinateTransformation.OffsetY / planchild.PlanViewMap.CoordinateTransformation.ScaleY;
                    }

                    matrix.PostTranslate(trans);

                    return matrix;
                }

                // With no BPlanChild2D owner, the child's objects are only moved to p1 and keep
                // their size.
                return Matrix4.Translation(line.p1.x, line.p1.y, 0.0);
            }
        }

        #endregion

        
        #region --- Variables ---

        /// <summary>
        /// Two opposite corners of the frame; either corner may be the lower or the left one, since
        /// drawing and hit-testing take the minimum and absolute differences.
        /// </summary>
        protected Line2 line;

        /// <summary>
        /// Outline style; DrawChild draws with a copy of it whose color is replaced, so this
        /// field's color stays unchanged.
        /// </summary>
        protected LineProperties lineProperties;

        #endregion

        
        #region --- Constructors ---

        /// <summary>
        /// Constructs a V2DPlanChild.
        /// </summary>
        /// <param name="line">
        /// The frame geometry.
        /// </param>
        /// <param name="lineProperties">
        /// The line properties.
        /// </param>
        /// <param name="behaviorFlags">
        /// Behavior flags.
        /// </param>
        public V2DPlanChild(Line2 line, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags) :
            base(behaviorFlags)
        {
            // The line is copied, so Transform and ClipBounds, which change it in place, leave the
            // caller's Line2 untouched.
            this.line = new Line2(line);
            this.lineProperties = lineProperties;
        }

        /// <summary>
        /// Constructs a V2DPlanChild.
        /// </summary>
        /// <param name="line">
        /// The frame geometry.
        /// </param>
        /// <param name="lineProperties">
        /// The line properties.
        /// </param>
        /// <param name="behaviorFlags">
        /// Behavior flags.
        /// </param>
        /// <param name="priority">
        /// Priority.
        /// </param>
        public V2DPlanChild(Line2 line, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority) :
            base(behaviorFlags, priority)
        {
            this.line = new Line2(line);
            this.lineProperties = lineProperties;
        }

        /// <summary>
        /// Used by Clone: the corners get their own Line2, while the line properties value is
        /// assigned as it is.
        /// </summary>
        public V2DPlanChild(V2DPlanChild source) :
            base(source)
        {
            line = new Line2(source.line);
            lineProperties = source.lineProperties;
        }

        /// <summary>
        /// Protected de-serializing constructor of a V2DPlanChild.
        /// </summary>
        /// <param name="info">Serialization information.</param>
        /// <param name="context">Streaming context.</param>
        protected V2DPlanChild(SerializationInfo info, StreamingContext context) :
            base(info, context)
        {
            // The keys must match those written in GetObjectData.
            line = (Line2)info.GetValue("Line", typeof(Line2));
            lineProperties = (LineProperties)info.GetValue("LineProperties", typeof(LineProperties));
        }

        /// <summary>
        /// Stores the given line without copying and fixes the behavior to selectable and visible.
        /// </summary>
        private V2DPlanChild(Line2 line, LineProperties lineProperties) :
            base(V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Visible)
        {
            this.line = line;
            this.lineProperties = lineProperties;
        }

        #endregion

        #region --- Methods ---

        /// <summary>
        /// Limits each coordinate of both corners to the range from minVal to maxVal, in place.
        /// </summary>
        public override void ClipBounds(double minVal, double maxVal)
        {
            line.p1.Clamp(minVal, maxVal);
            line.p2.Clamp(minVal, maxVal);
        }

        /// <summary>
        /// Box of the two corners in view units; the view arguments are not used.
        /// </summary>
        public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
        {
            return new V2DBoundingBox(line.GetBBox());
        }

        public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
        {
            V2DBoundingBox drawingRect = GetBoundingBox(viewMan, viewMap);

            // Without a view manager a scale of 50 is used for the line-width margin below.
            double s = viewMan == null ? 50 : viewMan.Scale;

            BPlanChild baseplanChild = owner as BPlanChild;

            // For the active plan child, the margin is the view-unit length of ActiveFrameWidth
            // pixels, taken as the distance between two device points that many pixels apart, so
            // handles drawn outside the rectangle lie inside the redraw area.
            if (baseplanChild != null &&
                baseplanChild.PlanViewMap != null &&
                baseplanChild.PlanViewMap.ActivePlanChild == owner)
            {
                // Rand in Breite des aktiven Rahmens
                Vector2 gfc0 = baseplanChild.PlanViewMap.DCtoViewManC(new Point(0, 0));
                Vector2 gfc1 = baseplanChild.PlanViewMap.DCtoViewManC(new Point(0, ActiveFrameWidth));
                double w = gfc0.GetDistanceTo(gfc1);

                drawingRect.Inflate(w);
            }
            else
            {
                // Otherwise the margin is scale times line width divided by 1000; e.g. scale 50
                // and width 20 grow each side by 1.
                drawingRect.Inflate(s * lineProperties.Width / 1000);
            }

            return drawingRect;
        }

        /// <summary>
        /// Returns the four edges in the order p1, (p1.x, p2.y), p2, (p2.x, p1.y) and back to p1;
        /// null only when the object is neither visible nor drawn selected-only.
        /// </summary>
        public override Line2List GetLines()
        {
            if (!Visible && !DrawSelectedOnly)
                return null;

            Line2List lines = new Line2List();

            lines.Add(new Line2(line.p1, new Vector2(line.p1.x, line.p2.y)));
            lines.Add(new Line2(new Vector2(line.p1.x, line.p2.y), line.p2));
            lines.Add(new Line2(line.p2, new Vector2(line.p2.x, line.p1.y)));
            lines.Add(new Line2(new Vector2(line.p2.x, line.p1.y), line.p1));

            return lines;
        }

        /// <summary>
        /// Works in device pixels: maps the corners through the plan view map, draws the child's
        /// content into the resulting rectangle, then the frame on top; it does nothing unless the
        /// owner is a BPlanChild and the view map a ViewMapPlan.
        /// </summary>
        private void DrawChild(ViewMap2D viewMap, System.Drawing.Graphics graphics, System.Drawing.Color color)
        {
            BPlanChild planChild = owner as BPlanChild;

            if (planChild == null)
                return;

            ViewMapPlan viewMapPlan = viewMap as ViewMapPlan;

            if (viewMapPlan == null)
                return;

            Point p1 = viewMapPlan.ViewManCtoDC(line.p1);
            Point p2 = viewMapPlan.ViewManCtoDC(line.p2);

            // Taking minima and absolute differences gives a valid rectangle in any corner order;
            // e.g. (50, 10) and (20, 40) give origin (20, 10) and size 30 by 30.
            Point p = new Point(Util.Min(p1.X, p2.X), Util.Min(p1.Y, p2.Y));

            Size size = new Size(Math.Abs(p2.X - p1.X), Math.Abs(p2.Y - p1.Y));

            Rectangle rect = new Rectangle(p, size);

            if (planChild.ViewMapChild is ViewMapComp)
            {
                ((ViewMapComp)planChild.ViewMapChild).DrawChild(graphics, rect);
            }

            // The active frame is eight filled areas just outside the rectangle: black squares at
            // the corners and gray bands along the sides. With left 100, top 50 and width 5, the
            // top-left square spans x 96 to 100 and y 46 to 50, and the right-hand pieces start at
            // rect.Right.
            if (planChild == viewMapPlan.ActivePlanChild)
            {
                // Rahmen zeichnen

                //  ****
                //  *  *
                //  *  *
                //  ****

                // oben links:

                Rectangle frameRect = new Rectangle(rect.Left + 1 - ActiveFrameWidth, rect.Top + 1 - ActiveFrameWidth,
                    ActiveFrameWidth, ActiveFrameWidth);

                graphics.FillRectangle(Brushes.Black, frameRect);

                // unten links:

                frameRect = new Rectangle(rect.Left + 1 - ActiveFrameWidth, rect.Bottom,
                    ActiveFrameWidth, ActiveFrameWidth);

                graphics.FillRectangle(Brushes.Black, frameRect);

                // unten rechts:

                frameRect = new Rectangle(rect.Right, rect.Bottom,
                    ActiveFrameWidth, ActiveFrameWidth);

                graphics.FillRectangle(Brushes.Black, frameRect);

                // oben rechts:

                frameRect = new Rectangle(rect.Right, rect.Top + 1 - ActiveFrameWidth,
                    ActiveFrameWidth, ActiveFrameWidth);

                graphics.FillRectangle(Brushes.Black, frameRect);

                // links:

                frameRect = new Rectangle(rect.Left + 1 - ActiveFrameWidth, rect.Top + 1,
                    ActiveFrameWidth, rect.Height - 1);

                graphics.FillRectangle(Brushes.Gray, frameRect);

                // unten:

                frameRect = new Rectangle(rect.Left + 1, rect.Bottom,
                    rect.Width - 1, ActiveFrameWidth);

                graphics.FillRectangle(Brushes.Gray, frameRect);

                // rechts:

                frameRect = new Rectangle(rect.Right, rect.Top + 1,
                    ActiveFrameWidth, rect.Height - 1);

                graphics.FillRectangle(Brushes.Gray, frameRect);

                // oben:

                frameRect = new Rectangle(rect.Left + 1, rect.Top + 1 - ActiveFrameWidth,
                    rect.Width - 1, ActiveFrameWidth);

                graphics.FillRectangle(Brushes.Gray, frameRect);
            }
            else
            {
                // Outside the active state, a frame appears only when the owner's DrawFrame is
                // set, drawn in the color passed in rather than the stored one.
                if (planChild.DrawFrame)
                {
                    LineProperties lineProps = new LineProperties(lineProperties);

                    lineProps.LineColor = color;
                    System.Drawing.Pen pen =
                        viewMap.CreateScaledPen(lineProps, graphics);

                    // No pen means no frame; the pen is disposed after the four sides are drawn.
                    if (pen != null)
                    {
                        graphics.DrawLine(pen, p1.X, p1.Y, p2.X, p1.Y);
                        graphics.DrawLine(pen, p2.X, p1.Y, p2.X, p2.Y);
                        graphics.DrawLine(pen, p2.X, p2.Y, p1.X, p2.Y);
                        graphics.DrawLine(pen, p1.X, p2.Y, p1.X, p1.Y);

                        pen.Dispose();
                    }
                }
            }
        }

        /// <summary>
        /// Returns when not visible or when only the selected state is to be drawn. Selected
        /// replaces the color with the highlight color, and Inactive then pales whatever color is
        /// current, so a selected, inactive frame is a pale highlight.
        /// </summary>
        public override void Draw(ViewMap2D viewMap, System.Drawing.Graphics graphics,
            V2DObjectDrawingFlags drawingFlags)
        {
            if (!Visible || DrawSelectedOnly)
                return;

            System.Drawing.Color color = lineProperties.LineColor;

            if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Selected))
            {
                color = DrawUtil.HighlightColor;
            }

            if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Inactive))
            {
                color = DrawUtil.PaleColorFrom(color);
            }

            DrawChild(viewMap, graphics, color);
        }

        /// <summary>
        /// Draws with the stored line color whenever the object is visible or set to draw
        /// selected-only.
        /// </summary>
        public override void DrawSelected(ViewMap2D viewMap, System.Drawing.Graphics graphics)
        {
            if (!Visible && !DrawSelectedOnly)
                return;

            DrawChild(viewMap, graphics, lineProperties.LineColor);
        }

        /// <summary>
        /// Creates a copy of this V2DPlanChild.
        /// </summary>
        /// <returns>Copy of this V2DPlanChild.</returns>
        public override object Clone()
        {
            return new V2DPlanChild(this);
        }

        /// <summary>
        /// The frame shows its plan child (the owner), which is a document object already: it makes none.
        /// </summary>
        public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
        {
            return null;
        }

        /// <summary>
        /// Snaps to the nearest of the four corners within distance, the limit included. Ties keep
        /// the corner met first, in the order p1, (p1.x, p2.y), p2, (p2.x, p1.y). On a hit,
        /// snapPoint, if given, receives the corner's coordinates.
        /// </summary>
        public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
        {
            bool found = false;
            double minDist = 0, dist;
            Vector2 nearPoint = null;

            Vector2List vertices = new Vector2List(4);

            vertices.Add(new Vector2(line.p1));
            vertices.Add(new Vector2(line.p1.x, line.p2.y));
            vertices.Add(new Vector2(line.p2));
            vertices.Add(new Vector2(line.p2.x, line.p1.y));

            foreach (Vector2 v in vertices)
            {
                dist = point.GetDistanceTo(v);

                // Corners farther than distance are ignored; e.g. with distance 2, a corner 2 away
                // still counts and one 2.1 away does not.
                if (distance >= dist)
                {
                    if (!found)
                    {
                        minDist = dist;
                        nearPoint = v;
                        found = true;
                    }
                    else if (dist < minDist)
                    {
                        minDist = dist;
                        nearPoint = v;
                    }
                }
            }

            if (found)
            {
                if (snapPoint != null)
                {
                    snapPoint.CopyValuesFrom(nearPoint);
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Projects the point onto each edge and keeps the nearest foot within distance that lies
        /// on its segment. Edges shorter than the tiny limit, as when both corners share an x or y,
        /// are skipped. Ties keep the earlier edge because only a strictly smaller distance
        /// replaces it.
        /// </summary>
        public override bool SnapToLine(ViewMap2D viewMap, Vector2 point,
            Line2 snapLine, Vector2 snapPoint, double distance)
        {
            bool found = false;
            double minDist = 0, dist;
            Vector2 nearPoint = null;
            Line2 nearLine = null;

            Line2List bounds = new Line2List(4);

            bounds.Add(new Line2(line.p1, new Vector2(line.p1.x, line.p2.y)));
            bounds.Add(new Line2(new Vector2(line.p1.x, line.p2.y), line.p2));
            bounds.Add(new Line2(line.p2, new Vector2(line.p2.x, line.p1.y)));
            bounds.Add(new Line2(new Vector2(line.p2.x, line.p1.y), line.p1));

            foreach (Line2 line2 in bounds)
            {
                if (!(line2.Length < 1.0000000000000002e-10))
                {
                    Vector2 normalPoint = line2.PerpendicularPoint(point);

                    if (line2.OnLineSegment(normalPoint))
                    {
                        dist = point.GetDistanceTo(normalPoint);

                        if (distance >= dist)
                        {
                            if (!found)
                            {
                                minDist = dist;
                                nearPoint = normalPoint;
                                nearLine = line2;
                                found = true;
                            }
                            else if (minDist > dist)
                            {
                                minDist = dist;
                                nearPoint = normalPoint;
                                nearLine = line2;
                            }
                        }
                    }
                }
            }

            if (found)
            {
                if (snapPoint != null)
                {
                    snapPoint.CopyValuesFrom(nearPoint);
                }

                if (snapLine != null)
                {
                    // The chosen edge is copied into the caller's line, and the foot point into
                    // snapPoint above.
                    nearLine.CopyValuesTo(snapLine);
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Selects only near an edge, never inside the rectangle; on a hit, distance becomes the
        /// actual distance to the foot point, otherwise it is left as passed in.
        /// </summary>
        public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
        {
            Vector2 snapPoint = new Vector2();
            Line2 snapLine = new Line2();
            double snapDist = distance;

            if (SnapToLine(viewMap, point, snapLine, snapPoint, snapDist))
            {
                distance = point.GetDistanceTo(snapPoint);

                return true;
            }

            return false;
        }

        /// <summary>
        /// Rectangle selection never selects this object.
        /// </summary>
        public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
        {
            return false;
        }

        /// <summary>
        /// Tests a device point against the active-frame areas DrawChild paints. Corner squares set
        /// hookID to 1 top-left, 0 bottom-left, 3 bottom-right and 2 top-right. An edge band
        /// returns true with hookID -1, and a miss returns false with -1. With a null view map it
        /// returns false and leaves hookID unchanged.
        /// </summary>
        public bool FrameHitTest(ViewMap2D viewMap, Point point, ref int hookID)
        {
            if (viewMap != null)
            {
                hookID = -1;

                Point p1 = viewMap.ViewManCtoDC(line.p1);
                Point p2 = viewMap.ViewManCtoDC(line.p2);

                Point p = new Point(Util.Min(p1.X, p2.X), Util.Min(p1.Y, p2.Y));
                Size s = new Size(Math.Abs(p2.X - p1.X), Math.Abs(p2.Y - p1.Y));
                Rectangle rect = new Rectangle(p, s);

                Rectangle hitRect;

                // One outer box around all eight areas rejects far points before the single areas
                // are tested.
                hitRect = new Rectangle(
                    rect.Left + 1 - ActiveFrameWidth,
                    rect.Top + 1 - ActiveFrameWidth,
                    rect.Width + 2 * ActiveFrameWidth,
                    rect.Height + 2 * ActiveFrameWidth);

                if (hitRect.Contains(point))
                {
                    // lt:

                    hitRect = new Rectangle(
                        rect.Left + 1 - ActiveFrameWidth,
                        rect.Top + 1 - ActiveFrameWidth,
                        ActiveFrameWidth,
                        ActiveFrameWidth);

                    if (hitRect.Contains(point))
                    {
                        hookID = 1;

                        return true;
                    }

                    // lb:

                    hitRect = new Rectangle(
                        rect.Left + 1 - ActiveFrameWidth,
                        rect.Bottom,
                        ActiveFrameWidth,
                        ActiveFrameWidth);

                    if (hitRect.Contains(point))
                    {
                        hookID = 0;

                        return true;
                    }

                    // rb:

                    hitRect = new Rectangle(
                        rect.Right,
                        rect.Bottom,
                        ActiveFrameWidth,
                        ActiveFrameWidth);

                    if (hitRect.Contains(point))
                    {
                        hookID = 3;

                        return true;
                    }

                    // rt:

                    hitRect = new Rectangle(
                        rect.Right,
                        rect.Top + 1 - ActiveFrameWidth,
                        ActiveFrameWidth,
                        ActiveFrameWidth);

                    if (hitRect.Contains(point))
                    {
                        hookID = 2;

                        return true;
                    }

                    // = links

                    hitRect = new Rectangle(
                        rect.Left + 1 - ActiveFrameWidth,
                        rect.Top + 1,
                        ActiveFrameWidth,
                        rect.Height - 1);

                    // Edge bands return true without setting a hook, so hookID stays -1 and
                    // callers can tell an edge from a corner.
                    if (hitRect.Contains(point))
                    {
                        return true;
                    }

                    // = Buttom

                    hitRect = new Rectangle(
                        rect.Left + 1,
                        rect.Bottom,
                        rect.Width - 1,
                        ActiveFrameWidth);

                    if (hitRect.Contains(point))
                    {
                        return true;
                    }

                    // = rechts

                    hitRect = new Rectangle(
                        rect.Right,
                        rect.Top + 1,
                        ActiveFrameWidth,
                        rect.Height - 1);

                    if (hitRect.Contains(point))
                    {
                        return true;
                    }

                    // = oben

                    hitRect = new Rectangle(
                        rect.Left + 1,
                        rect.Top + 1 - ActiveFrameWidth,
                        rect.Width - 1,
                        ActiveFrameWidth);

                    if (hitRect.Contains(point))
                    {
                        return true;
                    }
                }
            }

            return false;
        }
        
        /// <summary>
        /// Applies a transformation matrix onto this object.
        /// </summary>
        /// <param name="matrix">Transformation matrix.</param>
        public override void Transform(Matrix4 matrix)
        {
            // Only the corners move; the line properties, and so the outline width, do not change.
            line.Transform(matrix);
        }

        #endregion

        #region ---- ISerializable Member ----

        /// <summary>
        /// Serializing this V2DPlanChild.
        /// </summary>
        /// <param name="info">Serialization Information.</param>
        /// <param name="context">Streaming context.</param>
        [System.Security.Permissions.SecurityPermission(
            System.Security.Permissions.SecurityAction.Demand,
            Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The base data is written first, then the two values under the keys the deserializing
            // constructor reads.
            base.GetObjectData(info, context);

            info.AddValue("Line", line);
            info.AddValue("LineProperties", lineProperties);
        }

        #endregion --- ISerializable Member  ---
    }
}
