/*
 * Draws a scene graph and its overlays through legacy immediate-mode OpenGL. The overlays are
 * vertex and face normals, coloured 3D lines, selection bounding boxes, snap-point disks, and
 * measurement markers with text labels. RenderNodes walks the graph and calls each node's Render
 * with this renderer. The per-node methods RenderNodeForPass, RenderNodeWithOverlays and
 * RenderNodeBasic choose a material, draw or defer the display list, then add overlays.
 * RenderTwoPasses sets the renderPass field to 1 and then 2 around two traversals, so
 * RenderNodeForPass fills depth first and draws wireframe second. Snap points are appended to
 * projectedSnapPoints while nodes render, and DrawSnapPoints draws them afterwards. Several
 * methods clear currentMaterial after changing GL state behind the material cache.
 */
using System;
using System.Drawing;

using Tao.OpenGl;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Collections;

namespace App.Rendering
{
    // A visualisation renderer based on Tao.OpenGl.
    internal partial class SceneGraphRenderer : SceneRenderer
    {
        #region private rendering methods...
        
        // Various rendering conditions...
        
        private void DrawNormals(ISceneNode snode, bool vertices, bool faces)
        {
            // Draw normals of our display list...
            if ((!vertices) && (!faces))
            {
                // Neither kind of normal was requested, so no GL state is touched.
                return;
            }
            
            // Normals come from the display list, so a node without one has nothing to show.
            if (snode.DisplayList == null)
            {
                return;
            }
            
            // Render normals in world space using current view.
            IBounds wout = snode.WorldBounds;
            double s = wout.BoxMax.GetDistanceTo(wout.BoxMin) / 60;
            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            Gl.glPushMatrix();
            // Vertices are transformed to world space on the CPU below, so the modelview holds
            // only the world-to-view matrix; the push here is undone by the pop at the end.
            matrixBuffer = this.GetWc2Vrc().AsArray;
            Gl.glLoadMatrixd(matrixBuffer);
            
            // As in TransformPoint, row 3 holds the translation, so zeroing it leaves only
            // rotation and scale for the normal matrix.
            Matrix4 worldTrans = snode.WorldTransform.Matrix;
            Matrix4 normTrans = new Matrix4(worldTrans);
            normTrans[3, 0] = normTrans[3, 1] = normTrans[3, 2] = 0;
            // The inverse transpose keeps normals perpendicular to surfaces under non-uniform
            // scaling, where the plain world matrix would tilt them.
            normTrans = normTrans.Inverse();
            normTrans = normTrans.Transposed();
            
            Gl.glBegin(Gl.GL_LINES);
                
                IDisplayList dl = snode.DisplayList;
                
                // Scratch vectors are reused for every element; GetVertex, GetNormal and
                // GetFaceNormal write into them rather than allocate.
                Vector3 v = new Vector3();
                Vector3 n = new Vector3();
                Vector3 m = new Vector3();
                if (vertices)
                {
                    // Vertex normals are green, face normals below are red, so both can be shown
                    // together.
                    Gl.glColor3d(0, 1, 0);
                    for (int i = 0; i < dl.VertexCount; ++i)
                    {
                        dl.GetVertex(i, v);
                        dl.GetNormal(i, n);
                        v.Transform(worldTrans);
                        n.Transform(normTrans);
                        // The inverse transpose changes normal length when the matrix scales, so
                        // renormalising keeps every line exactly s long.
                        n.Normalize();
                        Gl.glVertex3d(v.x, v.y, v.z);
                        Gl.glVertex3d(v.x + n.x * s, v.y + n.y * s, v.z + n.z * s);
                    }
                }
                
                if (faces)
                {
                    Gl.glColor3d(1, 0, 0);
                    // Face normals start at the triangle centroid: the three corners are summed
                    // with Translate and divided by 3, e.g. (0,0,0), (3,0,0), (0,3,0) gives
                    // (1,1,0).
                    for (int i = 0; i < dl.FaceCount; ++i)
                    {
                        int v1 = 0, v2 = 0, v3 = 0;
                        dl.GetFace(i, ref v1, ref v2, ref v3);
                        dl.GetVertex(v1, v);
                        dl.GetVertex(v2, m);
                        v.Translate(m);
                        dl.GetVertex(v3, m);
                        v.Translate(m);
                        v.x /= 3;
                        v.y /= 3;
                        v.z /= 3;
                        v.Transform(worldTrans);
                        dl.GetFaceNormal(i, n);
                        n.Transform(normTrans);
                        n.Normalize();
                        Gl.glVertex3d(v.x, v.y, v.z);
                        Gl.glVertex3d(v.x + n.x * s, v.y + n.y * s, v.z + n.z * s);
                    }
                }
                // White is restored, because later immediate-mode calls inherit the current
                // colour.
                Gl.glColor3d(1, 1, 1);
                
            Gl.glEnd();
            
            Gl.glPopMatrix();
        }
        
