/*
 * Draws a tool's cursor in two ways: in 2D views as lines and snap symbols painted straight onto
 * the device context with a NOT-XOR pen, and in 3D views as a scene node holding coloured lines,
 * half-transparent faces and an optional solid. Subclasses fill lines3D or, after
 * CreateDefaultCursor3D, the scene node through the Draw*3D helpers, each of which does nothing
 * unless the matching drawFlags bit is set. Draw and DrawSnap render through the nested
 * GdiXorDrawing, whose mix mode lets a second identical drawing restore the pixels; DrawSnap's
 * drawOldCursor mode relies on this to erase. Draw3D places the node at the tool's point, while
 * Clear3D, ClearCursor3D and Replace take it down or redraw it, all reading the current point,
 * toggle offset and snap info from the shared tool. Further helpers draw dimension arrows and
 * length text with ordinary GDI+ calls.
 */
#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using WinGdi = Torvolio.PrilaZo.Win32.Gdi32Api;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo3D;

#endregion

namespace Torvolio.CyCore.Cursors
{
    /// <summary>
    /// Cursor for MiniTORVOLIO.
    /// </summary>
    /// <remarks>
    /// <study>one cursor per tool -> a lot of cursor objects</study>
    /// </remarks>
    public abstract class Cursor : IDisposable
    {
        /// <summary>
        /// Only Dispose(bool) reads this; it keeps a second Dispose call from disposing the scene
        /// node again.
        /// </summary>
        bool disposed;

        #region Constants

        /// <summary>
        /// These are the default drawing flags: cursor geometry, crosswire and filled faces (also under the parts' names).
        /// </summary>
        protected const CursorDrawingFlags drawingFlagsAll =
            CursorDrawingFlags.DrawCursor3D |
            CursorDrawingFlags.DrawCrosswire3D |
            CursorDrawingFlags.FillFaces3D | CursorDrawingFlags.Cursor | CursorDrawingFlags.Crosswire | CursorDrawingFlags.CrosswireCursor |
            CursorDrawingFlags.DrawCrosswireCursor | CursorDrawingFlags.Default | CursorDrawingFlags.LabelCenter;

        #endregion // Constants

        #region Fields

        /// <summary>
        /// When true, DrawSnap redraws the symbol of tool.LastSnapInfo instead of the current snap,
        /// which with the NOT-XOR pen erases a symbol drawn earlier; Replace sets it back to false.
        /// </summary>
        protected bool drawOldCursor;
        /// <summary>
        /// Draw, Draw3D and DrawSnap dereference this without a null test, so it must be set before
        /// they run; Replace and ClearCursor3D do test it.
        /// </summary>
        protected Tool tool = null;   // no ownership

        /// <summary>
        /// World-space lines laid out around the world origin; DrawLines3D casts every item to
        /// Line3, so nothing else may be added through the Lines3D property.
        /// </summary>
        protected ArrayList lines3D = null;
        /// <summary>
        /// Scratch list of device-space lines; DrawLines3D clears and refills it on each call, so
        /// it only holds the result of the last call.
        /// </summary>
        protected LinePixList pixelLines = null;

        // 3D geometry that defines the cursor (toggling allowed)
        // VisuObject lives for the whole lifetime of the cursor object
        protected ISceneNode visuObject = null;
        /// <summary>
        /// Only CreateDefaultCursor3D sets this in the shown code. DrawPolygon3D adds filled faces
        /// only while it is non-null, and the Cursor3D setter reads it to decide whether the old
        /// node must be unlocked before disposal.
        /// </summary>
        protected IGeometryNode visuFaces = null;

        // helper constants
        private const double ADD_3D = 0.1;
        // distance a polygon is lifted towards the viewer
        private const double LIFT_3D = 0.005;

        // the solid shown by DrawSolid3D (a child of visuObject)
        private ISceneNode solidNode3D = null;

        /// <summary>
        /// Width and colour of the pen that DrawLines3D and DrawViewManLines2D hand to
        /// GdiXorDrawing; because of the NOT-XOR mix, the colour seen on screen also depends on the
        /// background under the line.
        /// </summary>
        protected int lineWidth = 1;
        protected Color lineColor = Color.Black;

        /// <summary>
        /// Every Draw*3D helper returns early unless its bit is set here (DrawCursor3D,
        /// DrawCrosswire3D or FillFaces3D); the start value has all of them.
        /// </summary>
        protected CursorDrawingFlags drawFlags = drawingFlagsAll;

        #endregion // Fields

        #region Constructor, Destructor


        /// <summary>
        /// Keeps the tool and creates empty line lists; visuObject stays null, so every 3D helper
        /// silently does nothing until CreateDefaultCursor3D runs or Cursor3D is assigned.
        /// </summary>
        public Cursor(Tool tool)
        {
            this.tool = tool;
            lines3D = new ArrayList();
            pixelLines = new LinePixList();
            visuObject = null; // can be set later
            visuFaces = null; // triangles are added when visuObject is set
        }

        // default cursor color
        static readonly Color4 _defaultColor = new Color4(1, 0, 0);

        /// <summary>
        /// Loaded once for the type and shared by every cursor; DrawNotAllowedCursor draws nothing
        /// if loading returned null.
        /// </summary>
        static readonly Image _notAllowedCursorImage = ResourceHelper.LoadBitmap("Torvolio.CyCore.Images.Cursors.NOTALLOWED.BMP");

