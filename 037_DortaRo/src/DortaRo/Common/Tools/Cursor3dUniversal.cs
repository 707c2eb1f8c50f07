/*
 * Builds the live preview that the cursor of a TorvolioTool3dUniversal shows, both in the plan
 * view through Draw and in the 3D view through Draw3D. Each entry point first drops the previous
 * frame's output: Draw empties the base line list, and Draw3D clears the three geometry nodes and
 * visuObject.Lines3D. Each then walks cursorFlags in a fixed order, and every set flag adds its
 * own part, such as rubber bands and bar boxes, roof outlines with hatching, reference-edge helper
 * lines, polygon and rectangle previews, crosswires and the snapped surface. The helpers read the
 * tool's points, axes, polygon, reference plane, reference edge and roof surfaces to place this
 * geometry. All 3D bar previews start from one unit box template, which is cloned or tessellated
 * and then scaled and placed per axis.
 */
using System;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CySolid;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyMath.Collections;
using Torvolio.CyRoof;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;

namespace DortaRo.Common.Tools
{
    /// <summary>
    /// Builds the live cursor preview for TorvolioTool3dUniversal in plan and in 3D. Which parts are
    /// drawn is chosen by cursorFlags; 3D solids go into three geometry nodes (red, yellow, green)
    /// under one group node, and 3D lines go into that group's Lines3D list.
    /// </summary>
    public class Cursor3dUniversal : Torvolio.CyCore.Cursors.Cursor
    {
        /// <summary>
        /// Receives the red, half-transparent solids: bar boxes, the slabs from LocalDrawSlab3D and
        /// the polygon and rectangle fills from LocalDrawPolygon3D. All three nodes are emptied at
        /// the start of each Draw3D, so what they hold is one frame's preview.
        /// </summary>
        protected readonly IGeometryNode nodeRed;
        /// <summary>
        /// Receives only the end boxes that barEleArrowOnEnd adds to bars; unlike the red and green
        /// nodes, its material gets no transparency setting here.
        /// </summary>
        protected readonly IGeometryNode nodeYellow;
        /// <summary>
        /// Receives the triangles of the snapped coplanar surface from DrawSurfaceUnderCursor3D; it
        /// is also cleared when that method or DrawRoofSurfaceUnderCursor3D catches an exception.
        /// </summary>
        protected readonly IGeometryNode nodeGreen;
        /// <summary>
        /// Chooses the color of the crosswire box in DrawCrosswire3D: red when true, blue when
        /// false. Set from outside through CrossWireOnIntersection.
        /// </summary>
        bool crossWireOnIntersection = false;
        /// <summary>
        /// Template solid for every bar preview; it is not drawn itself. Bars clone it or transform
        /// its tessellated faces and scale the result to their length, width and height, so the
        /// template has to keep its unit size. Replaceable through TheUnitBox.
        /// </summary>
        Solid m_TheUnitBox = new Solid();
        /// <summary>
        /// Bit set read on every Draw and Draw3D call; each flag switches one preview part on. The
        /// default shows only the surface under the cursor, and in 3D that flag also makes the
        /// whole preview depend on the tool's IsElementTypOK check.
        /// </summary>
        Cursor3dUniversalFlags cursorFlags = Cursor3dUniversalFlags.surfaceUnderCursor;

        /// <summary>
        /// Builds the scene nodes once per cursor; Draw3D later only empties and refills them, so
        /// the nodes and their materials live as long as the cursor.
        /// </summary>
        public Cursor3dUniversal(Tool tool)
            : base(tool)
        {
            // visuObject is the group node handed to the 3D view in Draw3D; its Lines3D list
            // collects all 3D lines, and the three geometry nodes hang below it.
            this.visuObject = SceneManager.CreateGroupNode();
            this.visuObject.LockDispose = true;
            this.nodeRed = SceneManager.CreateGeometryNode();
            this.nodeYellow = SceneManager.CreateGeometryNode();
            this.nodeGreen = SceneManager.CreateGeometryNode();
            // Parenting the geometry nodes to the group means that adding visuObject to the view
            // brings the filled solids along with the lines.
            this.nodeRed.Parent = this.visuObject;
            this.nodeYellow.Parent = this.visuObject;
            this.nodeGreen.Parent = this.visuObject;
            this.nodeRed.Material = SceneManager.CreateBaseMaterial();
            this.nodeYellow.Material = SceneManager.CreateBaseMaterial();
            this.nodeGreen.Material = SceneManager.CreateBaseMaterial();
            // Color4 components run from 0 to 1: (1,0,0) is red, (1,1,0) yellow, (0,1,0) green.
            this.nodeRed.Material.BaseColor = new Color4(1, 0, 0);
            this.nodeRed.Material.Transparency = 0.5;
            this.nodeYellow.Material.BaseColor = new Color4(1, 1, 0);
            this.nodeGreen.Material.BaseColor = new Color4(0, 1, 0);
            this.nodeGreen.Material.Transparency = 0.5;

            // Makes the template a 1 x 1 x 1 box, which the bar methods then stretch with
            // Matrix34.Scaling(length, width, height).
            m_TheUnitBox.Box(new Vector3(1, 1, 1));
        }

        /// <summary>
        /// Adds one segment to the base cursor's line list used by the 2D Draw; Draw clears that
        /// list first, so lines added here last for one call only.
        /// </summary>
        protected void DrawLine2D(Vector3 point1, Vector3 point2)
        {
            Lines3DAddLine(new Line3(point1, point2));
        }

        /// <summary>
        /// Draws an X, not a plus: the two diagonals of a square of side 2*size around point, with
        /// z forced to 0. Example: point (5,5,2) and size 1 give (4,4,0)-(6,6,0) and
        /// (6,4,0)-(4,6,0).
        /// </summary>
        protected void DrawCrosswire2D(Vector3 point, double size)
        {
            this.DrawLine2D(new Vector3(point.x - size, point.y - size, 0), new Vector3(point.x + size, point.y + size, 0));
            this.DrawLine2D(new Vector3(point.x + size, point.y - size, 0), new Vector3(point.x - size, point.y + size, 0));
        }