        private void DrawLines3D(ISceneNode snode)
        {
            // Starts with depth testing assumed on and width 1, and only switches GL state when a
            // line differs from the current settings.
            bool stayOnTop = false;
            float currWidth = 1.0f;
            
            Gl.glLineWidth(currWidth);
            Gl.glBegin(Gl.GL_LINES);
            foreach (ColoredLine3 lcl in snode.Lines3D)
            {
                // glLineWidth and glEnable/glDisable are not allowed between glBegin and glEnd, so
                // the batch is closed, the state changed, and a new batch opened; widths within
                // 1e-5 count as equal.
                if ((stayOnTop != lcl.StayOnTop) ||
                    (Math.Abs(lcl.Width - currWidth) > 1e-5f))
                {
                    Gl.glEnd();
                    stayOnTop = lcl.StayOnTop;
                    currWidth = lcl.Width;
                    if (stayOnTop)
                    {
                        Gl.glDisable(Gl.GL_DEPTH_TEST);
                    }
                    else
                    {
                        Gl.glEnable(Gl.GL_DEPTH_TEST);
                    }
                    Gl.glLineWidth(lcl.Width);
                    Gl.glBegin(Gl.GL_LINES);
                }
                if (lcl.Selected)
                {
                    Gl.glColor3d(lcl.SelectedColor.r, lcl.SelectedColor.g, lcl.SelectedColor.b);
                }
                else
                {
                    Gl.glColor3d(lcl.Color.r, lcl.Color.g, lcl.Color.b);
                }
                
                if (lcl.Endless)
                {
                    // An endless line is drawn as a long segment centred on p1, reaching 10000
                    // times p1-to-p2 each way; p1 (0,0,0) and p2 (1,0,0) give (10000,0,0) to
                    // (-10000,0,0).
                    Vector3 dir = (lcl.Line.p2 - lcl.Line.p1) * 10000;
                    Vector3 p1 = lcl.Line.p1 + dir;
                    Vector3 p2 = lcl.Line.p1 - dir;
                    Gl.glVertex3d(p1.x, p1.y, p1.z);
                    Gl.glVertex3d(p2.x, p2.y, p2.z);
                }
                else
                {
                    Gl.glVertex3d(lcl.Line.p1.x, lcl.Line.p1.y, lcl.Line.p1.z);
                    Gl.glVertex3d(lcl.Line.p2.x, lcl.Line.p2.y, lcl.Line.p2.z);
                }
            }
            Gl.glEnd();
            // If the last line disabled depth testing it is switched back on, so later drawing is
            // depth tested again.
            if (stayOnTop)
            {
                Gl.glEnable(Gl.GL_DEPTH_TEST);
            }
        }
        
        private void DrawBoundsBox(ISceneNode snode)
        {
            // The box comes from world bounds, so it is drawn under the world-to-view matrix
            // loaded below.
            IBounds box = snode.WorldBounds;
            
            // Enlarge the shown bounding box for user friendliness
            Vector3 boxExtent = (box.SphereCenter - box.BoxMin) * 0.05;
            
            // The margin is 5 percent of the vector from BoxMin to SphereCenter on each side; min
            // (0,0,0) with centre (10,10,10) widens the box by 0.5 per axis both ways.
            Vector3 low = box.BoxMin - boxExtent;
            Vector3 up = box.BoxMax + boxExtent;
            
            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            Gl.glPushMatrix();
            matrixBuffer = this.GetWc2Vrc().AsArray;
            Gl.glLoadMatrixd(matrixBuffer);
            Gl.glColor3d(0, 1, 0);
            
            Gl.glBegin(Gl.GL_LINES);
            // Twelve edges as 24 line vertices: the four edges of the low-z face, the four of the
            // high-z face, then the four edges joining them.
            Gl.glVertex3d(low.x, low.y, low.z);
            Gl.glVertex3d(up.x, low.y, low.z);
            Gl.glVertex3d(up.x, low.y, low.z);
            Gl.glVertex3d(up.x, up.y, low.z);
            Gl.glVertex3d(up.x, up.y, low.z);
            Gl.glVertex3d(low.x, up.y, low.z);
            Gl.glVertex3d(low.x, up.y, low.z);
            Gl.glVertex3d(low.x, low.y, low.z);
            Gl.glVertex3d(low.x, low.y, up.z);
            Gl.glVertex3d(up.x, low.y, up.z);
            Gl.glVertex3d(up.x, low.y, up.z);
            Gl.glVertex3d(up.x, up.y, up.z);
            Gl.glVertex3d(up.x, up.y, up.z);
            Gl.glVertex3d(low.x, up.y, up.z);
            Gl.glVertex3d(low.x, up.y, up.z);
            Gl.glVertex3d(low.x, low.y, up.z);
            Gl.glVertex3d(low.x, low.y, up.z);
            Gl.glVertex3d(low.x, low.y, low.z);
            Gl.glVertex3d(up.x, up.y, up.z);
            Gl.glVertex3d(up.x, up.y, low.z);
            Gl.glVertex3d(up.x, low.y, up.z);
            Gl.glVertex3d(up.x, low.y, low.z);
            Gl.glVertex3d(low.x, up.y, up.z);
            Gl.glVertex3d(low.x, up.y, low.z);
            Gl.glEnd();
            
            Gl.glPopMatrix();
        }
        
