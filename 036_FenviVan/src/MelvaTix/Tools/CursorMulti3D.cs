/*
 * Draws the live feedback of a multi-point 3D tool: rubber bands, beam previews, highlighted
 * surfaces and edges, polygon and rectangle previews. The flags field decides which pieces are
 * drawn, and several can be active at once. Draw builds the 2D output and sends its lines through
 * Lines3DAddLine. Draw3D first empties three geometry nodes and visuObject.Lines3D, then refills
 * them from the tool's current points, the reference plane and the snap data. Beams are built by
 * scaling a one-unit template box to length, width and height, shifting it, and placing it with
 * the tool's beam matrix. SurfaceUnderCursor is a static helper that gathers the coplanar
 * triangles of the snapped object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Cursors;

namespace FenviVan.MelvaTix.Tools
{
    /// <summary>
    /// Everything this cursor draws is read from the owning tool cast to ToolMulti3D. If the tool
    /// is of any other type, Draw and Draw3D still clear their previous output but add nothing new.
    /// </summary>
    public class CursorMulti3D : Cursor
    {
        /// <summary>
        /// Receives the tessellated triangles of beam bodies and the filled previews made by
        /// LocalDrawPolygon3D. The constructor gives it half-transparent red.
        /// </summary>
        private readonly IGeometryNode beamGeo;
        /// <summary>
        /// Receives the slightly enlarged box drawn at the far end of each beam when beamArrowOnEnd
        /// is set. It is yellow.
        /// </summary>
        private readonly IGeometryNode beamGeoArrowOnEnd;
        /// <summary>
        /// Receives the green triangles of the surface or roof surfaces under the cursor.
        /// </summary>
        private readonly IGeometryNode surfaceGeo;
        
        //unit box, lenght = 1, width = 1, height = 1
        private Torvolio.CySolid.Solid theUnitBox = new Torvolio.CySolid.Solid();
        /// <summary>
        /// Defaults to surfaceUnderCursor only, so a new cursor highlights surfaces until
        /// cursorFlags is set. Because of that same flag, Draw3DPrimitives first checks
        /// IsElementTypOK.
        /// </summary>
        private CursorMulti3DFlags flags = CursorMulti3DFlags.surfaceUnderCursor;
        #region Constructor

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="tool">CyCore.Tools.Tool</param>
        public CursorMulti3D (Tool tool) : base (tool)
        {
            // The group node is built once and reused on every Draw3D call. The geometry nodes
            // below hang under it, so adding it to the view brings all three along with its
            // Lines3D.
            visuObject = SceneManager.CreateGroupNode();
            visuObject.LockDispose = true;

            // Each node gets its own material, so the beam, the end marker and the surface can
            // each carry their own color and transparency.
            beamGeo = SceneManager.CreateGeometryNode();
            beamGeoArrowOnEnd = SceneManager.CreateGeometryNode();
            surfaceGeo = SceneManager.CreateGeometryNode();

            // Parenting the nodes to visuObject is what makes them appear when Draw3D passes
            // visuObject to the view. A node left unparented would be filled but never shown.
            beamGeo.Parent = visuObject;
            beamGeoArrowOnEnd.Parent = visuObject;
            surfaceGeo.Parent = visuObject;

            beamGeo.Material = SceneManager.CreateBaseMaterial();
            beamGeoArrowOnEnd.Material = SceneManager.CreateBaseMaterial();
            surfaceGeo.Material = SceneManager.CreateBaseMaterial();

            // Only the beam material is made transparent, so surfaces and solids behind the beam
            // preview stay visible. The end marker and the surface are opaque.
            beamGeo.Material.BaseColor = new Color4 (1.0d, 0d, 0d);
            beamGeo.Material.Transparency = 0.5d;
            beamGeoArrowOnEnd.Material.BaseColor = new Color4(1.0d, 1.0d, 0d);
            surfaceGeo.Material.BaseColor = new Color4 (0d, 1.0d, 0d);

            // This is the template that the beam methods clone or read faces from. Their matrices
            // scale it by the beam length, width and height, so its edges must be of length one. A
            // box set through TheUnitBox replaces it.
            theUnitBox.Box(new Vector3(1, 1, 1));
        }

        #endregion

        #region DrawBeam3D

        /// <summary>
        /// Draw a rubberBand line from the first point to the cursor position.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawBeam2D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            // Nothing is drawn until the tool has at least one point or an axis list. This keeps
            // P1 from being read before it has been set.
            if (toolMulti3D.Count > 0 || toolMulti3D.AxisList.Count > 0)
            {
                // Lines3DAddLine takes its color and width from these fields, so they must be set
                // before any line of this method is added.
                this.lineColor = toolMulti3D.CursorLineColor;
                this.lineWidth = toolMulti3D.CursorLineWidth;

                // draw a line from start point to cursor position
                Line3 l = null;
                // With noRubberBand set, only the beam outlines are drawn and the direct
                // P1-to-target line is left out.
                if (!FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.noRubberBand))
                {
                    l = new Line3 ();
                    l.p1.CopyValuesFrom(toolMulti3D.P1);
                    l.p2.CopyValuesFrom(toolMulti3D.TargetPoint);
                    this.Lines3DAddLine(l);
                }

                // With no axis list, the single P1-to-target segment is wrapped in a one-element
                // list, so DrawMultipleBeam3D handles both cases the same way.
                if (toolMulti3D.AxisList.Count < 1)
                {
                    Line3List ll = new Line3List();
                    ll.Add(new Line3(toolMulti3D.P1, toolMulti3D.TargetPoint));
                    DrawMultipleBeam3D(toolMulti3D, ll);
                }
                else
                {
                    // Each axis in the tool's list becomes its own beam outline. Axes shorter than
                    // 0.001 are skipped inside DrawMultipleBeam3D.
                    DrawMultipleBeam3D (toolMulti3D, toolMulti3D.AxisList);
                }
            }
        }

        /// <summary>
        /// Draw the outline of the current roof surface.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawSurface2D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            // Draws only the current roof surface polygon, as a closed loop of outline lines.
            if (toolMulti3D.CurrRoofSurface != null)
            {
                this.lineColor = toolMulti3D.CursorLineColor;
                this.lineWidth = toolMulti3D.CursorLineWidth;

                // The cast to Poly3 throws if CurrRoofSurface is some other type. There is no try
                // block here, so the exception leaves this method.
                for (int i = 0; i < ((Poly3)toolMulti3D.CurrRoofSurface).PointCount; ++i)
                {
                    // The end index wraps to 0 on the last point, which closes the loop. For
                    // example, 4 points give the edges 0-1, 1-2, 2-3 and 3-0. If the polygon
                    // already repeats its first point at the end, this extra edge has zero length.
                    int i2 = 0;
                    if (i+1 < ((Poly3)toolMulti3D.CurrRoofSurface).PointCount)
                    {
                        i2 = i+1;
                    }
                    // draw a line from point(i) to point(n)

                    Line3 l = new Line3();
                    l.p1.CopyValuesFrom(((Poly3)toolMulti3D.CurrRoofSurface).Points[i]);
                    l.p2.CopyValuesFrom(((Poly3)toolMulti3D.CurrRoofSurface).Points[i2]);
                    this.Lines3DAddLine(l);
                }
            }
        }

        /// <summary>
        /// Draw the outlines of the roof surfaces of the roof shape under the cursor.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawRoofSurface2D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            if (toolMulti3D.CurrRoofSurface != null)
            {
                this.lineColor = toolMulti3D.CursorLineColor;
                this.lineWidth = toolMulti3D.CursorLineWidth;

                // The roof element is found through the Tag of the current surface. If the Tag is
                // not a BaseRoofSurface, nothing is drawn.
                FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface bRoofSurf = ((Poly3W)toolMulti3D.CurrRoofSurface).Tag as FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface;
                if (bRoofSurf != null)
                {
                    // The method walks up to the owning roof shape. The outlines drawn are those
                    // of the shape's surfaces, not only the one under the cursor.
                    FenviVan.MelvaTix.Elements.Roof.BaseRoofShape bRoofShape = bRoofSurf.FindParent (typeof (FenviVan.MelvaTix.Elements.Roof.BaseRoofShape)) as FenviVan.MelvaTix.Elements.Roof.BaseRoofShape;
                    if (bRoofShape != null)
                    {
                        // Look for a dormer
                        foreach (IBaseObject child in bRoofShape.FindChildren (typeof (FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface), true, typeof (FenviVan.MelvaTix.Elements.Roof.BaseDormerShape)))
                        {
                            // A direct cast, so FindChildren, called with the arguments shown,
                            // must return only BaseRoofSurface objects. Any other type throws
                            // here, and this method has no try block.
                            FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface rshp = (FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface) child;
                            if (rshp.RoofSurface != null)
                            {
                                // draw the plane of the dormer
                                for (int i =0; i <((Poly3)rshp.RoofSurface).PointCount; ++i)
                                {
                                    // This is the same wrap-around indexing as DrawSurface2D,
                                    // which closes each surface outline back to its first point.
                                    int i2 = 0;
                                    if (i+1 < ((Poly3)rshp.RoofSurface).PointCount)
                                    {
                                        i2 = i+1;
                                    }
                                    // draw a line from point(i) to point(n)

                                    Line3 l = new Line3();
                                    l.p1.CopyValuesFrom (((Poly3)rshp.RoofSurface).Points[i]);
                                    l.p2.CopyValuesFrom (((Poly3)rshp.RoofSurface).Points[i2]);
                                    this.Lines3DAddLine(l);
                                }//for
                            }//if .. != null
                        }//foreach
                    }//if roof shp
                }//if roof surf
            }
        }

        /// <summary>
        /// Draw the reference edge and the edges at right angle to it.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawEdgeAndPlumbEdge (ToolMulti3D toolMulti3D, Vector3 point)
        {
            // Any exception is logged under the name DrawEdgeAndPlumbEdge2D. Lines already added
            // before the failure stay in the output.
            try
            {
                if (toolMulti3D.Referenceplane != null)
                {
                    ColoredLine3 cLine = new ColoredLine3();
                    // Every line is lifted 0.001 along the plane normal so that it sits just above
                    // the plane and is not hidden by surfaces lying in it.
                    Vector3 normOffset = toolMulti3D.Referenceplane.Normal * 0.001;

                    // A reference edge shorter than 0.001 is not drawn, but the perpendicular
                    // lines below are still worked out from it.
                    if (toolMulti3D.RefEdge.Length > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4 (1.0d, 0d, 0d);
                        cLine.Line.p1.CopyValuesFrom(toolMulti3D.RefEdge.p1 + normOffset);
                        cLine.Line.p2.CopyValuesFrom(toolMulti3D.RefEdge.p2 + normOffset);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.Lines3DAddLine (cLine.Line);
                    }

                    // The perpendicular of P3 against the reference edge comes from
                    // ToolMulti3D.PerpendicularPoint. If it is null, drawing stops after the edge.
                    Vector3 perp = ToolMulti3D.PerpendicularPoint (toolMulti3D.RefEdge.p1, toolMulti3D.RefEdge.p2, toolMulti3D.P3);
                    if(perp == null) { return; }
                    // If P3 lies within 0.001 of its perpendicular point, there is no offset to
                    // show, so nothing after the edge is drawn.
                    if (perp.GetDistanceTo(toolMulti3D.P3) < 0.001)
                    {
                        return;
                    }

                    cLine = new ColoredLine3();
                    cLine.Color = new Color4(1.0d, 0d, 0d);
                    cLine.Line.p1.CopyValuesFrom(perp + normOffset);
                    cLine.Line.p2.CopyValuesFrom(toolMulti3D.P3 + normOffset);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.Lines3DAddLine (cLine.Line);

                    // This step repeats the perpendicular construction for the cursor target,
                    // using the same edge.
                    Vector3 perp2 = ToolMulti3D.PerpendicularPoint (toolMulti3D.RefEdge.p1, toolMulti3D.RefEdge.p2, toolMulti3D.TargetPoint);
                    if (perp2 == null) { return; }

                    // The offset of P3 from the edge is moved to the target's perpendicular point.
                    // For example, if P3 is (2,3,0) with perp (2,0,0), and the target is (7,5,0)
                    // with perp2 (7,0,0), then newPos is (7,3,0). The green line from (7,3,0) to
                    // (2,3,0) then runs parallel to the edge.
                    Vector3 newPos = perp2 + (toolMulti3D.P3-perp);
                    // The target's perpendicular line is drawn only when the target is more than
                    // 0.001 away from the edge.
                    if (perp2.GetDistanceTo(toolMulti3D.TargetPoint) > 0.001)
                    {
                        cLine = new ColoredLine3 ();
                        cLine.Color = new Color4 (1.0d, 0d, 0d);
                        cLine.Line.p1.CopyValuesFrom(perp2 + normOffset);
                        cLine.Line.p2.CopyValuesFrom(toolMulti3D.TargetPoint + normOffset);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.Lines3DAddLine(cLine.Line);
                    }

                    // The green line is left out when newPos and P3 coincide, that is, when the
                    // target lies on P3's own perpendicular.
                    if (newPos.GetDistanceTo(toolMulti3D.P3) > 0.001)
                    {
                        cLine = new ColoredLine3 ();
                        cLine.Color = new Color4 (0, 1, 0);
                        cLine.Line.p1.CopyValuesFrom (newPos + normOffset);
                        cLine.Line.p2.CopyValuesFrom (toolMulti3D.P3 + normOffset);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.Lines3DAddLine(cLine.Line);
                    }
                }
            }
            catch (Exception ex)
            {
                // The method name written to the log here differs from the name used by the
                // three-dimensional overload, so the two can be told apart in the log.
                Logging.Log(this, "DrawEdgeAndPlumbEdge2D", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Draw the 2D primitives selected by the cursor flags.
        /// </summary>
        protected virtual void Draw2DPrimitives(IViewMapGeo viewMap, Vector3 point)
        {
            // Only a ToolMulti3D supplies the points this cursor reads. Any other tool leaves the
            // cleared line set empty.
            ToolMulti3D toolMulti3D = Tool as ToolMulti3D;
            if (toolMulti3D == null) { return; }
           
            // The checks below are independent, so several of them can add lines in the same
            // frame. They are drawn in the order listed.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beam) ||
				FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamWireframe))
            {
                DrawBeam2D(toolMulti3D, point);
            }

            // beamTwoPoints calls the same routine with P2 as the point argument. The beam still
            // runs from P1 to TargetPoint, or along AxisList.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamTwoPoints))
            {
                DrawBeam2D(toolMulti3D, toolMulti3D.P2);
            }

            // The 2D form of this flag draws only the CurrRoofSurface outline, not the
            // coplanar-triangle search used in 3D.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.surfaceUnderCursor))
            {
                DrawSurface2D(toolMulti3D, point);
            }
			
			// Roof and dormer outlines come from the roof element tree, not from the snapped
			// display list.
			if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.roofUnderCursor))
			{
				DrawRoofSurface2D(toolMulti3D, point);
			}

            // This calls the overload that takes a point. Its lines go through Lines3DAddLine, so
            // they use the cursor line color and not the red and green set on each ColoredLine3.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.edgeAndPlumbEdge))
            {
                DrawEdgeAndPlumbEdge(toolMulti3D, point);
            }

            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.polygon))
            {
                DrawPolygon2D(toolMulti3D, point);
            }
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.rect))
            {
                DrawRect2D(toolMulti3D, point);
            }
        }

        /// <summary>
        /// Draw the cursor 2D
        /// </summary>
        /// <param name="graphics">as System.Drawing.Graphics</param>
        /// <param name="viewMap">as Torvolio.CyCore.IViewMapGeo</param>
        /// <param name="point">as Torvolio.CyMath.Vector3</param>
        public override void Draw ( System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point )
        {
            // Lines from the previous call are removed first. Without this, every mouse move would
            // add to the old preview.
            this.Lines3DClear();
            // Fills the line set according to the flags before the base class draws it.
            this.Draw2DPrimitives(viewMap, point);
            // The collected lines already hold their own coordinates. The base draw gets a new
            // zero vector instead of the cursor point.
            base.Draw(graphics, viewMap, new Vector3());
        }
        #endregion

        #region DrawCrosswire3D

        /// <summary>
        /// Draw a small cross at the point.
        /// </summary>
        /// <param name="point"></param>
        /// <param name="size"></param>
        /// <param name="color"></param>
        private void DrawCross3D (Vector3 point, double size, Color4 color)
        {
            // A null point means there is nothing to mark, so nothing is added.
            if (point == null)
            {
                return;
            }
            // create a small x at point p
            ColoredLine3 cLine = new ColoredLine3();
            // Three segments of length 2 × size run through the point, one along each world axis.
            // For example, the point (1,1,1) with size 0.1 gives an x segment from (0.9,1,1) to
            // (1.1,1,1).
            cLine.Color = color;
            cLine.Line.p1.CopyValuesFrom (point);
            cLine.Line.p1.x -= size;
            cLine.Line.p2.CopyValuesFrom (point);
            cLine.Line.p2.x += size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add (cLine);

            cLine = new ColoredLine3();
            cLine.Color = color;
            cLine.Line.p1.CopyValuesFrom (point);
            cLine.Line.p1.y -= size;
            cLine.Line.p2.CopyValuesFrom (point);
            cLine.Line.p2.y += size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            cLine = new ColoredLine3 ();
            cLine.Color = color;
            cLine.Line.p1.CopyValuesFrom (point);
            cLine.Line.p1.z -= size;
            cLine.Line.p2.CopyValuesFrom (point);
            cLine.Line.p2.z += size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);
        }

        /// <summary>
        /// Draw a small "wire" box at the point.
        /// </summary>
        /// <param name="point"></param>
        /// <param name="size"></param>
        /// <param name="color"></param>
        private void DrawCrossWireBox3D (Vector3 point, double size, Color4 color)
        {
            // Builds the 12 edges of an axis-aligned cube of edge length 2 × size, centred on the
            // point. The lines go straight into visuObject.Lines3D with the given color.
            if (point == null)
            {
                return;
            }
            // create a small wire box at point p
            ColoredLine3 cLine = new ColoredLine3 ();
            // The first four edges form the ring at y − size, going through the corners (−,−),
            // (+,−), (+,+), (−,+) in x and z.
            cLine.Color = color;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y - size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add (cLine);

            cLine = new ColoredLine3 ();
            cLine.Color = color;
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
            cLine.Color = color;
            cLine.Line.p1.x = point.x + size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y - size;
            cLine.Line.p2.z = point.z + size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add (cLine);

            cLine = new ColoredLine3();
            cLine.Color = color;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y - size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y - size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add (cLine);

            // The next four edges repeat that ring at y + size.
            cLine = new ColoredLine3();
            cLine.Color = color;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y + size;
            cLine.Line.p1.z = point.z - size;
            cLine.Line.p2.x = point.x + size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add (cLine);

            cLine = new ColoredLine3();
            cLine.Color = color;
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
            cLine.Color = color;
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
            cLine.Color = color;
            cLine.Line.p1.x = point.x - size;
            cLine.Line.p1.y = point.y + size;
            cLine.Line.p1.z = point.z + size;
            cLine.Line.p2.x = point.x - size;
            cLine.Line.p2.y = point.y + size;
            cLine.Line.p2.z = point.z - size;
            cLine.Endless = false;
            cLine.ParentNode = this.visuObject;
            this.visuObject.Lines3D.Add(cLine);

            // The last four edges join the two rings at each x,z corner, running along y from y −
            // size to y + size.
            cLine = new ColoredLine3();
            cLine.Color = color;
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
            cLine.Color = color;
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
            cLine.Color = color;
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
            cLine.Color = color;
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
        /// Draw a small crosshair at the point.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawCrosswire3D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            // The red cross always marks the tool's target point. The argument point is used only
            // for the blue marks and the connecting line.
            Vector3 p = toolMulti3D.TargetPoint;
            // The fallback marker size of 0.1 is in world units.
            double size = 0.1;
            // A positive world snap radius replaces the fallback, so the cross matches the snap
            // catch area. A zero or negative radius keeps 0.1.
            double pixel = toolMulti3D.GetWourldSnapRadius();
            if (pixel > 0)
            {
                size = pixel;
            }

            // DrawCross3D returns early when TargetPoint is null, so the red cross is simply
            // missing in that case.
            DrawCross3D (p, size, new Color4(1.0d, 0d, 0d));
			
            // The wire box is drawn around point, not around the target, so it marks the raw
            // cursor position.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.crossWireBox))
            {
                DrawCrossWireBox3D(point, size, new Color4 (0, 0, 1.0d));
            }

            // When a reference plane is active and the cursor is more than 0.001 from the target,
            // a blue cross at the cursor and a green line back to the target show how far the
            // point was moved.
            if (toolMulti3D.Referenceplane != null && point.GetDistanceTo(p) > 0.001)
            {
                DrawCross3D (point, size, new Color4 (0, 0, 1.0d));
                ColoredLine3 cLine = new ColoredLine3();
                cLine.Color = new Color4 (0, 1.0d, 0);
                cLine.Line.p1.CopyValuesFrom (p);
                cLine.Line.p2.CopyValuesFrom (point);
                cLine.Endless = false;
                cLine.ParentNode = this.visuObject;
                this.visuObject.Lines3D.Add (cLine);
            }
        }

        #endregion

        #region DrawBeam3D

        /// <summary>
        /// Draw "unit box" beam from point 1 to the cursor position (2. point), or to point2 if specified.
        /// </summary>
        /// <param name="matrix">Translation world matrix.</param>
        /// <param name="size"></param>
        //matrix: translates world to beamcoords
        private void DrawBeamWaterframe3D (Matrix34 matrix, Vector3 size)
        {
            // Any exception is logged as DrawBeam3D. Geometry already added to beamGeo stays.
            try
            {
                //calculate proportions and transform the unit box
                double d1 = size.x;
                // Beams shorter than 0.01 draw nothing, not even the end marker.
                if (d1  < 0.01)
                {
                    return;
                }

                // A clone is taken because Transform is applied to this solid and its faces are
                // then read back from it. Working on a clone leaves the template untouched.
                Torvolio.CySolid.Solid scaledCySld = theUnitBox.Clone() as Torvolio.CySolid.Solid;

                double sx = size.y;
                double sHeigth = size.z;

                // The vector size carries the length in x, the width in y and the height in z. The
                // later shifts use scaled units, such as d1 − beamArrowLen, so the product applies
                // to points from left to right: scale, then shift by half the width and the full
                // height, then place with the given matrix.
                Matrix34 matrix1 = Matrix34.Scaling(d1, sx, sHeigth) * Matrix34.Translation(0.0d, (-0.5 * sx), (-1 * sHeigth)) * matrix;
                scaledCySld.Transform(new Matrix4(matrix1));
                // The faces are read after the transform, so they are already in world position.
                Poly3ExList list = scaledCySld.FacesPolys();

                if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beam))
                {
                    foreach (Poly3Ex poly3ex in list)
                    {
                        // Each face is tessellated separately. A face whose tessellation returns
                        // null is skipped, and the rest are still drawn.
                        Triangle3List triangles = Tesselator.Tesselate (poly3ex);
                        if (triangles != null)
                        {
                            foreach (Triangle3 tri in triangles)
                            {
                                // The texture coordinates are just the x and y of each vertex. No
                                // separate mapping is worked out.
                                beamGeo.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                                beamGeo.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                                beamGeo.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                                beamGeo.AddFace();
                            }
                        }
                    }
                }

                // The wireframe is drawn in white from the face contours. Each contour is drawn
                // from its first to its last point without a closing edge back to the start.
                if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamWireframe))
                {
                    Color4 c1 = new Color4(1.0, 1.0, 1.0);
                    foreach (Poly3Ex poly3ex in list)
                    {
                        foreach (Poly3 cn in poly3ex.Contours)
                        {
                            for (int i = 0; i < cn.Points.Count - 1; i++)
                            {
                                ColoredLine3 cLine = new ColoredLine3();
                                cLine.Line.p1.CopyValuesFrom (cn.Points[i]);
                                cLine.Line.p2.CopyValuesFrom (cn.Points[i+1]);
                                cLine.Color = c1;
                                cLine.Endless = false;
                                cLine.ParentNode = this.visuObject;
                                this.visuObject.Lines3D.Add (cLine);
                            }
                        }
                    }
                }

                // The earlier clone has already been transformed, so a fresh copy of the template
                // is needed before the end-marker transform.
                scaledCySld = theUnitBox.Clone() as Torvolio.CySolid.Solid;
                if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamArrowOnEnd))
                {
                    // The marker is 0.005 wider and higher than the beam and is shifted back by
                    // half of that, so it encloses the beam end.
                    double beamArrowZ = 0.005;
                    double beamArrowLen = 0.2;

                    // Short beams get a shorter marker. The 0.2 default gives way only when the
                    // beam is under 0.1. For example, d1 = 0.05 gives 0.2 > 0.15, so the marker
                    // length becomes 0.015, while d1 = 0.5 keeps 0.2.
                    if (beamArrowLen > (d1 + 0.1))
                    {
                        beamArrowLen = 0.3 * d1;
                    }

                    // The second shift places the marker so that it ends at the far end of the
                    // beam, starting at d1 − beamArrowLen along the beam.
                    Matrix34 m1 = Matrix34.Scaling(beamArrowLen, sx + beamArrowZ, sHeigth + beamArrowZ) *
                                  Matrix34.Translation(0.0d, (-0.5 * sx), (-1 * sHeigth)) *
                                  Matrix34.Translation(d1 - beamArrowLen, (-0.5 * beamArrowZ), (-0.5 * beamArrowZ)) * matrix;
                    scaledCySld.Transform(new Matrix4(m1));
                    list = scaledCySld.FacesPolys();

                    foreach (Poly3Ex pe in list)
                    {
                        Triangle3List tr = Tesselator.Tesselate (pe);
                        if (tr != null)
                        {
                            foreach (Triangle3 tri1 in tr)
                            {
                                beamGeoArrowOnEnd.AddVertex(tri1.p1, new Vector2(tri1.p1.x, tri1.p1.y));
                                beamGeoArrowOnEnd.AddVertex(tri1.p2, new Vector2(tri1.p2.x, tri1.p2.y));
                                beamGeoArrowOnEnd.AddVertex(tri1.p3, new Vector2(tri1.p3.x, tri1.p3.y));
                                beamGeoArrowOnEnd.AddFace();
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log (this, "DrawBeam3D", e, LoggingType.Error);
            }
        }

        /// <summary>
        /// Draws a list of beams from the list.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="lineList"></param>
        private void DrawBeamWaterframe3DLines (ToolMulti3D toolMulti3D, Line3List lineList)
        {
            // Any exception is logged as DrawBeam3DList. Beams added earlier in the loop stay
            // drawn.
            try
            {
                //unit box
                Torvolio.CySolid.Solid scaledCySld = theUnitBox.Clone() as Torvolio.CySolid.Solid;
	
                double BeamLength = 0;
                double BeamWidth = toolMulti3D.CrossSectionWidth;
                double BeamHeigth = toolMulti3D.CrossSectionHeight;
                double beamArrowZ = 0.005;
                double beamArrowLen = 0.2;
                // The faces are taken from the untransformed template. Each beam then maps them
                // with its own matrix, so the box is tessellated only once per call and not once
                // per beam.
                Poly3ExList list = scaledCySld.FacesPolys();
                Triangle3List tr = null;
                // Triangles are prepared only when beam or beamTwoPoints is set. With only
                // beamWireframe set, tr stays null and the block below that draws everything is
                // skipped.
                if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beam) ||
                    FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamTwoPoints))
                {
                    tr = new Triangle3List();
                    foreach (Poly3Ex pe in list)
                    {
                        Triangle3List t6 = Tesselator.Tesselate(pe);
                        if (t6 != null)
                        {
                            tr.AddRange(t6);
                        }
                    }
                }

                // A line with length under 0.001 is skipped. The width and height are reset from
                // the tool on each pass, so one line's override does not carry over to the next.
                foreach (Line3 line in lineList) 
                {
                    BeamLength = line.Length;
                    BeamWidth = toolMulti3D.CrossSectionWidth;
                    BeamHeigth = toolMulti3D.CrossSectionHeight;
                    if (Util.Abs(BeamLength) < 0.001) { continue; }

                    // The tool's matrix places the unit beam along this line.
                    Matrix34 beamMatrix = toolMulti3D.GetBeamMatrix(line);

                    // A Vector3 stored in the Tag of the first end point overrides the cross
                    // section for this beam only. Its y is the width and its z the height, and its
                    // x is not read.
                    Vector3 size = line.p1.Tag as Vector3;
                    if (size != null)
                    {
                        BeamWidth = size.y;
                        BeamHeigth = size.z;
                    }

                    if (tr != null)
                    { 
                        // Scaling comes first, then the shift by half the width and the full
                        // height, then the beam matrix. The beam axis therefore runs along the top
                        // middle of the box.
                        Matrix34 matrix1 = Matrix34.Scaling(BeamLength, BeamWidth, BeamHeigth) * Matrix34.Translation(0.0d, (-0.5 * BeamWidth), (-1 * BeamHeigth)) * beamMatrix;

                        // Each template triangle is mapped point by point with MultPoint. The
                        // template itself is never changed.
                        foreach (Triangle3 tri in tr)
                        {
                            Triangle3 tr1 = new Triangle3(matrix1.MultPoint(tri.p1),matrix1.MultPoint(tri.p2),matrix1.MultPoint(tri.p3));
                            beamGeo.AddVertex(tr1.p1, new Vector2(tr1.p1.x, tr1.p1.y));
                            beamGeo.AddVertex(tr1.p2, new Vector2(tr1.p2.x, tr1.p2.y));
                            beamGeo.AddVertex(tr1.p3, new Vector2(tr1.p3.x, tr1.p3.y));
                            beamGeo.AddFace();
                        }

                        // The wireframe outlines come from the untransformed face contours mapped
                        // with the same matrix, so they line up with the filled triangles.
                        if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamWireframe))
                        {
                            Color4 c1 = new Color4(1.0, 1.0, 1.0);
                            foreach (Poly3Ex pe in list)
                            {
                                foreach (Poly3 cn in pe.Contours)
                                {
                                    for (int i = 0; i < cn.Points.Count - 1; i++)
                                    {
                                        ColoredLine3 cLine = new ColoredLine3();
                                        cLine.Line.p1.CopyValuesFrom (matrix1.MultPoint(cn.Points[i]));
                                        cLine.Line.p2.CopyValuesFrom (matrix1.MultPoint(cn.Points[i+1]));
                                        cLine.Color = c1;
                                        cLine.Endless = false;
                                        cLine.ParentNode = this.visuObject;
                                        this.visuObject.Lines3D.Add(cLine);
                                    }
                                }
                            }
                        }

                        if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamArrowOnEnd))
                        {
                            // beamArrowLen is declared outside the loop, so it is reset for each
                            // beam before the shrink check.
                            beamArrowLen = 0.2;
                            // This is the same shortening rule as for a single beam. For example,
                            // a 0.08 beam gives 0.2 > 0.18, so the marker becomes 0.024.
                            if (beamArrowLen > (BeamLength + 0.1))
                            {
                                beamArrowLen = 0.3*BeamLength;
                            }

                            // The marker is scaled 0.005 larger in cross section and placed so
                            // that it ends at BeamLength along the beam axis.
                            matrix1 = Matrix34.Scaling(beamArrowLen, BeamWidth + beamArrowZ, BeamHeigth + beamArrowZ) * 
									Matrix34.Translation(0.0d, (-0.5 * BeamWidth), (-1 * BeamHeigth)) *
                                    Matrix34.Translation(BeamLength - beamArrowLen, (-0.5 * beamArrowZ),(-0.5 * beamArrowZ)) * beamMatrix;

                            foreach (Triangle3 tri in tr)
                            {
                                Triangle3 tr1 = new Triangle3(matrix1.MultPoint(tri.p1), matrix1.MultPoint(tri.p2), matrix1.MultPoint(tri.p3));
                                beamGeoArrowOnEnd.AddVertex(tr1.p1, new Vector2(tr1.p1.x, tr1.p1.y));
                                beamGeoArrowOnEnd.AddVertex(tr1.p2, new Vector2(tr1.p2.x, tr1.p2.y));
                                beamGeoArrowOnEnd.AddVertex(tr1.p3, new Vector2(tr1.p3.x, tr1.p3.y));
                                beamGeoArrowOnEnd.AddFace();
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                // The name written to the log here is not the method's own name.
                Logging.Log(this, "DrawBeam3DList", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// Draws a list of beams from the list.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="lineList"></param>
        private void DrawMultipleBeam3D (ToolMulti3D toolMulti3D, Line3List lineList)
        {
            //unit box
            Torvolio.CySolid.Solid scaledCySld = theUnitBox.Clone() as Torvolio.CySolid.Solid;
	
            // Unlike the filled variant, this one draws only outline polygons, through
            // Lines3DAddPoly, on the 2D line path.
            double BeamLength = 0;
            double BeamWidth = toolMulti3D.CrossSectionWidth;
            double BeamHeigth = toolMulti3D.CrossSectionHeight;
            // The check uses the tool's cross section before any Tag override. A near-zero tool
            // width or height draws nothing, even for lines whose Tag would supply a size.
            if (BeamWidth < 0.0001 || BeamHeigth < 0.0001)
            {
                return;
            }

            double beamArrowZ = 0.005;
            double beamArrowLen = 0.2;
            // The faces are read from the untransformed template, and each beam maps them with its
            // own matrix below.
            Poly3ExList list = scaledCySld.FacesPolys();
            foreach (Line3 line in lineList) 
            {
                BeamLength = line.Length;
                BeamWidth = toolMulti3D.CrossSectionWidth;
                BeamHeigth = toolMulti3D.CrossSectionHeight;
                // Zero-length axes are skipped, because they give no direction and no body.
                if (Util.Abs(BeamLength) < 0.001) { continue; }

                Matrix34 beamMatrix = toolMulti3D.GetBeamMatrix(line);

                // This is the same per-beam cross-section override as in
                // DrawBeamWaterframe3DLines: y is the width and z the height.
                Vector3 w = line.p1.Tag as Vector3;
                if (w!= null)
                {
                    BeamWidth = w.y;
                    BeamHeigth = w.z;
                }

                // The same scale, shift and placement order as the filled beams, so the outline
                // matches the 3D body.
                Matrix34 matrix1 = Matrix34.Scaling (BeamLength, BeamWidth, BeamHeigth) * Matrix34.Translation (0.0d, (-0.5 * BeamWidth), (-1 * BeamHeigth)) * beamMatrix;
                foreach (Poly3Ex pe in list)
                {
                    foreach (Poly3 cn in pe.Contours)
                    {
                        Poly3 poly = new Poly3();
                        foreach (Vector3 ver in cn.Points)
                        {
                            poly.Points.Add(matrix1.MultPoint(ver));
                        }

                        // Each contour becomes its own polygon on the line path, so every face of
                        // the box is outlined.
                        Lines3DAddPoly(poly);
                    }
                }

                // The end marker is outlined in the same way when beamArrowOnEnd is set, using the
                // same length rule.
                if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamArrowOnEnd))
                {
                    // beamArrowLen is declared outside the loop, so it is reset for each beam
                    // before the shrink check.
                    beamArrowLen = 0.2;
                    if (beamArrowLen > (BeamLength + 0.1))
                    {
                        beamArrowLen = 0.3*BeamLength;
                    }

                    matrix1 = Matrix34.Scaling (beamArrowLen, BeamWidth + beamArrowZ, BeamHeigth + beamArrowZ) *
                              Matrix34.Translation(0.0d, (-0.5 * BeamWidth), (-1 * BeamHeigth)) *
                              Matrix34.Translation(BeamLength - beamArrowLen, (-0.5 * beamArrowZ), (-0.5 * beamArrowZ)) * beamMatrix;
                    foreach (Poly3Ex pe in list)
                    {
                        foreach (Poly3 cn in pe.Contours)
                        {
                            Poly3 poly = new Poly3();
                            foreach (Vector3 ver in cn.Points)
                            {
                                poly.Points.Add(matrix1.MultPoint(ver));
                            }

                            Lines3DAddPoly (poly);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Draw a beam from the first point to the cursor position or to second point if specified.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawBeam3D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            // Nothing is drawn until the tool has a first point or an axis list.
            if (toolMulti3D.Count > 0 || toolMulti3D.AxisList.Count > 0)
            {
                // draw a line from start point to cursor position
                ColoredLine3 cLine = null;
                // The rubber-band line is built here but added only after the beams, so it comes
                // after them in visuObject.Lines3D. No color is set on it.
                if (!FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.noRubberBand))
                {
                    cLine = new ColoredLine3();
                    cLine.Line.p1.CopyValuesFrom(toolMulti3D.P1);
                    cLine.Line.p2.CopyValuesFrom(toolMulti3D.TargetPoint);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                }
				
                // With no axis list, one beam runs from P1 to TargetPoint. With a list, every axis
                // in it becomes a beam.
                if (toolMulti3D.AxisList.Count < 1)
                {
                    Line3List ll = new Line3List();
                    // The end points are cloned, so the line built here holds its own vectors and
                    // not the tool's.
                    ll.Add(new Line3( (toolMulti3D.P1.Clone() as Vector3), (toolMulti3D.TargetPoint.Clone() as Vector3)));
                    DrawBeamWaterframe3DLines(toolMulti3D, ll);
                }
                else
                {
                    DrawBeamWaterframe3DLines (toolMulti3D, toolMulti3D.AxisList);
                }

                // cLine is null when noRubberBand is set.
                if (cLine != null)
                {
                    visuObject.Lines3D.Add(cLine);
                }
            }
        }
        #endregion
        #region DrawSurfaceUnderCursor3D
        /// <summary>
        /// Half the length of the cross product of two edge vectors gives the area. For example,
        /// (0,0,0), (2,0,0), (0,2,0) gives the cross product (0,0,4), so the area is 2.
        /// SurfaceUnderCursor uses it to drop slivers with an area under 1e-8.
        /// </summary>
        private static double AreaOfTriangle (Triangle3 poly)
        {
            Vector3 v1 = poly.p2 - poly.p1;
            Vector3 v2 = poly.p3 - poly.p1;
            // we do not need the unit values of the rusulting crossproduct;
            Vector3 cp = Vector3.CrossProduct(v1, v2);

            return Util.Abs(0.5 * cp.Length);
        }

        /// <summary>
        /// Draw the surface of an element.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawSurfaceUnderCursor3D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            // On any exception the whole surfaceGeo is cleared, so a half-built highlight is never
            // shown.
            try
            {
            	// A null result means there is no usable snap face, so nothing is highlighted.
            	Triangle3List triangle = SurfaceUnderCursor (toolMulti3D, point);
            	if (triangle == null)
            	{
            		return;
            	}            	
            	                
            	foreach (Triangle3 tri in triangle)
                {
                    surfaceGeo.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                    surfaceGeo.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                    surfaceGeo.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                    surfaceGeo.AddFace();
                }                
                
            }
            catch (Exception e)
            {
                Logging.Log(this, "DrawSurfaceUnderCursor3D", e, LoggingType.Error);
                // Clearing here also removes anything added to surfaceGeo earlier in the same
                // Draw3D pass.
                surfaceGeo.ClearGeometry();
            }
        }  

        /// <summary>
        /// Draw the surfaces of a roof or a roof shape under cursor.
        /// </summary>
        /// <param name="toolMulti3D"></param>
        /// <param name="point"></param>
        private void DrawRoofSurfaceUnderCursor3D(ToolMulti3D toolMulti3D, Vector3 point)
        {
            // Any exception, including a failed cast to Poly3W, is logged as
            // DrawRoofUnderCursor3D. Faces already added stay.
            try
            {
                if (toolMulti3D.CurrRoofSurface != null)
                {
                    // The roof element is taken from the Tag of the current surface. If it is not
                    // a BaseRoofSurface, nothing is drawn and there is no fallback.
                    FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface bRoofSurf = ((Poly3W)toolMulti3D.CurrRoofSurface).Tag as FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface;
                    if (bRoofSurf != null)
                    {
                        // All surfaces of the owning shape are filled, so the whole roof lights up
                        // and not only the face under the cursor.
                        FenviVan.MelvaTix.Elements.Roof.BaseRoofShape bRoofShape = bRoofSurf.FindParent(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape)) as FenviVan.MelvaTix.Elements.Roof.BaseRoofShape;
                        if (bRoofShape != null)
                        {
                            // Display the plane of the roofsurface including the children
                            foreach (IBaseObject child in bRoofShape.FindChildren(typeof(FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface), true))
                            {
                                // A direct cast, so the recursive FindChildren must return only
                                // BaseRoofSurface objects. Any other type throws and is caught
                                // below.
                                FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface rshp = (FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface)child;
                                // Surfaces with fewer than 3 points cannot be tessellated into
                                // triangles, so they are skipped.
                                if (rshp.RoofSurface != null && rshp.RoofSurface.PointCount > 2)
                                {
                                    // tesselate the plane of the dormer
                                    Triangle3List rshpTri = Tesselator.Tesselate(rshp.RoofSurface);
                                    if (rshpTri != null)
                                    {
                                        foreach (Triangle3 tri in rshpTri)
                                        {
                                            surfaceGeo.AddVertex(tri.p1, new Vector2(tri.p1.x, tri.p1.y));
                                            surfaceGeo.AddVertex(tri.p2, new Vector2(tri.p2.x, tri.p2.y));
                                            surfaceGeo.AddVertex(tri.p3, new Vector2(tri.p3.x, tri.p3.y));
                                            surfaceGeo.AddFace();
                                        }//if
                                    }//if
                                }//if
                            }//foreach
                        }//if roof shp
                        else
                        {
                            // A roof surface with no parent roof shape falls back to the
                            // coplanar-triangle search on the snapped object.
                            DrawSurfaceUnderCursor3D(toolMulti3D, point);
                        }
                    }
                    
                }
            }
            catch (Exception e)
            {
                Logging.Log (this, "DrawRoofUnderCursor3D", e, LoggingType.Error);
            }
        }  
        #endregion

        #region GetSurfaceUnderCursor3D
        /// <summary>
        /// Only the first snap entry is looked at. The result is null when nothing is snapped, when
        /// the snap has no 3D object or triangle, when the snapped triangle is degenerate, or when
        /// an exception occurs.
        /// </summary>
        public static Triangle3List SurfaceUnderCursor (Tool theTool, Vector3 point)
        {
            try
            {
                // The snap data comes from the tool's last snap, so the result follows that snap
                // and not the point argument.
                SnapInfo location = theTool.SnapInfo;

                if (location != null && location.Count > 0) 
                {
                    // The first entry is taken as the one that decides which surface is picked.
                    SnapData snapData = location[0];
                    // A negative triangle ID means the snap hit no triangle of the display list.
                    if (snapData.SnapObject3D == null || snapData.SnapObject3DTriangleID < 0)
                    {
                        return null;
                    }

                    Vector3 n = new Vector3(), dummy = new Vector3();

                    // The vertices in the display list are in the object's local coordinates. They
                    // are changed to world coordinates only when a triangle is added to the
                    // result.
                    IDisplayList displayList = snapData.SnapObject3D.DisplayList;

                    int a = 0;
                    int b = 0;
                    int c = 0;
                    Vector3 A = new Vector3();
                    Vector3 B = new Vector3();
                    Vector3 C = new Vector3();
                    Triangle3List tri = new Triangle3List();

                    // get face indexes and verts
                    displayList.GetFace (snapData.SnapObject3DTriangleID, ref a, ref b, ref c);
                    // GetVertex writes into the given vectors, so A, B and C are filled in place.
                    displayList.GetVertex (a, A);
                    displayList.GetVertex (b, B);
                    displayList.GetVertex (c, C);
                    // get its normal
                    Triangle3 clickedTriangle3 = new Triangle3(A, B, C);

                    //check if triangle is not edge
                    if(AreaOfTriangle(clickedTriangle3) < 0.00000001){
                        // A near-zero-area triangle has no reliable normal, so the search stops.
                        return null;
                    }
                    // This normal is compared with every face normal below. The dot-product test
                    // equals 1 only for parallel unit normals, so both normals must be unit
                    // length.
                    n = clickedTriangle3.Normal.Clone() as Vector3;

                    // For display lists with more than 10000 faces, the full scan is skipped and
                    // only the snapped triangle is returned, in world coordinates.
                    if(displayList.FaceCount > 10000){
                        clickedTriangle3.Transform(snapData.SnapObject3D.WorldTransform.Matrix);
                        tri.Add(clickedTriangle3);
                        return tri;
                    }

                    // search for faces with same normal aka have the same surface
                    for (int i = 0; i < displayList.FaceCount; i++)
                    {
                        // A new vector for each face, because GetFaceNormal fills it in place.
                        Vector3 nrm = new Vector3();
                        displayList.GetFaceNormal (i, nrm);
                        // A face is kept only if it faces the same way within 1e-8. A face facing
                        // the opposite way gives a dot product of −1 and is left out.
                        if (Util.Abs (Vector3.DotProduct (n, nrm) - 1) < 0.00000001)
                        {
                            // get face indexes and verts
                            displayList.GetFace (i, ref a, ref b, ref c);
                            displayList.GetVertex (a, A);
                            displayList.GetVertex (b, B);
                            displayList.GetVertex (c, C);

                            // create plane for this face, plane_d_component = | A*x + B*y + C*z |
                            Plane fp = new Plane (nrm, A);
                            // The snapped triangle's plane is rebuilt for each face. Matching D
                            // values with matching normals means the face lies in the same plane.
                            Plane p = new Plane (n, clickedTriangle3.p1);
                            // Same-direction faces that lie in parallel planes are rejected here.
                            // This keeps, for example, the two opposite-facing… only the faces on
                            // the one plane, not the back or any stacked slab faces with the same
                            // normal.
                            if (Util.Abs (fp.D - p.D) < 0.00000001)
                            {
                                Triangle3 t = new Triangle3(A, B, C);
                                // Slivers with an area under 1e-8 are dropped, just as the snapped
                                // triangle would be.
                                if (AreaOfTriangle(t) > 0.00000001)
                                {
                                    // The snapped triangle itself is found again by this loop. It
                                    // is added in world coordinates here and not separately.
                                    t.Transform(snapData.SnapObject3D.WorldTransform.Matrix);
                                    tri.Add(t);
                                }
                            }
                        }
                    }

                    // The list may be empty if no face passes both tests. Callers then draw
                    // nothing.
                    return tri;
                }

                // No snap entries means no surface.
                return null;
            }
            catch (Exception ex)
            {
                // The method is static, so it logs with a null source object.
                Logging.Log((Object) null, "SurfaceUnderCursor", ex, LoggingType.Error);
                return null;
            }
        }

        #endregion
        #region DrawEdgeUnderCursor3D
        /// <summary>
        /// Exceptions are logged as DrawEdgeUnderCursor3D. Lines added before the failure stay
        /// drawn.
        /// </summary>
        private void DrawEdgeUnderCursor3D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            try
            {
                // The tool supplies the snapped edge. Null means no edge is under the cursor, and
                // nothing is drawn.
                Line3 edge = toolMulti3D.GetSnapEdge();

                if (edge != null)
                {
                    ColoredLine3 cLine;
                    double d1 = 0, d2 = 0;
                    Vector3 p1 = edge.p1.Clone() as Vector3, p2 = edge.p2.Clone() as Vector3;
					
                    // Without a reference plane, the edge is drawn as it is, in red, and d1 and d2
                    // stay 0, so no blue line follows.
                    if (toolMulti3D.Referenceplane != null)
                    {
                        // Both end points are measured against the plane, so each can be projected
                        // on its own.
                        d1 = toolMulti3D.Referenceplane.DistanceToPoint (edge.p1);
                        d2 = toolMulti3D.Referenceplane.DistanceToPoint (edge.p2);
                        // The lift of 0.002 is larger than the 0.001 used elsewhere, so this edge
                        // sits above the other plane-offset lines.
                        Vector3 normOffset = toolMulti3D.Referenceplane.Normal * 0.002;
                        // Subtracting the normal times the distance moves each end point onto the
                        // plane. For example, with the plane z = 0, normal (0,0,1) and an end
                        // point (0,0,1) with distance 1, the result is (0,0,0), then lifted to
                        // (0,0,0.002).
                        p1 = p1 - toolMulti3D.Referenceplane.Normal * d1 + normOffset;
                        p2 = p2 - toolMulti3D.Referenceplane.Normal * d2 + normOffset;
                    }
                    // The line built here holds the projected, lifted points that the red line is
                    // copied from.
                    Line3 l = new Line3 (p1, p2);

                    cLine = new ColoredLine3();
                    cLine.Color = new Color4 (1.0d, 0d, 0d);
                    cLine.Line.p1.CopyValuesFrom(l.p1);
                    cLine.Line.p2.CopyValuesFrom(l.p2);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);
					
                    // If either end lies more than 0.0001 off the plane, the real edge is also
                    // drawn in blue, so both the edge and its projection are visible.
                    if (Util.Abs(d1) > 0.0001 || Util.Abs(d2) > 0.0001)
                    {
                        cLine = new ColoredLine3 ();
                        cLine.Color = new Color4 (0, 0, 1.0d);
                        cLine.Line.p1.CopyValuesFrom (edge.p1);
                        cLine.Line.p2.CopyValuesFrom (edge.p2);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log (this, "DrawEdgeUnderCursor3D", e, LoggingType.Error);
            }
        }
        #endregion

        #region DrawEdgeAndParaEdge3D
        /// <summary>
        /// Shows the reference edge moved within the reference plane so that it passes through the
        /// projected cursor target. Exceptions are logged as DrawEdgeAndParallelEdge.
        /// </summary>
        private void DrawEdgeAndParaEdge3D (ToolMulti3D toolMulti3D)
        {
            try
            {
                if (toolMulti3D.Referenceplane != null)
                {
                    // the distance from the edge points (P1,P2) to the planefrom is alwyse zero
                    double d1 = toolMulti3D.Referenceplane.DistanceToPoint (toolMulti3D.RefEdge.p1);
                    double d2 = toolMulti3D.Referenceplane.DistanceToPoint (toolMulti3D.RefEdge.p2);

                    // offset edge to plane
                    Vector3 normOffset = toolMulti3D.Referenceplane.Normal * 0.001;
                    // The edge end points are projected onto the plane by subtracting their normal
                    // distance. This works even when they are not exactly on it.
                    Vector3 p1 = toolMulti3D.RefEdge.p1 - toolMulti3D.Referenceplane.Normal * d1;
                    Vector3 p2 = toolMulti3D.RefEdge.p2 - toolMulti3D.Referenceplane.Normal * d2;
                    new Line3 (p1, p2);

                    // distance from point to planefrom
                    double d3 = toolMulti3D.Referenceplane.DistanceToPoint (toolMulti3D.TargetPoint);
                    // The target is projected onto the plane in the same way, so all the vectors
                    // below lie in the plane.
                    Vector3 p3 = toolMulti3D.TargetPoint - toolMulti3D.Referenceplane.Normal * d3;

                    // who is the closest pointe at the edge relative to the point3 to calc the vector for the pointmove.
                    double lambda = Vector3.GetLambdaPlumb (p1, p2, p3);
                    // find the plub point at the edge
                    Vector3 m1 = p1 + Vector3.Normalize (p2 - p1) * lambda;
                    // move it to the second point
                    Vector3 moveVector = p3 - m1;
                    // move the point also to the second edge
                    Vector3 pm1 = p1 + moveVector;
                    // m1 = p1 + unit(p2 − p1) × lambda, so lambda is a distance along the edge
                    // from p1. For example, p1 (0,0,0), p2 (4,0,0), p3 (1,2,0) and lambda 1 give
                    // m1 (1,0,0) and a move of (0,2,0). The shifted edge is then (0,2,0) to
                    // (4,2,0).
                    Vector3 pm2 = p2 + moveVector;

                    // The lift along the normal is added only after the geometry is worked out, so
                    // it does not change the move vector.
                    p1 = p1 + normOffset;
                    p2 = p2 + normOffset;

                    pm1 = pm1 + normOffset;
                    pm2 = pm2 + normOffset;

                    // The shifted edge through the target is always drawn, even when it lies on
                    // the original edge.
                    ColoredLine3 cLine = new ColoredLine3();
                    cLine.Color = new Color4 (1.0d, 0d, 0d);
                    cLine.Line.p1.CopyValuesFrom (pm1);
                    cLine.Line.p2.CopyValuesFrom (pm2);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);


                    // When the target is more than 0.001 from the edge, the original edge (red)
                    // and the move from m1 to p3 (green) are drawn as well.
                    if (moveVector.Length > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4 (1.0d, 0d, 0d);
                        cLine.Line.p1.CopyValuesFrom (p1);
                        cLine.Line.p2.CopyValuesFrom (p2);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);

                        cLine = new ColoredLine3 ();
                        cLine.Color = new Color4 (0d, 1.0d, 0d);
                        cLine.Line.p1.CopyValuesFrom (m1 + normOffset);
                        cLine.Line.p2.CopyValuesFrom (p3 + normOffset);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log (this, "DrawEdgeAndParallelEdge", e, LoggingType.Error);
            }
        }
        #endregion

        /// <summary>
        /// Same construction as the overload that takes a point. Here each ColoredLine3 goes
        /// straight into visuObject.Lines3D, so its red or green color is used in the 3D view.
        /// </summary>
        private void DrawEdgeAndPlumbEdge (ToolMulti3D toolMulti3D)
        {
            try
            {
                if (toolMulti3D.Referenceplane != null)
                {
                    // Lifted 0.001 along the normal, like the other plane-bound lines.
                    ColoredLine3 cLine = new ColoredLine3();
                    Vector3 normOffset = toolMulti3D.Referenceplane.Normal * 0.001;

                    if (toolMulti3D.RefEdge.Length > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4 (1.0d, 0d, 0d);
                        cLine.Line.p1.CopyValuesFrom(toolMulti3D.RefEdge.p1 + normOffset);
                        cLine.Line.p2.CopyValuesFrom(toolMulti3D.RefEdge.p2 + normOffset);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }

                    // Nothing after the edge is drawn when P3 has no perpendicular point or lies
                    // within 0.001 of it.
                    Vector3 perp = ToolMulti3D.PerpendicularPoint (toolMulti3D.RefEdge.p1, toolMulti3D.RefEdge.p2, toolMulti3D.P3);
                    if(perp == null) { return; }
                    if (perp.GetDistanceTo(toolMulti3D.P3) < 0.001)
                    {
                        return;
                    }

                    cLine = new ColoredLine3();
                    cLine.Color = new Color4(1.0d, 0d, 0d);
                    cLine.Line.p1.CopyValuesFrom(perp + normOffset);
                    cLine.Line.p2.CopyValuesFrom(toolMulti3D.P3 + normOffset);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);

                    Vector3 perp2 = ToolMulti3D.PerpendicularPoint (toolMulti3D.RefEdge.p1, toolMulti3D.RefEdge.p2, toolMulti3D.TargetPoint);
                    if (perp2 == null) { return; }

                    // P3's offset from the edge is moved to the target's perpendicular point. The
                    // green line from newPos to P3 then runs parallel to the reference edge.
                    Vector3 newPos = perp2 + (toolMulti3D.P3-perp);
                    if (perp2.GetDistanceTo(toolMulti3D.TargetPoint) > 0.001)
                    {
                        cLine = new ColoredLine3();
                        cLine.Color = new Color4(1.0d, 0d, 0d);
                        cLine.Line.p1.CopyValuesFrom(perp2 + normOffset);
                        cLine.Line.p2.CopyValuesFrom(toolMulti3D.TargetPoint + normOffset);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }

                    if (newPos.GetDistanceTo(toolMulti3D.P3) > 0.001)
                    {
                        cLine = new ColoredLine3 ();
                        cLine.Color = new Color4(0, 1.0d, 0);
                        cLine.Line.p1.CopyValuesFrom(newPos + normOffset);
                        cLine.Line.p2.CopyValuesFrom(toolMulti3D.P3 + normOffset);
                        cLine.Endless = false;
                        cLine.ParentNode = this.visuObject;
                        this.visuObject.Lines3D.Add(cLine);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log (this, "DrawEdgeAndPlumbEdge", e, LoggingType.Error);
            }
        }

        #region DrawPolygon3D
        /// <summary>
        /// Draws the polygon built so far, plus two lines to the cursor target that preview how it
        /// would close. For example, with the points A, B, C and the target T, the lines are A-B,
        /// B-C, A-T and T-C.
        /// </summary>
        private void DrawPolygon2D(ToolMulti3D toolMulti3D, Vector3 point)
        {
            if (toolMulti3D.Poly.Points.Count < 1)
            {
                return;
            }
            // The 3D polygon is turned into a Poly2 with Util.AxisType.Z. The loop below indexes
            // this copy, using the point count of the original.
            Poly2  p2= new Poly2 (toolMulti3D.Poly, Util.AxisType.Z);
            this.lineColor = toolMulti3D.CursorLineColor;
            this.lineWidth = toolMulti3D.CursorLineWidth;
            // Draws one line per consecutive pair of points, with no closing edge. A single point
            // draws nothing here.
            for (int i = 0; i < toolMulti3D.Poly.Points.Count - 1; ++i)
            {
                Line2 l = new Line2();
                l.p1.CopyValuesFrom(p2.Points[i]);
                l.p2.CopyValuesFrom(p2.Points[i+1]);
                Lines3DAddLine (new Line3 (l));
            }

            // With one point, the first and last points are the same point, so only the line from
            // it to the target is drawn.
            Vector2 p1 = p2.Points[0];
            Vector2 ptarget = new Vector2(toolMulti3D.TargetPoint);
            Vector2 pend = p2.Points[p2.PointCount - 1];

            if (toolMulti3D.Poly.PointCount > 0)
            {
                // The target is also turned into a Vector2, so this preview line matches the
                // projected polygon.
                Lines3DAddLine (new Line3(new Line2 (p1,ptarget)));
            }
            // The line from the target back to the last point appears only when there are at least
            // two points.
            if (toolMulti3D.Poly.PointCount > 1)
            {
                Lines3DAddLine (new Line3(new Line2 (ptarget,pend)));
            }
        }

        /// <summary>
        /// Builds a temporary closed polygon from the tool's points plus the cursor point. It is
        /// then outlined and filled through LocalDrawPolygon3D.
        /// </summary>
        private void DrawPolygon3D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            if (toolMulti3D.Poly.Points.Count < 1)
            {
                return;
            }

            Poly3 poly = new Poly3();
            // With a reference plane, every point is flattened into it. It goes into plane
            // coordinates, keeping only u and v, and back out at a small fixed height.
            if (toolMulti3D.Referenceplane != null)
            {
                Poly2 p2 = new Poly2();

                foreach (Vector3 v in toolMulti3D.Poly.Points)
                {
                    // MultPointUV with the inverse plane matrix gives the in-plane coordinates of
                    // each stored point.
                    p2.Points.Add(toolMulti3D.ReferenceplaneMatrixInvers.MultPointUV(v));
                }
                p2.Points.Add(toolMulti3D.ReferenceplaneMatrixInvers.MultPointUV(point));
                // The flattened polygon is rebuilt 0.001 above the plane along its local z, so it
                // is not hidden by the surface it lies on.
                double z = 0.001;
                p2.Winding = Util.WindingRule.NONZERO;

                foreach (Vector2 v in p2.Points)
                {
                    // The forward plane matrix turns each u, v and the fixed z back into world
                    // coordinates.
                    poly.Points.Add(toolMulti3D.ReferenceplaneMatrix.MultPoint(v.x, v.y, z));
                }
            }
            else
            {
                // Without a plane, the points are used as they are. The polygon may then not be
                // flat.
                foreach (Vector3 v in toolMulti3D.Poly.Points)
                {
                    poly.Points.Add(v);
                }

                poly.Points.Add(point);
            }

            // For example, two stored points plus the cursor make three. The first point is then
            // appended, giving four points and three edges. Polygons whose first and last points
            // already lie within 1e-8 are left as they are.
            if (poly.Points.Count > 2 && poly.Points[0].GetDistanceTo(poly.Points[poly.Points.Count - 1]) > 0.00000001)
            {
                // if its not a closed poly, then close this temporary polygon poly.
                poly.Points.Add(poly.Points[0]);
            }
            // A null color keeps the ColoredLine3 default color for the edges.
            LocalDrawPolygon3D(poly, null);
        }
	
        /// <summary>
        /// Draws an edge for each consecutive pair of points, with no wrap-around, so the caller
        /// must close the polygon. Polygons with more than two points are also filled in beamGeo.
        /// </summary>
        private void LocalDrawPolygon3D (Poly3 poly, Color4 colr)
        {
            try
            {
                // Polygons with fewer than 2 points give no edges.
                for (int i = 0; i < poly.Points.Count - 1; i++)
                {
                    ColoredLine3 cLine = new ColoredLine3();
                    // A null color leaves the line's default color in place.
                    if (colr != null) 
                    {
                        cLine.Color = colr;
                    }
                    cLine.Line.p1.CopyValuesFrom (poly.Points[i]);
                    cLine.Line.p2.CopyValuesFrom (poly.Points[i+1]);
                    cLine.Endless = false;
                    cLine.ParentNode = this.visuObject;
                    this.visuObject.Lines3D.Add(cLine);
                }
                // A fill needs at least three points to make a triangle.
                if (poly.Points.Count > 2)
                {
                    // The fill goes into beamGeo, so it takes that node's half-transparent red. A
                    // null tessellation leaves only the edges.
                    Triangle3List tri = Tesselator.Tesselate (poly);
                    if (tri != null)
                    {
                        foreach (Triangle3 tri1 in tri)
                        {
                            beamGeo.AddVertex(tri1.p1, new Vector2(tri1.p1.x, tri1.p1.y));
                            beamGeo.AddVertex(tri1.p2, new Vector2(tri1.p2.x, tri1.p2.y));
                            beamGeo.AddVertex(tri1.p3, new Vector2(tri1.p3.x, tri1.p3.y));
                            beamGeo.AddFace();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log (this, "LocalDrawPolygon3D", e, LoggingType.Error) ;
            }
        }

        #endregion
        #region DrawRect3D
        /// <summary>
        /// Draws an axis-aligned rectangle between P1 and the cursor target in x and y, on the 2D
        /// line path.
        /// </summary>
        private void DrawRect2D(ToolMulti3D toolMulti3D, Vector3 point)
        {
            // Is the box over a surface?
            if (toolMulti3D.Count < 1)
            {
                // Without a first point, there is no corner to draw from.
                return;
            }

            // create "2D" box
            BBox2 box2 =  new BBox2 (new Vector2(toolMulti3D.P1), new Vector2(toolMulti3D.TargetPoint));
            // The corners come from box2.min and box2.max. The rectangle is therefore the same
            // whichever corner P1 is. The fifth point repeats the first to close the outline.
            Poly2 p2 = new Poly2();
            p2.Points.Add(new Vector2 (box2.min.x, box2.min.y));
            p2.Points.Add(new Vector2 (box2.max.x, box2.min.y));
            p2.Points.Add(new Vector2 (box2.max.x, box2.max.y));
            p2.Points.Add(new Vector2 (box2.min.x, box2.max.y));
            p2.Points.Add(new Vector2 (box2.min.x, box2.min.y));

            // draw boundry box
            this.lineColor = toolMulti3D.CursorLineColor;
            // The outline uses the tool's cursor line color and width, like the other 2D previews.
            this.lineWidth = toolMulti3D.CursorLineWidth;

            // Five points give four edges, and the repeated first point supplies the closing side.
            for (int i = 0; i < p2.Points.Count - 1; ++i)
            {
                Line2 l = new Line2();
                l.p1.CopyValuesFrom (p2.Points[i]);
                l.p2.CopyValuesFrom (p2.Points[i+1]);
                Lines3DAddLine (new Line3 (l));
            }
        }
        /// <summary>
        /// Builds a rectangle between P1 and the cursor target. When a reference plane exists, the
        /// rectangle is aligned to that plane's axes. It is then outlined and filled.
        /// </summary>
        private void DrawRect3D (ToolMulti3D toolMulti3D, Vector3 point)
        {
            // Is the box over a surface?
            if (toolMulti3D.Count < 1)
            {
                return;
            }
            // Copies are made so the moves below do not change the tool's points. boxTarget holds
            // P1 and boxP1 holds the target.
            Vector3 boxTarget = new Vector3 (toolMulti3D.P1);
            Vector3 boxP1 = new Vector3 (toolMulti3D.TargetPoint);
            // With a plane, both corners go into plane-local coordinates, so the rectangle lines
            // up with the plane's own axes.
            if (toolMulti3D.Referenceplane != null)
            {
                boxTarget = toolMulti3D.ReferenceplaneMatrixInvers.MultPoint(boxTarget);
                boxP1 = toolMulti3D.ReferenceplaneMatrixInvers.MultPoint(boxP1);
            }
            // create "2D" box
            BBox3 box3 =  new BBox3 (boxTarget, boxP1);
            // The rectangle is built at the lower z of the box. It lies flat in local coordinates
            // even if the two corners differ in height.
            Poly3 poly = new Poly3();
            // The lift of 0.001 along local z keeps the fill above the plane it lies on.
            double z = 0.001;
            poly.Points.Add(new Vector3 (box3.min.x, box3.min.y, box3.min.z+z));
            poly.Points.Add(new Vector3 (box3.max.x, box3.min.y, box3.min.z+z));
            poly.Points.Add(new Vector3 (box3.max.x, box3.max.y, box3.min.z+z));
            poly.Points.Add(new Vector3 (box3.min.x, box3.max.y, box3.min.z+z));
            poly.Points.Add(new Vector3 (box3.min.x, box3.min.y, box3.min.z+z));

            // The local rectangle is turned back to world coordinates with the forward plane
            // matrix.
            if (toolMulti3D.Referenceplane != null)
            {
                Poly3 poly2 = new Poly3();
                foreach (Vector3 v in poly.Points)
                {
                    poly2.Points.Add(toolMulti3D.ReferenceplaneMatrix.MultPoint(v));
                }
                poly = poly2;
            }

            // The polygon is already closed by its repeated first point, so LocalDrawPolygon3D
            // draws four edges and fills it.
            LocalDrawPolygon3D (poly, null);
        }
        #endregion
		
        /// <summary>
        /// Draw the 3D primitives selected by the cursor flags.
        /// </summary>
        /// <param name="point"></param>
        protected virtual void Draw3DPrimitives(Vector3 point)
        {
            // Only a ToolMulti3D supplies the data. Any other tool leaves the cleared 3D output
            // empty.
            ToolMulti3D toolMulti3D = Tool as ToolMulti3D;
            if (toolMulti3D == null) { return;}
			
            // With surfaceUnderCursor set and IsElementTypOK false, the method returns before
            // anything is drawn, including the crosswire and beams.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.surfaceUnderCursor) && !toolMulti3D.IsElementTypOK()) { return; }
            // The checks below are independent and run in this order. Any combination of flags
            // adds its pieces to the same frame.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.crosswire))
            {
                DrawCrosswire3D(toolMulti3D, point);
            }
			
            // Either beam flag draws the beam from P1, or along the axis list. Filled triangles
            // need beam or beamTwoPoints to be set.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beam) ||
				FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamWireframe))
            {
                DrawBeam3D(toolMulti3D, point);
            }

            // The P2 argument is passed in, but the beam still follows P1 to TargetPoint, or the
            // axis list.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.beamTwoPoints))
            {
                DrawBeam3D(toolMulti3D, toolMulti3D.P2);//#2
            }

            // Surface highlighting runs before the roof highlighting. An exception in it clears
            // surfaceGeo, which cannot wipe roof faces added later in this pass.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.surfaceUnderCursor))
            {
                DrawSurfaceUnderCursor3D(toolMulti3D, point);
            }

			if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.roofUnderCursor))
			{
				DrawRoofSurfaceUnderCursor3D(toolMulti3D, point);
			}

            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.edgeUnderCursor))
            {
                DrawEdgeUnderCursor3D(toolMulti3D, point);
            }
            // This uses the reference plane and the tool's reference edge, not the cursor point.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.edgeAndParaEdge))  // display edge and edge parallel to plane that move to the target point (cursorposition)
            {
                DrawEdgeAndParaEdge3D(toolMulti3D);
            }
            // This is the overload without a point. It reads P3 and TargetPoint from the tool.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.edgeAndPlumbEdge))  // display edge and edge at right angle to the mouse position
            {
                DrawEdgeAndPlumbEdge(toolMulti3D);
            }

            // Polygon and rectangle previews both fill beamGeo, so they share the beam's
            // transparent red.
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.polygon))
            {
                DrawPolygon3D(toolMulti3D, point);
            }
            if (FlagSet.AnyFlagsSet(flags, CursorMulti3DFlags.rect))
            {
                DrawRect3D(toolMulti3D, point);
            }
        }

        /// <summary>
        /// Draw the 3D graphicals of the cursor.
        /// </summary>
        /// <param name="viewMap"></param>
        /// <param name="point"></param>
        public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
        {
            // Only a ViewMap3D can receive the group node, so other view maps are ignored.
            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D == null)
            {
                return;
            }

            // Without the group node there is nothing to fill or hand to the view.
            if (visuObject == null)
            {
                return;
            }

            // All three geometry nodes and the line list are emptied first. Each frame is then
            // rebuilt from scratch, and nothing from the previous cursor position remains.
            this.beamGeo.ClearGeometry();
            this.beamGeoArrowOnEnd.ClearGeometry();
            this.surfaceGeo.ClearGeometry();
            this.visuObject.Lines3D.Clear ();

            // Fills the nodes and lines according to the current flags.
            this.Draw3DPrimitives(point);

            // The group node, with its three child nodes and its lines, is added to the view on
            // every call.
            viewMap3D.AddVisuObject (visuObject);
        }

        #region Public Methods

		/// <summary>
		/// A new value takes effect on the next Draw or Draw3D call. Any combination of flags is
		/// allowed.
		/// </summary>
		public CursorMulti3DFlags cursorFlags
        {
            get
            {
                return this.flags;
            }
            set
            {
                this.flags = value;
            }
        }

        /// <summary>
        /// Replaces the template used by later beam previews. The beam matrices scale it as if each
        /// edge had length one, and the constructor's Box call is not applied to the new solid.
        /// </summary>
        public Torvolio.CySolid.Solid TheUnitBox
        {
            set
            {
                this.theUnitBox = value;
            }
        }

        #endregion
    }
}