        /// <summary>
        /// Plan preview of bars. Nothing is drawn until the tool reports a Count above 0 or holds
        /// prepared axes.
        /// </summary>
        void DrawBarEle2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Count > 0 || theTool.AxisList.Count > 0)
            {
                // The tool's cursor line color and width are copied into the base cursor state
                // before any line is added, so the whole plan preview uses them.
                this.lineColor = theTool.CursorLineColor;
                this.lineWidth = theTool.CursorLineWidth;
                Line3 rubberBandLine = null;
                // The rubber band runs from the first placed point P1 to the current TargetPoint
                // and is left out when noRubberBand is set.
                if (!FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.noRubberBand))
                {
                    rubberBandLine = new Line3();
                    rubberBandLine.p1.CopyValuesFrom(theTool.P1);
                    rubberBandLine.p2.CopyValuesFrom(theTool.TargetPoint);
                    Lines3DAddLine(rubberBandLine);
                }
                // Without prepared axes a one-entry list from P1 to TargetPoint is built, so the
                // same outline code in DrawLines2D serves both the bar in progress and a list of
                // prepared axes.
                if (theTool.AxisList.Count < 1)
                {
                    Line3List axisList = new Line3List();
                    axisList.Add(new Line3(theTool.P1, theTool.TargetPoint));
                    this.DrawLines2D(theTool, axisList);
                    return;
                }
                else
                {
                    this.DrawLines2D(theTool, theTool.AxisList);
                }
            }
        }

        /// <summary>
        /// Outlines the roof surface the tool currently points at, then adds the hatch lines of the
        /// matching representation. Does nothing while CurrRoofSurface is null.
        /// </summary>
        protected void DrawRoofSurface2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.CurrRoofSurface != null)
            {
                this.lineColor = theTool.CursorLineColor;
                this.lineWidth = theTool.CursorLineWidth;

                // Closed outline: k is the next index and wraps to 0 on the last point. With 4
                // points the edges are 0-1, 1-2, 2-3 and 3-0.
                for (int i = 0; i < theTool.CurrRoofSurface.PointCount; i++)
                {
                    int k = 0;
                    if (i + 1 < theTool.CurrRoofSurface.PointCount)
                    {
                        k = i + 1;
                    }
                    Line3 line = new Line3();
                    line.p1.CopyValuesFrom(theTool.CurrRoofSurface.Points[i]);
                    line.p2.CopyValuesFrom(theTool.CurrRoofSurface.Points[k]);
                    Lines3DAddLine(line);
                }
                if (theTool.GlobalRoofSurfacesRep != null)
                {
                    foreach (RepRoofSurface surfRep in theTool.GlobalRoofSurfacesRep)
                    {
                        // A representation matches when its roof surface carries the same Tag as
                        // the current surface; only the first match contributes hatch lines, and
                        // the return stops the search.
                        if (theTool.CurrRoofSurface.Tag == surfRep.roofSurface.Tag)
                        {
                            for (int j = 0; j < surfRep.hatchLines.Count; j++)
                            {
                                Lines3DAddLine(surfRep.hatchLines[j]);
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 3D highlight of the single roof surface under the cursor, drawn as a slab one unit high
        /// above the roof shape's level. It needs at least 3 points and a Tag that is a
        /// BaseRoofSurface for which FindParent yields a BaseRoofShape; otherwise nothing is added.
        /// </summary>
        void DrawRoofSurfaceUnderCursor3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            try
            {
                if (theTool.CurrRoofSurface != null && theTool.CurrRoofSurface.PointCount > 2)
                {
                    BaseRoofSurface BaseRoofSurface = theTool.CurrRoofSurface.Tag as BaseRoofSurface;
                    if (BaseRoofSurface != null)
                    {
                        BaseRoofShape BaseRoofShape = BaseRoofSurface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                        if (BaseRoofShape != null)
                        {
                            Poly3 RoofPoly = theTool.CurrRoofSurface;
                            // The sweep vector (0,0,1) is the extrusion: LocalDrawSlab3D copies
                            // every point up by one unit in z to build the top face.
                            Vector3 N = new Vector3(0, 0, 1);
                            LocalDrawSlab3D(RoofPoly, N, null, BaseRoofShape.GetLevelZ());
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // On failure the exception is logged and the green node is emptied; the rest of
                // the frame still runs.
                Logging.Log(this, "DrawRoofSurfaceUnderCursor3D", ex);
                this.nodeGreen.ClearGeometry();
            }
        }

        /// <summary>
        /// Plan preview of the whole roof the current surface belongs to: every representation
        /// whose surface resolves to the same BaseRoofShape gets its closed outline and all its
        /// hatch lines. Subclasses can override it.
        /// </summary>
        protected virtual void DrawRoofUnderCursor2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.CurrRoofSurface != null)
            {
                this.lineColor = theTool.CursorLineColor;
                this.lineWidth = theTool.CursorLineWidth;
                BaseRoofSurface BaseRoofSurface = theTool.CurrRoofSurface.Tag as BaseRoofSurface;
                if (BaseRoofSurface != null)
                {
                    BaseRoofShape BaseRoofShape = BaseRoofSurface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                    if (BaseRoofShape != null && theTool.GlobalRoofSurfacesRep != null)
                    {
                        // Entries whose roof surface is not tagged with a BaseRoofSurface are
                        // skipped.
                        foreach (RepRoofSurface surfRep in theTool.GlobalRoofSurfacesRep)
                        {
                            BaseRoofSurface surface = ((surfRep.roofSurface).Tag as BaseRoofSurface);
                            if (surface == null)
                            {
                                continue;
                            }
                            BaseRoofShape surfBaseRoofShape = surface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                            // Surfaces of other roof shapes are left out, so with two roofs in the
                            // model only the one holding the current surface is outlined.
                            if (BaseRoofShape == surfBaseRoofShape)
                            {
                                // Same wrap-around as in DrawRoofSurface2D: the last point
                                // connects back to point 0.
                                for (int i = 0; i < surfRep.roofSurface.PointCount; i++)
                                {
                                    int k = 0;
                                    if (i + 1 < surfRep.roofSurface.PointCount)
                                    {
                                        k = i + 1;
                                    }
                                    Line3 line = new Line3();
                                    line.p1.CopyValuesFrom(surfRep.roofSurface.Points[i]);
                                    line.p2.CopyValuesFrom(surfRep.roofSurface.Points[k]);
                                    Lines3DAddLine(line);
                                }
                                for (int i = 0; i < surfRep.hatchLines.Count; i++)
                                {
                                    Lines3DAddLine(surfRep.hatchLines[i]);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Plan version of the reference-edge helper lines. The points and thresholds match
        /// DrawEdgeAndPlumbEdge, but each segment goes through Lines3DAddLine into the 2D line list
        /// instead of into visuObject.Lines3D.
        /// </summary>
        void DrawEdgeAndPlumbEdge2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            try
            {
                if (theTool.Referenceplane != null)
                {
                    ColoredLine3 cLine;
                    // Every helper point is moved 0.001 along the reference plane normal so the
                    // lines sit just off the plane; the edge itself is drawn only when longer than
                    // 0.001.
                    Vector3 offSetVec = theTool.Referenceplane.Normal * 0.001;
                    if (theTool.RefEdge.Length > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(1, 0, 0);
                        cLine.Line.p1.CopyValuesFrom(theTool.RefEdge.p1 + offSetVec);
                        cLine.Line.p2.CopyValuesFrom(theTool.RefEdge.p2 + offSetVec);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        Lines3DAddLine(cLine.Line);
                    }
                    // plumbPoint is what PerpendicularPoint gives for P3 on the line through
                    // RefEdge.p1 and RefEdge.p2. A null result, or P3 closer than 0.001 to that
                    // point, ends the method before any of the later lines appear.
                    Vector3 plumbPoint = TorvolioTool3dUniversal.PerpendicularPoint(theTool.RefEdge.p1, theTool.RefEdge.p2, theTool.P3);
                    if (plumbPoint == null)
                    {
                        return;
                    }
                    if (plumbPoint.GetDistanceTo(theTool.P3) < 0.001)
                    {
                        return;
                    }
                    cLine = new ColoredLine3();
                    cLine.Color = new Color4(1, 0, 0);
                    cLine.Line.p1.CopyValuesFrom(plumbPoint + offSetVec);
                    cLine.Line.p2.CopyValuesFrom(theTool.P3 + offSetVec);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    Lines3DAddLine(cLine.Line);
                    Vector3 plumbPoint2 = TorvolioTool3dUniversal.PerpendicularPoint(theTool.RefEdge.p1, theTool.RefEdge.p2, theTool.TargetPoint);
                    if (plumbPoint2 == null)
                    {
                        return;
                    }
                    // cPoint repeats P3's offset from the edge at plumbPoint2. Example, if
                    // PerpendicularPoint returns the foot of the perpendicular: edge
                    // (0,0,0)-(10,0,0), P3 (2,3,0) and target (6,1,0) give plumbPoint (2,0,0),
                    // plumbPoint2 (6,0,0) and cPoint (6,3,0); the segments are (2,0,0)-(2,3,0),
                    // (6,0,0)-(6,1,0) and (6,3,0)-(2,3,0).
                    Vector3 cPoint = plumbPoint2 + (theTool.P3 - plumbPoint);
                    if (plumbPoint2.GetDistanceTo(theTool.TargetPoint) > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(1, 0, 0);
                        cLine.Line.p1.CopyValuesFrom(plumbPoint2 + offSetVec);
                        cLine.Line.p2.CopyValuesFrom(theTool.TargetPoint + offSetVec);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        Lines3DAddLine(cLine.Line);
                    }
                    if (cPoint.GetDistanceTo(theTool.P3) > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(0, 1, 0);
                        cLine.Line.p1.CopyValuesFrom(cPoint + offSetVec);
                        cLine.Line.p2.CopyValuesFrom(theTool.P3 + offSetVec);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        Lines3DAddLine(cLine.Line);
                    }
                }
            }
            catch (Exception e)
            {
                // Errors are logged and swallowed; lines added before the failure stay in the
                // list.
                Logging.Log(this, "DrawEdgeAndPlumbEdge2D", e);
            }
        }

        /// <summary>
        /// Runs each 2D part whose flag is set, in a fixed order. Flags are tested independently,
        /// so one preview can combine several parts. Nothing is drawn when the cursor's tool is not
        /// a TorvolioTool3dUniversal.
        /// </summary>
        protected virtual void Draw2DPrimitives(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            TorvolioTool3dUniversal theTool = this.Tool as TorvolioTool3dUniversal;
            if (theTool == null)
                return;

            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEle) || FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleWireframe))
            {
                DrawBarEle2D(theTool, point);
            }
            // barEleTwoPoints uses the same plan outline as barEle, here called with the tool's
            // P2.
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleTwoPoints))
            {
                DrawBarEle2D(theTool, theTool.P2);
            }

            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.surfaceUnderCursor))
            {
                DrawRoofSurface2D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.roofUnderCursor))
            {
                DrawRoofUnderCursor2D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.edgeAndPlumbEdge))
            {
                DrawEdgeAndPlumbEdge2D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.polygon))
            {
                DrawPolygon2D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.rect))
            {
                DrawRect2D(theTool, point);
            }
        }
        /// <summary>
        /// 2D entry point. The base line list is emptied first so lines from the previous cursor
        /// position do not pile up. Then the primitives are collected, and only after that does the
        /// base Draw run, here with a new default Vector3 in place of point.
        /// </summary>
        public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            this.Lines3DClear();
            this.Draw2DPrimitives(graphics, viewMap, point);
            base.Draw(graphics, viewMap, new Vector3());
        }
        /// <summary>
        /// Plus-shaped 3D marker: three segments of length 2*size along x, y and z through point,
        /// each in col. A null point draws nothing. Example: point (1,2,3) and size 0.1 give an x
        /// segment from 0.9 to 1.1 at y 2, z 3, and likewise along y and z.
        /// </summary>
        protected void DrawCrosswire3D(Vector3 point, double size, Color4 col)
        {
            if (point == null)
            {
                return;
            }
            ColoredLine3 cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.CopyValuesFrom(point);
            cLine.Line.p1.x -= size;
            cLine.Line.p2.CopyValuesFrom(point);
            cLine.Line.p2.x += size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);
            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.CopyValuesFrom(point);
            cLine.Line.p1.y -= size;
            cLine.Line.p2.CopyValuesFrom(point);
            cLine.Line.p2.y += size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);
            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.CopyValuesFrom(point);
            cLine.Line.p1.z -= size;
            cLine.Line.p2.CopyValuesFrom(point);
            cLine.Line.p2.z += size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);
        }

        /// <summary>
        /// Wire cube with half-edge size centred on point, built as 12 separate segments in col.
        /// The first four lie in the face y = point.y - size and the next four in the face y =
        /// point.y + size. The last four run along y and join the corners of those two faces.
        /// </summary>
        void DrawCrosswireBox3D(Vector3 point, double size, Color4 col)
        {
            if (point == null)
            {
                return;
            }
            ColoredLine3 cLine;

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y - size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x + size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y - size;
            cLine.Line.p2.z = point.z + size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x + size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y - size;
            cLine.Line.p2.z = point.z + size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y - size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y + size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x + size;
            cLine.Line.p1.y = point.y + size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z + size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x + size;
            cLine.Line.p1.y = point.y + size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z + size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y + size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x + size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x + size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z + size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3();
            cLine.Color = col;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z + size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);
        }

        /// <summary>
        /// Composite crosswire: a red plus at targetPoint, an optional box at point, and, when a
        /// reference plane is given and point differs from targetPoint, a blue plus at point with a
        /// green line joining the two.
        /// </summary>
        protected void DrawCrosswire3D(PlanePN paraRefPlane, double size, Vector3 targetPoint, Vector3 point)
        {
            DrawCrosswire3D(targetPoint, size, new Color4(1, 0, 0));

            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.crossWireBox))
            {
                // The box is red while CrossWireOnIntersection is true and blue otherwise; it is
                // centred on point, not on targetPoint.
                if (crossWireOnIntersection)
                {
                    DrawCrosswireBox3D(point, size, new Color4(1, 0, 0));
                }
                else
                {
                    DrawCrosswireBox3D(point, size, new Color4(0, 0, 1));
                }
            }
            if (paraRefPlane != null)
            {
                // The 0.001 threshold keeps the second marker and the connector away when point
                // and targetPoint practically coincide.
                if (point.GetDistanceTo(targetPoint) > 0.001)
                {
                    DrawCrosswire3D(point, size, new Color4(0, 0, 1));
                    ColoredLine3 cLine = new ColoredLine3();
                    cLine.Color = new Color4(0, 1, 0);
                    cLine.Line.p1.CopyValuesFrom(targetPoint);
                    cLine.Line.p2.CopyValuesFrom(point);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);
                }
            }
        }

        /// <summary>
        /// Takes the marker size from the tool's world snap radius and falls back to 0.1 when that
        /// radius is 0 or negative. Example: a radius of 0.25 gives plus arms from -0.25 to +0.25
        /// around the target.
        /// </summary>
        void DrawCrosswire3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            double size = 0.1;
            double size2 = theTool.GetWourldSnapRadius();
            if (size2 > 0)
            {
                size = size2;
            }
            DrawCrosswire3D(theTool.Referenceplane, size, theTool.TargetPoint, point);
        }

        /// <summary>
        /// Draws one bar from a known placement matrix m and a size given as x length, y width and
        /// z height, by transforming a clone of the unit box. Bars shorter than 0.01 are skipped.
        /// Red faces come from barEle, white edges from barEleWireframe and a yellow end box from
        /// barEleArrowOnEnd.
        /// </summary>
        protected void DrawBarEle3D(Matrix34 m, Vector3 sizexyz)
        {
            try
            {
                double length = sizexyz.x;
                if (length < 0.01)
                {
                    return;
                }
                Solid aSolid = m_TheUnitBox.Clone() as Solid;

                double width = sizexyz.y;
                double height = sizexyz.z;
                // Read left to right, the box is scaled to length x width x height, shifted by
                // half the width in y and the full height in z, and then placed by m. Example:
                // length 3, width 0.2 and height 0.4 give Scaling(3, 0.2, 0.4) followed by
                // Translation(0, -0.1, -0.4). With a unit box spanning 0 to 1, this centres the
                // cross-section on the axis in y and puts it below the axis in z.
                Matrix34 scale34 = Matrix34.Scaling(length, width, height)
                                   * Matrix34.Translation(0, -0.5 * width, -1.0 * height)
                                   * m;
                aSolid.Transform(new Matrix4(scale34));
                // FacesPolys is taken after the transform, so these polygons are already in world
                // coordinates and serve directly for both the faces and the wireframe.
                Poly3ExList facesPoly = aSolid.FacesPolys();
                if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEle))
                {
                    foreach (Poly3Ex poly in facesPoly)
                    {
                        Triangle3List tris = Tesselator.Tesselate(poly);
                        if (tris != null)
                        {
                            foreach (Triangle3 tri in tris)
                            {
                                this.nodeRed.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                                this.nodeRed.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                                this.nodeRed.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                                this.nodeRed.AddFace();
                            }
                        }
                    }
                }
                if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleWireframe))
                {
                    Color4 whiteCol = new Color4(1, 1, 1);
                    foreach (Poly3Ex poly in facesPoly)
                    {
                        foreach (Poly3 cont in poly.Contours)
                        {
                            // Each contour gives Count-1 segments between consecutive points; a
                            // closing segment appears only if the contour repeats its first point
                            // at the end.
                            for (int i = 0; i < cont.Points.Count - 1; i++)
                            {
                                ColoredLine3 cLine = new ColoredLine3();
                                cLine.Line.p1.CopyValuesFrom(cont.Points[i]);
                                cLine.Line.p2.CopyValuesFrom(cont.Points[i + 1]);
                                cLine.Color = whiteCol;
                                cLine.Endless = false;
                                cLine.ParentNode = this.visuObject;
                                this.visuObject.Lines3D.Add(cLine);
                            }
                        }
                    }
                }

                // aSolid has already been transformed above, so the end box starts again from a
                // new clone of the template.
                aSolid = m_TheUnitBox.Clone() as Solid;

                if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleArrowOnEnd))
                {
                    double eps = 0.005;
                    double arrowLength = 0.2;
                    // The end box is 0.2 long unless the bar is shorter than 0.1; then it is 30 %
                    // of the bar. Example: length 0.05 gives 0.2 > 0.15, so the box is 0.015 long;
                    // length 0.1 gives 0.2 > 0.2, which is false, so it stays 0.2.
                    if (arrowLength > length + 0.1)
                    {
                        arrowLength = 0.3 * length;
                    }
                    // The end box is enlarged by eps (0.005) in width and height and moved to
                    // start at length - arrowLength along the axis. With a 0-to-1 unit box, the
                    // -0.5*eps shifts spread the enlargement evenly to both sides, so the box
                    // slightly encloses the bar's last stretch instead of coinciding with its
                    // faces.
                    scale34 = Matrix34.Scaling(arrowLength, width + eps, height + eps) * Matrix34.Translation(0, -0.5 * width, -1.0 * height) * Matrix34.Translation(length - arrowLength, -0.5 * eps, -0.5 * eps) * m;
                    aSolid.Transform(new Matrix4(scale34));
                    facesPoly = aSolid.FacesPolys();
                    foreach (Poly3Ex poly in facesPoly)
                    {
                        Triangle3List tris = Tesselator.Tesselate(poly);
                        if (tris != null)
                        {
                            foreach (Triangle3 tri in tris)
                            {
                                this.nodeYellow.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                                this.nodeYellow.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                                this.nodeYellow.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                                this.nodeYellow.AddFace();
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "DrawBar3D", e);
            }
        }

        /// <summary>
        /// Draws bars for a list of axes. Unlike the overload above, the unit box is tessellated
        /// once in its own coordinates, and every triangle is then moved per axis with MultPoint,
        /// so tessellation happens once per call rather than once per bar.
        /// </summary>
        void DrawBarEle3D(TorvolioTool3dUniversal theTool, Line3List axisList)
        {
            try
            {
                Solid aSolid = m_TheUnitBox.Clone() as Solid;
                double length = 0.0;
                double width = theTool.CrossSectionWidth;
                double height = theTool.CrossSectionHeight;

                double eps = 0.005;
                double arrowLength = 0.2;
                Poly3ExList facesPoly = aSolid.FacesPolys();
                Triangle3List tris = null;
                // tris stays null unless barEle or barEleTwoPoints is set. The wireframe and the
                // end box are nested under tris != null, so with barEleWireframe as the only bar
                // flag this method adds nothing.
                if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEle) || FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleTwoPoints))
                {
                    tris = new Triangle3List();
                    foreach (Poly3Ex poly in facesPoly)
                    {
                        Triangle3List triList = Tesselator.Tesselate(poly);
                        if (triList != null)
                        {
                            tris.AddRange(triList);
                        }
                    }
                }
                foreach (Line3 axis in axisList)
                {
                    length = axis.Length;
                    width = theTool.CrossSectionWidth;
                    height = theTool.CrossSectionHeight;
                    // Axes shorter than 0.001 are skipped, so a rubber band whose end still sits
                    // on P1 adds no geometry.
                    if (Util.Abs(length) < 0.001)
                    {
                        continue;
                    }

                    // GetBarMatrix supplies the placement for this axis; the scaling and offsets
                    // below are the same as in the single-bar overload.
                    Matrix34 m = theTool.GetBarMatrix(axis);

                    // A Vector3 stored in the start point's Tag overrides the cross-section for
                    // this axis: its y is the width and its z the height, and its x is not read.
                    // Width and height are reset from the tool on each pass, so one axis's
                    // override does not carry into the next.
                    Vector3 dim = axis.p1.Tag as Vector3;
                    if (dim != null)
                    {
                        width = dim.y;
                        height = dim.z;
                    }

                    if (tris != null)
                    {
                        Matrix34 scale34 = Matrix34.Scaling(length, width, height)
                                           * Matrix34.Translation(0, -0.5 * width, -1.0 * height)
                                           * m;
                        foreach (Triangle3 tri in tris)
                        {
                            Triangle3 tx = new Triangle3(scale34.MultPoint(tri.p1), scale34.MultPoint(tri.p2), scale34.MultPoint(tri.p3));
                            this.nodeRed.AddVertex(tx.p1, new Vector2(tx.p1.x, tx.p1.y));
                            this.nodeRed.AddVertex(tx.p2, new Vector2(tx.p2.x, tx.p2.y));
                            this.nodeRed.AddVertex(tx.p3, new Vector2(tx.p3.x, tx.p3.y));
                            this.nodeRed.AddFace();
                        }

                        if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleWireframe))
                        {
                            // The edges here are black, while the Matrix34 overload draws them
                            // white.
                            Color4 color = new Color4(System.Drawing.Color.Black);
                            foreach (Poly3Ex poly in facesPoly)
                            {
                                foreach (Poly3 cont in poly.Contours)
                                {
                                    for (int i = 0; i < cont.Points.Count - 1; i++)
                                    {
                                        ColoredLine3 cLine = new ColoredLine3();
                                        cLine.Line.p1.CopyValuesFrom(scale34.MultPoint(cont.Points[i]));
                                        cLine.Line.p2.CopyValuesFrom(scale34.MultPoint(cont.Points[i + 1]));
                                        cLine.Color = color;
                                        cLine.Endless = false;
                                        cLine.ParentNode = this.visuObject;
                                        this.visuObject.Lines3D.Add(cLine);
                                    }
                                }
                            }
                        }

                        // Arrow
                        if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleArrowOnEnd))
                        {

                            // arrowLength starts from the 0.2 default for each axis, so a short
                            // axis does not shrink the arrows of later axes.
                            arrowLength = 0.2;
                            if (arrowLength > length + 0.1)
                            {
                                arrowLength = 0.3 * length;
                            }
                            // Same end-box matrix as in the single-bar overload; the shared
                            // unit-box triangles are placed by it a second time and go to the
                            // yellow node.
                            scale34 = Matrix34.Scaling(arrowLength, width + eps, height + eps) * Matrix34.Translation(0, -0.5 * width, -1.0 * height) * Matrix34.Translation(length - arrowLength, -0.5 * eps, -0.5 * eps) * m;

                            foreach (Triangle3 tri in tris)
                            {

                                Triangle3 tx = new Triangle3(scale34.MultPoint(tri.p1), scale34.MultPoint(tri.p2), scale34.MultPoint(tri.p3));
                                this.nodeYellow.AddVertex(tx.p1, new Vector2(tx.p1.x, tx.p1.y));
                                this.nodeYellow.AddVertex(tx.p2, new Vector2(tx.p2.x, tx.p2.y));
                                this.nodeYellow.AddVertex(tx.p3, new Vector2(tx.p3.x, tx.p3.y));
                                this.nodeYellow.AddFace();
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "DrawBar3DList", e);
            }
        }

        /// <summary>
        /// Plan outline of bars. For each axis, the unit box's face contours are moved by the same
        /// bar matrix as in 3D and added as polylines through Lines3DAddPoly, plus the end box when
        /// barEleArrowOnEnd is set. The tool's cross-section is checked once up front: below 0.0001
        /// in width or height nothing is drawn, even for axes that carry their own size in Tag.
        /// </summary>
        void DrawLines2D(TorvolioTool3dUniversal theTool, Line3List axisList)
        {
            Solid aSolid = m_TheUnitBox.Clone() as Solid;
            double length = 0.0;
            double width = theTool.CrossSectionWidth;
            double height = theTool.CrossSectionHeight;

            if (width < 0.0001 || height < 0.0001)
            {
                return;
            }

            double eps = 0.005;
            double arrowLength = 0.2;
            Poly3ExList facesPoly = aSolid.FacesPolys();
            // Same per-axis rules as in DrawBarEle3D: axes under 0.001 are skipped, and a Vector3
            // in axis.p1.Tag overrides width and height.
            foreach (Line3 axis in axisList)
            {
                length = axis.Length;
                width = theTool.CrossSectionWidth;
                height = theTool.CrossSectionHeight;
                if (Util.Abs(length) < 0.001)
                {
                    continue;
                }

                Matrix34 m = theTool.GetBarMatrix(axis);

                Vector3 dim = axis.p1.Tag as Vector3;
                if (dim != null)
                {
                    width = dim.y;
                    height = dim.z;
                }

                Matrix34 scale34 = Matrix34.Scaling(length, width, height)
                                   * Matrix34.Translation(0, -0.5 * width, -1.0 * height)
                                   * m;
                foreach (Poly3Ex poly in facesPoly)
                {
                    foreach (Poly3 cont in poly.Contours)
                    {
                        Poly3 p3 = new Poly3();
                        foreach (Vector3 vec in cont.Points)
                        {
                            p3.Points.Add(scale34.MultPoint(vec));
                        }
                        Lines3DAddPoly(p3);
                    }
                }

                // Arrow
                if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleArrowOnEnd))
                {

                    // The end-box length restarts at 0.2 for every axis; the same 0.1 threshold as
                    // in 3D shrinks it to 30 % of a very short bar.
                    arrowLength = 0.2;
                    if (arrowLength > length + 0.1)
                    {
                        arrowLength = 0.3 * length;
                    }
                    scale34 = Matrix34.Scaling(arrowLength, width + eps, height + eps) * Matrix34.Translation(0, -0.5 * width, -1.0 * height) * Matrix34.Translation(length - arrowLength, -0.5 * eps, -0.5 * eps) * m;

                    foreach (Poly3Ex poly in facesPoly)
                    {
                        foreach (Poly3 cont in poly.Contours)
                        {
                            Poly3 p3 = new Poly3();
                            foreach (Vector3 vec in cont.Points)
                            {
                                p3.Points.Add(scale34.MultPoint(vec));
                            }
                            Lines3DAddPoly(p3);
                        }
                    }
                }

            }
        }



        /// <summary>
        /// 3D counterpart of DrawBarEle2D. The bar ends at point, which Draw3DPrimitives passes as
        /// the tool's TargetPoint, and a rubber band from P1 to that point can be added.
        /// </summary>
        void DrawBar3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Count > 0 || theTool.AxisList.Count > 0)
            {
                ColoredLine3 rubberBandLine = null;
                // The rubber band is built before the bar but added to Lines3D after it, so it
                // follows the bar's wireframe lines in the list.
                if (!FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.noRubberBand))
                {
                    rubberBandLine = new ColoredLine3();
                    rubberBandLine.Line.p1.CopyValuesFrom(theTool.P1);
                    rubberBandLine.Line.p2.CopyValuesFrom(point);
                    rubberBandLine.Endless = false;
                    rubberBandLine.ParentNode = this.visuObject;
                }

                // Without prepared axes a single axis from P1 to point is built, as in the 2D
                // fallback.
                if (theTool.AxisList.Count < 1)
                {
                    Line3List axisList = new Line3List();
                    axisList.Add(new Line3(theTool.P1.Clone() as Vector3, point.Clone() as Vector3));
                    DrawBarEle3D(theTool, axisList);
                }
                else
                {
                    DrawBarEle3D(theTool, theTool.AxisList);
                }

                if (rubberBandLine != null)
                {
                    this.visuObject.Lines3D.Add(rubberBandLine);
                }
            }
        }

        /// <summary>
        /// Area is half the length of the cross product. Example: (0,0,0), (2,0,0) and (0,3,0) give
        /// v1 (2,0,0), v2 (0,3,0), cross product (0,0,6) and area 3.
        /// </summary>
        private static double TriangleArea(Triangle3 tri)
        {
            Vector3 v1 = tri.p2 - tri.p1;
            Vector3 v2 = tri.p3 - tri.p1;
            Vector3 v3 = Vector3.CrossProduct(v1, v2);

            return Util.Abs(0.5 * v3.Length);
        }

        /// <summary>
        /// Fills the green node with the coplanar triangles that SurfaceUnderCursor finds; a null
        /// result leaves the node empty. As in the other fill methods, each vertex's texture
        /// coordinate is its own x and y, a plain projection onto the XY plane.
        /// </summary>
        protected void DrawSurfaceUnderCursor3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            try
            {
                Triangle3List ts = SurfaceUnderCursor(theTool, point);
                if (ts == null)
                {
                    return;
                }

                foreach (Triangle3 t in ts)
                {
                    nodeGreen.AddVertex(t.p1, new Vector2(t.p1.x, t.p1.y));
                    nodeGreen.AddVertex(t.p2, new Vector2(t.p2.x, t.p2.y));
                    nodeGreen.AddVertex(t.p3, new Vector2(t.p3.x, t.p3.y));
                    nodeGreen.AddFace();
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "DrawSurfaceUnderCursor3D", e);
                this.nodeGreen.ClearGeometry();
            }
        }

        /// <summary>
        /// Extrudes a polygon into a slab. The polygon is lifted to levelZ, and a copy is moved by
        /// sweepVec. Bottom, top and side edges are added as lines in col, or in the ColoredLine3
        /// default when col is null, and caps and sides are filled red. Example: a triangle with
        /// sweepVec (0,0,1) gives 9 lines, the tessellated caps and 6 side triangles.
        /// </summary>
        protected void LocalDrawSlab3D(Poly3 polyIN, Vector3 sweepVec, Color4 col, double levelZ = 0.0)
        {
            try
            {
                // The work is done on the object returned by Clone, and the z shift by levelZ is
                // applied to that object.
                Poly3 poly = polyIN.Clone() as Poly3;
                poly.Translate(0, 0, levelZ);
                Poly3 poly2 = new Poly3();
                foreach (Vector3 v in poly.Points)
                {
                    poly2.Points.Add(v + sweepVec);
                }
                for (int k = 0; k < poly.Points.Count; k++)
                {
                    // k2 wraps to 0 for the last point, so the ring is closed: with 3 points the
                    // edge pairs are 0-1, 1-2 and 2-0.
                    int k2 = (k + 1) % (poly.Points.Count);

                    ColoredLine3 cLine = new ColoredLine3();
                    if (col != null)
                    {
                        cLine.Color = col;
                    }
                    cLine.Line.p1.CopyValuesFrom(poly.Points[k]);
                    cLine.Line.p2.CopyValuesFrom(poly.Points[k2]);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);

                    cLine = new ColoredLine3();
                    if (col != null)
                    {
                        cLine.Color = col;
                    }
                    cLine.Line.p1.CopyValuesFrom(poly2.Points[k]);
                    cLine.Line.p2.CopyValuesFrom(poly2.Points[k2]);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);

                    cLine = new ColoredLine3();
                    if (col != null)
                    {
                        cLine.Color = col;
                    }
                    cLine.Line.p1.CopyValuesFrom(poly.Points[k]);
                    cLine.Line.p2.CopyValuesFrom(poly2.Points[k]);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);

                }

                // Caps are tessellated only from 3 points up.
                if (poly.Points.Count > 2)
                {

                    Triangle3List triangles = Tesselator.Tesselate(poly);
                    if (triangles != null)
                    {
                        foreach (Triangle3 tri in triangles)
                        {
                            // The bottom cap's triangle is added in reverse order (p3, p2, p1), so
                            // its winding runs opposite to the top cap's, which is added as p1,
                            // p2, p3.
                            this.nodeRed.AddVertex(tri.p3, new Vector2(tri.p1.x, tri.p1.y));
                            this.nodeRed.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                            this.nodeRed.AddVertex(tri.p1, new Vector2(tri.p3.x, tri.p3.y));
                            this.nodeRed.AddFace();
                        }
                    }
                    triangles = Tesselator.Tesselate(poly2);
                    if (triangles != null)
                    {
                        foreach (Triangle3 tri in triangles)
                        {
                            this.nodeRed.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                            this.nodeRed.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                            this.nodeRed.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                            this.nodeRed.AddFace();
                        }
                    }
                }
                // Each side quad, between edge k-k2 of the bottom and the same edge of the top, is
                // split into two triangles: (bottom k, bottom k2, top k) and (bottom k2, top k2,
                // top k).
                if (poly.Points.Count > 1)
                {
                    for (int k = 0; k < poly.Points.Count; k++)
                    {
                        int k2 = (k + 1) % (poly.Points.Count);
                        this.nodeRed.AddVertex(poly.Points[k], new Vector2(0, 0));
                        this.nodeRed.AddVertex(poly.Points[k2], new Vector2(1, 0));
                        this.nodeRed.AddVertex(poly2.Points[k], new Vector2(0, 1));
                        this.nodeRed.AddFace();

                        this.nodeRed.AddVertex(poly.Points[k2], new Vector2(0, 0));
                        this.nodeRed.AddVertex(poly2.Points[k2], new Vector2(1, 1));
                        this.nodeRed.AddVertex(poly2.Points[k], new Vector2(-1, 0));
                        this.nodeRed.AddFace();
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "LocalDrawPolygon3D", e);
            }
        }

        /// <summary>
        /// 3D highlight of the whole roof: every BaseRoofSurface that FindChildren returns under
        /// the current surface's BaseRoofShape is drawn as a one-unit slab at the shape's level.
        /// When the tagged surface has no BaseRoofShape parent, the plain surface under the cursor
        /// is drawn in green instead; a surface without a BaseRoofSurface tag draws nothing.
        /// </summary>
        protected virtual void DrawRoofUnderCursor3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            try
            {
                if (theTool.CurrRoofSurface != null)
                {
                    BaseRoofSurface BaseRoofSurface = theTool.CurrRoofSurface.Tag as BaseRoofSurface;
                    if (BaseRoofSurface != null)
                    {
                        BaseRoofShape BaseRoofShape = BaseRoofSurface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                        if (BaseRoofShape != null)
                        {
                            Vector3 N = new Vector3(0, 0, 1);
                            foreach (IBaseObject bo in BaseRoofShape.FindChildren(typeof(BaseRoofSurface), true))
                            {
                                BaseRoofSurface surf = (BaseRoofSurface)bo;

                                // Surfaces without a polygon or with fewer than 3 points are
                                // skipped, since they cannot form a cap.
                                if (surf.RoofSurface != null && surf.RoofSurface.PointCount > 2)
                                {
                                    Poly3 RoofPoly = surf.RoofSurface;
                                    theTool.CurrRoofSurface.GetPolygonPlane();
                                    LocalDrawSlab3D(RoofPoly, N, null, BaseRoofShape.GetLevelZ());
                                }
                            }
                        }
                        else
                        {
                            DrawSurfaceUnderCursor3D(theTool, point);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "DrawRoofUnderCursor3D", ex);
            }
        }

        /// <summary>
        /// Gets the surface located by the <see cref="SnapData"/> coordinates.
        /// The surface is given back as list of triangles.
        /// </summary>
        /// <remarks>The returned list it by definition a list of coplanar triangles.
        /// All triangles in the list are part of the same coplanar surface,
        /// which is intersected at the location of the click, given by the snapData.</remarks>
        ///
        /// <param name="theTool">The current active tool</param>
        /// <returns>The list of triangles or null</returns>

        public static Triangle3List SurfaceUnderCursor(Tool theTool, Vector3 point)
        {
            try
            {
                // Only the first snap entry is used. It must name a 3D object and a triangle index
                // of 0 or more; otherwise the result is null.
                SnapInfo snapInfos = theTool.SnapInfo;

                if (snapInfos != null && snapInfos.Count > 0)
                {
                    SnapData sd = snapInfos[0];
                    if (sd.SnapObject3D == null || sd.SnapObject3DTriangleID < 0)
                    {
                        return null;
                    }

                    Vector3 clickPlaneNormal = new Vector3();
                    Vector3 v2 = new Vector3();
                    Vector3 v3 = new Vector3();

                    IDisplayList displayList = sd.SnapObject3D.DisplayList;
                    int i1 = 0;
                    int i2 = 0;
                    int i3 = 0;
                    Vector3 p1 = new Vector3();
                    Vector3 p2 = new Vector3();
                    Vector3 p3 = new Vector3();

                    Triangle3List theTriangleList = new Triangle3List();

                    // The clicked triangle is read through the display list: GetFace gives three
                    // vertex indices, and GetVertex fills the prepared vectors.
                    displayList.GetFace(sd.SnapObject3DTriangleID, ref i1, ref i2, ref i3);
                    displayList.GetVertex(i1, p1);
                    displayList.GetVertex(i2, p2);
                    displayList.GetVertex(i3, p3);

                    Triangle3 clickTri = new Triangle3(p1, p2, p3);
                    if (TriangleArea(clickTri) < 0.00000001)
                    {
                        return null; //irgendwie kann das vorkommen dass da ein dreieck dabei ist das 0 flächet hat, wird dann meist snapped, hier ausschliessen
                    }

                    // The clicked triangle's normal is the reference that every other face is
                    // compared with.
                    clickPlaneNormal = clickTri.Normal.Clone() as Vector3;

                    // Above 10000 faces the scan is skipped, and the result is only the clicked
                    // triangle, moved into world coordinates.
                    if (sd.SnapObject3D.DisplayList.FaceCount > 10000)
                    {
                        clickTri.Transform(sd.SnapObject3D.WorldTransform.Matrix);
                        theTriangleList.Add(clickTri);
                    }
                    else
                    {
                        // Faces are compared in the display list's own coordinates; only the faces
                        // that are kept are moved to world space.
                        for (int f = 0; f < sd.SnapObject3D.DisplayList.FaceCount; ++f)
                        {
                            displayList.GetFaceNormal(f, v3);

                            // A face is kept only if its normal points the same way. With unit
                            // normals, a dot product within 0.00001 of 1 means parallel and same
                            // direction, so a back face with a dot product of -1 is rejected.
                            if (Util.Abs(Vector3.DotProduct(clickPlaneNormal, v3) - 1) < 0.00001)
                            {
                                displayList.GetFace(f, ref i1, ref i2, ref i3);
                                displayList.GetVertex(i1, p1);
                                displayList.GetVertex(i2, p2);
                                displayList.GetVertex(i3, p3);
                                displayList.GetFaceNormal(f, v3);

                                // Same orientation is not enough, because two parallel faces can
                                // lie at different offsets. The plane constants D are therefore
                                // compared too and must agree within 0.00001.
                                Plane p = new Plane(v3, p1);
                                Plane p2_ = new Plane(clickPlaneNormal, clickTri.p1);

                                if (Util.Abs(p.D - p2_.D) < 0.00001)
                                {
                                    Triangle3 newTri = new Triangle3(p1, p2, p3);
                                    if (TriangleArea(newTri) > 0.00000001)  //irgendwie kann das vorkommen dass da ein dreieck dabei ist das 0 flächet hat, wird dann meist snapped, hier ausschliessen
                                    {
                                        newTri.Transform(sd.SnapObject3D.WorldTransform.Matrix);
                                        theTriangleList.Add(newTri);
                                    }
                                }
                            }
                        }
                    }
                    // The list holds every face that passed both tests, which can include the
                    // clicked triangle itself; it can also be empty.
                    return theTriangleList;
                }

                return null;
            }
            catch (Exception ex)
            {
                // The method is static, so the log entry has no owner object; any failure returns
                // null, like the other no-surface cases.
                Logging.Log(null, "SurfaceUnderCursor", ex);
                return null;
            }
        }

        /// <summary>
        /// Marks the edge the tool snaps to. With a reference plane, both endpoints are projected
        /// onto it, lifted by 0.002 along its normal and drawn in red. If either endpoint lay more
        /// than 0.0001 off the plane, the real edge is also drawn in blue.
        /// </summary>
        void DrawEdgeUnderCursor3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            try
            {
                Line3 snapEdge = theTool.GetSnapEdge(theTool.SnapInfo);

                if (snapEdge != null)
                {
                    double offset1 = 0.0;
                    double offset2 = 0.0;
                    Vector3 p1 = snapEdge.p1.Clone() as Vector3;
                    Vector3 p2 = snapEdge.p2.Clone() as Vector3;

                    if (theTool.Referenceplane != null)
                    {
                        offset1 = theTool.Referenceplane.DistanceToPoint(snapEdge.p1);
                        offset2 = theTool.Referenceplane.DistanceToPoint(snapEdge.p2);
                        Vector3 offSetVec = theTool.Referenceplane.Normal * 0.002;
                        // Subtracting the normal times the distance moves each point onto the
                        // plane, assuming DistanceToPoint is signed along Normal. Example: plane z
                        // = 0 with normal (0,0,1) and edge (0,0,1)-(4,0,1) give offsets of 1; the
                        // red line runs (0,0,0.002)-(4,0,0.002), and the blue line shows the
                        // original edge.
                        p1 = p1 - theTool.Referenceplane.Normal * offset1 + offSetVec;
                        p2 = p2 - theTool.Referenceplane.Normal * offset2 + offSetVec;
                    }
                    Line3 rLine = new Line3(p1, p2);
                    ColoredLine3 cLine = new ColoredLine3();
                    cLine.Color = new Color4(1, 0, 0);
                    cLine.Line.p1.CopyValuesFrom(rLine.p1);
                    cLine.Line.p2.CopyValuesFrom(rLine.p2);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);

                    // Without a reference plane both offsets stay 0, so only the red line, which
                    // is the edge itself, is drawn.
                    if (Util.Abs(offset1) > 0.0001 || Util.Abs(offset2) > 0.0001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(0, 0, 1);
                        cLine.Line.p1.CopyValuesFrom(snapEdge.p1);
                        cLine.Line.p2.CopyValuesFrom(snapEdge.p2);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "DrawEdgeUnderCursor3D", e);
            }
        }


        /// <summary>
        /// Draws a copy of the reference edge, shifted so it passes through the target point, all
        /// within the reference plane. Edge and target are first projected onto the plane, and the
        /// copy is drawn in red. When the shift exceeds 0.001, the projected original (red) and a
        /// green connector from the foot point to the target are added.
        /// </summary>
        void DrawEdgeAndParallelEdge(TorvolioTool3dUniversal theTool)
        {
            try
            {
                if (theTool.Referenceplane != null)
                {
                    double offset1 = theTool.Referenceplane.DistanceToPoint(theTool.RefEdge.p1);
                    double offset2 = theTool.Referenceplane.DistanceToPoint(theTool.RefEdge.p2);
                    Vector3 offSetVec = theTool.Referenceplane.Normal * 0.001;
                    Vector3 rLP1 = theTool.RefEdge.p1 - theTool.Referenceplane.Normal * offset1;
                    Vector3 rLP2 = theTool.RefEdge.p2 - theTool.Referenceplane.Normal * offset2;
                    Line3 rLine = new Line3(rLP1, rLP2);
                    double offset3 = theTool.Referenceplane.DistanceToPoint(theTool.TargetPoint);
                    Vector3 targetPWOffset = theTool.TargetPoint - theTool.Referenceplane.Normal * offset3;
                    // d is used as a distance from rLP1 along the edge's unit direction to the
                    // plumb point.
                    double d = Vector3.GetLambdaPlumb(rLP1, rLP2, targetPWOffset);
                    Vector3 plumbPoint = rLP1 + Vector3.Normalize(rLP2 - rLP1) * d;
                    // offsetP is the shift applied to both edge ends to get the parallel line.
                    // Example, if d is the distance to the foot of the perpendicular: edge
                    // (0,0,0)-(10,0,0) and target (4,3,0) give d 4, plumbPoint (4,0,0), offsetP
                    // (0,3,0), the parallel (0,3,0)-(10,3,0) and the green connector
                    // (4,0,0)-(4,3,0).
                    Vector3 offsetP = targetPWOffset - plumbPoint;
                    Vector3 cPoint1 = rLP1 + offsetP;
                    Vector3 cPoint2 = rLP2 + offsetP;

                    // The 0.001 lift along the normal is added only after the geometry is
                    // computed, so it does not affect offsetP.
                    rLP1 = rLP1 + offSetVec;
                    rLP2 = rLP2 + offSetVec;
                    cPoint1 = cPoint1 + offSetVec;
                    cPoint2 = cPoint2 + offSetVec;

                    ColoredLine3 cLine = new ColoredLine3();
                    cLine.Color = new Color4(1, 0, 0);
                    cLine.Line.p1.CopyValuesFrom(cPoint1);
                    cLine.Line.p2.CopyValuesFrom(cPoint2);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);

                    if (offsetP.Length > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(1, 0, 0);
                        cLine.Line.p1.CopyValuesFrom(rLP1);
                        cLine.Line.p2.CopyValuesFrom(rLP2);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);

                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(0, 1, 0);
                        cLine.Line.p1.CopyValuesFrom(plumbPoint + offSetVec);
                        cLine.Line.p2.CopyValuesFrom(targetPWOffset + offSetVec);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "DrawEdgeAndParallelEdge", e);
            }
        }

        /// <summary>
        /// 3D version of DrawEdgeAndPlumbEdge2D, with the same points and thresholds. Here the
        /// segments keep their colors, red for the edge and both perpendiculars and green for the
        /// line from cPoint to P3, and they go into visuObject.Lines3D.
        /// </summary>
        void DrawEdgeAndPlumbEdge(TorvolioTool3dUniversal theTool)
        {
            try
            {
                if (theTool.Referenceplane != null)
                {
                    ColoredLine3 cLine;
                    Vector3 offSetVec = theTool.Referenceplane.Normal * 0.001;
                    if (theTool.RefEdge.Length > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(1, 0, 0);
                        cLine.Line.p1.CopyValuesFrom(theTool.RefEdge.p1 + offSetVec);
                        cLine.Line.p2.CopyValuesFrom(theTool.RefEdge.p2 + offSetVec);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                    // Returns before any perpendicular is drawn when PerpendicularPoint gives null
                    // or P3 lies within 0.001 of that point.
                    Vector3 plumbPoint = TorvolioTool3dUniversal.PerpendicularPoint(theTool.RefEdge.p1, theTool.RefEdge.p2, theTool.P3);
                    if (plumbPoint == null)
                    {
                        return;
                    }
                    if (plumbPoint.GetDistanceTo(theTool.P3) < 0.001)
                    {
                        return;
                    }
                    cLine = new ColoredLine3();
                    cLine.Color = new Color4(1, 0, 0);
                    cLine.Line.p1.CopyValuesFrom(plumbPoint + offSetVec);
                    cLine.Line.p2.CopyValuesFrom(theTool.P3 + offSetVec);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);
                    Vector3 plumbPoint2 = TorvolioTool3dUniversal.PerpendicularPoint(theTool.RefEdge.p1, theTool.RefEdge.p2, theTool.TargetPoint);
                    if (plumbPoint2 == null)
                    {
                        return;
                    }
                    // Same construction as in the 2D version: P3's offset from the edge is
                    // repeated at the target's foot point.
                    Vector3 cPoint = plumbPoint2 + (theTool.P3 - plumbPoint);
                    if (plumbPoint2.GetDistanceTo(theTool.TargetPoint) > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(1, 0, 0);
                        cLine.Line.p1.CopyValuesFrom(plumbPoint2 + offSetVec);
                        cLine.Line.p2.CopyValuesFrom(theTool.TargetPoint + offSetVec);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                    if (cPoint.GetDistanceTo(theTool.P3) > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(0, 1, 0);
                        cLine.Line.p1.CopyValuesFrom(cPoint + offSetVec);
                        cLine.Line.p2.CopyValuesFrom(theTool.P3 + offSetVec);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "DrawEdgeAndPlumbEdge", e);
            }
        }

        /// <summary>
        /// Plan preview of a polygon being placed. It draws the edges between placed points, then
        /// two rubber lines: one from the first point to the cursor target and one from the target
        /// back to the last point, so the outline closes through the cursor. Needs at least one
        /// placed point.
        /// </summary>
        protected virtual void DrawPolygon2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Poly.Points.Count < 1)
                return;
            Poly2 poly2 = new Poly2(theTool.Poly, Util.AxisType.Z);
            Vector2 p1;
            Vector2 p2;
            Vector2 p3;
            this.lineColor = theTool.CursorLineColor;
            this.lineWidth = theTool.CursorLineWidth;
            for (int i = 0; i < theTool.Poly.Points.Count - 1; i++)
            {
                Line2 line = new Line2();
                line.p1.CopyValuesFrom(poly2.Points[i]);
                line.p2.CopyValuesFrom(poly2.Points[i + 1]);
                Lines3DAddLine(new Line3(line));
            }
            p1 = poly2.Points[0];
            p2 = new Vector2(theTool.TargetPoint);
            p3 = poly2.Points[poly2.PointCount - 1];
            if (theTool.Poly.PointCount > 0)
            {
                Lines3DAddLine(new Line3(new Line2(p1, p2)));
            }
            // With a single placed point, the first and last point are the same, so the second
            // rubber line would repeat the first; it is added only from two points on.
            if (theTool.Poly.PointCount > 1)
            {
                Lines3DAddLine(new Line3(new Line2(p2, p3)));
            }
        }

        /// <summary>
        /// 3D polygon preview: the placed points plus the cursor point, flattened onto the
        /// reference plane 0.001 above it, then outlined and filled red.
        /// </summary>
        protected virtual void DrawPolygon3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Poly.Points.Count < 1)
                return;
            Poly3 poly = CalcCursorPoly3(theTool, point, 0.001);
            this.LocalDrawPolygon3D(poly, null);
        }

        /// <summary>
        /// Builds the closed cursor polygon in 3D. With a reference plane, each placed point and
        /// point are taken into the plane's UV coordinates and rebuilt at local height deltaZ,
        /// which flattens them onto the plane offset by deltaZ. Without a plane the points are used
        /// unchanged, and deltaZ has no effect.
        /// </summary>
        protected Poly3 CalcCursorPoly3(TorvolioTool3dUniversal theTool, Vector3 point, double deltaZ)
        {
            Poly3 poly = new Poly3();
            if (theTool.Referenceplane != null)
            {
                Poly2 poly2 = new Poly2();
                foreach (Vector3 p in theTool.Poly.Points)
                {
                    poly2.Points.Add(theTool.ReferenceplaneMatrixInvers.MultPointUV(p));
                }
                poly2.Points.Add(theTool.ReferenceplaneMatrixInvers.MultPointUV(point));
                if (theTool.Poly.Points.Count > 2)
                {
                    poly2.Winding = Util.WindingRule.NonZero;
                }
                foreach (Vector2 p2 in poly2.Points)
                {
                    poly.Points.Add(theTool.ReferenceplaneMatrix.MultPoint(p2.x, p2.y, deltaZ));
                }
            }
            else
            {
                foreach (Vector3 p in theTool.Poly.Points)
                {
                    poly.Points.Add(p);
                }
                poly.Points.Add(point);
            }
            // The polygon is closed by repeating its first point when it has more than two points
            // and its ends differ by more than 1e-8. Example: placed A and B with cursor C give A,
            // B, C, A; a single placed point plus the cursor gives just two points, which stay
            // open.
            if (poly.Points.Count > 2 && poly.Points[0].GetDistanceTo(poly.Points[poly.Points.Count - 1]) > 0.00000001)
            {
                poly.Points.Add(poly.Points[0]);
            }
            return poly;
        }

        /// <summary>
        /// Draws poly as an open chain of Count-1 segments, so a closed outline needs its first
        /// point repeated at the end, as CalcCursorPoly3 and DrawRect3D provide. With more than two
        /// points, the tessellated area is also filled into the red node.
        /// </summary>
        protected void LocalDrawPolygon3D(Poly3 poly, Color4 col)
        {
            try
            {
                for (int k = 0; k < poly.Points.Count - 1; k++)
                {
                    ColoredLine3 cLine = new ColoredLine3();
                    if (col != null)
                    {
                        cLine.Color = col;
                    }
                    cLine.Line.p1.CopyValuesFrom(poly.Points[k]);
                    cLine.Line.p2.CopyValuesFrom(poly.Points[k + 1]);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);
                }
                if (poly.Points.Count > 2)
                {
                    Triangle3List triangles = Tesselator.Tesselate(poly);
                    if (triangles != null)
                    {
                        foreach (Triangle3 tri in triangles)
                        {
                            this.nodeRed.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                            this.nodeRed.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                            this.nodeRed.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                            this.nodeRed.AddFace();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, "LocalDrawPolygon3D", e);
            }
        }
        /// <summary>
        /// Plan rectangle spanned by P1 and TargetPoint, drawn once the tool's Count is at least 1;
        /// its corners come from the box's min and max. Example: P1 (3,1) and target (1,4) give min
        /// (1,1), max (3,4) and the loop (1,1), (3,1), (3,4), (1,4), (1,1).
        /// </summary>
        void DrawRect2D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Count < 1)
            {
                return;
            }
            BBox2 xbox = new BBox2(new Vector2(theTool.P1), new Vector2(theTool.TargetPoint));
            Poly2 p2 = new Poly2();
            p2.Points.Add(new Vector2(xbox.min.x, xbox.min.y));
            p2.Points.Add(new Vector2(xbox.max.x, xbox.min.y));
            p2.Points.Add(new Vector2(xbox.max.x, xbox.max.y));
            p2.Points.Add(new Vector2(xbox.min.x, xbox.max.y));
            p2.Points.Add(new Vector2(xbox.min.x, xbox.min.y));
            this.lineColor = theTool.CursorLineColor;
            this.lineWidth = theTool.CursorLineWidth;
            // Five points, with the first repeated at the end, give four segments that close the
            // rectangle.
            for (int i = 0; i < p2.Points.Count - 1; i++)
            {
                Line2 line = new Line2();
                line.p1.CopyValuesFrom(p2.Points[i]);
                line.p2.CopyValuesFrom(p2.Points[i + 1]);
                Lines3DAddLine(new Line3(line));
            }
        }

        /// <summary>
        /// 3D rectangle preview. With a reference plane, both corners are taken into the plane's
        /// local coordinates, the axis-aligned rectangle is built there and its points are mapped
        /// back, so the rectangle follows the plane's axes instead of the world axes.
        /// </summary>
        protected virtual void DrawRect3D(TorvolioTool3dUniversal theTool, Vector3 point)
        {
            if (theTool.Count < 1)
            {
                return;
            }
            Vector3 p1 = new Vector3(theTool.P1);
            Vector3 p2 = new Vector3(theTool.TargetPoint);
            if (theTool.Referenceplane != null)
            {
                p1 = theTool.ReferenceplaneMatrixInvers.MultPoint(p1);
                p2 = theTool.ReferenceplaneMatrixInvers.MultPoint(p2);
            }
            BBox3 xbox = new BBox3(p1, p2);
            Poly3 p3 = new Poly3();
            // All four corners sit at the box's minimum z plus a 0.001 nudge, so the rectangle is
            // flat even when the two corners differ in height. Example: local corners (0,0,0.5)
            // and (2,1,0.8) give a rectangle at z 0.501 from (0,0) to (2,1).
            double nudge = 0.001;
            p3.Points.Add(new Vector3(xbox.min.x, xbox.min.y, xbox.min.z + nudge));
            p3.Points.Add(new Vector3(xbox.max.x, xbox.min.y, xbox.min.z + nudge));
            p3.Points.Add(new Vector3(xbox.max.x, xbox.max.y, xbox.min.z + nudge));
            p3.Points.Add(new Vector3(xbox.min.x, xbox.max.y, xbox.min.z + nudge));
            p3.Points.Add(new Vector3(xbox.min.x, xbox.min.y, xbox.min.z + nudge));

            if (theTool.Referenceplane != null)
            {
                Poly3 p3b = new Poly3();
                foreach (Vector3 v in p3.Points)
                {
                    p3b.Points.Add(theTool.ReferenceplaneMatrix.MultPoint(v));
                }
                p3 = p3b;
            }

            LocalDrawPolygon3D(p3, null);
        }

        /// <summary>
        /// 3D counterpart of Draw2DPrimitives, run after Draw3D has cleared the nodes. Parts are
        /// added in a fixed order, and each flag is tested on its own.
        /// </summary>
        protected virtual void Draw3DPrimitives(Vector3 point)
        {
            TorvolioTool3dUniversal theTool = this.Tool as TorvolioTool3dUniversal;
            if (theTool == null)
                return;

            // With surfaceUnderCursor set, a failed IsElementTypOK check stops everything,
            // including the crosswire, so the cursor shows no 3D preview at all.
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.surfaceUnderCursor)
                && (!theTool.IsElementTypOK()))
                return;

            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.crosswire))
            {
                DrawCrosswire3D(theTool, point);
            }
            // barEle or barEleWireframe, and barEleTwoPoints, each call DrawBar3D with the tool's
            // TargetPoint; the flags differ only in which branches they enable inside the bar
            // drawing.
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEle) || FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleWireframe))
            {
                DrawBar3D(theTool, theTool.TargetPoint);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.barEleTwoPoints))
            {
                DrawBar3D(theTool, theTool.TargetPoint);
            }

            // The generic surface fill and the roof-surface slab are both tried; each one returns
            // early when its own inputs are missing.
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.surfaceUnderCursor))
            {
                DrawSurfaceUnderCursor3D(theTool, point);
                DrawRoofSurfaceUnderCursor3D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.roofUnderCursor))
            {
                // This return also skips the edge, polygon and rectangle parts that follow when
                // the element type check fails.
                if (!theTool.IsElementTypOK())
                {
                    return;
                }
                DrawRoofUnderCursor3D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.edgeUnderCursor))
            {
                DrawEdgeUnderCursor3D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.edgeAndParaEdge))
            {
                DrawEdgeAndParallelEdge(theTool);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.edgeAndPlumbEdge))
            {
                DrawEdgeAndPlumbEdge(theTool);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.polygon))
            {
                DrawPolygon3D(theTool, point);
            }
            if (FlagSet.AnyFlagsSet(cursorFlags, Cursor3dUniversalFlags.rect))
            {
                DrawRect3D(theTool, point);
            }
        }
        /// <summary>
        /// 3D entry point, which serves only a ViewMap3D. All three geometry nodes and the line
        /// list are emptied before redrawing, so each call rebuilds the preview from scratch, and
        /// the same group node is then handed to the view.
        /// </summary>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D == null)
                return;
            if (this.visuObject == null)
                return;

            this.nodeRed.ClearGeometry();
            this.nodeYellow.ClearGeometry();
            this.nodeGreen.ClearGeometry();
            this.visuObject.Lines3D.Clear();
            this.Draw3DPrimitives(point);

            viewMap3D.AddVisuObject(this.visuObject);
        }
        /// <summary>
        /// Switches the crosswire box between red (true) and blue (false); read on the next Draw3D.
        /// </summary>
        public bool CrossWireOnIntersection
        {
            get { return crossWireOnIntersection; }
            set { crossWireOnIntersection = value; }
        }

        /// <summary>
        /// A new flag set takes effect on the next Draw or Draw3D; several flags can be set
        /// together.
        /// </summary>
        public Cursor3dUniversalFlags CursorFlags
        {
            get { return cursorFlags; }
            set { cursorFlags = value; }
        }

        /// <summary>
        /// Write-only replacement for the bar template. Every bar method scales the box by its real
        /// length, width and height, so a replacement keeps the previews true to size only if it
        /// has the same unit extent as the default 1 x 1 x 1 box.
        /// </summary>
        public Solid TheUnitBox
        {
            set { m_TheUnitBox = value; }
        }
    }
}