        // Transforms the point in place by the given matrix and
        // returns the resulting homogeneous w coordinate.
        private double TransformPoint(Vector3 point, Matrix4 mat)
        {
            // Row-vector convention: the point times the matrix, with row 3 adding translation and
            // column 3 giving w; an affine matrix yields w = 1, a perspective one yields the
            // depth-dependent divisor.
            double x = point.x * mat[0, 0] + point.y * mat[1, 0] + point.z * mat[2, 0] + mat[3, 0];
            double y = point.x * mat[0, 1] + point.y * mat[1, 1] + point.z * mat[2, 1] + mat[3, 1];
            double z = point.x * mat[0, 2] + point.y * mat[1, 2] + point.z * mat[2, 2] + mat[3, 2];
            double w = point.x * mat[0, 3] + point.y * mat[1, 3] + point.z * mat[2, 3] + mat[3, 3];
            point.x = x;
            point.y = y;
            point.z = z;
            return w;
        }
        
        private void CollectSnapPoints(ISceneNode snode)
        {
            // Nothing is queued for nodes without snap points, when snap points are hidden, or
            // when transparency above 0.95 makes them practically invisible.
            if (!snode.HasSnapPoints)
            {
                return;
            }
            
            if (!SnapPointsVisible)
            {
                return;
            }
            
            if (SnapPointTransparency > 0.95)
            {
                return;
            }
            
            IVector3List pl = snode.SnapPoints;
            // The view-to-normalised projection is fetched once and reused for every point of the
            // node.
            Matrix4 p = this.GetVrc2Npc();
            foreach (Vector3 point in pl)
            {
                // The index is taken before the Add below, so it equals the position the
                // highlighted point will have in projectedSnapPoints.
                if (point == this.HilitedSnapPoint)
                {
                    this.hilitedSnapIndex = this.projectedSnapPoints.Count;
                }
                // Project point in view space for depth compare...
                Vector3 view = new Vector3(point);
                // Object space to world space with the node's transform, then to view space.
                view.Transform(snode.WorldTransform.Matrix);
                view.Transform(this.GetWc2Vrc());
                // Project point in NPC space for visibility compare and draw (Q/D hack)...
                double w = this.TransformPoint(view, p);
                Vector4 proj = new Vector4(view.x, view.y, view.z, w);
                // Add point to snap point container...
                this.projectedSnapPoints.Add(proj);
            }
        }
        
        private void DrawSnapPoints()
        {
            // Now draw snap points in frustrum...
            // Single draw calls should be faster for now...
            Gl.glDisable(Gl.GL_LIGHTING);
            // Lighting, blending and texturing would change the flat disk colours, so all three
            // are turned off first.
            Gl.glDisable(Gl.GL_BLEND);
            Gl.glDisable(Gl.GL_TEXTURE_2D);
            
            // Use normalized coordinates NPC Context [-1, 1]x[-1, 1]x[-1, 1] scale for points.
            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            // Both matrices are set to identity because the stored points are already projected;
            // both are pushed here and popped at the end.
            Gl.glPushMatrix();
                Gl.glLoadIdentity();
            
            Gl.glMatrixMode(Gl.GL_PROJECTION);
            Gl.glPushMatrix();
                Gl.glLoadIdentity();
            
            // Below 0.05 transparency blending stays off and the disks are drawn opaque, since
            // alpha would be close to 1 anyway.
            if (this.SnapPointTransparency > 0.05)
            {
                Gl.glEnable(Gl.GL_BLEND);
                Gl.glBlendFunc(Gl.GL_SRC_ALPHA, Gl.GL_ONE_MINUS_SRC_ALPHA);
            }
            
            int p = 0;
            foreach (Vector4 v in this.projectedSnapPoints)
            {
                // The highlight colour goes to the disk whose index CollectSnapPoints recorded.
                if (p == this.hilitedSnapIndex)
                {
                    Gl.glColor4d(this.SnapPointHiliteColor.r, this.SnapPointHiliteColor.g,
                                 this.SnapPointHiliteColor.b, 1 - this.SnapPointTransparency);
                }
                else
                {
                    Gl.glColor4d(this.SnapPointColor.r, this.SnapPointColor.g,
                                 this.SnapPointColor.b, 1 - this.SnapPointTransparency);
                }
                p = p + 1;
                
                // sw is the radius as a fraction of viewport height; normalised coordinates span 2
                // units over the height, so with Height 600 and radius 10, sw is about 0.0167,
                // about 5 pixels.
                double sw = 1.0 / this.Height * this.SnapPointRadius;
                // Offsets are multiplied by w because GL later divides by w, so disks keep the
                // same screen size at any depth; x is scaled by Height/Width (0.75 for 800x600) so
                // the disk stays round.
                double swx = v.w * ((double)this.Height / this.Width) * sw;
                double swy = v.w * sw;
                
                // Render sinc Q&D hack, yet it works fine...
                Gl.glBegin(Gl.GL_TRIANGLE_FAN);
                    // Disk center...
                    Gl.glVertex4d(v.x, v.y, v.z, v.w);
                    
                    // Draw disk...
                    for (int i = 0; i <= this.SnapPointRadius / 2; ++i)
                    {
                        // The rim has SnapPointRadius/2 segments, and the inclusive loop repeats
                        // the first rim vertex to close the fan; a radius of 10 gives 5 segments
                        // and 6 rim vertices.
                        double arc = i * 2 * Math.PI / (this.SnapPointRadius / 2);
                        double cos = Math.Cos(arc);
                        double sin = Math.Sin(arc);
                        Gl.glVertex4d(v.x + swx * cos, v.y + swy * sin, v.z, v.w);
                    }
                Gl.glEnd();
            }
            
            if (this.SnapPointTransparency > 0.05)
            {
                Gl.glDisable(Gl.GL_BLEND);
            }
            
            Gl.glMatrixMode(Gl.GL_PROJECTION);
            Gl.glPopMatrix();
            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            Gl.glPopMatrix();
            
            // Colour and lighting are reset to white and enabled, whatever they were before the
            // call.
            Gl.glColor3d(1, 1, 1);
            Gl.glEnable(Gl.GL_LIGHTING);
        }
    #endregion private rendering methods...
        
