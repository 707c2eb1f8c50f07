/*
 * Draws the live cursor preview for a TorvolioTool3dUniversal in both 2D and 3D views; the flag
 * field chooses which preview pieces appear. On the 2D path, Draw clears the inherited line
 * buffer, Draw2DPrimitives adds outlines for each set flag through Lines3DAddLine and
 * Lines3DAddPoly, and base.Draw then runs. On the 3D path, Draw3D clears the group node's Lines3D
 * and the three coloured geometry nodes, Draw3DPrimitives refills them, and the group is handed to
 * the 3D view map. Bar previews scale and place a six-quad unit-cube template; marker geometry
 * comes from the nested _mWDef. Snap-radius helpers turn a pixel radius into world points through
 * view rays.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Brivelin.CyCore;
using Brivelin.CyCore.Tools;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.HiddenLine;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.PrilaZo;
using Brivelin.CySolid;
using Brivelin.AECPlus.Elements.Roof;

namespace DortaRo.Common.Tools
{
    /// <summary>
    /// Both draw paths need the attached tool to be a TorvolioTool3dUniversal. For any other tool
    /// they return before adding anything, so this cursor shows nothing.
    /// </summary>
    public class Cursor3dUniversal : Brivelin.CyCore.Cursors.Cursor
    {
        #region Fields
        /// <summary>
        /// Flag set that picks the preview pieces. Several flags can be set at once, and the
        /// dispatchers test each one on its own in a fixed order. The default shows only the
        /// surface under the cursor. CursorFlags replaces the whole value.
        /// </summary>
        private Cursor3dUniversalFlags fa = Cursor3dUniversalFlags.surfaceUnderCursor;
        /// <summary>
        /// Marker shapes are built once here, in local unit coordinates. Each draw transforms them
        /// again through a matrix, so this instance never changes after construction.
        /// </summary>
        private _mWDef mWDef = new _mWDef();
        #endregion

        #region Fields for solids
        /// <summary>
        /// Solid preview meshes: red gets bar bodies and filled polygons, yellow gets bar-end arrow
        /// boxes, green gets surfaces under the cursor. Draw3D clears all three before every
        /// rebuild, so geometry added here lasts only one frame.
        /// </summary>
        protected readonly IGeometryNode nodeRed;
        protected readonly IGeometryNode nodeYellow;
        protected readonly IGeometryNode nodeGreen;
        #endregion

        /// <summary>
        /// Builds the scene graph once per cursor: a group node plus three geometry children, each
        /// with its own base material. Because the three nodes are parented to visuObject, Draw3D
        /// only has to pass the group to the view map.
        /// </summary>
        public Cursor3dUniversal(Tool tool)
            : base(tool)
        {
            visuObject = SceneManager.CreateGroupNode();
            visuObject.LockDispose = true;

            nodeRed = SceneManager.CreateGeometryNode();
            nodeYellow = SceneManager.CreateGeometryNode();
            nodeGreen = SceneManager.CreateGeometryNode();

            nodeRed.Parent = visuObject;
            nodeYellow.Parent = visuObject;
            nodeGreen.Parent = visuObject;

            nodeRed.Material = SceneManager.CreateBaseMaterial();
            nodeYellow.Material = SceneManager.CreateBaseMaterial();
            nodeGreen.Material = SceneManager.CreateBaseMaterial();

            // Red and green are half transparent so the model under them stays visible. Yellow
            // keeps the material's default transparency, which makes the arrow boxes stand out
            // against the translucent red bar.
            nodeRed.Material.BaseColor = new Color4(1, 0, 0);
            nodeRed.Material.Transparency = 0.5;

            nodeYellow.Material.BaseColor = new Color4(1, 1, 0);
            nodeGreen.Material.BaseColor = new Color4(0, 1, 0);

            nodeGreen.Material.Transparency = 0.5;
        }

        public void SetUnitBox(Solid s)
        {

        }

        #region 2D Stuff
        /// <summary>
        /// Turns a segment into a Line3 and adds it to the inherited 2D line buffer, which Draw
        /// clears at the start of every 2D frame.
        /// </summary>
        protected void DrawLine2D(Vector3 point1, Vector3 point2)
        {
            Lines3DAddLine(new Line3(point1, point2));
        }
        /// <summary>
        /// Draws an X through the point at z = 0 using two diagonals, each spanning 2*size on both
        /// axes. For point (5,5) and size 1 this gives (4,4)-(6,6) and (6,4)-(4,6). The point's z
        /// is dropped.
        /// </summary>
        protected void DrawCrosswire2D(Vector3 point, double size)
        {
            DrawLine2D(new Vector3(point.x - size, point.y - size, 0), new Vector3(point.x + size, point.y + size, 0));
            DrawLine2D(new Vector3(point.x + size, point.y - size, 0), new Vector3(point.x - size, point.y + size, 0));
        }
        #endregion

        #region Draw geo bar
        /// <summary>
        /// Needs at least one placed tool point or a preset axis list, otherwise it draws nothing.
        /// The rubber band always runs from the tool's P1 to its TargetPoint, not to the point
        /// argument.
        /// </summary>
        void DrawGeoBars2D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            if (currTool.Count > 0 || currTool.AxisList.Count > 0)
            {
                // These inherited fields style every line added after this, so they are set before
                // the first Lines3DAddLine call.
                lineColor = currTool.CursorLineColor;
                lineWidth = currTool.CursorLineWidth;

                Line3 line = null;
                if (!FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.noRubberBand))
                {
                    line = new Line3();
                    line.p1.CopyValuesFrom(currTool.P1);
                    line.p2.CopyValuesFrom(currTool.TargetPoint);
                    Lines3DAddLine(line);
                }

                // With no preset axes, a temporary one-element list from P1 to TargetPoint is
                // built, so the list overload handles the live bar and the preset bars the same
                // way.
                if (currTool.AxisList.Count < 1)
                {
                    Line3List axislist = new Line3List();
                    axislist.Add(new Line3(currTool.P1, currTool.TargetPoint));
                    DrawGeoBars2D(currTool, axislist);
                }
                else
                {
                    DrawGeoBars2D(currTool, currTool.AxisList);
                }
            }
        }
        #endregion

        #region Draw current roof surface

        /// <summary>
        /// Draws the current roof surface as a closed outline. j wraps to 0 on the last vertex.
        /// With 4 points the edges are 0-1, 1-2, 2-3 and 3-0; a single point gives one zero-length
        /// segment.
        /// </summary>
        void DrawCurrRoofSurface2D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            if (currTool.CurrRoofSurface != null)
            {
                lineColor = currTool.CursorLineColor;
                lineWidth = currTool.CursorLineWidth;

                for (int i = 0; i < currTool.CurrRoofSurface.PointCount; i++)
                {
                    // j starts at 0 and changes only when a next vertex exists. That is what links
                    // the last vertex back to the first.
                    int j = 0;
                    if (i + 1 < currTool.CurrRoofSurface.PointCount)
                    {
                        j = i + 1;
                    }

                    Line3 line = new Line3();
                    line.p1.CopyValuesFrom(currTool.CurrRoofSurface.Points[i]);
                    line.p2.CopyValuesFrom(currTool.CurrRoofSurface.Points[j]);
                    Lines3DAddLine(line);
                }
            }
        }
        #endregion

        #region Draw roof under cursor
        /// <summary>
        /// Outlines every roof surface under the same roof shape as the current surface, not just
        /// the current one. Nothing is drawn unless the surface's Tag is a BaseRoofSurface with a
        /// BaseRoofShape parent.
        /// </summary>
        void DrawRoofUnderCursor2D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            if (currTool.CurrRoofSurface != null)
            {
                lineColor = currTool.CursorLineColor;
                lineWidth = currTool.CursorLineWidth;

                BaseRoofSurface sr = currTool.CurrRoofSurface.Tag as BaseRoofSurface;
                if (sr != null)
                {

                    BaseRoofShape roofShape = sr.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                    if (roofShape != null)
                    {

                        // BaseDormerShape is passed as the third FindChildren argument here. The
                        // 3D variant, DrawCurrRoofSurface3D, calls FindChildren without it.
                        foreach (BaseRoofSurface roofsurface in roofShape.FindChildren(typeof(BaseRoofSurface), true, typeof(BaseDormerShape)))
                        {
                            if (roofsurface.RoofSurface != null)
                            {
                                for (int i = 0; i < roofsurface.RoofSurface.PointCount; i++)
                                {
                                    // Same wrap-around as in DrawCurrRoofSurface2D: the last
                                    // vertex pairs with vertex 0, so each surface outline is
                                    // closed.
                                    int j = 0;
                                    if (i + 1 < roofsurface.RoofSurface.PointCount)
                                    {
                                        j = i + 1;
                                    }

                                    Line3 line = new Line3();
                                    line.p1.CopyValuesFrom(roofsurface.RoofSurface.Points[i]);
                                    line.p2.CopyValuesFrom(roofsurface.RoofSurface.Points[j]);
                                    Lines3DAddLine(line);
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion

        #region Reference plane

        /// <summary>
        /// Draws the reference edge, the perpendicular from P3 to it, the perpendicular from the
        /// target to it, and a connector at P3's distance. Every point is lifted 0.001 along the
        /// plane normal. Only the Line3 part of each ColoredLine3 is passed to Lines3DAddLine.
        /// </summary>
        void DrawReferenceplane2D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            try
            {
                if (currTool.Referenceplane != null)
                {
                    ColoredLine3 line = new ColoredLine3();

                    // A small lift along the normal, added to every endpoint below, so the preview
                    // lines sit just above the plane's surface.
                    Vector3 normalOffset = currTool.Referenceplane.Normal * 0.001;

                    if (currTool.RefEdge.Length > 0.001)
                    {
                        line = new ColoredLine3();
                        line.Color = new Color4(1.0, 0, 0);

                        line.Line.p1.CopyValuesFrom(currTool.RefEdge.p1 + normalOffset);
                        line.Line.p2.CopyValuesFrom(currTool.RefEdge.p2 + normalOffset);
                        line.Endless = false;
                        line.ParentNode = visuObject;
                        Lines3DAddLine(line.Line);
                    }

                    // Returns early if PerpendicularPoint gives null, or if P3 is within 0.001 of
                    // its result. In both cases the target lines below are skipped as well.
                    Vector3 p3Plumb = TorvolioTool3dUniversal.PerpendicularPoint(currTool.RefEdge.p1, currTool.RefEdge.p2, currTool.P3);
                    if (p3Plumb == null)
                    {
                        return;
                    }

                    if (p3Plumb.GetDistanceTo(currTool.P3) < 0.001)
                    {
                        return;
                    }

                    line = new ColoredLine3();
                    line.Color = new Color4(1.0, 0, 0);
                    line.Line.p1.CopyValuesFrom(p3Plumb + normalOffset);
                    line.Line.p2.CopyValuesFrom(currTool.P3 + normalOffset);
                    line.Endless = false;
                    line.ParentNode = visuObject;
                    Lines3DAddLine(line.Line);

                    Vector3 targetPointPlumb = TorvolioTool3dUniversal.PerpendicularPoint(currTool.RefEdge.p1, currTool.RefEdge.p2, currTool.TargetPoint);
                    if (targetPointPlumb == null)
                    {
                        return;
                    }

                    // Carries P3's offset from the edge over to the target's foot point. If the
                    // edge runs from (0,0,0) to (10,0,0), P3 = (2,3,0) and the target = (7,1,0),
                    // the feet are (2,0,0) and (7,0,0), so p3Target = (7,3,0).
                    Vector3 p3Target = targetPointPlumb + (currTool.P3 - p3Plumb);


                    if (targetPointPlumb.GetDistanceTo(currTool.TargetPoint) > 0.001)
                    {
                        line = new ColoredLine3();
                        line.Color = new Color4(1.0, 0, 0);
                        line.Line.p1.CopyValuesFrom(targetPointPlumb + normalOffset);
                        line.Line.p2.CopyValuesFrom(currTool.TargetPoint + normalOffset);
                        line.Endless = false;
                        line.ParentNode = visuObject;
                        Lines3DAddLine(line.Line);
                    }

                    // The final segment joins p3Target to P3, giving a line parallel to the edge
                    // at P3's distance; in the example, (7,3,0) to (2,3,0). It is skipped when the
                    // two points are within 0.001 of each other.
                    if (p3Target.GetDistanceTo(currTool.P3) > 0.001)
                    {
                        line = new ColoredLine3();
                        line.Color = new Color4(0, 1.0, 0);
                        line.Line.p1.CopyValuesFrom(p3Target + normalOffset);
                        line.Line.p2.CopyValuesFrom(currTool.P3 + normalOffset);
                        line.Endless = false;
                        line.ParentNode = visuObject;
                        Lines3DAddLine(line.Line);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure is logged at debug level. Lines added before the failing step stay
                // in the buffer for this frame.
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(6691), ex, LoggingType.Debug);
            }
        }

        #endregion

        #region Draw 2D primitives

        /// <summary>
        /// Runs the 2D pieces in a fixed order: bars, two-point bars, current surface, whole roof,
        /// reference-plane lines, polygon, rectangle. Both barEle and barEleWireframe lead to the
        /// same outline drawing. The method is virtual so a derived cursor can change the set.
        /// </summary>
        protected virtual void Draw2DPrimitives(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            TorvolioTool3dUniversal currTool = this.Tool as TorvolioTool3dUniversal;
            if (currTool == null)
            {
                return;
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEle)
                || FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleWireframe))
            {
                DrawGeoBars2D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleTwoPoints))
            {
                DrawGeoBars2D(currTool, currTool.P2);
            }


            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.surfaceUnderCursor))
            {
                DrawCurrRoofSurface2D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.roofUnderCursor))
            {
                DrawRoofUnderCursor2D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.edgeAndPlumbEdge))
            {
                DrawReferenceplane2D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.polygon))
            {
                DrawPolygon2D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.rect))
            {
                DrawRect2D(currTool, point);
            }
        }

        /// <summary>
        /// The buffer is cleared first so lines from the previous frame are not drawn again.
        /// base.Draw is then called with a fresh default Vector3, not the cursor point.
        /// </summary>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            this.Lines3DClear();
            Draw2DPrimitives(graphics, viewMap, point);
            base.Draw(graphics, viewMap, new Vector3());
        }

        #endregion

        #region Draw 3D Primitives
        /// <summary>
        /// Draws a 3D cross of three axis-aligned segments through the point, each 2*size long
        /// along world x, y and z. The lines go straight into visuObject.Lines3D in the given
        /// colour. A null point draws nothing.
        /// </summary>
        protected void DrawCrosswire3D(Vector3 point, double size, Color4 col)
        {
            if (point == null)
            {
                return;
            }

            ColoredLine3 line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.CopyValuesFrom(point);
            line.Line.p1.x -= size;
            line.Line.p2.CopyValuesFrom(point);
            line.Line.p2.x += size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id0 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.CopyValuesFrom(point);
            line.Line.p1.y -= size;
            line.Line.p2.CopyValuesFrom(point);
            line.Line.p2.y += size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id1 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.CopyValuesFrom(point);
            line.Line.p1.z -= size;
            line.Line.p2.CopyValuesFrom(point);
            line.Line.p2.z += size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id2 = visuObject.Lines3D.Add(line);
        }

        /// <summary>
        /// Draws a wireframe cube centred on the point with side 2*size. The first four edges loop
        /// around the y = -size face, the next four around the y = +size face, and the last four
        /// join matching corners along y. That makes twelve edges in total.
        /// </summary>
        void DrawBoundingBox(Vector3 point, double size, Color4 col)
        {
            if (point == null)
            {
                return;
            }

            ColoredLine3 line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x - size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z - size;
            line.Line.p2.x = point.x + size;
            line.Line.p2.y = point.y - size;
            line.Line.p2.z = point.z - size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id0 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x + size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z - size;
            line.Line.p2.x = point.x + size;
            line.Line.p2.y = point.y - size;
            line.Line.p2.z = point.z + size;
            line.Endless = false;
            line.ParentNode = visuObject;
            visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x + size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z + size;
            line.Line.p2.x = point.x - size;
            line.Line.p2.y = point.y - size;
            line.Line.p2.z = point.z + size;
            line.Endless = false;
            line.ParentNode = visuObject;
            visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x - size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z + size;
            line.Line.p2.x = point.x - size;
            line.Line.p2.y = point.y - size;
            line.Line.p2.z = point.z - size;
            line.Endless = false;
            line.ParentNode = visuObject;
            visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x - size;
            line.Line.p1.y = point.y + size;
            line.Line.p1.z = point.z - size;
            line.Line.p2.x = point.x + size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z - size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id1 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x + size;
            line.Line.p1.y = point.y + size;
            line.Line.p1.z = point.z - size;
            line.Line.p2.x = point.x + size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z + size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id2 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x + size;
            line.Line.p1.y = point.y + size;
            line.Line.p1.z = point.z + size;
            line.Line.p2.x = point.x - size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z + size;
            line.Endless = false;
            line.ParentNode = visuObject;
            visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x - size;
            line.Line.p1.y = point.y + size;
            line.Line.p1.z = point.z + size;
            line.Line.p2.x = point.x - size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z - size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id3 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x - size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z - size;
            line.Line.p2.x = point.x - size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z - size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id4 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x + size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z - size;
            line.Line.p2.x = point.x + size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z - size;
            line.Endless = false;
            line.ParentNode = visuObject;
            visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x + size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z + size;
            line.Line.p2.x = point.x + size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z + size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id5 = visuObject.Lines3D.Add(line);

            line = new ColoredLine3();
            line.Color = col;
            line.Line.p1.x = point.x - size;
            line.Line.p1.y = point.y - size;
            line.Line.p1.z = point.z + size;
            line.Line.p2.x = point.x - size;
            line.Line.p2.y = point.y + size;
            line.Line.p2.z = point.z + size;
            line.Endless = false;
            line.ParentNode = visuObject;
            int id6 = visuObject.Lines3D.Add(line);
        }

        /// <summary>
        /// Always puts a red cross at the target. With crossWireBox set it adds a blue cube at the
        /// point. When a reference plane is given and point and target are more than 0.001 apart,
        /// it adds a blue cross at the point and a green link between the two.
        /// </summary>
        protected void DrawCrosswire3D(PlanePN paraRefPlane, double size, Vector3 targetPoint, Vector3 point)
        {
            DrawCrosswire3D(targetPoint, size, new Color4(1.0, 0, 0));
            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.crossWireBox))
            {
                DrawBoundingBox(point, size, new Color4(0, 0, 1.0));
            }

            if (paraRefPlane != null)
            {
                if (point.GetDistanceTo(targetPoint) > 0.001)
                {
                    DrawCrosswire3D(point, size, new Color4(0, 0, 1.0));

                    ColoredLine3 line = new ColoredLine3();
                    line.Color = new Color4(0, 1.0, 0);
                    line.Line.p1.CopyValuesFrom(targetPoint);
                    line.Line.p2.CopyValuesFrom(point);
                    line.Endless = false;
                    line.ParentNode = visuObject;
                    visuObject.Lines3D.Add(line);
                }
            }
        }

        /// <summary>
        /// Turns the pixel snap radius into a world-space point next to point3D. The point is
        /// projected to device coordinates, offset diagonally by radius*factor pixels on each axis,
        /// and view rays are cast through both pixels. point3D is dropped onto the first ray and
        /// the result onto the second. Any view map other than ViewMap3D, or any exception, gives
        /// null.
        /// </summary>
        public static Vector3 GetSnapRadiusDiagonalpoint(Vector3 point3D, ViewMapGeo viewMapGeo, bool xNegativ, double factor)
        {
            try
            {
                int radius = Brivelin.CyCore.Application.Settings.Snap.SnapRadius;
                if (viewMapGeo is ViewMap3D)
                {
                    // The pixel offset is cut to an integer. With factor 0.71 and radius 10, each
                    // axis moves (int)7.1 = 7 pixels, so the diagonal is about 9.9 pixels, close
                    // to the snap radius itself.
                    int snapradius = (int)(radius * factor);
                    System.Drawing.Point p = viewMapGeo.WCtoDC(point3D);
                    System.Drawing.Point p2;
                    if (xNegativ)
                        p2 = new System.Drawing.Point(p.X - snapradius, p.Y + snapradius);
                    else
                        p2 = new System.Drawing.Point(p.X + snapradius, p.Y + snapradius);

                    Ray r1 = viewMapGeo.GetViewRay(p);
                    Ray r2 = viewMapGeo.GetViewRay(p2);
                    double lambda = 0;
                    // The inner PlumbPoint drops the point onto the ray through its own pixel. The
                    // outer one moves that result onto the neighbouring ray, so the returned point
                    // is one screen offset away at about the same depth.
                    Vector3 p3D = Vector3.PlumbPoint(Vector3.PlumbPoint(point3D, r1.origin, r1.origin + r1.direction, ref lambda), r2.origin, r2.origin + r2.direction, ref lambda);

                    if (p3D != null)
                    {
                        return p3D;
                    }
                }
                return null;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Same method as the diagonal version, but the offset is along one screen axis only. dir
        /// 'x' moves right by radius*factor pixels; any other character moves along y.
        /// </summary>
        public static Vector3 GetSnapRadiusOrthogonalPoint(Vector3 point3D, ViewMapGeo viewMapGeo, char dir, double factor)
        {
            try
            {
                int radius = Brivelin.CyCore.Application.Settings.Snap.SnapRadius;
                if (viewMapGeo is ViewMap3D)
                {
                    int snapradius = (int)(radius * factor);
                    System.Drawing.Point p = viewMapGeo.WCtoDC(point3D);
                    System.Drawing.Point p2;
                    if (dir == 'x')
                        p2 = new System.Drawing.Point(p.X + snapradius, p.Y);
                    else
                        p2 = new System.Drawing.Point(p.X, p.Y + snapradius);

                    Ray r1 = viewMapGeo.GetViewRay(p);
                    Ray r2 = viewMapGeo.GetViewRay(p2);
                    double lambda = 0;
                    Vector3 p3D = Vector3.PlumbPoint(Vector3.PlumbPoint(point3D, r1.origin, r1.origin + r1.direction, ref lambda), r2.origin, r2.origin + r2.direction, ref lambda);

                    if (p3D != null)
                    {
                        return p3D;
                    }

                }
                return null;
            }
            catch
            {
                return null;
            }
        }
        #endregion

        #region 3D cynode methods

        /// <summary>
        /// Adds each non-null line to the group as a ColoredLine3 with the given width, endless and
        /// stay-on-top settings. Color.Empty leaves each line's default colour; any other colour is
        /// converted once and shared by all lines.
        /// </summary>
        protected void Add3DLines(Line3[] lines, float width, bool endless, bool stayOnTop, System.Drawing.Color col)
        {
            Color4 color = null;
            if (col != System.Drawing.Color.Empty)
            {
                color = new Color4(col);
            }

            foreach (Line3 line in lines)
            {
                if (line != null)
                {
                    ColoredLine3 coloredLine3 = new ColoredLine3();
                    if (color != null)
                    {
                        coloredLine3.Color = color;
                    }
                    coloredLine3.Line.p1.CopyValuesFrom(line.p1);
                    coloredLine3.Line.p2.CopyValuesFrom(line.p2);
                    coloredLine3.Endless = endless;
                    coloredLine3.StayOnTop = stayOnTop;

                    coloredLine3.ParentNode = visuObject;
                    coloredLine3.Width = width;
                    int id0 = visuObject.Lines3D.Add(coloredLine3);
                }
            }
        }

        /// <summary>
        /// Same as the array overload, for a Line3List.
        /// </summary>
        protected void Add3DLines(Line3List lines, float width, bool endless, bool stayOnTop, System.Drawing.Color col)
        {
            Color4 color = null;
            if (col != System.Drawing.Color.Empty)
            {
                color = new Color4(col);
            }

            foreach (Line3 line in lines)
            {
                if (line != null)
                {
                    ColoredLine3 coloredLine3 = new ColoredLine3();
                    if (color != null)
                    {
                        coloredLine3.Color = color;
                    }
                    coloredLine3.Line.p1.CopyValuesFrom(line.p1);
                    coloredLine3.Line.p2.CopyValuesFrom(line.p2);
                    coloredLine3.Endless = endless;
                    coloredLine3.StayOnTop = stayOnTop;

                    coloredLine3.ParentNode = visuObject;
                    coloredLine3.Width = width;
                    int id0 = visuObject.Lines3D.Add(coloredLine3);
                }
            }
        }

        /// <summary>
        /// Adds a single segment that is never endless and always stays on top. A null colour
        /// leaves the ColoredLine3 default.
        /// </summary>
        protected void Add3DLine(Vector3 p1, Vector3 p2, float width, Color4 col4)
        {
            ColoredLine3 line = new ColoredLine3();
            if (col4 != null)
            {
                line.Color = col4;
            }
            line.Line.p1.CopyValuesFrom(p1);
            line.Line.p2.CopyValuesFrom(p2);
            line.Endless = false;
            line.StayOnTop = true;
            line.ParentNode = visuObject;
            line.Width = width;
            int id2 = visuObject.Lines3D.Add(line);
        }
        #endregion

        #region Draw geo bar 3D

        /// <summary>
        /// Draws the x and y arrow outlines in the default colour at the given width, then the two
        /// labels in red one unit wider, all on top. Every shape goes through the same matrix, so
        /// one matrix places the whole marker.
        /// </summary>
        void DrawMarker3D(Matrix34 matrix, float lineWidth)
        {
            float lineWidth0 = lineWidth;

            Add3DLines(mWDef.XArrowLines(matrix), lineWidth0, false, true, System.Drawing.Color.Empty);
            Add3DLines(mWDef.YArrowLines(matrix), lineWidth0, false, true, System.Drawing.Color.Empty);

            lineWidth0++;

            Add3DLines(mWDef.XLabelLines(matrix), lineWidth0, false, true, System.Drawing.Color.Red);
            Add3DLines(mWDef.YLabelLines(matrix), lineWidth0, false, true, System.Drawing.Color.Red);
        }

        /// <summary>
        /// Without a reference edge it returns a default Matrix34. Otherwise it orients the edge
        /// direction so its x component is not negative: an edge from (5,0,0) to (1,2,0) becomes
        /// (4,-2,0), so both traversal directions give the same marker orientation.
        /// </summary>
        static Matrix34 GetBoundingBoxMatrix(TorvolioTool3dUniversal currTool)
        {
            if (currTool.RefEdge == null)
            {
                return new Matrix34();
            }

            Vector3 barAxis = currTool.RefEdge.p2 - currTool.RefEdge.p1;
            if (barAxis.x < 0)
            {
                barAxis = currTool.RefEdge.p1 - currTool.RefEdge.p2;
            }

            return Matrix34.FromTwoPoints(new Vector3(), barAxis);
        }


        /// <summary>
        /// Draws the coordinate marker at the cursor. Without a reference plane, the marker uses
        /// the reference-edge orientation and sits at the point in world space. With a plane, the
        /// point is moved into the plane's local frame and flattened onto it. Any failure clears
        /// only the green node.
        /// </summary>
        void DrawCrosswire3D(IViewMapGeo iCoordinateSystem, Vector3 point, TorvolioTool3dUniversal currTool, double size, bool drawBoundingBox)
        {
            try
            {
                if (currTool.Referenceplane == null)
                {
                    // The marker is ten times the world snap radius. With a radius of 0.02, the
                    // unit-length arrows become 0.2 long.
                    double size10 = size * 10;

                    Vector3 pointWC = point;

                    Matrix34 barmatrix = GetBoundingBoxMatrix(currTool);
                    // The factors apply left to right here, as the unit-cube bars also show: scale
                    // the unit marker, rotate it by the edge orientation, then move it to the
                    // point.
                    Matrix34 matrixt = Matrix34.Scaling(size10, size10, size10) * barmatrix * Matrix34.Translation(pointWC.x, pointWC.y, pointWC.z);
                    DrawMarker3D(matrixt, 1);

                    if (drawBoundingBox)
                    {
                        matrixt = barmatrix * Matrix34.Translation(pointWC.x, pointWC.y, pointWC.z);
                        DrawMarker3D(iCoordinateSystem as ViewMapGeo, matrixt, size, size10, size10 * 20.0);
                    }
                }
                else
                {
                    if (currTool.ReferenceplaneMatrix == null)
                    {
                        return;
                    }

                    double size10 = size * 10;

                    // Setting z to 0 after the inverse transform puts the point on the plane
                    // itself. Later steps build the placement in local plane coordinates and map
                    // it back with ReferenceplaneMatrix.
                    Vector3 pointWC = currTool.ReferenceplaneMatrixInvers.MultPoint(point);
                    pointWC.z = 0;

                    // The extra shift of 0.3*size along local x and y moves the marker off the
                    // exact cursor position, so the arrows start next to the crosshair rather than
                    // on it.
                    Matrix34 matrixt = Matrix34.Scaling(size10, size10, size10) * Matrix34.Translation(size * 0.3, size * 0.3, 0) * Matrix34.Translation(pointWC.x, pointWC.y, 0) * currTool.ReferenceplaneMatrix;
                    DrawMarker3D(matrixt, 1);

                    if (drawBoundingBox)
                    {
                        matrixt = Matrix34.Translation(pointWC.x, pointWC.y, 0) * currTool.ReferenceplaneMatrix;
                        DrawMarker3D(iCoordinateSystem as ViewMapGeo, matrixt, size, size10, size10 * 20.0);
                    }
                }

            }
            catch (Exception)
            {
                nodeGreen.ClearGeometry();
            }
        }


        /// <summary>
        /// Draws four black tick segments along local ±x and ±y. The negative ticks run from
        /// -distance-size to -size; the positive ticks run from positiveOffset to
        /// positiveOffset+distance. With the caller's values and size 0.01, they span -2.01..-0.01
        /// and 0.1..2.1.
        /// </summary>
        void DrawMarker3D(ViewMapGeo viewMapGeo, Matrix34 matrixViewMap, double size, double positiveOffset, double distance)
        {
            float lineWidth = 1;

            Line3[] lines = new Line3[4];
            lines[0] = new Line3(matrixViewMap.MultPoint(-distance - size, 0, 0), matrixViewMap.MultPoint(-size, 0, 0));
            lines[1] = new Line3(matrixViewMap.MultPoint(positiveOffset, 0, 0), matrixViewMap.MultPoint(positiveOffset + distance, 0, 0));
            lines[2] = new Line3(matrixViewMap.MultPoint(0, -distance - size, 0), matrixViewMap.MultPoint(0, -size, 0));
            lines[3] = new Line3(matrixViewMap.MultPoint(0, positiveOffset, 0), matrixViewMap.MultPoint(0, positiveOffset + distance, 0));
            Add3DLines(lines, lineWidth, false, true, System.Drawing.Color.Black);
        }
        #endregion

        #region Draw Primitive

        /// <summary>
        /// Picks the crosshair shape from the tool's snap type, using the snap-radius helpers to
        /// size it on screen. No snap, or an unknown type, gives a black plus. Point and
        /// intersection snaps give a red X. Edge snaps give a blue octagon. All exceptions are
        /// swallowed without logging.
        /// </summary>
        void DrawCrosswire3D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            try
            {
                double ws = currTool.GetWorldSnapRadius();

                ViewMapGeo viewMapGeo = currTool.CurrentViewMap as ViewMapGeo;
                if (viewMapGeo == null)
                {
                    return;
                }

                TorvolioTool3dUniversal.eSnapType snapType = currTool.SnapType;
                switch (snapType)
                {
                    case TorvolioTool3dUniversal.eSnapType.nothing:
                    default:
                        {
                            // The factor 1.5 makes each arm of the plus 1.5 snap radii long in
                            // pixels. Each line runs from point minus the offset to point plus the
                            // offset, so it is symmetric about the cursor.
                            Vector3 yPoint = GetSnapRadiusOrthogonalPoint(point, viewMapGeo, 'y', 1.5);
                            Vector3 xPoint = GetSnapRadiusOrthogonalPoint(point, viewMapGeo, 'x', 1.5);
                            if (yPoint == null || xPoint == null)
                            {
                                return;
                            }

                            Line3[] lines = new Line3[2];
                            Vector3 vectorDir = yPoint - point;
                            lines[0] = new Line3(point - vectorDir, point + vectorDir);
                            vectorDir = xPoint - point;
                            lines[1] = new Line3(point - vectorDir, point + vectorDir);

                            Add3DLines(lines, 1, false, true, System.Drawing.Color.Black);
                            break;
                        }
                    case TorvolioTool3dUniversal.eSnapType.point:
                        {
                            // Both diagonal points use 0.71 of the radius on each axis, so each
                            // arm of the X is about one snap radius long on screen.
                            Vector3 p1 = GetSnapRadiusDiagonalpoint(point, viewMapGeo, true, 0.71);
                            Vector3 p2 = GetSnapRadiusDiagonalpoint(point, viewMapGeo, false, 0.71);

                            Line3[] lines = new Line3[2];
                            Vector3 vectorDir = p1 - point;
                            lines[0] = new Line3(point - vectorDir, point + vectorDir);
                            vectorDir = p2 - point;
                            lines[1] = new Line3(point - vectorDir, point + vectorDir);

                            Add3DLines(lines, 2, false, true, System.Drawing.Color.Red);
                            break;
                        }
                    case TorvolioTool3dUniversal.eSnapType.edge:
                        {
                            Vector3 x = GetSnapRadiusOrthogonalPoint(point, viewMapGeo, 'x', 1);
                            Vector3 x2 = GetSnapRadiusDiagonalpoint(point, viewMapGeo, false, 0.71);
                            Vector3 y = GetSnapRadiusOrthogonalPoint(point, viewMapGeo, 'y', 1);
                            Vector3 y2 = GetSnapRadiusDiagonalpoint(point, viewMapGeo, true, 0.71);

                            // Mirroring the four offset points through the cursor gives eight
                            // points. Linked in order x, x2, y, y2, xx, xx2, yy, yy2 and back to
                            // x, they follow increasing screen angle in 45-degree steps and close
                            // an eight-sided ring.
                            Vector3 xx = point - (x - point);
                            Vector3 xx2 = point - (x2 - point);
                            Vector3 yy = point - (y - point);
                            Vector3 yy2 = point - (y2 - point);

                            Line3 l1 = new Line3(x, x2);
                            Line3 l2 = new Line3(x2, y);
                            Line3 l3 = new Line3(y, y2);
                            Line3 l4 = new Line3(y2, xx);
                            Line3 l5 = new Line3(xx, xx2);
                            Line3 l6 = new Line3(xx2, yy);
                            Line3 l7 = new Line3(yy, yy2);
                            Line3 l8 = new Line3(yy2, x);

                            Line3[] lines = new Line3[] { l1, l2, l3, l4, l5, l6, l7, l8 };

                            Add3DLines(lines, 1, false, true, System.Drawing.Color.Blue);
                            break;
                        }
                    case TorvolioTool3dUniversal.eSnapType.intersectionWithEdge:
                        {
                            Vector3 p1 = GetSnapRadiusDiagonalpoint(point, viewMapGeo, true, 0.71);
                            Vector3 p2 = GetSnapRadiusDiagonalpoint(point, viewMapGeo, false, 0.71);

                            Line3[] lines = new Line3[2];
                            Vector3 vectorDir = p1 - point;
                            lines[0] = new Line3(point - vectorDir, point + vectorDir);
                            vectorDir = p2 - point;
                            lines[1] = new Line3(point - vectorDir, point + vectorDir);

                            Add3DLines(lines, 2, false, true, System.Drawing.Color.Red);
                            break;
                        }
                }

                // Both branches get the radius the same way. The only difference is that the boxed
                // axis ticks are drawn only when a reference plane exists.
                if (!FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.crossWireBoxWithoutCoordinateSymbol))
                {
                    if (currTool.Referenceplane != null)
                    {
                        ws = currTool.GetWorldSnapRadiusOnPlane(currTool.Referenceplane);
                        DrawCrosswire3D(viewMapGeo, point, currTool, ws, true);
                    }
                    else
                    {
                        ws = currTool.GetWorldSnapRadiusOnPlane(currTool.Referenceplane);
                        DrawCrosswire3D(viewMapGeo, point, currTool, ws, false);
                    }
                }

            }
            catch { }
        }

        /// <summary>
        /// Reads the vector argument as bar extents: x is the length, y the cross-section width, z
        /// the depth. Lengths under 0.01 draw nothing. The unit cube is stretched to those extents,
        /// centred on local y, pushed down into negative z, then placed by the reference-plane
        /// matrix.
        /// </summary>
        void DrawRefPlane(Matrix34 referenceplaneMatrix, Vector3 p1)
        {
            try
            {
                double width = p1.x;
                if (width < 0.01)
                {
                    return;
                }

                double height = p1.y;
                double depth = p1.z;

                // For width 3, height 0.2 and depth 0.4, the cube becomes x 0..3, y -0.1..0.1 and
                // z -0.4..0, before referenceplaneMatrix positions it.
                Poly3ExList polyList = GetTorvolioDefaultPoly3List(new Matrix4(Matrix34.Scaling(width, height, depth) * Matrix34.Translation(0, -0.5 * height, -1 * depth) * referenceplaneMatrix));

                if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEle))
                {
                    foreach (Poly3Ex poly3ex in polyList)
                    {
                        Triangle3List triangle3List = Tesselator.Tesselate(poly3ex);
                        if (triangle3List != null)
                        {
                            foreach (Triangle3 triangle3 in triangle3List)
                            {
                                nodeRed.AddVertex(triangle3.p1, new Vector2(triangle3.p1.x, triangle3.p1.y));
                                nodeRed.AddVertex(triangle3.p2, new Vector2(triangle3.p2.x, triangle3.p2.y));
                                nodeRed.AddVertex(triangle3.p3, new Vector2(triangle3.p3.x, triangle3.p3.y));
                                nodeRed.AddFace();
                            }
                        }
                    }
                }

                // The wireframe links consecutive contour points of each face in white, straight
                // into Lines3D. It does not depend on the barEle fill flag.
                if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleWireframe))
                {
                    Color4 col = new Color4(1.0, 1, 1);
                    foreach (Poly3Ex poly3ex in polyList)
                    {
                        foreach (Poly3 poly3 in poly3ex.Contours)
                        {
                            for (int i = 0; i < (poly3.Points.Count - 1); i++)
                            {
                                ColoredLine3 line = new ColoredLine3();
                                line.Line.p1.CopyValuesFrom(poly3.Points[i]);
                                line.Line.p2.CopyValuesFrom(poly3.Points[i + 1]);
                                line.Color = col;
                                line.Endless = false;
                                line.ParentNode = visuObject;
                                visuObject.Lines3D.Add(line);
                            }
                        }
                    }
                }

                if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleArrowOnEnd))
                {
                    double arrowSizeY = 5 * 0.001;
                    double arrowHeight = 0.2;

                    // The end box is normally 0.2 long. When the bar is shorter than 0.1 it
                    // shrinks to 30 percent of the bar length; a 0.05 bar gets a 0.015 box.
                    if (arrowHeight > width + 0.1)
                    {
                        arrowHeight = 0.3 * (width);
                    }

                    // The box grows by 0.005 in y and z and is shifted back by half that, so it
                    // wraps the bar end. For width 3, height 0.2, depth 0.4 and box length 0.2 it
                    // covers x 2.8..3.0, y -0.1025..0.1025 and z -0.4025..0.0025.
                    polyList = GetTorvolioDefaultPoly3List(new Matrix4( Matrix34.Scaling(arrowHeight, height + arrowSizeY, depth + arrowSizeY) * Matrix34.Translation(0, -0.5 * height, -1 * depth)
                        * Matrix34.Translation(width - arrowHeight, -0.5 * arrowSizeY, -0.5 * arrowSizeY) * referenceplaneMatrix));

                    foreach (Poly3Ex poly3ex in polyList)
                    {
                        Triangle3List triangle3List = Tesselator.Tesselate(poly3ex);
                        if (triangle3List != null)
                        {
                            foreach (Triangle3 triangle3 in triangle3List)
                            {
                                nodeYellow.AddVertex(triangle3.p1, new Vector2(triangle3.p1.x, triangle3.p1.y));
                                nodeYellow.AddVertex(triangle3.p2, new Vector2(triangle3.p2.x, triangle3.p2.y));
                                nodeYellow.AddVertex(triangle3.p3, new Vector2(triangle3.p3.x, triangle3.p3.y));
                                nodeYellow.AddFace();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(6736), ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Fills the red and yellow meshes with bar solids along each axis. The template cube is
        /// tessellated once, and only when barEle or barEleTwoPoints is set. Each axis then
        /// transforms those triangles, so the tessellation cost does not grow with the number of
        /// axes.
        /// </summary>
        void DrawGeoBar(TorvolioTool3dUniversal currTool, Line3List axisList)
        {
            try
            {
                double width = 0.0;
                double height = currTool.CrossSectionWidth;
                double depth = currTool.CrossSectionHeight;

                double arrowSizeY = 5 * 0.001;
                double arrowHeight = 0.2;

                Poly3ExList polyList = GetTorvolioDefaultPoly3List();

                Triangle3List triangle3List = null;

                if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEle)
                    || FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleTwoPoints))
                {
                    triangle3List = new Triangle3List();
                    foreach (Poly3Ex poly3ex in polyList)
                    {
                        Triangle3List tl = Tesselator.Tesselate(poly3ex);
                        if (tl != null)
                        {
                            triangle3List.AddRange(tl);
                        }
                    }
                }

                // Each axis sets its own length and cross-section. Axes shorter than 0.001 are
                // skipped so no flat, zero-length bar is built.
                foreach (Line3 axis in axisList)
                {
                    width = axis.Length;
                    height = currTool.CrossSectionWidth;
                    depth = currTool.CrossSectionHeight;

                    if (Brivelin.CyMath.Util.Abs(width) < 0.001)
                    {
                        continue;
                    }

                    Matrix34 barmatrix = currTool.GetBarMatrix(axis);

                    // A Vector3 stored in the first endpoint's Tag overrides the tool's
                    // cross-section for this axis only: its y is the width and its z the depth.
                    // Otherwise the tool's CrossSectionWidth and CrossSectionHeight apply.
                    Vector3 size = axis.p1.Tag as Vector3;
                    if (size != null)
                    {
                        height = size.y;
                        depth = size.z;
                    }

                    // Wireframe and arrow boxes are drawn only inside this block, so they appear
                    // only when one of the fill flags also produced a tessellation.
                    if (triangle3List != null)
                    {
                        // Maps the unit cube to x 0..length, y centred on the axis, and z from
                        // -depth to 0, then positions it with the tool's bar matrix for this axis.
                        Matrix34 matrix = Matrix34.Scaling(width, height, depth) * Matrix34.Translation(0, -0.5 * height, -1 * depth) * barmatrix;

                        foreach (Triangle3 triangle3 in triangle3List)
                        {
                            Triangle3 t = new Triangle3(matrix.MultPoint(triangle3.p1), matrix.MultPoint(triangle3.p2), matrix.MultPoint(triangle3.p3));
                            nodeRed.AddVertex(t.p1, new Vector2(t.p1.x, t.p1.y));
                            nodeRed.AddVertex(t.p2, new Vector2(t.p2.x, t.p2.y));
                            nodeRed.AddVertex(t.p3, new Vector2(t.p3.x, t.p3.y));
                            nodeRed.AddFace();
                        }

                        if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleWireframe))
                        {
                            // Wireframe edges are black here, unlike the white edges in
                            // DrawRefPlane, and each contour point goes through the same bar
                            // matrix as the filled triangles.
                            Color4 col = new Color4(System.Drawing.Color.Black);
                            foreach (Poly3Ex poly3ex in polyList)
                            {
                                foreach (Poly3 poly3 in poly3ex.Contours)
                                {
                                    for (int i = 0; i < poly3.Points.Count - 1; i++)
                                    {
                                        ColoredLine3 line = new ColoredLine3();
                                        line.Line.p1.CopyValuesFrom(matrix.MultPoint(poly3.Points[i]));
                                        line.Line.p2.CopyValuesFrom(matrix.MultPoint(poly3.Points[i + 1]));
                                        line.Color = col;
                                        line.Endless = false;
                                        line.ParentNode = visuObject;
                                        visuObject.Lines3D.Add(line);
                                    }
                                }
                            }
                        }


                        if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleArrowOnEnd))
                        {
                            // arrowHeight is declared outside the axis loop. Once it is reduced
                            // for a short axis, the axes after it keep the smaller value.
                            if (arrowHeight > width + 0.1)
                            {
                                arrowHeight = 0.3 * (width);
                            }

                            matrix = Matrix34.Scaling(arrowHeight, height + arrowSizeY, depth + arrowSizeY) * Matrix34.Translation(0, -0.5 * height, -1 * depth)
                                * Matrix34.Translation(width - arrowHeight, -0.5 * arrowSizeY, -0.5 * arrowSizeY) * barmatrix;

                            foreach (Triangle3 triangle3 in triangle3List)
                            {
                                Triangle3 t = new Triangle3(matrix.MultPoint(triangle3.p1), matrix.MultPoint(triangle3.p2), matrix.MultPoint(triangle3.p3));
                                nodeYellow.AddVertex(t.p1, new Vector2(t.p1.x, t.p1.y));
                                nodeYellow.AddVertex(t.p2, new Vector2(t.p2.x, t.p2.y));
                                nodeYellow.AddVertex(t.p3, new Vector2(t.p3.x, t.p3.y));
                                nodeYellow.AddFace();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(6755), ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Outlines the bars in 2D. Each face of the transformed unit cube is added as a polygon
        /// with Lines3DAddPoly. If either cross-section dimension is under 0.0001, nothing is drawn
        /// at all.
        /// </summary>
        void DrawGeoBars2D(TorvolioTool3dUniversal currTool, Line3List lineList)
        {
            double width = 0.0;
            double height = currTool.CrossSectionWidth;
            double depth = currTool.CrossSectionHeight;

            if (height < 0.0001 || depth < 0.0001)
            {
                return;
            }

            double arrowSizeY = 5 * 0.001;
            double arrowHeight = 0.2;

            Poly3ExList polyList = GetTorvolioDefaultPoly3List();
            foreach (Line3 axis in lineList)
            {
                width = axis.Length;
                height = currTool.CrossSectionWidth;
                depth = currTool.CrossSectionHeight;

                if (Brivelin.CyMath.Util.Abs(width) < 0.001)
                {
                    continue;
                }

                Matrix34 barmatrix = currTool.GetBarMatrix(axis);

                Vector3 size = axis.p1.Tag as Vector3;
                if (size != null)
                {
                    height = size.y;
                    depth = size.z;
                }

                // Uses the same cube mapping as the 3D bar: length along local x, width centred,
                // depth below. Every face contour is transformed point by point into a new Poly3.
                Matrix34 matrix = Matrix34.Scaling(width, height, depth) * Matrix34.Translation(0, -0.5 * height, -1 * depth) * barmatrix;

                foreach (Poly3Ex poly3ex in polyList)
                {
                    foreach (Poly3 poly3 in poly3ex.Contours)
                    {
                        Poly3 region = new Poly3();
                        foreach (Vector3 v in poly3.Points)
                        {
                            Vector3 newPoint = matrix.MultPoint(v);
                            region.Points.Add(newPoint);
                        }
                        Lines3DAddPoly(region);
                    }
                }


                // The end-box outlines follow the same sizing and shrinking rule as the 3D bar.
                // arrowHeight is also kept between axes here.
                if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleArrowOnEnd))
                {
                    if (arrowHeight > width + 0.1)
                    {
                        arrowHeight = 0.3 * (width);
                    }

                    matrix = Matrix34.Scaling(arrowHeight, height + arrowSizeY, depth + arrowSizeY) * Matrix34.Translation(0, -0.5 * height, -1 * depth)
                        * Matrix34.Translation(width - arrowHeight, -0.5 * arrowSizeY, -0.5 * arrowSizeY) * barmatrix;

                    foreach (Poly3Ex poly3ex in polyList)
                    {
                        foreach (Poly3 poly3 in poly3ex.Contours)
                        {
                            Poly3 region = new Poly3();
                            foreach (Vector3 v in poly3.Points)
                            {
                                Vector3 newPoint = matrix.MultPoint(v);
                                region.Points.Add(newPoint);
                            }
                            Lines3DAddPoly(region);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Bars are drawn first. The rubber-band line from P1 to the given point is built before
        /// them but added to Lines3D only after DrawGeoBar returns.
        /// </summary>
        void DrawGeoBars3D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            if (currTool.Count > 0 || currTool.AxisList.Count > 0)
            {
                ColoredLine3 line = null;
                if (!FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.noRubberBand))
                {
                    line = new ColoredLine3();
                    line.Line.p1.CopyValuesFrom(currTool.P1);
                    line.Line.p2.CopyValuesFrom(point);
                    line.Endless = false;
                    line.ParentNode = visuObject;
                }

                if (currTool.AxisList.Count < 1)
                {
                    Line3List axislist = new Line3List();
                    // The endpoints are cloned for the temporary axis, so the tool's P1 and the
                    // caller's point are not the objects placed in the list.
                    axislist.Add(new Line3(currTool.P1.Clone() as Vector3, point.Clone() as Vector3));
                    DrawGeoBar(currTool, axislist);
                }
                else
                {
                    DrawGeoBar(currTool, currTool.AxisList);
                }

                if (line != null)
                {

                    int id1 = visuObject.Lines3D.Add(line);
                }
            }
        }
        #endregion

        #region Draw surface under curser and current surface

        /// <summary>
        /// Returns half the length of the cross product of two edge vectors. For (0,0,0), (2,0,0),
        /// (0,3,0) the cross product is (0,0,6), so the area is 3.
        /// </summary>
        static double GetTriangleSurfaceArea(Triangle3 triangle)
        {
            Vector3 a = triangle.p2 - triangle.p1;
            Vector3 b = triangle.p3 - triangle.p1;
            Vector3 cross = Vector3.CrossProduct(a, b);
            return Brivelin.CyMath.Util.Abs(0.5 * cross.Length);
        }

        /// <summary>
        /// Fills the coplanar triangles under the cursor in green. Each triangle edge whose
        /// neighbour flag is not set after FindNeighbours is outlined in white, width 3. Flag index
        /// 0 is edge p1-p2, 1 is p2-p3 and 2 is p3-p1. A null list draws nothing, and a failure
        /// clears the green node.
        /// </summary>
        void DrawSurfaceUnderCursor3D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            try
            {
                Triangle3List t3l = SurfaceUnderCursor(currTool, point);
                if (t3l == null)
                {
                    return;
                }

                Color4 hiddenLineColor = new Color4(System.Drawing.Color.White);

                TriangleNeighbours.FindNeighbours(t3l);
                foreach (Triangle3 triangle3 in t3l)
                {
                    nodeGreen.AddVertex(triangle3.p1, new Vector2(triangle3.p1.x, triangle3.p1.y));
                    nodeGreen.AddVertex(triangle3.p2, new Vector2(triangle3.p2.x, triangle3.p2.y));
                    nodeGreen.AddVertex(triangle3.p3, new Vector2(triangle3.p3.x, triangle3.p3.y));
                    nodeGreen.AddFace();

                    if (!TriangleNeighbours.TriangleGetFlag(triangle3, 0))
                    {
                        Add3DLine(triangle3.p1, triangle3.p2, 3, hiddenLineColor);
                    }

                    if (!TriangleNeighbours.TriangleGetFlag(triangle3, 1))
                    {
                        Add3DLine(triangle3.p2, triangle3.p3, 3, hiddenLineColor);
                    }

                    if (!TriangleNeighbours.TriangleGetFlag(triangle3, 2))
                    {
                        Add3DLine(triangle3.p3, triangle3.p1, 3, hiddenLineColor);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(5999), ex, LoggingType.Debug);
                nodeGreen.ClearGeometry();
            }
        }

        /// <summary>
        /// Tessellates every roof surface of the current surface's parent shape into the green
        /// mesh. Surfaces with fewer than three points are skipped. If the surface has no
        /// BaseRoofShape parent, it falls back to the surface under the cursor. A Tag that is not a
        /// BaseRoofSurface draws nothing.
        /// </summary>
        void DrawCurrRoofSurface3D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            try
            {
                if (currTool.CurrRoofSurface != null)
                {
                    BaseRoofSurface sr = currTool.CurrRoofSurface.Tag as BaseRoofSurface;
                    if (sr != null)
                    {
                        BaseRoofShape roofShape = sr.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                        if (roofShape != null)
                        {

                            foreach (BaseRoofSurface roofsurface in roofShape.FindChildren(typeof(BaseRoofSurface), true))
                            {
                                if (roofsurface.RoofSurface != null)
                                {
                                    if (roofsurface.RoofSurface.PointCount > 2)
                                    {
                                        Triangle3List triangle3List = Tesselator.Tesselate(roofsurface.RoofSurface);

                                        if (triangle3List != null)
                                        {
                                            foreach (Triangle3 triangle3 in triangle3List)
                                            {
                                                nodeGreen.AddVertex(triangle3.p1, new Vector2(triangle3.p1.x, triangle3.p1.y));
                                                nodeGreen.AddVertex(triangle3.p2, new Vector2(triangle3.p2.x, triangle3.p2.y));
                                                nodeGreen.AddVertex(triangle3.p3, new Vector2(triangle3.p3.x, triangle3.p3.y));
                                                nodeGreen.AddFace();
                                            }
                                        }

                                    }
                                }
                            }
                        }
                        else
                        {
                            DrawSurfaceUnderCursor3D(currTool, point);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(6782), ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Takes only the first snap entry. It must carry a 3D object and a triangle id of at least
        /// 0, otherwise the result is null. The hit triangle is read from the object's display list
        /// and becomes the reference face.
        /// </summary>
        public static Triangle3List SurfaceUnderCursor(Tool theTool, Vector3 point)
        {
            try
            {
                SnapInfo info = theTool.SnapInfo;
                if (info != null)
                {
                    if (info.Count > 0)
                    {
                        SnapData d = info[0];

                        if (d.SnapObject3D == null || d.SnapObject3DTriangleID < 0)
                        {
                            return null;
                        }

                        Vector3 normal = new Vector3();

                        IDisplayList dl = d.SnapObject3D.DisplayList;

                        int faceVertex1 = 0;
                        int faceVertex2 = 0;
                        int faceVertex3 = 0;

                        Vector3 p1 = new Vector3();
                        Vector3 p2 = new Vector3();
                        Vector3 p3 = new Vector3();

                        Triangle3List triangleList = new Triangle3List();

                        dl.GetFace(d.SnapObject3DTriangleID, ref faceVertex1, ref faceVertex2, ref faceVertex3); //selected triangle
                        dl.GetVertex(faceVertex1, p1);
                        dl.GetVertex(faceVertex2, p2);
                        dl.GetVertex(faceVertex3, p3);

                        Triangle3 targetTriangle = new Triangle3(p1, p2, p3); //selected triangle
                        // A hit triangle with area under 1e-8 is rejected, because a degenerate
                        // triangle has no usable normal for the coplanar test below.
                        if (GetTriangleSurfaceArea(targetTriangle) < 0.00000001)
                        {
                            return null;
                        }

                        normal = targetTriangle.Normal.Clone() as Vector3;

                        // Above 10000 faces the scan is skipped, and only the hit triangle is
                        // returned, moved into world space.
                        if (dl.FaceCount > 10000)
                        {
                            targetTriangle.Transform(d.SnapObject3D.WorldTransform.Matrix);
                            triangleList.Add(targetTriangle);
                        }
                        else
                        {
                            for (int ii = 0; ii < dl.FaceCount; ii++)
                            {
                                // A face passes when the dot product of its stored normal with the
                                // reference normal is within 1e-8 of 1, so it faces the same way.
                                // Faces pointing the opposite way give -1 and are left out.
                                if (Brivelin.CyMath.Util.Abs(Vector3.DotProduct(normal, dl.FaceNormals[ii]) - 1) < 0.00000001)
                                {
                                    dl.GetFace(ii, ref faceVertex1, ref faceVertex2, ref faceVertex3); //current triangle
                                    dl.GetVertex(faceVertex1, p1);
                                    dl.GetVertex(faceVertex2, p2);
                                    dl.GetVertex(faceVertex3, p3);

                                    Plane plane1 = new Plane(dl.FaceNormals[ii], p1);
                                    Plane plane2 = new Plane(normal, targetTriangle.p1);

                                    // Same direction alone is not enough, since parallel faces at
                                    // other heights also pass. Comparing the plane D values to
                                    // 1e-8 keeps only faces in the same plane as the hit triangle.
                                    if (Brivelin.CyMath.Util.Abs(plane1.D - plane2.D) < 0.00000001)
                                    {
                                        Triangle3 targetTriangle2 = new Triangle3(p1, p2, p3); //current triangle
                                        if (GetTriangleSurfaceArea(targetTriangle2) > 0.00000001)
                                        {
                                            targetTriangle2.Transform(d.SnapObject3D.WorldTransform.Matrix);
                                            triangleList.Add(targetTriangle2);
                                        }
                                    }
                                }
                            }
                        }
                        // The list may be empty if no face passes both tests. Callers treat only
                        // null as no surface.
                        return triangleList;
                    }
                }
                return null;
            }
            catch (Exception ex)
            {
                // This method is static, so it logs with a null owner. Every failure gives null
                // rather than a partial list.
                Logging.Log(null, Brivelin.AECResource.TextOut.TW.L(6825), ex, LoggingType.Debug);
                return null;
            }
        }

        #endregion

        #region Draw edge under cursor
        /// <summary>
        /// Draws the snapped edge in red. With a reference plane, the red line is the edge
        /// projected onto the plane and lifted 0.002. If either endpoint was more than 0.0001 off
        /// the plane, the original edge is added in blue. For plane z = 0 and edge (0,0,2)-(4,0,2),
        /// red runs at z 0.002 and blue at z 2.
        /// </summary>
        void DrawEdgeUnderCursor3D(TorvolioTool3dUniversal currTool, Vector3 point)
        {
            try
            {
                Line3 line = currTool.GetSnapEdge(currTool.SnapInfo);
                if (line != null)
                {
                    ColoredLine3 coloredLine;

                    double d1 = 0;
                    double d2 = 0;

                    Vector3 p1 = line.p1.Clone() as Vector3;
                    Vector3 p2 = line.p2.Clone() as Vector3;

                    if (currTool.Referenceplane != null)
                    {
                        d1 = currTool.Referenceplane.DistanceToPoint(line.p1);
                        d2 = currTool.Referenceplane.DistanceToPoint(line.p2);

                        Vector3 normalOffset = currTool.Referenceplane.Normal * 0.002;

                        // Each endpoint moves back along the normal by its own distance, so an
                        // edge that slants relative to the plane still lands fully on it.
                        p1 = p1 - currTool.Referenceplane.Normal * d1 + normalOffset;
                        p2 = p2 - currTool.Referenceplane.Normal * d2 + normalOffset;
                    }

                    Line3 line3d = new Line3(p1, p2);
                    coloredLine = new ColoredLine3();
                    coloredLine.Color = new Color4(1.0, 0, 0);
                    coloredLine.Line.p1.CopyValuesFrom(line3d.p1);
                    coloredLine.Line.p2.CopyValuesFrom(line3d.p2);
                    coloredLine.Endless = false;
                    coloredLine.ParentNode = visuObject;
                    visuObject.Lines3D.Add(coloredLine);
                    if (Brivelin.CyMath.Util.Abs(d1) <= 0.0001 && Brivelin.CyMath.Util.Abs(d2) <= 0.0001)
                    {
                        return;
                    }

                    coloredLine = new ColoredLine3();
                    coloredLine.Color = new Color4(0, 0, 1.0);
                    coloredLine.Line.p1.CopyValuesFrom(line.p1);
                    coloredLine.Line.p2.CopyValuesFrom(line.p2);
                    coloredLine.Endless = false;
                    coloredLine.ParentNode = visuObject;
                    visuObject.Lines3D.Add(coloredLine);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(6862), ex, LoggingType.Debug);
            }
        }
        #endregion

        #region Draw parallel edge
        /// <summary>
        /// Projects the reference edge and the target onto the reference plane. The edge is then
        /// shifted sideways until it passes through the projected target and drawn in red. If the
        /// shift is over 0.001, the original projected edge is also drawn in red, with a green
        /// connector from the foot point to the target.
        /// </summary>
        void DrawEdgeAndParaEdge3D(TorvolioTool3dUniversal currTool)
        {
            try
            {
                if (currTool.Referenceplane != null)
                {
                    double d1 = currTool.Referenceplane.DistanceToPoint(currTool.RefEdge.p1);
                    double d2 = currTool.Referenceplane.DistanceToPoint(currTool.RefEdge.p2);

                    Vector3 normalOffset = currTool.Referenceplane.Normal * 0.001;
                    Vector3 p1 = currTool.RefEdge.p1 - currTool.Referenceplane.Normal * d1;
                    Vector3 p2 = currTool.RefEdge.p2 - currTool.Referenceplane.Normal * d2;

                    Line3 line0 = new Line3(p1, p2);

                    double dTarget = currTool.Referenceplane.DistanceToPoint(currTool.TargetPoint);
                    Vector3 pTarget = currTool.TargetPoint - currTool.Referenceplane.Normal * dTarget;

                    // lambda is multiplied by the normalised edge direction, so it is a distance
                    // along the edge. For edge (0,0,0)-(10,0,0) and target (4,3,0), the foot is
                    // (4,0,0), the offset is (0,3,0), and the parallel edge runs from (0,3,0) to
                    // (10,3,0).
                    double lambda = Vector3.GetLambdaPlumb(p1, p2, pTarget);
                    Vector3 pTargetPlumb = p1 + Vector3.Normalize(p2 - p1) * lambda;
                    Vector3 dPoint = pTarget - pTargetPlumb;

                    Vector3 newEdgeP1 = p1 + dPoint;
                    Vector3 newEdgeP2 = p2 + dPoint;

                    // The lift is added only after the offset is computed. That way it affects
                    // only the drawn positions, not the geometry derived from the plane.
                    p1 += normalOffset;
                    p2 += normalOffset;

                    newEdgeP1 += normalOffset;
                    newEdgeP2 += normalOffset;

                    ColoredLine3 coloredLine;

                    coloredLine = new ColoredLine3();
                    coloredLine.Color = new Color4(1.0, 0, 0);
                    coloredLine.Line.p1.CopyValuesFrom(newEdgeP1);
                    coloredLine.Line.p2.CopyValuesFrom(newEdgeP2);
                    coloredLine.Endless = false;
                    coloredLine.ParentNode = visuObject;
                    int id1 = visuObject.Lines3D.Add(coloredLine);

                    if (dPoint.Length > 0.001)
                    {
                        coloredLine = new ColoredLine3();
                        coloredLine.Color = new Color4(1.0, 0, 0);
                        coloredLine.Line.p1.CopyValuesFrom(p1);
                        coloredLine.Line.p2.CopyValuesFrom(p2);
                        coloredLine.Endless = false;
                        coloredLine.ParentNode = visuObject;
                        int id2 = visuObject.Lines3D.Add(coloredLine);

                        coloredLine = new ColoredLine3();
                        coloredLine.Color = new Color4(0, 1.0, 0);
                        coloredLine.Line.p1.CopyValuesFrom(pTargetPlumb + normalOffset);
                        coloredLine.Line.p2.CopyValuesFrom(pTarget + normalOffset);
                        coloredLine.Endless = false;
                        coloredLine.ParentNode = visuObject;
                        int id3 = visuObject.Lines3D.Add(coloredLine);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(6905), ex, LoggingType.Debug);
            }
        }
        #endregion

        #region Draw parallel edges
        /// <summary>
        /// Same construction as the reference-plane 2D drawing: the edge, the perpendicular from
        /// P3, the perpendicular from the target, and a green connector at P3's distance. Here it
        /// needs a reference plane and adds ColoredLine3 objects straight to visuObject.Lines3D. It
        /// returns early when a perpendicular point is null or P3 lies within 0.001 of the edge.
        /// </summary>
        void DrawEdgeAndPlumbEdge3D(TorvolioTool3dUniversal currTool)
        {
            try
            {
                if (currTool.Referenceplane != null)
                {
                    ColoredLine3 coloredLine = new ColoredLine3();
                    Vector3 normalOffset = currTool.Referenceplane.Normal * 0.001;
                    if (currTool.RefEdge.Length > 0.001)
                    {
                        coloredLine = new ColoredLine3();
                        coloredLine.Color = new Color4(1.0, 0, 0);

                        coloredLine.Line.p1.CopyValuesFrom(currTool.RefEdge.p1 + normalOffset);
                        coloredLine.Line.p2.CopyValuesFrom(currTool.RefEdge.p2 + normalOffset);
                        coloredLine.Endless = false;
                        coloredLine.ParentNode = visuObject;
                        int id0 = visuObject.Lines3D.Add(coloredLine);
                    }

                    Vector3 p3Plumb = TorvolioTool3dUniversal.PerpendicularPoint(currTool.RefEdge.p1, currTool.RefEdge.p2, currTool.P3);
                    if (p3Plumb == null)
                    {
                        return;
                    }

                    if (p3Plumb.GetDistanceTo(currTool.P3) < 0.001)
                    {
                        return;
                    }

                    coloredLine = new ColoredLine3();
                    coloredLine.Color = new Color4(1.0, 0, 0);
                    coloredLine.Line.p1.CopyValuesFrom(p3Plumb + normalOffset);
                    coloredLine.Line.p2.CopyValuesFrom(currTool.P3 + normalOffset);
                    coloredLine.Endless = false;
                    coloredLine.ParentNode = visuObject;
                    int id1 = visuObject.Lines3D.Add(coloredLine);

                    Vector3 p4Plumb = TorvolioTool3dUniversal.PerpendicularPoint(currTool.RefEdge.p1, currTool.RefEdge.p2, currTool.TargetPoint);
                    if (p4Plumb == null)
                    {
                        return;
                    }

                    Vector3 p4 = p4Plumb + (currTool.P3 - p3Plumb);


                    if (p4Plumb.GetDistanceTo(currTool.TargetPoint) > 0.001)
                    {
                        coloredLine = new ColoredLine3();
                        coloredLine.Color = new Color4(1.0, 0, 0);
                        coloredLine.Line.p1.CopyValuesFrom(p4Plumb + normalOffset);
                        coloredLine.Line.p2.CopyValuesFrom(currTool.TargetPoint + normalOffset);
                        coloredLine.Endless = false;
                        coloredLine.ParentNode = visuObject;
                        visuObject.Lines3D.Add(coloredLine);
                    }

                    if (p4.GetDistanceTo(currTool.P3) > 0.001)
                    {
                        coloredLine = new ColoredLine3();
                        coloredLine.Color = new Color4(0, 1.0, 0);
                        coloredLine.Line.p1.CopyValuesFrom(p4 + normalOffset);
                        coloredLine.Line.p2.CopyValuesFrom(currTool.P3 + normalOffset);
                        coloredLine.Endless = false;
                        coloredLine.ParentNode = visuObject;
                        int id2 = visuObject.Lines3D.Add(coloredLine);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(6952), ex, LoggingType.Debug);
            }
        }
        #endregion


        #region Draw polygon
        /// <summary>
        /// Draws the placed polygon points as an open polyline, then two rubber lines that close it
        /// through the cursor target. For points A, B, C and target T the segments are A-B, B-C,
        /// A-T and T-C. With one point, only A-T is drawn.
        /// </summary>
        protected virtual void DrawPolygon2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Poly.Points.Count < 1)
            {
                return;
            }

            Poly2 poly = new Poly2(theTool.Poly);
            lineColor = theTool.CursorLineColor;
            lineWidth = theTool.CursorLineWidth;

            for (int i = 0; i < theTool.Poly.Points.Count - 1; i++)
            {
                Line2 line = new Line2();
                line.p1.CopyValuesFrom(poly.Points[i]);
                line.p2.CopyValuesFrom(poly.Points[i + 1]);
                Lines3DAddLine(new Line3(line));
            }

            Brivelin.CyMath.Vector2 p0 = poly.Points[0];
            Vector2 tp = new Vector2(theTool.TargetPoint);
            Brivelin.CyMath.Vector2 pn = poly.Points[poly.PointCount - 1];

            if (theTool.Poly.PointCount > 0)
            {
                Lines3DAddLine(new Line3(new Line2(p0, tp)));
            }

            if (theTool.Poly.PointCount > 1)
            {
                Lines3DAddLine(new Line3(new Line2(tp, pn)));
            }
        }

        /// <summary>
        /// Needs at least one placed point. Builds the cursor polygon 0.001 above the reference
        /// plane when one exists, then outlines and fills it in red.
        /// </summary>
        protected virtual void DrawPolygon3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Poly.Points.Count < 1)
            {
                return;
            }

            Poly3 poly = CalcCursorPoly3(theTool, point, 0.001);
            LocalDrawPolygon3D(poly, null);
        }

        /// <summary>
        /// With a reference plane, placed points and the cursor are moved into the plane's UV
        /// coordinates and then back at height deltaZ, which flattens them onto the plane. Without
        /// a plane, the raw points plus the cursor are used and deltaZ has no effect.
        /// </summary>
        protected Poly3 CalcCursorPoly3(TorvolioTool3dUniversal theTool, Vector3 point, double deltaZ)
        {
            Poly3 poly3 = new Poly3();
            if (theTool.Referenceplane != null)
            {
                Poly2 poly = new Poly2();

                foreach (Vector3 v in theTool.Poly.Points)
                {
                    poly.Points.Add(theTool.ReferenceplaneMatrixInvers.MultPointUV(v));
                }

                int ti = poly.Points.Add(theTool.ReferenceplaneMatrixInvers.MultPointUV(point));

                if (theTool.Poly.Points.Count > 2)
                {
                    poly.Winding = Brivelin.CyMath.Util.WindingRule.NON_ZERO;
                }

                foreach (Vector2 v in poly.Points)
                {
                    int pi = poly3.Points.Add(theTool.ReferenceplaneMatrix.MultPoint(v.x, v.y, deltaZ));
                }
            }
            else
            {
                foreach (Vector3 v in theTool.Poly.Points)
                {
                    int vi = poly3.Points.Add(v);
                }
                int pi = poly3.Points.Add(point);
            }

            // With three or more points, the first point is appended when the last one differs
            // from it by more than 1e-8. Placed A, B plus cursor C become A, B, C, A, a closed
            // ring ready for tessellation.
            if (poly3.Points.Count > 2)
            {
                if (poly3.Points[0].GetDistanceTo(poly3.Points[poly3.Points.Count - 1]) > 1e-08)
                {
                    int p0i = poly3.Points.Add(poly3.Points[0]);
                }
            }
            return poly3;
        }

        /// <summary>
        /// Outlines consecutive points with the given colour, width and stay-on-top setting. When
        /// fill is set and there are more than two points, it tessellates into the red mesh.
        /// bothsides adds each triangle again in reversed order p1, p3, p2, so the opposite facing
        /// is also present.
        /// </summary>
        protected void LocalDrawPolygon3D(Poly3 poly, Color4 col, float lineWidth, bool stayOnTop, bool bothsides, bool fill)
        {
            try
            {
                for (int i = 0; i < poly.Points.Count - 1; i++)
                {
                    ColoredLine3 line = new ColoredLine3();
                    if (col != null)
                    {
                        line.Color = col;
                    }
                    line.Line.p1.CopyValuesFrom(poly.Points[i]);
                    line.Line.p2.CopyValuesFrom(poly.Points[i + 1]);
                    line.Endless = false;
                    line.StayOnTop = stayOnTop;
                    line.Width = lineWidth;

                    line.ParentNode = visuObject;
                    int id = visuObject.Lines3D.Add(line);
                }


                if (fill)
                {
                    if (poly.Points.Count > 2)
                    {
                        Triangle3List triangle3List = Tesselator.Tesselate(poly);

                        if (triangle3List != null)
                        {
                            foreach (Triangle3 triangle3 in triangle3List)
                            {
                                nodeRed.AddVertex(triangle3.p1, new Vector2(triangle3.p1.x, triangle3.p1.y));
                                nodeRed.AddVertex(triangle3.p2, new Vector2(triangle3.p2.x, triangle3.p2.y));
                                nodeRed.AddVertex(triangle3.p3, new Vector2(triangle3.p3.x, triangle3.p3.y));
                                nodeRed.AddFace();

                                if (bothsides)
                                {
                                    nodeRed.AddVertex(triangle3.p1, new Vector2(triangle3.p1.x, triangle3.p1.y));
                                    nodeRed.AddVertex(triangle3.p3, new Vector2(triangle3.p3.x, triangle3.p3.y));
                                    nodeRed.AddVertex(triangle3.p2, new Vector2(triangle3.p2.x, triangle3.p2.y));
                                    nodeRed.AddFace();
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(1675), ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Short form: default width, no stay-on-top, fill always on, one-sided triangles. This is
        /// the form the polygon and rectangle previews use.
        /// </summary>
        protected void LocalDrawPolygon3D(Poly3 poly, Color4 col)
        {
            try
            {
                for (int i = 0; i < poly.Points.Count - 1; i++)
                {
                    ColoredLine3 line = new ColoredLine3();

                    if (col != null)
                    {
                        line.Color = col;
                    }

                    line.Line.p1.CopyValuesFrom(poly.Points[i]);
                    line.Line.p2.CopyValuesFrom(poly.Points[i + 1]);
                    line.Endless = false;
                    line.ParentNode = visuObject;
                    visuObject.Lines3D.Add(line);
                }

                if (poly.Points.Count > 2)
                {
                    Triangle3List triangle3List = Tesselator.Tesselate(poly);

                    if (triangle3List != null)
                    {
                        foreach (Triangle3 triangle3 in triangle3List)
                        {
                            nodeRed.AddVertex(triangle3.p1, new Vector2(triangle3.p1.x, triangle3.p1.y));
                            nodeRed.AddVertex(triangle3.p2, new Vector2(triangle3.p2.x, triangle3.p2.y));
                            nodeRed.AddVertex(triangle3.p3, new Vector2(triangle3.p3.x, triangle3.p3.y));
                            nodeRed.AddFace();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, Brivelin.AECResource.TextOut.TW.L(1675), ex, LoggingType.Debug);
            }
        }
        #endregion

        #region Draw rect
        /// <summary>
        /// Draws an axis-aligned rectangle from P1 and the target in 2D. The bounding box sorts the
        /// corners, so P1 (4,1) and target (1,3) give min (1,1) and max (4,3). The five-point ring
        /// repeats the first corner to close the outline.
        /// </summary>
        void DrawRect2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Count < 1)
            {
                return;
            }

            BBox2 bBox2 = new BBox2(new Vector2(theTool.P1), new Vector2(theTool.TargetPoint));
            Poly2 poly = new Poly2();

            int p0 = poly.Points.Add(new Vector2(bBox2.min.x, bBox2.min.y));
            int p1 = poly.Points.Add(new Vector2(bBox2.max.x, bBox2.min.y));
            int p2 = poly.Points.Add(new Vector2(bBox2.max.x, bBox2.max.y));
            int p3 = poly.Points.Add(new Vector2(bBox2.min.x, bBox2.max.y));
            int p4 = poly.Points.Add(new Vector2(bBox2.min.x, bBox2.min.y));
            lineColor = theTool.CursorLineColor;
            lineWidth = theTool.CursorLineWidth;

            for (int i = 0; i < poly.Points.Count - 1; i++)
            {
                Line2 line = new Line2();
                line.p1.CopyValuesFrom(poly.Points[i]);
                line.p2.CopyValuesFrom(poly.Points[i + 1]);
                Lines3DAddLine(new Line3(line));
            }
        }

        /// <summary>
        /// With a reference plane, both points are moved into plane-local coordinates first, so the
        /// rectangle lines up with the plane's axes instead of world x and y. It sits 0.001 above
        /// the lower local z of the two points and is mapped back before drawing. It needs at least
        /// one placed point.
        /// </summary>
        protected virtual void DrawRect3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Count < 1)
            {
                return;
            }

            Vector3 tempP1 = new Vector3(theTool.P1);
            Vector3 tempP2 = new Vector3(theTool.TargetPoint);

            if (theTool.Referenceplane != null)
            {
                tempP1 = theTool.ReferenceplaneMatrixInvers.MultPoint(tempP1);
                tempP2 = theTool.ReferenceplaneMatrixInvers.MultPoint(tempP2);
            }

            BBox3 bBox3d = new BBox3(tempP1, tempP2);
            Poly3 poly3 = new Poly3();

            double delta = 0.001;
            int p0 = poly3.Points.Add(new Vector3(bBox3d.min.x, bBox3d.min.y, bBox3d.min.z + delta));
            int p1 = poly3.Points.Add(new Vector3(bBox3d.max.x, bBox3d.min.y, bBox3d.min.z + delta));
            int p2 = poly3.Points.Add(new Vector3(bBox3d.max.x, bBox3d.max.y, bBox3d.min.z + delta));
            int p3 = poly3.Points.Add(new Vector3(bBox3d.min.x, bBox3d.max.y, bBox3d.min.z + delta));
            int p4 = poly3.Points.Add(new Vector3(bBox3d.min.x, bBox3d.min.y, bBox3d.min.z + delta));

            if (theTool.Referenceplane != null)
            {
                Poly3 newPoly = new Poly3();
                foreach (Vector3 v in poly3.Points)
                {
                    int npi = newPoly.Points.Add(theTool.ReferenceplaneMatrix.MultPoint(v));
                }
                poly3 = newPoly;
            }

            LocalDrawPolygon3D(poly3, null);
        }
        #endregion

        #region 3D Methods

        /// <summary>
        /// Runs the 3D pieces in order: crosshair, bars, two-point bars, surface, roof, snapped
        /// edge, parallel edge, perpendicular edges, polygon, rectangle. When surfaceUnderCursor is
        /// set and IsElementTypOK fails, it returns before anything is drawn. The roof flag makes
        /// the same check and stops everything after it.
        /// </summary>
        protected virtual void Draw3DPrimitives(Vector3 point)
        {
            TorvolioTool3dUniversal currTool = this.Tool as TorvolioTool3dUniversal;
            if (currTool == null)
            {
                return;
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.surfaceUnderCursor))
            {
                if (!currTool.IsElementTypOK())
                {
                    return;
                }
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.crosswire))
            {
                DrawCrosswire3D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEle)
                || FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleWireframe))
            {
                DrawGeoBars3D(currTool, currTool.TargetPoint);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.barEleTwoPoints))
            {
                DrawGeoBars3D(currTool, currTool.TargetPoint);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.surfaceUnderCursor))
            {
                DrawSurfaceUnderCursor3D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.roofUnderCursor))
            {
                if (!currTool.IsElementTypOK())
                {
                    return;
                }

                DrawCurrRoofSurface3D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.edgeUnderCursor))
            {
                DrawEdgeUnderCursor3D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.edgeAndParaEdge))
            {
                DrawEdgeAndParaEdge3D(currTool);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.edgeAndPlumbEdge))
            {
                DrawEdgeAndPlumbEdge3D(currTool);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.polygon))
            {
                DrawPolygon3D(currTool, point);
            }

            if (FlagSet.AnyFlagsSet(fa, Cursor3dUniversalFlags.rect))
            {
                DrawRect3D(currTool, point);
            }
        }

        /// <summary>
        /// Works only in a ViewMap3D and only while the group node exists. It clears the three
        /// meshes and the line list, rebuilds them, and hands the group to the view map on every
        /// call.
        /// </summary>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D == null)
            {
                return;
            }

            if (visuObject == null)
            {
                return;
            }

            nodeRed.ClearGeometry();
            nodeYellow.ClearGeometry();
            nodeGreen.ClearGeometry();

            visuObject.Lines3D.Clear();
            Draw3DPrimitives(point);
            viewMap3D.AddVisuObject(this.visuObject);
        }
        #endregion

        #region Properties

        /// <summary>
        /// A new value replaces every flag at once. It takes effect on the next Draw or Draw3D,
        /// since the dispatchers read it fresh each time.
        /// </summary>
        public Cursor3dUniversalFlags CursorFlags
        {
            get { return fa; }
            set { fa = value; }
        }
        #endregion

        #region Default poly

        /// <summary>
        /// Builds the six faces of the unit cube [0,1]^3 as four-point quads: z = 1, z = 0, y = 1,
        /// x = 1, y = 0, x = 0. By the right-hand rule each point order gives an outward normal;
        /// for example the z = 1 face turns to +z. Callers scale, shift and place this cube to
        /// build bars.
        /// </summary>
        internal static Poly3ExList GetTorvolioDefaultPoly3List()
        {
            Poly3ExList polyList2 = new Poly3ExList();
            Poly3 p1 = new Poly3();
            int id1_0 = p1.Points.Add(new Vector3(1.0, 0, 1.0));
            int id1_1 = p1.Points.Add(new Vector3(1.0, 1.0, 1.0));
            int id1_2 = p1.Points.Add(new Vector3(0, 1.0, 1.0));
            int id1_3 = p1.Points.Add(new Vector3(0, 0, 1.0));

            int id1 = polyList2.Add(new Poly3Ex(p1));

            Poly3 p2 = new Poly3();
            int id2_0 = p2.Points.Add(new Vector3(1.0, 1.0, 0));
            int id2_1 = p2.Points.Add(new Vector3(1.0, 0, 0));
            int id2_2 = p2.Points.Add(new Vector3(0, 0, 0));
            int id2_3 = p2.Points.Add(new Vector3(0, 1.0, 0));
            polyList2.Add(new Poly3Ex(p2));

            Poly3 p3 = new Poly3();
            int id3_0 = p3.Points.Add(new Vector3(1.0, 1.0, 0));
            int id3_1 = p3.Points.Add(new Vector3(0, 1.0, 0));
            int id3_2 = p3.Points.Add(new Vector3(0, 1.0, 1.0));
            int id3_3 = p3.Points.Add(new Vector3(1.0, 1.0, 1.0));
            int id3 = polyList2.Add(new Poly3Ex(p3));

            Poly3 p4 = new Poly3();
            int id4_0 = p4.Points.Add(new Vector3(1.0, 0, 0));
            int id4_1 = p4.Points.Add(new Vector3(1.0, 1.0, 0));
            int id4_2 = p4.Points.Add(new Vector3(1.0, 1.0, 1.0));
            int id4_3 = p4.Points.Add(new Vector3(1.0, 0, 1.0));
            int id4 = polyList2.Add(new Poly3Ex(p4));

            Poly3 p5 = new Poly3();
            int id5_0 = p5.Points.Add(new Vector3(0, 0, 0));
            int id5_1 = p5.Points.Add(new Vector3(1.0, 0, 0));
            int id5_2 = p5.Points.Add(new Vector3(1.0, 0, 1.0));
            int id5_3 = p5.Points.Add(new Vector3(0, 0, 1.0));

            int id5 = polyList2.Add(new Poly3Ex(p5));

            Poly3 p6 = new Poly3();
            int id6_0 = p6.Points.Add(new Vector3(0, 1.0, 0));
            int id6_1 = p6.Points.Add(new Vector3(0, 0, 0));
            int id6_2 = p6.Points.Add(new Vector3(0, 0, 1.0));
            int id6_3 = p6.Points.Add(new Vector3(0, 1.0, 1.0));
            polyList2.Add(new Poly3Ex(p6));

            return polyList2;
        }

        /// <summary>
        /// Same six cube faces as the parameterless version, but each quad is transformed by the
        /// given matrix before it is wrapped. The result is already in its final position.
        /// </summary>
        internal static Poly3ExList GetTorvolioDefaultPoly3List(Matrix4 matrix)
        {
            Poly3ExList polyList2 = new Poly3ExList();
            Poly3 p1 = new Poly3();
            int id1_0 = p1.Points.Add(new Vector3(1.0, 0, 1.0));
            int id1_1 = p1.Points.Add(new Vector3(1.0, 1.0, 1.0));
            int id1_2 = p1.Points.Add(new Vector3(0, 1.0, 1.0));
            int id1_3 = p1.Points.Add(new Vector3(0, 0, 1.0));
            p1.Transform(matrix);
            int id1 = polyList2.Add(new Poly3Ex(p1));

            Poly3 p2 = new Poly3();
            int id2_0 = p2.Points.Add(new Vector3(1.0, 1.0, 0));
            int id2_1 = p2.Points.Add(new Vector3(1.0, 0, 0));
            int id2_2 = p2.Points.Add(new Vector3(0, 0, 0));
            int id2_3 = p2.Points.Add(new Vector3(0, 1.0, 0));
            p2.Transform(matrix);
            int id2 = polyList2.Add(new Poly3Ex(p2));

            Poly3 p3 = new Poly3();
            int id3_0 = p3.Points.Add(new Vector3(1.0, 1.0, 0));
            int id3_1 = p3.Points.Add(new Vector3(0, 1.0, 0));
            int id3_2 = p3.Points.Add(new Vector3(0, 1.0, 1.0));
            int id3_3 = p3.Points.Add(new Vector3(1.0, 1.0, 1.0));
            p3.Transform(matrix);
            int id3 = polyList2.Add(new Poly3Ex(p3));

            Poly3 p4 = new Poly3();
            int id4_0 = p4.Points.Add(new Vector3(1.0, 0, 0));
            int id4_1 = p4.Points.Add(new Vector3(1.0, 1.0, 0));
            int id4_2 = p4.Points.Add(new Vector3(1.0, 1.0, 1.0));
            int id4_3 = p4.Points.Add(new Vector3(1.0, 0, 1.0));
            p4.Transform(matrix);
            int id4 = polyList2.Add(new Poly3Ex(p4));

            Poly3 p5 = new Poly3();
            int id5_0 = p5.Points.Add(new Vector3(0, 0, 0));
            int id5_1 = p5.Points.Add(new Vector3(1.0, 0, 0));
            int id5_2 = p5.Points.Add(new Vector3(1.0, 0, 1.0));
            int id5_3 = p5.Points.Add(new Vector3(0, 0, 1.0));
            p5.Transform(matrix);
            int id5 = polyList2.Add(new Poly3Ex(p5));

            Poly3 p6 = new Poly3();
            int id6_0 = p6.Points.Add(new Vector3(0, 1.0, 0));
            int id6_1 = p6.Points.Add(new Vector3(0, 0, 0));
            int id6_2 = p6.Points.Add(new Vector3(0, 0, 1.0));
            int id6_3 = p6.Points.Add(new Vector3(0, 1.0, 1.0));
            p6.Transform(matrix);
            int id6 = polyList2.Add(new Poly3Ex(p6));

            return polyList2;
        }
        #endregion

        /// <summary>
        /// Marker geometry in local unit coordinates, all at local z = 0: an arrow outline along x,
        /// an arrow outline along y, and a two-stroke label just past each arrow tip. Callers place
        /// and scale it with a Matrix34.
        /// </summary>
        internal class _mWDef
        {
            #region Fields

            /// <summary>
            /// The two point lists are closed outlines and become loops. The two Line3 lists hold
            /// separate strokes. The width and height fields size all of them.
            /// </summary>
            private readonly List<Vector3> _lines;
            private readonly List<Vector3> _circle;
            private readonly List<Line3> _lines2;
            private readonly List<Line3> _circle2;
            private readonly double width;
            private readonly double height;

            #endregion

            #region Constructors

            /// <summary>
            /// Fixes the marker size at 1 by 0.25 and builds every shape straight away, so the
            /// transform methods can be called at once.
            /// </summary>
            public _mWDef()
            {
                _lines = new List<Vector3>();
                _circle = new List<Vector3>();
                _lines2 = new List<Line3>();
                _circle2 = new List<Line3>();
                width = 1;
                height = 0.25;
                Init();
            }

            #endregion

            #region Properties

            /// <summary>
            /// Read-only views of the fixed marker extents, 1 along the arrow and 0.25 across it.
            /// </summary>
            public double Width { get { return width; } }
            public double Height { get { return height; } }
            #endregion

            #region Methods

            /// <summary>
            /// With w = 1 and h = 0.25, the x arrow is (0,0), (0.875,0), (1,0.125), (0.875,0.25),
            /// (0,0.25), a bar with a pointed tip at x = 1. The y arrow is the same shape turned
            /// toward +y, with its tip at (0.125,1).
            /// </summary>
            private void Init()
            {
                double w = width, h = height;
                double x = 0, y = 0;

                _lines.Add(new Vector3(y, 0, x));
                _lines.Add(new Vector3(w - 0.5 * h, 0, x));
                _lines.Add(new Vector3(w, 0.5 * h, x));
                _lines.Add(new Vector3(w - 0.5 * h, h, x));
                _lines.Add(new Vector3(y, h, x));

                _circle.Add(new Vector3(0, y, x));
                _circle.Add(new Vector3(h, y, x));
                _circle.Add(new Vector3(h, w - 0.5 * h, x));
                _circle.Add(new Vector3(0.5 * h, w, x));
                _circle.Add(new Vector3(0, w - 0.5 * h, x));

                // With delta = 0.1, the x label is centred at (1.25,0.15) and has two crossing
                // diagonals from 1.15 to 1.35. The y label is centred at (0.15,1.25) and has one
                // full diagonal plus a half stroke ending at the centre.
                double delta = 0.4 * h;

                double bx = w + 2.5 * delta;
                double by = h - delta;
                _lines2.Add(new Line3(bx - delta, by - delta, x, bx + delta, by + delta, x));
                _lines2.Add(new Line3(bx - delta, by + delta, x, bx + delta, by - delta, x));

                bx = h - delta;
                by = w + 2.5 * delta;
                _circle2.Add(new Line3(bx - delta, by - delta, x, bx + delta, by + delta, x));
                _circle2.Add(new Line3(bx - delta, by + delta, x, bx, by, x));
            }

            /// <summary>
            /// Treats the point list as a closed ring: point i links to point (i+1) mod count. Five
            /// points give five segments, the last one running back to the first.
            /// </summary>
            private static Line3[] GetLines(Matrix34 matrix, List<Vector3> list)
            {
                Line3[] DrawLines = new Line3[list.Count];
                for (int i = 0; i < list.Count; i++)
                {
                    DrawLines[i] = new Line3(matrix.MultPoint(list[i]), matrix.MultPoint(list[(i + 1) % list.Count]));
                }
                return DrawLines;
            }

            /// <summary>
            /// Returns the closed x arrow outline, transformed by the given matrix.
            /// </summary>
            public Line3[] XArrowLines(Matrix34 matrix)
            {
                return GetLines(matrix, _lines);
            }

            /// <summary>
            /// Returns the closed y arrow outline, transformed by the given matrix.
            /// </summary>
            public Line3[] YArrowLines(Matrix34 matrix)
            {
                return GetLines(matrix, _circle);
            }

            /// <summary>
            /// Transforms each stored stroke's two endpoints separately. No closing segment is
            /// added, so the label strokes stay apart.
            /// </summary>
            private static Line3[] GetLines(Matrix34 matrix, List<Line3> list)
            {
                Line3[] DrawLines = new Line3[list.Count];
                for (int i = 0; i < list.Count; i++)
                {
                    DrawLines[i] = new Line3(matrix.MultPoint(list[i].p1), matrix.MultPoint(list[i].p2));
                }
                return DrawLines;
            }

            /// <summary>
            /// Returns the two label strokes beside the x arrow tip, transformed by the given
            /// matrix.
            /// </summary>
            public Line3[] XLabelLines(Matrix34 matrix)
            {
                return GetLines(matrix, _lines2);
            }

            /// <summary>
            /// Returns the two label strokes beside the y arrow tip, transformed by the given
            /// matrix.
            /// </summary>
            public Line3[] YLabelLines(Matrix34 matrix)
            {
                return GetLines(matrix, _circle2);
            }

            /// <summary>
            /// Collects the whole marker into one list: x arrow, y arrow, x label, y label. A null
            /// matrix becomes a default Matrix34. The scale is applied before the matrix, and only
            /// when it is above 1e-8; zero or negative scales are ignored.
            /// </summary>
            public Line3List GetAll(Matrix34 matrix, double scaling)
            {
                if (matrix == null)
                {
                    matrix = new Matrix34();
                }

                if (scaling > 1e-08)
                {
                    matrix = Matrix34.Scaling(scaling, scaling, scaling) * matrix;
                }

                Line3List list = new Line3List();
                Line3[] l1 = XArrowLines(matrix);
                Line3[] l2 = XLabelLines(matrix);
                Line3[] c1 = YArrowLines(matrix);
                Line3[] c2 = YLabelLines(matrix);

                foreach (Line3 d in l1)
                {
                    int li = list.Add(d);
                }

                foreach (Line3 d in c1)
                {
                    int ci = list.Add(d);
                }

                foreach (Line3 d in l2)
                {
                    int li = list.Add(d);
                }

                foreach (Line3 d in c2)
                {
                    int li = list.Add(d);
                }
                return list;
            }
            #endregion
        }
    }
}