        /// <summary>
        /// Releases only the cursor's scene node; the line lists, the tool and any other objects
        /// are left alone.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    // only dispose this, not VisuObject children
                    if (visuObject != null)
                    {
                        visuObject.LockDispose = false; // unlock to allow destruction
                        // The node is unlocked whoever created it and then disposed through the
                        // SceneManager; nulling it afterwards makes Draw3D, Clear3D and the 3D
                        // helpers return early.
                        SceneManager.DisposeSceneNode(visuObject);
                        visuObject = null;
                    }
                }
            }
            // Set even when disposing is false; any later call then skips the release.
            disposed = true;
        }

        /// <summary>
        /// Entry point for using-blocks and explicit disposal; Cursor declares no finalizer, so
        /// there is nothing to suppress.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        #endregion // Constructor,Destructor

        #region Helper Methods

        /// <summary>
        /// Returns the same list instance that Draw renders, so lines a subclass adds here appear
        /// on the next Draw.
        /// </summary>
        protected ArrayList Lines3D
        {
            get { return lines3D; }
        }

        /// <summary>
        /// Gives the merged device lines left behind by the last DrawLines3D call.
        /// </summary>
        protected LinePixList PixelLines
        {
            get { return pixelLines; }
        }

        /// <summary>
        /// Draws view-manipulator lines in a 2D view: each line is converted to device pixels with
        /// ViewManCtoDC, collinear overlapping lines are merged into one, and the result is shifted
        /// to point's device position and drawn with the NOT-XOR pen, so calling it twice with the
        /// same input erases the drawing.
        /// </summary>
        protected virtual void DrawViewManLines2D(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point, Line2List viewManLines)
        {
            // Only a ViewMap2D offers ViewManCtoDC; any other view map, and an empty line list,
            // draw nothing.
            ViewMap2D viewMap2D = viewMap as ViewMap2D;
            if (viewMap2D == null)
                return;

            if (viewManLines.Count == 0)
                return;

            // A local list, unlike the shared pixelLines field, so this method leaves
            // DrawLines3D's result untouched.
            LinePixList viewManPixelLines = new LinePixList();

            // convert to pixel coordinates first
            ILine2Enumerator itline = viewManLines.GetEnumerator();
            while (itline.MoveNext())
            {
                Torvolio.CyMath.Geo2D.Line2 viewManLine = itline.Current;
                Point manpp1 = viewMap2D.ViewManCtoDC(viewManLine.p1);
                Point manpp2 = viewMap2D.ViewManCtoDC(viewManLine.p2);
                
                if (manpp1 == manpp2)   // zero lines are not drawn
                    continue;

                // prepare the line for adding
                LinePix pixelLine = new LinePix(manpp1, manpp2);

                // perform overlap optimization
                ILinePixEnumerator itpix = viewManPixelLines.GetEnumerator();
                // Merges the new line into a stored line it lies along, which keeps shared pixels
                // from being XOR-drawn twice and so cancelling each other out.
                while (itpix.MoveNext())
                {
                    LinePix pline = itpix.Current;
                    // Both ends of the new line have to lie on the stored line; otherwise the new
                    // line is kept as a separate entry.
                    if (pline.Contains(manpp1))
                    {
                        if (pline.Contains(manpp2))
                        {
                            double di1 = pline.SectionIndicator(manpp1);
                            double di2 = pline.SectionIndicator(manpp2);
                            bool reject;
                            // SectionIndicator is read here as a position along pline, 0 at its p1
                            // and 1 at its p2. The test rejects the new span when it lies wholly
                            // before 0 or wholly after 1 (with a 1e-5 tolerance), i.e. when the
                            // two do not overlap, and the search goes on with the next stored
                            // line. Example: values -0.5 and 0.5 pass, 1.2 and 1.6 are rejected.
                            if (di1 < di2)
                                reject = (di2 < -1e-05 || (1.00001 < di1));
                            else
                                reject = (di1 < -1e-05 || (1.00001 < di2));

                            if (reject)
                                continue;   // the other line is longer or equal to this and hides it completely, if necessary extended on both end

                            // Stretches the stored line to cover the new one: an end before 0
                            // becomes its new p1, an end after 1 its new p2. With -0.5 and 0.5, p1
                            // moves to the first end and p2 stays where it was.
                            if (di1 < 0)
                                pline.p1 = manpp1;
                            else if (1 < di1)
                                pline.p2 = manpp1;
                            if (di2 < 0)
                                pline.p1 = manpp2;
                            else if (1 < di2)
                                pline.p2 = manpp2;

                            // Null marks the line as merged so it is not added below; the stored
                            // LinePix was changed in place.
                            pixelLine = null;
                            break;
                        }
                    }
                }// while

                // if this is used
                if (pixelLine != null)
                    viewManPixelLines.Add(pixelLine);
            }

            // now position the pix lines and draw it

            // create our graphic tools
            using (GdiXorDrawing gdi = new GdiXorDrawing(graphics, lineWidth, lineColor))
            {
                // Offset between point and the world origin in device pixels. Example: point at
                // (120, 80) and the origin at (100, 100) give (20, -20), so a line from (0, 0) to
                // (10, 0) is drawn from (20, -20) to (30, -20).
                Point vmLineIncr = viewMap.WCtoDC(point) - new System.Drawing.Size(viewMap.WCtoDC(new Torvolio.CyMath.Vector3(0, 0, 0)));

                ILinePixEnumerator itLPix = viewManPixelLines.GetEnumerator();
                while (itLPix.MoveNext())
                {
                    LinePix cline = itLPix.Current;
                    // draw the line
                    Point pmp1 = cline.p1 + new System.Drawing.Size(vmLineIncr);
                    Point pmp2 = cline.p2 + new System.Drawing.Size(vmLineIncr);
                    gdi.DrawLine(pmp1, pmp2);
                }// while
            }
        }
        #endregion // Helper Methods 

        #region Geometry manipulation

        // default cursor consisting of three lines in x,y,z direction
        protected void CreateDefaultCursor3D()
        {
            // create main group node
            visuObject = SceneManager.CreateGroupNode();
            // set flag to preserve this edge geometry
            visuObject.LockDispose = true;
            // create geometry node for side faces
            visuFaces = SceneManager.CreateGeometryNode();
            // Making the face node a child of the group puts the faces into the same node that
            // Draw3D positions and adds to the view.
            visuFaces.Parent = visuObject;
            visuFaces.Material = SceneManager.CreateBaseMaterial();
            // Faces are red, half transparent and two-sided; DrawPolygon3D fills them only while
            // FillFaces3D is set.
            visuFaces.Material.BaseColor.Set(1, 0, 0);
            visuFaces.Material.Transparency = 0.5;
            visuFaces.Material.TwoSided = true;
        }

        /// <summary>
        /// Adds three axis-parallel lines of length 2 * ADD_3D (0.2) crossing at point. Example:
        /// point (1, 2, 3) gives x from 0.9 to 1.1, y from 1.9 to 2.1 and z from 2.9 to 3.1.
        /// Nothing is added without a node, without a point or without the DrawCrosswire3D flag.
        /// </summary>
        protected void DrawCrosswire3D(Torvolio.CyMath.Vector3 point, Color4 color)
        {
            if (visuObject == null || point == null)
                return;

            if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.DrawCrosswire3D))
                return;

            // create new objects
            ColoredLine3 pl = new ColoredLine3();
            // A null colour falls back to the static red default, unlike DrawPolygon3D, where the
            // line's own default colour stays.
            pl.Color = color ?? _defaultColor;
            pl.Line.p1.CopyValuesFrom(point);
            pl.Line.p1.x -= ADD_3D;
            pl.Line.p2.CopyValuesFrom(point);
            pl.Line.p2.x += ADD_3D;
            pl.Endless = false;
            pl.ParentNode = visuObject;
            visuObject.Lines3D.Add(pl);

            pl = new ColoredLine3();
            pl.Color = color ?? _defaultColor;
            pl.Line.p1.CopyValuesFrom(point);
            pl.Line.p1.y -= ADD_3D;
            pl.Line.p2.CopyValuesFrom(point);
            pl.Line.p2.y += ADD_3D;
            pl.Endless = false;
            pl.ParentNode = visuObject;
            int id = visuObject.Lines3D.Add(pl);

            pl = new ColoredLine3();
            pl.Color = color ?? _defaultColor;
            pl.Line.p1.CopyValuesFrom(point);
            pl.Line.p1.z -= ADD_3D;
            pl.Line.p2.CopyValuesFrom(point);
            pl.Line.p2.z += ADD_3D;
            pl.Endless = false;
            pl.ParentNode = visuObject;
            int id2 = visuObject.Lines3D.Add(pl);
        }

        /// <summary>
        /// Adds one line per pair of consecutive points but no closing line, so a closed outline
        /// must repeat its first point at the end; five points such as those DrawRectangle3D builds
        /// give four edges.
        /// </summary>
        protected void DrawPolygon3D(Poly3 poly, Color4 color)
        {
            if (visuObject == null || poly == null)
                return;

            if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.DrawCursor3D))
                return;

            // add lines
            for (int i = 0; i < poly.Points.Count - 1; ++i)
            {
                ColoredLine3 ls = new ColoredLine3();
                // A null colour leaves the ColoredLine3 at its own default colour.
                if (color != null)
                    ls.Color = color;
                ls.Line.p1.CopyValuesFrom(poly.Points[i]);
                ls.Line.p2.CopyValuesFrom(poly.Points[i + 1]);
                ls.Endless = false;
                ls.ParentNode = visuObject;
                int id = visuObject.Lines3D.Add(ls);
            }

            // add triangles
            if (poly.Points.Count > 2)      // contour needed
            {
                // Faces need at least three points, a face node from CreateDefaultCursor3D and the
                // FillFaces3D flag on top of DrawCursor3D.
                if (visuFaces != null)
                {
                    if (FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.FillFaces3D))
                        visuFaces.AddPolygon(poly);
                }
            }
        }
        /// <summary>
        /// Draws the polygon like DrawPolygon3D, lifted by a small distance along viewDir (the side
        /// the viewer looks from) so it is not hidden by the surface it lies on.
        /// </summary>
        protected void DrawPolygon3D(Poly3 poly, Vector3 viewDir, Color4 color)
        {
            if (poly == null)
                return;

            // The lift is applied to a Poly3 built from poly, not to poly itself.
            Poly3 lifted = new Poly3(poly);
            // viewDir is scaled to length LIFT_3D; e.g. (0, 0, 2) moves every point by (0, 0,
            // 0.005). A null or near-zero direction draws the polygon where it is.
            if (viewDir != null && viewDir.Length > 1E-09)
                lifted.Translate(viewDir * (LIFT_3D / viewDir.Length));
            DrawPolygon3D(lifted, color);
        }

        /// <summary>
        /// Shows the solid in the 3D cursor, half transparent in the colour (default red); it
        /// replaces the solid shown before. A null solid only removes that one.
        /// </summary>
        protected void DrawSolid3D(Torvolio.CySolid.Solid solid, Color4 color)
        {
            if (visuObject == null)
                return;

            // The previous solid is taken out and disposed first, so a null solid, or a call while
            // DrawCursor3D is off, leaves no solid shown.
            if (solidNode3D != null)
            {
                visuObject.RemoveChild(solidNode3D);
                SceneManager.DisposeSceneNode(solidNode3D);
                solidNode3D = null;
            }

            if (solid == null || !FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.DrawCursor3D))
                return;

            // One half-transparent, two-sided material in the given colour (red when null) is the
            // only entry handed to the solid.
            Torvolio.CyVisu.Collections.IMaterialList materials = new Torvolio.CyVisu.Collections.MaterialList(1);
            IMaterial material = SceneManager.CreateBaseMaterial();
            material.BaseColor = color ?? _defaultColor;
            material.Transparency = 0.5;
            material.TwoSided = true;
            materials.Add(material);

            // The solid may return no node; then nothing is attached and solidNode3D stays null,
            // so the next call has nothing to remove.
            solidNode3D = solid.VisualizationObject(materials);
            if (solidNode3D != null)
                visuObject.AddChild(solidNode3D);
        }

        /// <summary>
        /// Adds one line from p1 to p2 to the 3D cursor (width 1, not endless, not on top). A null
        /// color uses the line's default colour.
        /// </summary>
        protected void DrawLine3D(Vector3 p1, Vector3 p2, Color4 color)
        {
            // Shortcut for a single finite line of width 1 that is not kept on top.
            DrawLine3D(p1, p2, color, false, false, false, 1);
        }

        /// <summary>
        /// Adds one line from p1 to p2 to the 3D cursor; with bothSides the line is also added from
        /// p2 to p1.
        /// </summary>
        protected void DrawLine3D(Vector3 p1, Vector3 p2, Color4 color, bool endless, bool stayOnTop, bool bothSides, float width)
        {
            // Requires a node, both points and the DrawCursor3D flag; otherwise nothing is added.
            if (visuObject == null || p1 == null || p2 == null)
                return;

            if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.DrawCursor3D))
                return;

            AddLine3D(p1, p2, color, endless, stayOnTop, width);
            // bothSides adds a second entry with reversed ends, so the node's list grows by two.
            if (bothSides)
                AddLine3D(p2, p1, color, endless, stayOnTop, width);
        }

        /// <summary>
        /// Builds one ColoredLine3 from the given values and adds it to the node; the callers have
        /// already checked the node and the flags.
        /// </summary>
        private void AddLine3D(Vector3 p1, Vector3 p2, Color4 color, bool endless, bool stayOnTop, float width)
        {
            ColoredLine3 ls = new ColoredLine3();
            if (color != null)
                ls.Color = color;
            ls.Line.p1.CopyValuesFrom(p1);
            ls.Line.p2.CopyValuesFrom(p2);
            ls.Endless = endless;
            ls.StayOnTop = stayOnTop;
            ls.Width = width;
            ls.ParentNode = visuObject;
            visuObject.Lines3D.Add(ls);
        }

        /// <summary>
        /// The three lines of an arrow along the line: the line itself and the two strokes of the
        /// head at p2, a fifth of the line long, at 30 degrees to it in the plane with the given
        /// normal.
        /// </summary>
        protected Line3List CreateArrowLines(Line3 line, Vector3 normal)
        {
            // The list always holds the line itself first; the two head strokes are added only
            // when the line has length, a normal is given and the normal is not parallel to the
            // line.
            Line3List lines = new Line3List(3);
            if (line == null)
                return lines;

            lines.Add(new Line3(line));

            Vector3 back = line.p1 - line.p2;
            double length = back.Length;
            if (length < 1E-09 || normal == null)
                return lines;

            // back is the unit vector from p2 to p1, and side is perpendicular to both it and the
            // normal, so the strokes lie in the plane that has that normal.
            back *= 1.0 / length;
            Vector3 side = back.CrossProduct(normal);
            if (side.Length < 1E-09)
                return lines;
            side *= 1.0 / side.Length;

            // Strokes are a fifth of the line long at 30 degrees, so about 0.866 of that runs
            // along the line and 0.5 across. Example: (0,0,0) to (10,0,0) with normal (0,0,1)
            // gives back (-1,0,0), side (0,1,0), head 2 and stroke ends (8.268, 1, 0) and (8.268,
            // -1, 0).
            double head = length / 5.0;
            double along = head * Math.Cos(Math.PI / 6.0);
            double across = head * Math.Sin(Math.PI / 6.0);
            lines.Add(new Line3(line.p2, line.p2 + back * along + side * across));
            lines.Add(new Line3(line.p2, line.p2 + back * along - side * across));
            return lines;
        }

        /// <summary>
        /// Adds the twelve edges of the bounds' box (drawn only with DrawCursor3D, like the
        /// polygon). Null or empty bounds add nothing.
        /// </summary>
        protected void DrawBounds3D(IBounds bounds)
        {
            if (visuObject == null || bounds == null || bounds.Empty)
                return;

            if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.DrawCursor3D))
                return;

            Vector3 min = bounds.BoxMin;
            Vector3 max = bounds.BoxMax;
            Vector3[] c = new Vector3[8];
            // Corner index bits choose max over min: bit 0 for x, bit 1 for y, bit 2 for z; corner
            // 0 is BoxMin and corner 7 is BoxMax.
            for (int i = 0; i < 8; ++i)
                c[i] = new Vector3((i & 1) == 0 ? min.x : max.x, (i & 2) == 0 ? min.y : max.y, (i & 4) == 0 ? min.z : max.z);
            for (int i = 0; i < 8; ++i)
            {
                // An edge joins corner i to i | bit for each bit not yet set in i, so every edge
                // is made once from its lower corner: corner 0 gets edges to 1, 2 and 4, corner 7
                // none, twelve in all. The edges keep the line's default colour.
                for (int bit = 1; bit < 8; bit <<= 1)
                {
                    if ((i & bit) != 0)
                        continue;
                    ColoredLine3 edge = new ColoredLine3();
                    edge.Line.p1.CopyValuesFrom(c[i]);
                    edge.Line.p2.CopyValuesFrom(c[i | bit]);
                    edge.Endless = false;
                    edge.ParentNode = visuObject;
                    visuObject.Lines3D.Add(edge);
                }
            }
        }

        /// <summary>
        /// Outlines the rectangle spanned by the tool's first point and point, laid in the plane at
        /// the box's minimum z. Example: (0, 0, 1) and (4, 2, 3) give (0,0,1), (4,0,1), (4,2,1),
        /// (0,2,1) and back to (0,0,1).
        /// </summary>
        protected void DrawRectangle3D(ToolNPoints theTool, Vector3 point)
        {
            if (theTool == null || theTool.Count < 1)
                return;

            if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.DrawCursor3D))
                return;

            // determine box of tool's points
            BBox3 bbox = new BBox3(theTool.Points[0], point);
            Poly3 poly = new Poly3();
            poly.Points.Add(new Torvolio.CyMath.Vector3(bbox.min.x, bbox.min.y, bbox.min.z));
            poly.Points.Add(new Torvolio.CyMath.Vector3(bbox.max.x, bbox.min.y, bbox.min.z));
            int id1 = poly.Points.Add(new Torvolio.CyMath.Vector3(bbox.max.x, bbox.max.y, bbox.min.z));
            int id2 = poly.Points.Add(new Torvolio.CyMath.Vector3(bbox.min.x, bbox.max.y, bbox.min.z));
            int id3 = poly.Points.Add(new Torvolio.CyMath.Vector3(bbox.min.x, bbox.min.y, bbox.min.z));
            // DrawPolygon3D does the node check and uses the line default colour; the repeated
            // first point closes the outline.
            DrawPolygon3D(poly, null);
        }

        #endregion

        #region Methods

        #region Properties

        /// <summary>
        /// Tool of the cursor.
        /// </summary>
        public virtual Tool Tool
        {
            get { return tool; }
            set { tool = value; }
        }

        /// <summary>
        /// 3D Visual objects of this cursor.
        /// </summary>
        public virtual ISceneNode Cursor3D
        {
            get { return visuObject; }
            set
            {
                // remove possible old visuobject
                if (visuObject != null)
                {
                    // Assigning the node already held changes nothing; a different node replaces
                    // the old one, which is disposed.
                    if (visuObject != value)
                    {
                        // destroy old; only the default cursor's own node, which
                        // CreateDefaultCursor3D locked, is unlocked for it
                        if (visuFaces != null)
                            visuObject.LockDispose = false;
                        SceneManager.DisposeSceneNode(visuObject);
                        // visuFaces belonged to the old node, so it is dropped; after this
                        // DrawPolygon3D adds no faces to the new node.
                        visuFaces = null;
                    }
                }
                // A null value is allowed and turns all 3D drawing of this cursor off.
                visuObject = value;
            }
        }

        /// <summary>
        /// Draw OldCursor from Snap if not null
        /// for Removing Cursor from 2D View
        /// </summary>
        public virtual bool DrawOldCursor
        {
            get { return drawOldCursor; }
            set { drawOldCursor = value; }
        }

        public virtual System.Drawing.Color LineColor
        {
            get { return lineColor; }
            set { lineColor = value; }
        }

        #endregion // Properties


        /// <summary>
        /// Draw cursor. point is in World Coordinates.
        /// </summary>
        public virtual void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
        {
            // various views: whole cursor, crosswire, region
            // The structure below causes the addition of the toggle point at each level!
            if (lines3D.Count > 0)
                DrawLines3D(graphics, viewMap, point + tool.ToggleOffset);
            // other methods have similar structure
        }

        /// <summary>
        /// Draw the snap kind.
        /// </summary>		
        public virtual void DrawSnap(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
        {
            // Without current snap info nothing is drawn, except in the drawOldCursor mode.
            if (tool.SnapInfo == null && !drawOldCursor)
                return;

            // All snap symbols are centred on point's device position.
            System.Drawing.Point dcPoint = viewMap.WCtoDC(point);

            if (!drawOldCursor)
            {
                if (tool.SnapInfo != null)
                {
                    // The symbol is drawn only in the view that found the snap; in another view
                    // control falls through to the erase branch, which is skipped while
                    // drawOldCursor is false, so nothing is drawn.
                    if (tool.SnapInfo.ViewMap == viewMap)
                    {
                        // draw snap lines
                        SnapInfo cursorSnapInfo = tool.SnapInfo;
                        if (cursorSnapInfo != null)
                        {
                            if (cursorSnapInfo.Count > 0)
                            {
                                // The first entry's type picks the symbol: a red X for an
                                // intersection, a blue circle for a line, a blue X for a point;
                                // other types draw no symbol.
                                if (cursorSnapInfo[0].Type == SnapData.SnapType.Intersection)
                                {
                                    DrawSnapIntersection(graphics, dcPoint);
                                }
                                else if (cursorSnapInfo[0].Type == SnapData.SnapType.Line)
                                {
                                    DrawSnapLine(graphics, dcPoint);
                                }
                                else if (cursorSnapInfo[0].Type == SnapData.SnapType.Point)
                                {
                                    DrawSnapPoint(graphics, dcPoint);
                                }
                                if (cursorSnapInfo.Count > 1)
                                {
                                    // The second and third entries are drawn as dashed lines only
                                    // when they are dynamic reference lines; their ends are world
                                    // points mapped to the device.
                                    if (cursorSnapInfo[1].Type == SnapData.SnapType.DynamicReferenceLine)
                                    {
                                        System.Drawing.Point pt1 = viewMap.WCtoDC(new Torvolio.CyMath.Vector3(cursorSnapInfo[1].SnapLine.p1));
                                        System.Drawing.Point pt2 = viewMap.WCtoDC(new Torvolio.CyMath.Vector3(cursorSnapInfo[1].SnapLine.p2));
                                        DrawDynamicReferenceLine(graphics, pt1, pt2);
                                    }
                                }
                                if (cursorSnapInfo.Count > 2) // two Dynamic Reference Lines
                                {
                                    if (cursorSnapInfo[2].Type == SnapData.SnapType.DynamicReferenceLine)
                                    {
                                        System.Drawing.Point pt1 = viewMap.WCtoDC(new Torvolio.CyMath.Vector3(cursorSnapInfo[2].SnapLine.p1));
                                        System.Drawing.Point pt2 = viewMap.WCtoDC(new Torvolio.CyMath.Vector3(cursorSnapInfo[2].SnapLine.p2));
                                        DrawDynamicReferenceLine(graphics, pt1, pt2);
                                    }
                                }
                            }
                        }
                        // The view remembers the snap info that was drawn, and the return keeps
                        // the erase branch from running.
                        viewMap.CursorSnapInfo = cursorSnapInfo;
                        return;
                    }
                }
            }

            //Remove Cursor only
            if (drawOldCursor)
            {
                // Erase branch: drawing the last snap's symbol again with the NOT-XOR pen restores
                // the pixels under it. Only the first entry's symbol is redrawn here, not the
                // reference lines.
                if (tool.LastSnapInfo != null)
                {
                    if (tool.LastSnapInfo.ViewMap == viewMap)
                    {
                        // draw snap lines
                        SnapInfo cursorSnapInfo = tool.LastSnapInfo;
                        if (cursorSnapInfo != null)
                        {
                            if (cursorSnapInfo.Count > 0)
                            {
                                if (cursorSnapInfo[0].Type == SnapData.SnapType.Intersection)
                                {
                                    DrawSnapIntersection(graphics, dcPoint);
                                }
                                else if (cursorSnapInfo[0].Type == SnapData.SnapType.Line)
                                {
                                    DrawSnapLine(graphics, dcPoint);
                                }
                                else if (cursorSnapInfo[0].Type == SnapData.SnapType.Point)
                                {
                                    DrawSnapPoint(graphics, dcPoint);
                                }
                            }
                        }
                        // The view then no longer records a drawn snap.
                        viewMap.CursorSnapInfo = null;
                    }
                }
            }
        }

        /// <summary>
        /// Set 3D Visual object to view.
        /// </summary>
        /// <param name="viewMap"></param>
        /// <param name="point"></param>
        public virtual void Draw3D(IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
        {
            // Without a node nothing is placed.
            if (visuObject == null)
                return;

            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D != null)
            {
                // The target lifts point by half the node's world height in z and adds the tool's
                // toggle offset. Example: point (1, 2, 3), height 4 and a zero offset give (1, 2,
                // 5).
                Vector3 cpoint = new Vector3(point.x, point.y, (point.z + 0.5 * visuObject.GetWorldExtends().z));
                cpoint += tool.ToggleOffset;
                // MoveBy takes a relative step, so the difference to the node's current world
                // position is passed.
                visuObject.TransformControl.MoveBy(cpoint - visuObject.GetWorldPosition());
                // Non-3D view maps get nothing; the node is only moved and added for a ViewMap3D.
                viewMap3D.AddVisuObject(visuObject);
            }
        }

        /// <summary>
        /// Adds snap symbols to the cursor's 3D node: an octagon ring at the snap radius for a line
        /// snap, a two-line X for a point or intersection snap. A kind is only set when the tool's
        /// snap info has exactly one entry and belongs to this view.
        /// </summary>
        protected void DrawSnap3D(IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point3D, Tool theTool)
        {
            // determine the snap kind in order to draw geometry symbols accordingly
            // line = 1, point = 2, intersection = 3, plane or nothing = 0

            ViewMapGeo viewMapGeo = viewMap as ViewMapGeo;
            if (viewMapGeo == null)
                return;

            if (theTool == null)
                return;

            // 0 means nothing is drawn; it is also the result for planes, several entries, another
            // view or any exception while reading the snap info.
            int kind = 0;
            try
            {
                if (theTool.SnapInfo != null)
                {
                    if (theTool.SnapInfo.ViewMap == viewMapGeo)
                    {
                        if (theTool.SnapInfo.Count > 1) // at least two geometry weights
                        {
                            foreach (SnapData data in theTool.SnapInfo)
                            {
                                // no behavior in here...
                            }
                        }
                    }
                }

                if (theTool.SnapInfo != null)
                {
                    // With one entry the loop body runs once, so that entry's type alone sets
                    // kind.
                    if (theTool.SnapInfo.Count == 1)
                    {
                        if (theTool.SnapInfo.ViewMap == viewMapGeo)
                        {
                            foreach (SnapData data in theTool.SnapInfo)
                            {
                                switch (data.Type)
                                {
                                    case SnapData.SnapType.Line: kind = 1; break;
                                    case SnapData.SnapType.Intersection: kind = 3; break;
                                    case SnapData.SnapType.Point: kind = 2; break;
                                    case SnapData.SnapType.Plane: kind = 0; break;
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                kind = 0;
            }

            switch (kind)
            {
                case 1:
                    {
                        // 2D line selected with closest point definition
                        // or 3D line selected, but line is facing the mouse

                        Torvolio.CyMath.Vector3 p1, p2, p3, p4;
                        Torvolio.CyMath.Vector3 p11, p21, p31, p41;
                        // Four points around point3D at the snap radius on screen: right,
                        // right-down diagonal, down and left-down diagonal (device y grows
                        // downward). The diagonal factor 0.71 applies to both pixel offsets: with
                        // a radius of 10 each offset is 7 pixels, about 9.9 pixels from the
                        // centre.
                        p1 = GetSnapRadiusOrthogonalPoint(point3D, viewMapGeo, 'x', 1.0);
                        p2 = GetSnapRadiusDiagonalpoint(point3D, viewMapGeo, false, 0.71);
                        p3 = GetSnapRadiusOrthogonalPoint(point3D, viewMapGeo, 'y', 1.0);
                        p4 = GetSnapRadiusDiagonalpoint(point3D, viewMapGeo, true, 0.71);

                        // Reflecting those four through point3D gives the opposite four, so p1,
                        // p2, p3, p4, p11, p21, p31, p41 run once round the centre.
                        p11 = point3D - (p1 - point3D);
                        p21 = point3D - (p2 - point3D);
                        p31 = point3D - (p3 - point3D);
                        p41 = point3D - (p4 - point3D);

                        // Eight lines join the points in that order and the last returns to p1,
                        // closing the ring.
                        Torvolio.CyMath.Geo3D.Line3[] lines3 =
                        {
                            new Torvolio.CyMath.Geo3D.Line3(p1, p2),
                            new Torvolio.CyMath.Geo3D.Line3(p2, p3),
                            new Torvolio.CyMath.Geo3D.Line3(p3, p4),
                            new Torvolio.CyMath.Geo3D.Line3(p4, p11),
                            new Torvolio.CyMath.Geo3D.Line3(p11, p21),
                            new Torvolio.CyMath.Geo3D.Line3(p21, p31),
                            new Torvolio.CyMath.Geo3D.Line3(p31, p41),
                            new Torvolio.CyMath.Geo3D.Line3(p41, p1)
                        };

                        // Blue, width 1, finite and kept on top.
                        Draw3DLines(lines3, 1.0f, false, true, System.Drawing.Color.Blue);
                        break;
                    }
                case 2:
                case 3:
                    {
                        // 3D point selected

                        Torvolio.CyMath.Vector3 p1;
                        Torvolio.CyMath.Vector3 p2;

                        // first the x,y diagonals
                        p1 = Tool.GetSnapRadiusDiagonalpoint(point3D, viewMapGeo, true);
                        // Two diagonal points from Tool's three-argument
                        // GetSnapRadiusDiagonalpoint; if either is null the X is skipped.
                        p2 = Tool.GetSnapRadiusDiagonalpoint(point3D, viewMapGeo, false);
                        if (p1 != null && p2 != null)
                        {
                            Torvolio.CyMath.Geo3D.Line3[] lines3 = new Torvolio.CyMath.Geo3D.Line3[2];

                            Torvolio.CyMath.Vector3 pout;
                            // Each diagonal runs from the mirrored point to the point itself, a
                            // segment centred on point3D.
                            pout = p1 - point3D;
                            lines3[0] = new Torvolio.CyMath.Geo3D.Line3(point3D - pout, point3D + pout);
                            pout = p2 - point3D;
                            lines3[1] = new Torvolio.CyMath.Geo3D.Line3(point3D - pout, point3D + pout);

                            // Blue for a point snap, red for an intersection, both width 2.
                            if (kind == 2)
                                Draw3DLines(lines3, 2.0f, false, true, System.Drawing.Color.Blue);
                            else
                                Draw3DLines(lines3, 2.0f, false, true, System.Drawing.Color.Red);
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Adds the lines to the cursor's 3D node with one width, colour and set of flags; null
        /// entries are skipped, and drawFlags is not consulted.
        /// </summary>
        protected void Draw3DLines(Torvolio.CyMath.Geo3D.Line3[] lines, float width, bool endless, bool stayOnTop, System.Drawing.Color col)
        {
            Color4 color = null;
            // Color.Empty means no colour, so the lines keep the ColoredLine3 default.
            if (col != Color.Empty)
                color = new Color4(col);

            foreach (Torvolio.CyMath.Geo3D.Line3 line in lines)
            {
                if (line == null)
                    continue;

                // set 3d geometry
                ColoredLine3 ls = new ColoredLine3();
                if (color != null)
                    ls.Color = color;
                ls.Line.p1.CopyValuesFrom(line.p1);
                ls.Line.p2.CopyValuesFrom(line.p2);
                ls.Endless = endless;
                ls.StayOnTop = stayOnTop;
                ls.ParentNode = visuObject;
                ls.Width = width;
                visuObject.Lines3D.Add(ls);
            }
        }

        /// <summary>
        /// Finds a world point that shows on screen factor times the snap radius to the right of
        /// (x) or below (y) point3D. Returns null for other view maps, other dir values or any
        /// exception.
        /// </summary>
        protected static Torvolio.CyMath.Vector3 GetSnapRadiusOrthogonalPoint(Torvolio.CyMath.Vector3 point3D,
            ViewMapGeo viewMapGeo, char dir, double factor)
        {
            try
            {
                // Snap radius in pixels from the application settings; the product with factor is
                // truncated, e.g. 10 * 0.71 gives 7.
                int maxAperDC = Application.Settings.Snap.SnapRadius;

                if (viewMapGeo is ViewMap3D)
                {
                    switch (dir)
                    {
                        case 'x':
                            {
                                // x + snap aperture pixel in DC system
                                int maxAperDCFactor = (int)(maxAperDC * factor);

                                // get DC point of reference
                                System.Drawing.Point dcPoint0 = viewMapGeo.WCtoDC(point3D);

                                // compute the point on x + corridor aperture in DC
                                System.Drawing.Point dcPoint1 = new System.Drawing.Point(dcPoint0.X + maxAperDCFactor, dcPoint0.Y);

                                // get the ray in 3D world from that DC for x+ radius
                                Ray ray0 = viewMapGeo.GetViewRay(dcPoint0);
                                // Rays through the centre pixel and the offset pixel. point3D is
                                // plumbed onto the first ray and that result onto the second, so
                                // the returned point lies on the offset pixel's ray near the first
                                // foot point.
                                Ray ray1 = viewMapGeo.GetViewRay(dcPoint1);

                                // parameter needed for next method
                                double parameter = 0.0;

                                // plumb reference point to the first ray
                                Torvolio.CyMath.Vector3 pplumbed = Torvolio.CyMath.Vector3.PlumbPoint(point3D, ray0.origin, ray0.origin + ray0.direction, ref parameter);

                                // now plumb again but with second ray
                                pplumbed = Torvolio.CyMath.Vector3.PlumbPoint(pplumbed, ray1.origin, ray1.origin + ray1.direction, ref parameter);
                                if (pplumbed != null)
                                {
                                    return pplumbed;
                                }
                                break;
                            }
                        case 'y':
                            {
                                // y + snap aperture pixel in DC system
                                int maxAperDCFactor = (int)(maxAperDC * factor);

                                // get DC point of reference
                                System.Drawing.Point dcPoint0 = viewMapGeo.WCtoDC(point3D);

                                // compute the point on y + corridor aperture in DC
                                System.Drawing.Point dcPoint1 = new System.Drawing.Point(dcPoint0.X, dcPoint0.Y + maxAperDCFactor);

                                // get the ray in 3D world from that DC for y+ radius
                                Ray ray0 = viewMapGeo.GetViewRay(dcPoint0);
                                Ray ray1 = viewMapGeo.GetViewRay(dcPoint1);

                                // parameter needed for next method
                                double parameter = 0.0;

                                // plumb reference point to the first ray
                                Torvolio.CyMath.Vector3 pplumbed = Torvolio.CyMath.Vector3.PlumbPoint(point3D, ray0.origin, ray0.origin + ray0.direction, ref parameter);

                                // now plumb again but with second ray
                                pplumbed = Torvolio.CyMath.Vector3.PlumbPoint(pplumbed, ray1.origin, ray1.origin + ray1.direction, ref parameter);
                                if (pplumbed != null)
                                {
                                    return pplumbed;
                                }
                                break;
                            }
                    }
                }
                // Reached for non-3D view maps and unknown directions.
                return null;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Works like GetSnapRadiusOrthogonalPoint but offsets by the scaled radius in both x and
        /// y; xNegativ picks left-down instead of right-down. Unlike the orthogonal helper it is an
        /// instance method.
        /// </summary>
        protected Torvolio.CyMath.Vector3 GetSnapRadiusDiagonalpoint(Torvolio.CyMath.Vector3 point3D,
            ViewMapGeo viewMapGeo, bool xNegativ, double factor)
        {
            try
            {
                int maxAperDC = Application.Settings.Snap.SnapRadius;
                if (viewMapGeo is ViewMap3D)
                {
                    // x +/- snap aperture pixel in DC system
                    int maxAperDCFactor = (int)(maxAperDC * factor);

                    // get DC point of reference
                    System.Drawing.Point dcPoint0 = viewMapGeo.WCtoDC(point3D);

                    // compute the point on x +/- corridor aperture in DC
                    System.Drawing.Point dcPoint1 = new System.Drawing.Point();
                    if (xNegativ)
                        dcPoint1 = new System.Drawing.Point(dcPoint0.X - maxAperDCFactor, dcPoint0.Y + maxAperDCFactor);
                    else
                        dcPoint1 = new System.Drawing.Point(dcPoint0.X + maxAperDCFactor, dcPoint0.Y + maxAperDCFactor);

                    // get the ray in 3D world from that DC for x+ radius
                    Torvolio.CyMath.Ray ray0 = viewMapGeo.GetViewRay(dcPoint0);
                    Torvolio.CyMath.Ray ray1 = viewMapGeo.GetViewRay(dcPoint1);

                    // parameter needed for next method
                    double parameter = 0.0;

                    // plumb reference point to the first ray
                    Torvolio.CyMath.Vector3 pplumbed = Torvolio.CyMath.Vector3.PlumbPoint(point3D, ray0.origin, ray0.origin + ray0.direction, ref parameter);

                    // now plumb again but with second ray
                    pplumbed = Torvolio.CyMath.Vector3.PlumbPoint(pplumbed, ray1.origin, ray1.origin + ray1.direction, ref parameter);
                    if (pplumbed != null)
                    {
                        return pplumbed;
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
        /// Remove 3D Visual object from view.
        /// </summary>
        /// <param name="viewMap"></param>
        public virtual void Clear3D(IViewMapGeo viewMap)
        {
            if (visuObject == null)
                return;

            ViewMap3D viewMap3D = viewMap as ViewMap3D;
            if (viewMap3D != null)
            {
                // Only a ViewMap3D holds the node; for other views, or without a node, nothing
                // happens.
                viewMap3D.RemoveVisuObject(visuObject, false);
            }
        }

        /// <summary>
        /// Draw a Snap line
        /// </summary>
        /// <param name="graphics"></param>
        public virtual void DrawSnapLine(System.Drawing.Graphics graphics, System.Drawing.Point dcPoint)
        {
            // RGB(0, 0, 255) puts blue into the high byte as GDI expects; the circle is outlined
            // only, because the constructor selects the null brush.
            using (GdiXorDrawing gdiSnapLines = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(0, 0, 255)))
            {
                // The bounding box reaches 5 pixels to each side of dcPoint.
                gdiSnapLines.DrawEllipse(new System.Drawing.Point(dcPoint.X - 5, dcPoint.Y - 5),
                    new System.Drawing.Point(dcPoint.X + 5, dcPoint.Y + 5));
            }
        }

        /// <summary>
        /// Draw a Snap Dynamic Reference Line
        /// </summary>
        /// <param name="graphics"></param>
        /// <param name="dcPoint1"></param>
        /// <param name="dcPoint2"></param>
        public virtual void DrawDynamicReferenceLine(System.Drawing.Graphics graphics, System.Drawing.Point dcPoint1, System.Drawing.Point dcPoint2)
        {
            // Draws a dashed line from dcPoint2 towards dcPoint1 with 10-pixel dashes and 10-pixel
            // gaps; lines of 1 pixel or less draw nothing.
            using (GdiXorDrawing gdiSnapLines = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(255, 127, 237)))
            {
                // length of a dot
                int _dlen = 10;
                // direction
                double dx = dcPoint1.X - dcPoint2.X;
                double dy = dcPoint1.Y - dcPoint2.Y;
                // Example: from dcPoint2 (0, 0) towards dcPoint1 (45, 0), sum starts at 10, dashes
                // cover 0..10 and 20..30, then sum reaches 50 and stops the loop, leaving the last
                // 15 pixels blank.
                double length = Math.Sqrt(dx * dx + dy * dy);
                if (length > 1.0)
                {
                    // normalize direction for dot text length
                    dx /= length;
                    dy /= length;

                    // incremental summation of dots
                    double sum = _dlen;
                    // A line shorter than one dash gets a single dash of its own length, at least
                    // 1 pixel; sum was set before this, so the loop still runs once.
                    if (_dlen > length)
                    {
                        _dlen = (int)Math.Max(1.0, length);
                    }//if
                    System.Drawing.Point start = new System.Drawing.Point(dcPoint2.X, dcPoint2.Y);
                    System.Drawing.Point end = new System.Drawing.Point(dcPoint2.X, dcPoint2.Y);
                    do
                    {
                        // compute the end point
                        end.X = start.X + (int)(_dlen * dx);
                        // Each step is truncated to whole pixels; e.g. direction (0.6, 0.8) and
                        // dash 10 give steps of (6, 8).
                        end.Y = start.Y + (int)(_dlen * dy);

                        // draw current line
                        gdiSnapLines.DrawLine(start, end);

                        // new start point
                        start.X = end.X + (int)(_dlen * dx);
                        start.Y = end.Y + (int)(_dlen * dy);

                        // summation
                        sum += (2 * _dlen);
                    } while (sum < length);
                }
            }
        }

        /// <summary>
        /// Draw a snap intersection
        /// </summary>
        /// <param name="graphics"></param>
        public virtual void DrawSnapIntersection(System.Drawing.Graphics graphics, System.Drawing.Point dcPoint)
        {
            // Two diagonals from -4 to +5 pixels; GDI's LineTo leaves out the end pixel, so each
            // stroke covers -4 to +4 and the X is symmetric about dcPoint.
            using (GdiXorDrawing gdiSnapLines = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(255, 0, 0)))
            {
                // size 10 wide
                gdiSnapLines.DrawLine(new System.Drawing.Point(dcPoint.X - 4, dcPoint.Y - 4),
                    new System.Drawing.Point(dcPoint.X + 5, dcPoint.Y + 5));
                gdiSnapLines.DrawLine(new System.Drawing.Point(dcPoint.X - 4, dcPoint.Y + 4),
                    new System.Drawing.Point(dcPoint.X + 5, dcPoint.Y - 5));
            }
        }

        /// <summary>
        /// Draw a snap Point
        /// </summary>
        /// <param name="graphics"></param>
        public virtual void DrawSnapPoint(System.Drawing.Graphics graphics, System.Drawing.Point dcPoint)
        {
            // Same X as DrawSnapIntersection, drawn in blue.
            using (GdiXorDrawing gdiSnapLines = new GdiXorDrawing(graphics, 1, GdiXorDrawing.RGB(0, 0, 255)))
            {
                // size 10 wide
                gdiSnapLines.DrawLine(new System.Drawing.Point(dcPoint.X - 4, dcPoint.Y - 4),
                    new System.Drawing.Point(dcPoint.X + 5, dcPoint.Y + 5));
                gdiSnapLines.DrawLine(new System.Drawing.Point(dcPoint.X - 4, dcPoint.Y + 4),
                    new System.Drawing.Point(dcPoint.X + 5, dcPoint.Y - 5));
            }
            // Flushes the Graphics once the device context taken by GetHdc has been released at
            // the end of the using block.
            graphics.Flush();
        }

        /// <summary>
        /// Replace the whole Cursor and remove the old Cursor.
        /// </summary>
        public virtual void Replace(System.Drawing.Graphics graphics, IViewMapGeo viewMap)
        {
            // 3D views: the node is taken out of the view, the tool may change the cursor, and the
            // node is placed again at the tool's current point.
            if (viewMap is ViewMap3D)
            {
                drawOldCursor = true;
                Clear3D(viewMap);
                drawOldCursor = false;
                
                if (tool != null)
                {
                    // ModifyCursorOnReplace runs before drawing so the cursor appears in its
                    // changed form.
                    tool.ModifyCursorOnReplace(viewMap);

                    Draw3D(viewMap, tool.CurrentPoint);
                }
            }
            else
            {
                // repaint background, because the cursor changed
                ViewMap2D viewMap2D = viewMap as ViewMap2D;
                // 2D views: repainting the background wipes every XOR drawing, so the cursor and
                // snap are drawn afresh instead of being erased by a second drawing.
                if (viewMap2D != null)
                {
                    viewMap2D.Repaint(graphics);
                }
                // The next DrawSnap shows the current snap instead of erasing the last one.
                drawOldCursor = false;
                
                if(tool != null)
                {
                    tool.ModifyCursorOnReplace(viewMap);

                    // Draw renders lines3D at the current point and DrawSnap adds the snap symbol
                    // on top.
                    Draw(graphics, viewMap, tool.CurrentPoint);
                    DrawSnap(graphics, viewMap, tool.CurrentPoint);
                }
            }
        }

        #endregion

        #region 3D Line handling methods

        /// <summary>
        /// Empties the outline; Draw draws nothing while the list is empty.
        /// </summary>
        public virtual void Lines3DClear()
        {
            lines3D.Clear();
        }


        public virtual void Lines3DAddLine(Torvolio.CyMath.Geo3D.Line3 line)
        {
            int id = lines3D.Add(line);
        }

        /// <summary>
        /// Adds the list's items as they are; each must be a Line3 for DrawLines3D's cast.
        /// </summary>
        public virtual void Lines3DAddLines(Torvolio.CyMath.Collections.Line3List lines)
        {
            lines3D.AddRange(lines);
        }

        /// <summary>
        /// Adds one Line3 per edge the polygon reports through EdgeCount and GetEdge.
        /// </summary>
        public virtual void Lines3DAddPoly(Torvolio.CyMath.Geo3D.Poly3 poly)
        {
            for (int i = 0; i < poly.EdgeCount; ++i)
                lines3D.Add(poly.GetEdge(i));
        }

        /// <summary>
        /// Adds the edges of every contour of the extended polygon.
        /// </summary>
        public virtual void Lines3DAddPoly(Torvolio.CyMath.Geo3D.Poly3Ex poly)
        {
            IPoly3Enumerator it = poly.Contours.GetEnumerator();
            while (it.MoveNext())
            {
                Torvolio.CyMath.Geo3D.Poly3 cpoly = it.Current;
                Lines3DAddPoly(cpoly);
            }
        }

        public virtual void Lines3DAddPolys(Torvolio.CyMath.Collections.Poly3ExList polyList)
        {
            IPoly3ExEnumerator it = polyList.GetEnumerator();
            while (it.MoveNext())
            {
                Torvolio.CyMath.Geo3D.Poly3Ex cpoly = it.Current;
                Lines3DAddPoly(cpoly);
            }
        }

        /// <summary>
        /// Same conversion, merging and shift as DrawViewManLines2D, but mapped with WCtoDC from
        /// lines3D into the pixelLines field; called from Draw, point already includes the tool's
        /// toggle offset.
        /// </summary>
        public virtual void DrawLines3D(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Torvolio.CyMath.Vector3 point)
        {
            // convert to pixel coordinates first
            pixelLines.Clear();
            System.Collections.IEnumerator it = lines3D.GetEnumerator();
            while (it.MoveNext())
            {
                // Throws InvalidCastException for any item that is not a Line3.
                Torvolio.CyMath.Geo3D.Line3 cl = (Torvolio.CyMath.Geo3D.Line3)it.Current;
                System.Drawing.Point pp1 = viewMap.WCtoDC(cl.p1);
                System.Drawing.Point pp2 = viewMap.WCtoDC(cl.p2);
                if (pp1 == pp2)   // zero lines are not drawn
                    continue;

                // prepare the line for adding
                LinePix pixelLine = new LinePix(pp1, pp2);

                // perform the overlap optimization
                ILinePixEnumerator itpix = pixelLines.GetEnumerator();
                // Collinear overlapping lines are merged as in DrawViewManLines2D, so their shared
                // pixels are not XOR-drawn twice.
                while (itpix.MoveNext())
                {
                    LinePix pline = itpix.Current;
                    if (pline.Contains(pp1))
                    {
                        if (pline.Contains(pp2))
                        {
                            double di1 = pline.SectionIndicator(pp1);
                            double di2 = pline.SectionIndicator(pp2);
                            bool reject;
                            if (di1 < di2)
                                reject = (di2 < -1e-05 || (1.00001 < di1));
                            else
                                reject = (di1 < -1e-05 || (1.00001 < di2));

                            if (reject)
                                continue;   // the other line is longer or equal to this and hides it completely, if necessary extended on both end

                            if (di1 < 0)
                                pline.p1 = pp1;
                            else if (1 < di1)
                                pline.p2 = pp1;
                            if (di2 < 0)
                                pline.p1 = pp2;
                            else if (1 < di2)
                                pline.p2 = pp2;

                            pixelLine = null;
                            break;
                        }
                    }
                }// while

                if (pixelLine != null)
                    pixelLines.Add(pixelLine);
            }

            // now position the pix lines and draw it
            using (GdiXorDrawing gdi = new GdiXorDrawing(graphics, lineWidth, lineColor))
            {
                // Lines were mapped from world coordinates around the origin; this device offset
                // moves them to point.
                Point lineIncr = viewMap.WCtoDC(point) - new System.Drawing.Size(viewMap.WCtoDC(new Torvolio.CyMath.Vector3(0, 0, 0)));

                ILinePixEnumerator itLPix = pixelLines.GetEnumerator();
                while (itLPix.MoveNext())
                {
                    LinePix cline = itLPix.Current;
                    // draw the line
                    Point pp1 = cline.p1 + new System.Drawing.Size(lineIncr);
                    Point pp2 = cline.p2 + new System.Drawing.Size(lineIncr);
                    gdi.DrawLine(pp1, pp2);
                }
            }
        }

        #endregion // 3D Line handling methods 

        #region External utility methods

        public virtual void ClearStatusbarText()
        {
            Application.StatusbarText = string.Empty;
        }

        #endregion

        /// <summary>
        /// Draws a not allowed cursor image.
        /// </summary>
        /// <remarks>
        /// It's important that this method can be called on a cursor object. That means the cursor set the image
        /// and the image size and so on. By doing it like this we don't have to implement this the same way in
        /// every cursor
        /// </remarks>
        /// <param name="graphics">The graphics object to draw with.</param>
        /// <param name="viewMap">The viewMap object to get the right coordinates of the cursor.</param>
        /// <param name="point"></param>
        public static void DrawNotAllowedCursor(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
        {
            // Draws nothing when any argument or the static image is missing.
            if (graphics == null || viewMap == null || point == null || _notAllowedCursorImage == null)
                return;

            Point pp = viewMap.WCtoDC(point);
            // Shifts by half the image size so the image is centred on the point; e.g. a 32 by 32
            // image at (100, 50) is drawn from (84, 34).
            pp.X -= _notAllowedCursorImage.Width / 2;
            pp.Y -= _notAllowedCursorImage.Height / 2;
            graphics.DrawImageUnscaled(_notAllowedCursorImage, pp);
        }


        #region Nested classes

        /// <summary>
        /// Wraps the Graphics' device context for raw GDI drawing: the constructor takes the HDC
        /// and selects its own pen, null brush, font and the NOT-XOR mix mode; Dispose puts back
        /// the old objects, deletes its own and releases the HDC. Use it in a using block and do
        /// not touch the Graphics until it is disposed.
        /// </summary>
        protected sealed class GdiXorDrawing : IDisposable
        {
            #region Constants

            const int NULL_BRUSH = 5;
            const int R2_XORPEN = 7;
            const int R2_NOTXORPEN = 10;
            const int PS_SOLID = 0;
            const int TRANSPARENT_ = 1;
            const int OPAQUE = 2;

            #endregion

            bool disposed = false;

            Graphics graphics;

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern int SelectClipRgn(IntPtr hdc, IntPtr hrgn);
            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern IntPtr CreateRectRgn(int x1, int y1, int x2, int y2);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool SetViewportOrgEx(
                IntPtr hdc, int nX, int nY, IntPtr lpPoint);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool SetWindowOrgEx(
                IntPtr hdc, int nX, int nY, IntPtr lpPoint);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern int SetROP2(IntPtr hdc, int fnDrawMode);

            /// <summary>
            /// Numbered 0 to 4 in the order of GDI's pen styles, so FP.PS_SOLID is passed as 0.
            /// </summary>
            enum FP { PS_SOLID, PS_DASH, PS_DOT, PS_DASHDOT, PS_DASHDOTDOT };

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern IntPtr CreatePen(FP iStyle, int nWidth, int nColor);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern IntPtr CreateSolidBrush(int crColor);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool DeleteObject(IntPtr hObject);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern IntPtr SelectObject(
                IntPtr hdc,
                IntPtr hgdiObj
                );

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern void Rectangle(IntPtr hdc, int xLeft, int yTop,
                int xRight, int yBottom);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern void Ellipse(IntPtr hdc, int left, int top, int right, int bottom);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern void Arc(IntPtr hdc, int left, int top, int right, int bottom,
                int xStart, int yStart, int xEnd, int yEnd);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern IntPtr GetStockObject(int stockObject);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool MoveToEx(IntPtr hdc, int x, int y, IntPtr p);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool LineTo(IntPtr hdc, int x, int y);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool BeginPath(IntPtr hdc);
            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool EndPath(IntPtr hdc);
            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool AbortPath(IntPtr hdc);
            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool FillPath(IntPtr hdc);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern int SaveDC(IntPtr hdc);
            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern bool RestoreDC(IntPtr hdc, int saveId);

            [System.Runtime.InteropServices.DllImport("gdi32.dll")]
            static extern int SetBkMode(IntPtr hdc, int bkMode);

            /// <summary>
            /// Held from the constructor until Dispose; every drawing method draws on it.
            /// </summary>
            IntPtr hdc = IntPtr.Zero;		// device context

            IntPtr PenNew = IntPtr.Zero;
            IntPtr PenOld = IntPtr.Zero;
            IntPtr BrushOld = IntPtr.Zero;

            IntPtr FontNew = IntPtr.Zero;
            IntPtr FontOld = IntPtr.Zero;

            IntPtr BrushNull = IntPtr.Zero;

            /// <summary>
            /// Region handle made from the Graphics clip; Dispose deletes it.
            /// </summary>
            IntPtr hrgnOriginalClip = IntPtr.Zero;


            /// <summary>
            /// Black 1-pixel pen, since a COLORREF of 0 is black.
            /// </summary>
            public GdiXorDrawing(Graphics graphics)
                : this(graphics, 1, 0)
            {
            }

            /// <summary>
            /// Converts a Color to a COLORREF through RGB; the alpha channel is dropped.
            /// </summary>
            public GdiXorDrawing(Graphics graphics, int penWidth, Color penColor)
                : this(graphics, penWidth, RGB(penColor.R, penColor.G, penColor.B))
            {
            }

            /// <summary>
            /// Constructor with width and color of pen.
            /// </summary>
            /// <param name="graphics"></param>
            /// <param name="penWidth"></param>
            /// <param name="penColorRGB"></param>
            public GdiXorDrawing(Graphics graphics, int penWidth, int penColorRGB)
            {
                if (graphics == null)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentNullException("graphics");
                }

                this.graphics = graphics;
                // The clip region and transform offsets are read before GetHdc, because the
                // Graphics cannot be used while its HDC is held.
                System.Drawing.Region clip = graphics.Clip;
                if (clip != null)
                {
                    // GetHrgn hands over a region handle that the caller must free; Dispose
                    // deletes it.
                    hrgnOriginalClip = clip.GetHrgn(graphics);
                }
                // Only the translation of the transform is carried over, truncated to whole
                // pixels; rotation or scaling in the Graphics does not reach the GDI drawing.
                int xOffset = (int)graphics.Transform.OffsetX;
                int yOffset = (int)graphics.Transform.OffsetY;

                // From here until ReleaseHdc in Dispose the Graphics is held by this object.
                hdc = graphics.GetHdc();

                // The clip region and the viewport origin are set on the raw HDC so GDI drawing
                // follows the Graphics' clip and translation.
                if (hrgnOriginalClip != IntPtr.Zero)
                {
                    int iRegion = SelectClipRgn(hdc, hrgnOriginalClip);
                }
                if (xOffset != 0 || yOffset != 0)
                {
                    SetViewportOrgEx(hdc, xOffset, yOffset, IntPtr.Zero);
                }

                // The previous pen, brush and font returned by SelectObject are kept so Dispose
                // can select them back.
                PenNew = CreatePen(FP.PS_SOLID, penWidth, penColorRGB);
                PenOld = SelectObject(hdc, PenNew);
                // NOT-XOR mix: each pixel becomes NOT(pen XOR screen), so drawing the same shape a
                // second time gives back the original pixels.
                SetROP2(hdc, R2_NOTXORPEN);
                // Stock object 5 matches the NULL_BRUSH constant above, so shapes such as Ellipse
                // and Rectangle are outlined but not filled.
                BrushNull = GetStockObject(5);
                BrushOld = SelectObject(hdc, BrushNull);

                // A font built from a default-constructed LOGFONT is selected for DrawText.
                Torvolio.PrilaZo.Win32.Gdi32Api.LOGFONT lfont = new Torvolio.PrilaZo.Win32.Gdi32Api.LOGFONT();
                FontNew = WinGdi.CreateFontIndirect(ref lfont);
                FontOld = SelectObject(hdc, FontNew);
            }

            /// <summary>
            /// Packs a COLORREF with red in the low byte: RGB(255, 0, 0) is 255 and RGB(0, 0, 255)
            /// is 16711680.
            /// </summary>
            public static int RGB(int R, int G, int B)
            {
                return (R | (G << 8) | (B << 16));
            }

            /// <summary>
            /// Text-only variant: it sets no clip, offset or mix mode and uses a black 1-pixel pen
            /// with the given font.
            /// </summary>
            public GdiXorDrawing(Graphics graphics, Torvolio.PrilaZo.Win32.Gdi32Api.LOGFONT logFont)
            {
                if (graphics == null)
                {
                    throw new Torvolio.PrilaZo.BaseArgumentNullException("graphics");
                }

                this.graphics = graphics;
                hdc = graphics.GetHdc();

                // init pen and font
                PenNew = CreatePen(FP.PS_SOLID, 1, 0);
                PenOld = SelectObject(hdc, PenNew);
                BrushNull = GetStockObject(5);
                BrushOld = SelectObject(hdc, BrushNull);

                FontNew = WinGdi.CreateFontIndirect(ref logFont);
                FontOld = SelectObject(hdc, FontNew);
            }

            /// <summary>
            /// Objects are selected back out before DeleteObject, since GDI does not delete an
            /// object still selected into a DC; the HDC is released last.
            /// </summary>
            private void Dispose(bool disposing)
            {
                if (!disposed)
                {
                    //	restore
                    System.IntPtr pndummyres = SelectObject(hdc, PenOld);
                    bool iDummyRes = DeleteObject(PenNew);
                    System.IntPtr fndummyres = SelectObject(hdc, FontOld);
                    bool fDummyRes = DeleteObject(FontNew);

                    System.IntPtr bndummyres = SelectObject(hdc, BrushOld);
                    DeleteObject(BrushNull);

                    bool tDummyRes = DeleteObject(hrgnOriginalClip);

                    // free up
                    graphics.ReleaseHdc(hdc);
                    // Zeroing the handles leaves nothing for a later call, which the disposed flag
                    // stops anyway.
                    hdc = IntPtr.Zero;
                    PenNew = IntPtr.Zero;
                    PenOld = IntPtr.Zero;
                    FontNew = IntPtr.Zero;
                    FontOld = IntPtr.Zero;
                    BrushNull = IntPtr.Zero;
                    BrushOld = IntPtr.Zero;
                }

                disposed = true;
            }

            /// <summary>
            /// The finalizer runs the same restore and release as Dispose.
            /// </summary>
            ~GdiXorDrawing()
            {
                Dispose(false);
            }

            #region IDisposable Members

            /// <summary>
            /// Suppressing finalization after an explicit Dispose keeps the finalizer from running
            /// a second release.
            /// </summary>
            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            #endregion

            #region Operations

            /// <summary>
            /// MoveToEx then LineTo draws in the current mix mode; LineTo leaves out the end pixel.
            /// </summary>
            public void DrawLine(System.Drawing.Point startPoint, System.Drawing.Point endPoint)
            {
                bool iDummyRes = MoveToEx(hdc, startPoint.X, startPoint.Y, IntPtr.Zero);
                bool bDummyRes = LineTo(hdc, endPoint.X, endPoint.Y);
            }

            /// <summary>
            /// Outlined only while the null brush is selected.
            /// </summary>
            public void DrawRectangle(System.Drawing.Point topLeft, System.Drawing.Point bottomRight)
            {
                Rectangle(hdc, topLeft.X, topLeft.Y,
                    bottomRight.X, bottomRight.Y);
            }

            /// <summary>
            /// GDI Arc: the bounding box plus two points whose directions from the centre mark
            /// where the arc starts and ends.
            /// </summary>
            public void DrawArc(System.Drawing.Point topLeft, System.Drawing.Point bottomRight, System.Drawing.Point startPoint, System.Drawing.Point endPoint)
            {
                Arc(hdc, topLeft.X, topLeft.Y, bottomRight.X, bottomRight.Y,
                    startPoint.X, startPoint.Y,
                    endPoint.X, endPoint.Y);
            }

            public void DrawEllipse(System.Drawing.Point topLeft, System.Drawing.Point bottomRight)
            {
                Ellipse(hdc, topLeft.X, topLeft.Y, bottomRight.X, bottomRight.Y);
            }

            /// <summary>
            /// Draws the text as a filled black path: BeginPath and TextOut record the text
            /// outline, which is then filled with a temporary solid brush; SaveDC and RestoreDC
            /// bracket all changes.
            /// </summary>
            public void DrawText(System.Drawing.Point pos, string text)
            {
                int iDummyRes = SaveDC(hdc);
                int outOldBkMode = SetBkMode(hdc, TRANSPARENT_);
                BeginPath(hdc);		// watch out the text attributes
                bool tDummyRes = WinGdi.TextOut(hdc, pos.X, pos.Y, text, text.Length);
                bool bDummyRes = EndPath(hdc);
                // RGB(0, 0, 0) is black.
                IntPtr brushNew = CreateSolidBrush(RGB(0, 0, 0));
                IntPtr brushOld = SelectObject(hdc, brushNew);
                bool fillDummyRes = FillPath(hdc);
                int modeDummyRes = SetBkMode(hdc, outOldBkMode);
                // Selecting the old brush back returns the temporary brush, which is deleted at
                // once.
                bool delDummyRes = DeleteObject(SelectObject(hdc, brushOld));
                bool restDummyRes = RestoreDC(hdc, iDummyRes);
            }

            /// <summary>
            /// Passes the flags to SetTextAlign for the next DrawText.
            /// </summary>
            public void TextAlign(int wFlags)
            {
                int iDummyRes = WinGdi.SetTextAlign(hdc, wFlags);
            }
            #endregion
        }

        #endregion

        #region Dimension drawing and 3D removal

        /// <summary>
        /// Removes the cursor's 3D object from every 3D view of the tool's document.
        /// </summary>
        public virtual void ClearCursor3D()
        {
            // Needs a node, a tool and its document; otherwise nothing is removed.
            if (visuObject == null || tool == null || tool.Document == null)
                return;

            // Only 3D views hold the node; this method does not dispose it.
            foreach (IView view in tool.Document.Views)
            {
                ViewMap3D viewMap3D = view.ViewMap as ViewMap3D;
                if (viewMap3D != null)
                    viewMap3D.RemoveVisuObject(visuObject, false);
            }
        }

        /// <summary>
        /// Draws arrow heads of <paramref name="size"/> pixels at both ends of a dimension line:
        /// filled triangles or two strokes; with <paramref name="outwards"/> the tips point away
        /// from the line's middle, else towards it.
        /// </summary>
        protected void DrawArrows2D(ViewMap2D viewMap, Graphics graphics, Torvolio.CyMath.Geo3D.Line3 line, Brush brush, int size, bool filled, bool outwards)
        {
            // Nothing is drawn for missing arguments or a line shorter than one pixel on screen.
            if (viewMap == null || graphics == null || line == null)
                return;

            Point p1 = viewMap.WCtoDC(line.p1);
            Point p2 = viewMap.WCtoDC(line.p2);
            double dx = p2.X - p1.X;
            double dy = p2.Y - p1.Y;
            double length = Math.Sqrt(dx * dx + dy * dy);
            if (length < 1.0)
                return;
            // (dx, dy) becomes the unit direction from p1 to p2 in device pixels.
            dx /= length;
            dy /= length;

            // A pen made from the same brush draws the open heads.
            using (Pen pen = new Pen(brush))
            {
                // at p2 "away from the middle" is the line's direction, at p1 the opposite
                DrawArrowHead2D(graphics, pen, brush, p2, outwards ? dx : -dx, outwards ? dy : -dy, size, filled);
                // Example: p1 (0, 0), p2 (100, 0) with outwards: the head at p2 points along +x
                // and the one at p1 along -x; without outwards both point towards the middle.
                DrawArrowHead2D(graphics, pen, brush, p1, outwards ? -dx : dx, outwards ? -dy : dy, size, filled);
            }
        }

        /// <summary>
        /// (dx, dy) is the unit direction the tip points in.
        /// </summary>
        private static void DrawArrowHead2D(Graphics graphics, Pen pen, Brush brush, Point tip, double dx, double dy, int size, bool filled)
        {
            // the head's base lies size pixels behind the tip, a third of size to either side
            double bx = tip.X - dx * size;
            double by = tip.Y - dy * size;
            // (nx, ny) is that direction turned by 90 degrees, a third of size long. Example: tip
            // (100, 100), direction (1, 0) and size 9 give the base centre (91, 100) and the
            // points (91, 103), (100, 100), (91, 97).
            double nx = -dy * size / 3.0;
            double ny = dx * size / 3.0;
            PointF[] head = new PointF[]
            {
                new PointF((float)(bx + nx), (float)(by + ny)),
                new PointF(tip.X, tip.Y),
                new PointF((float)(bx - nx), (float)(by - ny))
            };
            // Filled gives a solid triangle; otherwise an open V of two strokes meets at the tip.
            if (filled)
                graphics.FillPolygon(brush, head);
            else
                graphics.DrawLines(pen, head);
        }

        /// <summary>
        /// Writes the length of a dimension line at its middle, as the single measures write it,
        /// turned along the line (or level with <paramref name="keepHorizontal"/>), on the line's
        /// left side with <paramref name="leftSide"/>, else on its right side. A null font: Arial 8.
        /// </summary>
        public static void DrawMeasureText(ViewMap2D viewMap, Graphics graphics, Torvolio.CyMath.Geo3D.Line3 line, Font font, Brush brush, bool keepHorizontal, bool leftSide)
        {
            // Nothing is written for missing arguments or a line shorter than one pixel on screen.
            if (viewMap == null || graphics == null || line == null)
                return;

            Point p1 = viewMap.WCtoDC(line.p1);
            Point p2 = viewMap.WCtoDC(line.p2);
            double dx = p2.X - p1.X;
            double dy = p2.Y - p1.Y;
            if (Math.Sqrt(dx * dx + dy * dy) < 1.0)
                return;

            // The text uses the formatting of the single measure's properties; without them the
            // world length is rounded to three decimals.
            Measurement.MeasureProperties props = Application.BaseProps.FindBaseProperties(typeof(Measurement.BMeasure), (int)Measurement.MeasureType.Single) as Measurement.MeasureProperties;
            double worldLength = line.Length;
            string text = props != null ? props.GetFormatedText(worldLength) : Util.Round(worldLength, 3).ToString();

            // the text reads from left to right: a line pointing left is turned round
            double angle = Math.Atan2(dy, dx) * 180.0 / Math.PI;
            // The angle from Atan2 lies in (-180, 180]; turning the outer half by 180 degrees
            // keeps the text readable, and the side swaps with it. Example: a line pointing to the
            // lower left at 135 degrees becomes 315, the same turn as -45.
            if (angle > 90.0 || angle <= -90.0)
            {
                angle += 180.0;
                leftSide = !leftSide;
            }

            // A font made here is disposed in the finally block; a font passed in is left to the
            // caller.
            Font usedFont = font ?? new Font("Arial", 8);
            try
            {
                SizeF size = graphics.MeasureString(text, usedFont);
                // Saving the state lets the translation and rotation below be undone for later
                // drawing on this Graphics.
                System.Drawing.Drawing2D.GraphicsState state = graphics.Save();
                // The origin moves to the line's middle in device pixels.
                graphics.TranslateTransform((float)((p1.X + p2.X) / 2.0), (float)((p1.Y + p2.Y) / 2.0));
                if (!keepHorizontal)
                    graphics.RotateTransform((float)angle);
                // screen y points down: the left side of the (turned) line is above it
                float y = leftSide ? -size.Height : 0f;
                // The text is centred horizontally on the middle, and y places it just above the
                // line for the left side or just below it otherwise.
                graphics.DrawString(text, usedFont, brush, -size.Width / 2f, y);
                graphics.Restore(state);
            }
            finally
            {
                if (font == null)
                    usedFont.Dispose();
            }
        }

        #endregion
    }
}