    #region Gdi32...
        
        private void DrawLabelText(string s)
        {
            // Get total extension to center on 0, and calculate topmost extent...
            double m = 0;
            double cp = -1;
            // Each character becomes a byte, which indexes both glyphMetrics and the font display
            // lists.
            Byte[] n = new byte[s.Length];
            for (int i = 0; i < s.Length; ++i)
            {
                n[i] = (byte)s[i];
                // m sums each glyph's horizontal advance, and cp keeps the tallest glyph black
                // box.
                m += glyphMetrics[n[i]].gmfCellIncX;
                if (glyphMetrics[n[i]].gmfBlackBoxY > cp)
                {
                    cp = glyphMetrics[n[i]].gmfBlackBoxY;
                }
            }
            
            // Shifting left by half the total advance and down by half the tallest glyph centres
            // the text on the current origin; advance 40 and height 10 give a shift of (-20,-5).
            Gl.glTranslated(-m / 2, -cp / 2, 0.0);
            // glListBase makes glCallLists run list fontListBase plus each byte code; pushing the
            // list and polygon bits restores the list base and polygon mode afterwards.
            Gl.glPushAttrib(Gl.GL_LIST_BIT | Gl.GL_POLYGON_BIT);
                Gl.glListBase(fontListBase);
                Gl.glCallLists(s.Length, Gl.GL_UNSIGNED_BYTE, n);
            Gl.glPopAttrib();
        }
        
        private void DrawMeasures(ISceneGraph iscene)
        {
            // Uses the same 0.95 cut-off as the snap points, so measurements vanish together with
            // them.
            if (this.SnapPointTransparency > 0.95)
            {
                // Don't render totally transparent text or point measurements...
                return;
            }
            
            IMeasurement3DList ml = iscene.Measures;
            if (ml.Count == 0)
            {
                // Don't generate anything for nothing...
                return;
            }
            
            // Now draw measure points in frustrum...
            // Single draw calls should be faster for now...
            Gl.glDisable(Gl.GL_LIGHTING);
            Gl.glDisable(Gl.GL_TEXTURE_2D);
            Gl.glDisable(Gl.GL_BLEND);
            
            // Use normalized coordinates NPC Context [-1, 1]x[-1, 1]x[-1, 1] scale for points.
            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            // As in DrawSnapPoints, identity matrices let CPU-projected coordinates go straight to
            // GL.
            Gl.glPushMatrix();
            Gl.glLoadIdentity();
            
            Gl.glMatrixMode(Gl.GL_PROJECTION);
            Gl.glPushMatrix();
            Gl.glLoadIdentity();
            
            if (this.SnapPointTransparency > 0.05)
            {
                Gl.glEnable(Gl.GL_BLEND);
                Gl.glBlendFunc(Gl.GL_SRC_ALPHA, Gl.GL_ONE_MINUS_SRC_ALPHA);
            }
            
            Matrix4 vrc = this.GetWc2Vrc();
            Matrix4 p = this.GetVrc2Npc();
            
            // Disk size and segment count follow the same rules as the snap-point disks.
            double sw = 1.0 / this.Height * this.SnapPointRadius;
            int numPoints = this.SnapPointRadius / 2;
            
            foreach (Measurement3D m in ml)
            {
                // The projected points stay null when a node is missing or hidden, which later
                // suppresses the connecting line and distance label; w stays 1 in that case.
                Vector3 wp1 = null;
                Vector3 wp2 = null;
                Vector3 op1 = null;
                Vector3 op2 = null;
                double w1 = 1;
                double w2 = 1;
                
                // A selected measurement uses the highlight colour; one without its own colour
                // uses the snap colour and transparency; one with its own colour is drawn fully
                // opaque.
                if (m.Selected)
                {
                    Gl.glColor4d(this.SnapPointHiliteColor.r, this.SnapPointHiliteColor.g,
                                 this.SnapPointHiliteColor.b, 1 - this.SnapPointTransparency);
                }
                else if (m.Color == null)
                {
                    Gl.glColor4d(this.SnapPointColor.r, this.SnapPointColor.g,
                                 this.SnapPointColor.b, 1 - this.SnapPointTransparency);
                }
                else
                {
                    Gl.glColor4d(m.Color.r, m.Color.g, m.Color.b, 1);
                }
                
                // This kind draws only its label at LabelPosition, with no endpoint disks or line.
                if (m.ShowSimpleAngleMeasurement)
                {
                    // if simple angle measurement just render label... 
                    string label = m.Label;
                    
                    // Setup OGL for text rendering...
                    Gl.glMatrixMode(Gl.GL_MODELVIEW);
                    Gl.glPushMatrix();
                    
                    Vector3 lp = m.LabelPosition;
                    lp.Transform(vrc);
                    double depth = this.TransformPoint(lp, p);
                    // Dividing by w gives normalised device coordinates, so glTranslated can place
                    // the label under identity matrices at a fixed screen size.
                    lp *= 1 / depth;
                    // The label is shifted 50 pixels up and scaled
                    // to the measure text height.
                    double xo = 1.0 / this.Height * 50;
                    double s = 1.0 / this.Height * m.TextHeight;
                    // Subtracting 0.05 from the normalised depth moves the label toward the viewer
                    // under the default depth range, so nearby geometry hides it less often.
                    Gl.glTranslated(lp.x, lp.y + xo, lp.z - 0.05);
                    Gl.glScaled(s, s, 1);
                    
                    this.DrawLabelText(label);
                    
                    Gl.glPopMatrix();
                }
                else
                {
                    if ((m.Node1 != null) && (m.Node1.Visible))
                    {
                        // Calculate world space point position...
                        wp1 = new Vector3(m.Position1);
                        // The world position is kept in wp1 because the label midpoint is computed
                        // from world positions.
                        wp1.Transform(m.Node1.WorldTransform.Matrix);

                        op1 = new Vector3(wp1);
                        // Calculate depth in view space...
                        op1.Transform(vrc);
                        // Calculate position, depth in normalized volume...
                        w1 = this.TransformPoint(op1, p);
                        // Draw the point...
                        double swx = w1 * ((double)this.Height / this.Width) * sw;
                        double swy = w1 * sw;
                        Gl.glBegin(Gl.GL_TRIANGLE_FAN);
                        // Disk center...
                        Gl.glVertex4d(op1.x, op1.y, op1.z, w1);

                        // Draw disk...
                        for (int i = 0; i <= numPoints; ++i)
                        {
                            double arc = i * 2 * Math.PI / numPoints;
                            double cos = Math.Cos(arc);
                            double sin = Math.Sin(arc);
                            Gl.glVertex4d(op1.x + swx * cos, op1.y + swy * sin, op1.z, w1);
                        }
                        Gl.glEnd();
                    }

                    if ((m.Node2 != null) && (m.Node2.Visible))
                    {
                        // Calculate world space point position...
                        wp2 = new Vector3(m.Position2);
                        wp2.Transform(m.Node2.WorldTransform.Matrix);
                        // Calculate depth in view space...
                        op2 = new Vector3(wp2);
                        op2.Transform(vrc);
                        // Calculate position, depth in normalized volume...
                        w2 = this.TransformPoint(op2, p);
                        double swx = w2 * ((double)this.Height / this.Width) * sw;
                        double swy = w2 * sw;
                        Gl.glBegin(Gl.GL_TRIANGLE_FAN);
                        // Disk center...
                        Gl.glVertex4d(op2.x, op2.y, op2.z, w2);

                        // Draw disk...
                        for (int i = 0; i <= numPoints; ++i)
                        {
                            double arc = i * 2 * Math.PI / numPoints;
                            double cos = Math.Cos(arc);
                            double sin = Math.Sin(arc);
                            Gl.glVertex4d(op2.x + swx * cos, op2.y + swy * sin, op2.z, w2);
                        }
                        Gl.glEnd();
                    }

                    // The line and distance label need both endpoints visible and projected points
                    // that are not nearly equal.
                    if ((op1 != null) && (op2 != null) && (!op1.NearEqual(op2)))
                    {
                        // Render a line between the two positions...
                        // Rendering in NPC space, add a small tweak for depth comparisons...
                        Gl.glBegin(Gl.GL_LINES);
                        // Dividing by w, subtracting 0.025 and multiplying back shifts normalised
                        // depth toward the viewer but keeps the vertex homogeneous; z 0.5 with w 2
                        // becomes 0.45.
                        Gl.glVertex4d(op1.x, op1.y, (op1.z / w1 - 0.025) * w1, w1);
                        Gl.glVertex4d(op2.x, op2.y, (op2.z / w2 - 0.025) * w2, w2);
                        Gl.glEnd();

                        // The distance is recomputed from both world positions and scaled by
                        // Factor; a world distance of 2 with Factor 1000 shows as 2000 in the
                        // current culture's fixed-point format.
                        double wdist = m.Position1.Transformed(m.Node1.WorldTransform.Matrix).GetDistanceTo(
                            m.Position2.Transformed(m.Node2.WorldTransform.Matrix)) * m.Factor;

                        string label;
                        // Angle measurements show their label text unchanged, without a numeric
                        // distance.
                        if (m.IsAngleMeasurement)
                        {
                            label = m.Label;
                        }
                        else
                        {
                            label = wdist.ToString("F") + " " + m.Label;
                        }

                        // Setup OGL for text rendering...
                        Gl.glMatrixMode(Gl.GL_MODELVIEW);
                        Gl.glPushMatrix();

                        // Use medium position for text...
                        Vector3 midPos = (wp1 + wp2) / 2;
                        midPos.Transform(vrc);
                        double depth = this.TransformPoint(midPos, p);
                        midPos *= 1 / depth;
                        // Center medium positon and set depth...
                        double s = 1.0 / this.Height * m.TextHeight;
                        Gl.glTranslated(midPos.x, midPos.y, midPos.z - 0.05);
                        Gl.glScaled(s, s, 1);

                        this.DrawLabelText(label);

                        Gl.glPopMatrix();
                    }
                }
            }
            
            if (SnapPointTransparency > 0.05)
            {
                Gl.glDisable(Gl.GL_BLEND);
            }
            
            Gl.glMatrixMode(Gl.GL_PROJECTION);
            Gl.glPopMatrix();
            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            Gl.glPopMatrix();
            
            Gl.glColor3d(1, 1, 1);
            Gl.glEnable(Gl.GL_LIGHTING);
            
            // Force material recomputation next time
            this.currentMaterial = null;
        }
        
        #endregion Gdi32...
    
    #region Scene graph rendering...
        
        private void RenderNodes(ISceneGraph list)
        {
            // The graph is published in currentGraph only while its nodes render, and cleared
            // afterwards.
            this.currentGraph = list;
            
            foreach (ISceneNode item in list.Objects)
            {
                // Null entries in the object list are skipped.
                if (item != null)
                {
                    item.Render(this);
                }
            }
            
            this.currentGraph = null;
        }
        
        private void RenderNodeForPass(ISceneNode node)
        {
            if (node == null)
            {
                return;
            }

            IDisplayList dl = node.DisplayList;
            // Geometry is drawn only for a display list with faces and vertices; the pass-2
            // overlays further down run for any non-null node.
            if ((dl != null) && (dl.FaceCount > 0) && (dl.VertexCount > 0))
            {
                // Pass 1 runs with colour writes off, set up by RenderTwoPasses, so it only fills
                // the depth buffer.
                if (this.renderPass == 1)
                {
                    // Fill the frame buffer with the polygonal model...

                    // Figure out which material is active...
                    IMaterial material = dl.Material;
                    // Geometry with transparency above 0.25 writes no depth, so wireframe behind
                    // it stays visible.
                    if ((material != null) && (material.HasTransparency) && (material.Transparency > 0.25))
                    {
                        // Don't fill z-buffer with highly transparent geometry...
                        return;
                    }
                    if (material == null)
                    {
                        material = SceneManager.DefaultMaterial;
                    }
                    if ((this.SelectionMethod == SelectionMode.Material) && node.IsSelected)
                    {
                        // SelectionMaterial is shared, so its TwoSided flag is overwritten with
                        // the node's own material flag each time it is used.
                        SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
                        material = SceneManager.SelectionMaterial;
                    }
                    else if (node.IsTransparent)
                    {
                        material = SceneManager.TransparentMaterial;
                    }
                    else if (node.IsHighlighted)
                    {
                        material = SceneManager.HighlightMaterial;
                    }
                    else if (node.IsCustomized)
                    {
                        material = SceneManager.CustomMaterial;
                    }
                    
                    this.DrawDisplayList(dl);
                }
                else if (this.renderPass == 2)
                {
                    // Figure out which material is active...
                    IMaterial material = dl.Material;
                    if (material == null)
                    {
                        material = SceneManager.DefaultMaterial;
                    }
                    // Priority order: selection (only in Material selection mode), then
                    // transparent, highlighted and customised.
                    if ((this.SelectionMethod == SelectionMode.Material) && node.IsSelected)
                    {
                        SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
                        material = SceneManager.SelectionMaterial;
                    }
                    else if (node.IsTransparent)
                    {
                        material = SceneManager.TransparentMaterial;
                    }
                    else if (node.IsHighlighted)
                    {
                        material = SceneManager.HighlightMaterial;
                    }
                    else if (node.IsCustomized)
                    {
                        material = SceneManager.CustomMaterial;
                    }

                    // Render in 3d wire frame...
                    Color4 c = material.BaseColor;
                    if (!material.HasColor)
                    {
                        c.Set(1, 1, 1, 0);
                    }
                    if (FixedLines)
                    {
                        c = FixedLineColor;
                    }
                        
                    VertexArray vl = dl.Vertices;
                    Gl.glBegin(Gl.GL_LINES);
                    Gl.glColor3d(c.r, c.g, c.b);
                    // Faces is a flat index array, three per triangle (face 2 uses entries 6, 7,
                    // 8); each triangle becomes three edges, so shared edges are drawn twice.
                    for (int i = 0; i < dl.FaceCount; ++i)
                    {
                        Vertex v1 = vl.GetItem(dl.Faces[i * 3 + 0]);
                        Vertex v2 = vl.GetItem(dl.Faces[i * 3 + 1]);
                        Vertex v3 = vl.GetItem(dl.Faces[i * 3 + 2]);
                        Gl.glVertex3d(v1.x, v1.y, v1.z);
                        Gl.glVertex3d(v2.x, v2.y, v2.z);

                        Gl.glVertex3d(v2.x, v2.y, v2.z);
                        Gl.glVertex3d(v3.x, v3.y, v3.z);

                        Gl.glVertex3d(v3.x, v3.y, v3.z);
                        Gl.glVertex3d(v1.x, v1.y, v1.z);
                    }
                    Gl.glEnd();
                }
            }
            
            // The following rendering elements are only rendered
            // in the wire frame stage 2...
            if (this.renderPass == 2)
            {
                // Fancy visual feedback on selection...
                if (node.Selected && this.SelectionMethod == SelectionMode.BoundingBox)
                {
                    this.DrawBoundsBox(node);
                    // Set color to white, required if using lines right after...
                    Gl.glColor3d(1, 1, 1);
                }
                
                if (node.HasLines3D)
                {
                    this.DrawLines3D(node);
                    // Set color to white, required if using lines right after...
                    Gl.glColor3d(1, 1, 1);
                }

                if (this.ShowVertexNormals || this.ShowFaceNormals)
                {
                    this.DrawNormals(node, this.ShowVertexNormals, this.ShowFaceNormals);
                    // Set color to white, required if using lines right after...
                    Gl.glColor3d(1, 1, 1);
                }

                this.CollectSnapPoints(node);
            }
        }
        
        private void RenderTwoPasses(ISceneGraph list)
        {
            Gl.glDisable(Gl.GL_TEXTURE_2D);
            
            // The polygon offset pushes filled depth slightly back, so pass-2 lines at the same
            // depth pass the depth test.
            Gl.glEnable(Gl.GL_POLYGON_OFFSET_FILL);
            Gl.glPolygonOffset(5, 0.1f);
            Gl.glPolygonMode(Gl.GL_FRONT_AND_BACK, Gl.GL_FILL);
            
            // Render frame with no color but setup z-buffer...
            Gl.glColorMask(Gl.GL_FALSE, Gl.GL_FALSE, Gl.GL_FALSE, Gl.GL_FALSE);
            Gl.glDepthMask(Gl.GL_TRUE);
            this.renderPass = 1;
            this.RenderNodes(list);
            
            // Render frame with lines...
            Gl.glColorMask(Gl.GL_TRUE, Gl.GL_TRUE, Gl.GL_TRUE, Gl.GL_TRUE);
            // Line mode with smoothing and alpha blending gives anti-aliased wireframe.
            Gl.glPolygonMode(Gl.GL_FRONT_AND_BACK, Gl.GL_LINE);
            Gl.glDisable(Gl.GL_POLYGON_OFFSET_FILL);
            Gl.glEnable(Gl.GL_LINE_SMOOTH);
            Gl.glEnable(Gl.GL_BLEND);
            Gl.glBlendFunc(Gl.GL_SRC_ALPHA, Gl.GL_ONE_MINUS_SRC_ALPHA);
            
            this.renderPass = 2;
            this.RenderNodes(list);
            
            Gl.glPolygonMode(Gl.GL_FRONT_AND_BACK, Gl.GL_FILL);
            Gl.glDisable(Gl.GL_BLEND);
            Gl.glDisable(Gl.GL_LINE_SMOOTH);
            
            // Reset internal stage...
            this.renderPass = 0;
        }
        
        private void RenderNodeWithOverlays(ISceneNode node)
        {
            if (node == null)
            {
                return;
            }

            IDisplayList dl = node.DisplayList;
            if ((dl != null) && (dl.FaceCount > 0) && (dl.VertexCount > 0))
            {
                IMaterial material = dl.Material;
                if (material == null)
                {
                    material = SceneManager.DefaultMaterial;
                }
                if ((this.SelectionMethod == SelectionMode.Material) && node.IsSelected)
                {
                    SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
                    material = SceneManager.SelectionMaterial;
                }
                else if (node.IsTransparent)
                {
                    material = SceneManager.TransparentMaterial;
                }
                else if (node.IsHighlighted)
                {
                    material = SceneManager.HighlightMaterial;
                }
                else if (node.IsCustomized)
                {
                    material = SceneManager.CustomMaterial;
                }

                // Transparent materials are handed to AddTransparentNode for later drawing, except
                // while drawingSelection is set; the overlays below still run for that node.
                if ((material.HasTransparency) && (!this.drawingSelection))
                {
                    this.AddTransparentNode(node);
                }
                else
                {
                    // The false flag is used for the normal copy and true for the ghost copy.
                    this.ApplyMaterial(material, false, node.TextureTransform.Matrix);
                    this.DrawDisplayList(dl);

                    // Render the ghost copy, moved by the ghost offset
                    // expressed in object space...
                    if (node.HasGhost)
                    {
                        // The inverse world matrix with its translation row cleared turns the
                        // world-space GhostOffset into an object-space vector; a uniform scale of
                        // 2 turns offset (4,0,0) into (2,0,0).
                        Matrix4 tmp1 = new Matrix4(node.WorldTransform.InverseMatrix);
                        tmp1[3, 1] = tmp1[3, 2] = 0;
                        tmp1[3, 0] = 0;
                        Vector3 gvec = node.GhostOffset.Transformed(tmp1);
                        Gl.glTranslated(-gvec.x, -gvec.y, -gvec.z);
                        this.ApplyMaterial(material, true, node.TextureTransform.Matrix);
                        this.DrawDisplayList(dl);
                        // Translating back by the same vector undoes the ghost shift without a
                        // matrix push and pop.
                        Gl.glTranslated(gvec.x, gvec.y, gvec.z);
                    }
                }
            }
            
            // Fancy visual feedback on selection...
            if (node.Selected && this.SelectionMethod == SelectionMode.BoundingBox)
            {
                // Box, lines and normals use flat colours, so lighting and blending are off while
                // they draw.
                Gl.glDisable(Gl.GL_LIGHTING);
                Gl.glDisable(Gl.GL_BLEND);
                this.DrawBoundsBox(node);
                Gl.glColor3d(1, 1, 1);
                Gl.glEnable(Gl.GL_LIGHTING);
                // Force renering material calculation to be done next time necessary
                this.currentMaterial = null;
            }

            if (node.HasLines3D)
            {
                Gl.glDisable(Gl.GL_LIGHTING);
                Gl.glDisable(Gl.GL_BLEND);
                this.DrawLines3D(node);
                Gl.glColor3d(1, 1, 1);
                Gl.glEnable(Gl.GL_LIGHTING);
                // Force material recomputation next time
                this.currentMaterial = null;
            }

            if (this.ShowVertexNormals || this.ShowFaceNormals)
            {
                Gl.glDisable(Gl.GL_LIGHTING);
                Gl.glDisable(Gl.GL_BLEND);
                this.DrawNormals(node, this.ShowVertexNormals, this.ShowFaceNormals);
                Gl.glColor3d(1, 1, 1);
                Gl.glEnable(Gl.GL_LIGHTING);
                // Force material recomputation next time
                this.currentMaterial = null;
            }

            // Snap points are queued whether the node was drawn now, deferred as transparent, or
            // has no geometry.
            this.CollectSnapPoints(node);
            
        }
        
        #region Render cous breaks up...
        
        private void RenderFlat(ISceneGraph list)
        {
            // Flat shading stays set after the traversal; this method does not restore the shade
            // model.
            Gl.glShadeModel(Gl.GL_FLAT);
            this.RenderNodes(list);
        }
        
        private void RenderNodeBasic(ISceneNode node)
        {
            if (node == null)
            {
                return;
            }

            IDisplayList dl = node.DisplayList;
            if ((dl != null) && (dl.FaceCount > 0) && (dl.VertexCount > 0))
            {
                // Same material choice as RenderNodeWithOverlays, but with no branch for
                // customised nodes.
                IMaterial material = dl.Material;
                if (material == null)
                {
                    material = SceneManager.DefaultMaterial;
                }
                if ((this.SelectionMethod == SelectionMode.Material) && node.IsSelected)
                {
                    SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
                    material = SceneManager.SelectionMaterial;
                }
                else if (node.IsTransparent)
                {
                    material = SceneManager.TransparentMaterial;
                }
                else if (node.IsHighlighted)
                {
                    material = SceneManager.HighlightMaterial;
                }

                // Transparent materials are deferred exactly as in RenderNodeWithOverlays.
                if ((material.HasTransparency) && (!this.drawingSelection))
                {
                    this.AddTransparentNode(node);
                }
                else
                {
                    // Setup shading state...
                    this.ApplyMaterial(material, false, node.TextureTransform.Matrix);
                    this.DrawDisplayList(dl);

                    // Render the ghost copy, moved by the ghost offset
                    // expressed in object space...
                    if (node.HasGhost)
                    {
                        Matrix4 tmp1 = new Matrix4(node.WorldTransform.InverseMatrix);
                        tmp1[3, 1] = tmp1[3, 2] = 0;
                        tmp1[3, 0] = 0;
                        Vector3 gvec = node.GhostOffset.Transformed(tmp1);
                        Gl.glTranslated(-gvec.x, -gvec.y, -gvec.z);
                        // Setup shading state...
                        this.ApplyMaterial(material, true, node.TextureTransform.Matrix);
                        this.DrawDisplayList(dl);
                        Gl.glTranslated(gvec.x, gvec.y, gvec.z);
                    }
                }
            }
            
            // Fancy visual feedback on selection...
            if (node.Selected && this.SelectionMethod == SelectionMode.BoundingBox)
            {
                // Unlike RenderNodeWithOverlays, texturing is also disabled before each overlay,
                // so textures do not tint the line colours.
                Gl.glDisable(Gl.GL_LIGHTING);
                Gl.glDisable(Gl.GL_TEXTURE_2D);
                Gl.glDisable(Gl.GL_BLEND);
                this.DrawBoundsBox(node);
                Gl.glColor3d(1, 1, 1);
                Gl.glEnable(Gl.GL_LIGHTING);
                // Force renering material calculation to be done next time necessary
                this.currentMaterial = null;
            }
            
            if (node.HasLines3D)
            {
                Gl.glDisable(Gl.GL_LIGHTING);
                Gl.glDisable(Gl.GL_BLEND);
                Gl.glDisable(Gl.GL_TEXTURE_2D);
                this.DrawLines3D(node);
                Gl.glColor3d(1, 1, 1);
                Gl.glEnable(Gl.GL_LIGHTING);
                // Force material recomputation next time
                this.currentMaterial = null;
            }
            
            if (this.ShowVertexNormals || this.ShowFaceNormals)
            {
                Gl.glDisable(Gl.GL_LIGHTING);
                Gl.glDisable(Gl.GL_BLEND);
                Gl.glDisable(Gl.GL_TEXTURE_2D);
                this.DrawNormals(node, this.ShowVertexNormals, this.ShowFaceNormals);
                Gl.glColor3d(1, 1, 1);
                Gl.glEnable(Gl.GL_LIGHTING);
                // Force material recomputation next time
                this.currentMaterial = null;
            }
            
            // Snap points are queued for every non-null node, as in the other per-node methods.
            this.CollectSnapPoints(node);
        }
        
        private void RenderFlatScene(ISceneGraph list)
        {
            // Sets flat shading and traverses the graph, the same steps as RenderFlat.
            Gl.glShadeModel(Gl.GL_FLAT);
            this.RenderNodes(list);
        }
        
        #endregion Render cous breaks up...
    #endregion Scene graph rendering...
    }
}
