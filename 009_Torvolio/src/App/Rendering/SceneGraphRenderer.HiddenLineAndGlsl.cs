/*
 * Draws one frame through the shader-capable OpenGL path and holds the helpers that set its lights
 * and materials. RenderGlsl gathers the visible, non-culled display lists into the shared
 * displayLists field. It then resets the matrices, clears the buffers, draws the background and
 * loads the camera matrices. Next it dispatches on DisplayMode and finally draws overlays. The
 * hidden-line and ink-line modes read displayLists and the modelview matrix that RenderGlsl left
 * loaded, so they only work when called from inside it. Any exception restores default GL state
 * and clears CanDoGLSL, so every later call returns false at once. ApplyMaterial caches the last
 * material in currentMaterial, and RenderGlsl resets that cache each frame.
 */
using System;
using Tao.OpenGl;


using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Renderer;
using Torvolio.CyVisu.Public;


namespace App.Rendering {
    partial class SceneGraphRenderer : SceneRenderer
    {
        /// <summary>
        /// Threshold for each edge's dot value: an edge whose two faces both give a false in1/in2
        /// test is drawn only when its dot is not above 0.40.
        /// </summary>
        private const float hiddenLineOffset = 0.40f;


        #region Private Methods


        /// <summary>
        /// HSR with hardware shader
        /// </summary>
        /// <param name="scene"></param>
        private void RenderHiddenLine(ISceneGraph scene) {

            // The same fixed-color program serves both passes here; only its "fixedColor" uniform
            // changes between the white face fill and the black edges.
            int hiddenLineShader = EnsureProgram(ref fixedColorProgram, fixedColorVertexSource, fixedColorFragmentSource, ref fixedColorVertexShader, ref arrowListId);
            Gl.glUseProgram(hiddenLineShader);
            // The first pass paints opaque faces white, so they cover the background and fill the
            // depth buffer, and that depth is what hides edges lying behind them.
            SetUniform(hiddenLineShader, "fixedColor", new Color4(1, 1, 1));
            // The offset pushes filled faces slightly deeper, so edges that lie exactly on a face
            // still pass the depth test in the line pass instead of flickering through it.
            Gl.glPolygonOffset(1f, 1f);
            Gl.glEnable(Gl.GL_POLYGON_OFFSET_FILL);
            // Material choice runs in priority order: selection (only in Material selection mode),
            // then transparent, highlighted and customized. Lists that end on a transparent
            // material are skipped, so they write no depth and hide no edges.
            foreach (IDisplayList dl in displayLists) {
                IMaterial mat = dl.Material;
                if (mat == null) {
                    mat = SceneManager.DefaultMaterial;
                }
                if (SelectionMethod == SelectionMode.Material && dl.SceneNode.IsSelected) {
                    // This writes TwoSided onto the shared selection material object itself, so
                    // every later user of SelectionMaterial sees the last value set here.
                    SceneManager.SelectionMaterial.TwoSided = mat.TwoSided;
                    mat = SceneManager.SelectionMaterial;
                }
                else if (dl.SceneNode.IsTransparent) {
                    mat = SceneManager.TransparentMaterial;
                }
                else if (dl.SceneNode.IsHighlighted) {
                    mat = SceneManager.HighlightMaterial;
                }
                else if (dl.SceneNode.IsCustomized) {
                    mat = SceneManager.CustomMaterial;
                }
                if (mat.HasTransparency) {
                    continue;
                }
                Gl.glPushMatrix();
                Gl.glMultMatrixd(dl.SceneNode.WorldTransform.Matrix.AsArray);

                DrawQuad(dl, true);
                Gl.glPopMatrix();
            }
            // Offset is switched off before the line pass so the edges themselves are not pushed
            // back.
            Gl.glDisable(Gl.GL_POLYGON_OFFSET_FILL);
            SetUniform(hiddenLineShader, "fixedColor", new Color4(0, 0, 0));
            //LINES
            Matrix4 wc2Vrc = new Matrix4();
            // The modelview still holds the world-to-view matrix loaded by RenderGlsl, because
            // every push in the fill pass was matched by a pop. The negated entries [0,2], [1,2]
            // and [2,2] are used as the viewing direction in world space.
            Gl.glGetDoublev(Gl.GL_MODELVIEW_MATRIX, wc2Vrc.AsArray);
            Vector3 vdir = new Vector3();
            vdir.x = -wc2Vrc[0, 2];
            vdir.y = -wc2Vrc[1, 2];
            vdir.z = -wc2Vrc[2, 2];    
            // p1 and p2 are scratch vectors reused for both face normals and vertex positions, so
            // no vector is allocated per edge.
            Vector3 p1 = new Vector3();
            Vector3 p2 = new Vector3();
            
            // This loop must pick materials exactly as the fill loop does; otherwise it could
            // outline a list whose faces were not drawn, or skip one that was.
            foreach (IDisplayList dl in displayLists) {
                
                IMaterial mat = dl.Material;
                if (mat == null) {
                    mat = SceneManager.DefaultMaterial;
                }
                if (SelectionMethod == SelectionMode.Material && dl.SceneNode.IsSelected) {
                    SceneManager.SelectionMaterial.TwoSided = mat.TwoSided;
                    mat = SceneManager.SelectionMaterial;
                }
                else if (dl.SceneNode.IsTransparent) {
                    mat = SceneManager.TransparentMaterial;
                }
                else if (dl.SceneNode.IsHighlighted) {
                    mat = SceneManager.HighlightMaterial;
                }
                else if (dl.SceneNode.IsCustomized) {
                    mat = SceneManager.CustomMaterial;
                }
                if (mat.HasTransparency) {
                    continue;
                }

                // Bringing the view direction into object space with the inverse world matrix lets
                // it be compared directly with the list's object-space face normals. obs is
                // normalized afterwards because only the sign of each dot product is used.
                Matrix4 model = dl.SceneNode.WorldTransform.Matrix.Inverse();
                Vector3 obs = vdir.Transformed(model);
                obs.Normalize();
                Gl.glPushMatrix();
                Gl.glMultMatrixd(dl.SceneNode.WorldTransform.Matrix.AsArray);
                // GL_LINES joins vertices in pairs, so each accepted edge below must emit exactly
                // two vertices.
                Gl.glBegin(Gl.GL_LINES);
                for (int i = 0; i < dl.EdgeCount; i++) {
                    VertexEdge edge = dl.Edges[i];
                    // A negative face index means the edge has fewer than two neighbouring faces,
                    // and such edges are always drawn.
                    if (edge.f1 < 0 || edge.f2 < 0) {
                        dl.GetVertex(edge.v1, p1);
                        dl.GetVertex(edge.v2, p2);
                        Gl.glVertex3d(p1.x, p1.y, p1.z);
                        Gl.glVertex3d(p2.x, p2.y, p2.z);
                    }
                    else {
                        dl.GetFaceNormal(edge.f1, p1);
                        dl.GetFaceNormal(edge.f2, p2);
                        // in1 and in2 record whether each face normal has a positive dot product
                        // with obs.
                        bool in1 = Vector3.DotProduct(obs, p1) > 0;
                        bool in2 = Vector3.DotProduct(obs, p2) > 0;
                        // When both tests are true the edge is skipped. When exactly one is true,
                        // the two faces fall on opposite sides of the view direction and the edge
                        // is drawn. When both are false, the edge is drawn only if edge.dot is not
                        // above hiddenLineOffset; for example a dot of 0.2 is drawn and 0.9 is
                        // not. A NaN dot also passes, because of the negated comparison.
                        if (!(in1 & in2)) {
                            if (in1 || in2 || !(edge.dot > hiddenLineOffset)) {
                                dl.GetVertex(edge.v1, p1);
                                dl.GetVertex(edge.v2, p2);
                                Gl.glVertex3d(p1.x, p1.y, p1.z);
                                Gl.glVertex3d(p2.x, p2.y, p2.z);
                            }
                        }
                    }
                }
                Gl.glEnd();
                Gl.glPopMatrix();
            }
            Gl.glUseProgram(0);
        }

        /// <summary>
        /// Unlike hidden-line mode, the faces here are drawn shaded by RenderScene rather than
        /// filled white. The edge pass then applies the same edge rules in black.
        /// </summary>
        private void RenderInkLines(ISceneGraph scene, ICameraNode camera) {
            Gl.glPolygonOffset(1f, 1f);
            Gl.glEnable(Gl.GL_POLYGON_OFFSET_FILL);
            // Polygon offset is on only for this face pass, so the black edges drawn afterwards
            // sit in front of coplanar faces.
            RenderScene(scene, camera, false, true, false, false);
            Gl.glDisable(Gl.GL_POLYGON_OFFSET_FILL);

            // The program is bound only after RenderScene, which may change the current program,
            // and it is unbound again at the end.
            int inkLineShader = EnsureProgram(ref fixedColorProgram, fixedColorVertexSource, fixedColorFragmentSource, ref fixedColorVertexShader, ref arrowListId);
            Gl.glUseProgram(inkLineShader);
            SetUniform(inkLineShader, "fixedColor", new Color4(0, 0, 0));
            //LINES
            Matrix4 wc2Vrc = new Matrix4();
            // Same view-direction setup as in RenderHiddenLine, and it relies on the world-to-view
            // matrix still being loaded.
            Gl.glGetDoublev(Gl.GL_MODELVIEW_MATRIX, wc2Vrc.AsArray);
            Vector3 vdir = new Vector3();
            vdir.x = -wc2Vrc[0, 2];
            vdir.y = -wc2Vrc[1, 2];
            vdir.z = -wc2Vrc[2, 2];
            Vector3 p1 = new Vector3();
            Vector3 p2 = new Vector3();

            // Only the list's own material, or the default material, decides whether it is skipped
            // as transparent. The selection, highlight and customized overrides used in
            // hidden-line mode play no part here.
            foreach (IDisplayList dl in displayLists) {

                IMaterial mat = dl.Material;
                if (mat == null) {
                    mat = SceneManager.DefaultMaterial;
                }
                if (mat.HasTransparency) {
                    continue;
                }

                Matrix4 model = dl.SceneNode.WorldTransform.Matrix.Inverse();
                Vector3 obs = vdir.Transformed(model);
                obs.Normalize();
                Gl.glPushMatrix();
                Gl.glMultMatrixd(dl.SceneNode.WorldTransform.Matrix.AsArray);
                Gl.glBegin(Gl.GL_LINES);
                for (int i = 0; i < dl.EdgeCount; i++) {
                    VertexEdge edge = dl.Edges[i];
                    // The edge tests below match RenderHiddenLine line for line, so a change to
                    // one should be mirrored in the other.
                    if (edge.f1 < 0 || edge.f2 < 0) {
                        dl.GetVertex(edge.v1, p1);
                        dl.GetVertex(edge.v2, p2);
                        Gl.glVertex3d(p1.x, p1.y, p1.z);
                        Gl.glVertex3d(p2.x, p2.y, p2.z);
                    }
                    else {
                        dl.GetFaceNormal(edge.f1, p1);
                        dl.GetFaceNormal(edge.f2, p2);
                        bool in1 = Vector3.DotProduct(obs, p1) > 0;
                        bool in2 = Vector3.DotProduct(obs, p2) > 0;
                        if (!(in1 & in2)) {
                            if (in1 || in2 || !(edge.dot > hiddenLineOffset)) {
                                dl.GetVertex(edge.v1, p1);
                                dl.GetVertex(edge.v2, p2);
                                Gl.glVertex3d(p1.x, p1.y, p1.z);
                                Gl.glVertex3d(p2.x, p2.y, p2.z);
                            }
                        }
                    }
                }
                Gl.glEnd();
                Gl.glPopMatrix();
            }
            Gl.glUseProgram(0);
        }

        private void RenderFullFeatured(ISceneGraph scene, ICameraNode camera) {
            RenderScene(scene, camera, false, true, true, true);
        }

        /// <summary>
        /// Returns true when the frame was drawn here. It returns false when GLSL is not available
        /// or when an exception occurred; in that case CanDoGLSL is cleared first.
        /// </summary>
        private bool RenderGlsl(ISceneGraph scene, ICameraNode camera) {
            
            if (!glProperties.CanDoGLSL) {
                return false;
            }
            try {
                // Clearing currentMaterial forces ApplyMaterial to apply the first material of the
                // frame in full, since the GL state may have changed since the last frame.
                drawingSelection = false;
                currentMaterial = null;
                displayLists.Clear();
                pendingDisplayLists.Clear();

                // This rebuilds displayLists, which the Wire, HiddenLine and Inklined helpers
                // iterate. Lists with no faces, fewer than three vertices, an invisible node, or a
                // node CullMe rejects are left out.
                foreach (IDisplayList dl in scene.DrawableObjects) {
                    if (dl.FaceCount == 0 || dl.VertexCount < 3 
                        || !dl.SceneNode.Visible || CullMe(dl.SceneNode)) {
                        continue;
                    }
                    displayLists.Add(dl);
                }

                Gl.glViewport(0, 0, Width, Height);
                // Texture, projection and modelview are all set to identity, so the background
                // helpers below run with no camera transform applied.
                Gl.glMatrixMode(Gl.GL_TEXTURE);
                Gl.glLoadIdentity();
                Gl.glMatrixMode(Gl.GL_PROJECTION);
                Gl.glLoadIdentity();
                Gl.glMatrixMode(Gl.GL_MODELVIEW);
                Gl.glLoadIdentity();
                // The clear color takes its RGB from BackgroundColor and uses alpha 0.
                Gl.glClearColor((float)BackgroundColor.r, (float)BackgroundColor.g, (float)BackgroundColor.b,0.0f);
                Gl.glClear(Gl.GL_COLOR_BUFFER_BIT | Gl.GL_DEPTH_BUFFER_BIT);

                
                // The vertex, texture coordinate and normal client arrays stay enabled across the
                // whole display-mode dispatch and are disabled again right after it.
                Gl.glEnableClientState(Gl.GL_VERTEX_ARRAY);
                Gl.glEnableClientState(Gl.GL_TEXTURE_COORD_ARRAY);
                Gl.glEnableClientState(Gl.GL_NORMAL_ARRAY);

                switch (BackgroundMode) {
                    case BackgroundMode.SingleColor:
                        DoNothing();
                        break;

                    case BackgroundMode.ImageStretch:
                        DrawBackgroundStretched();
                        break;

                    case BackgroundMode.ImageCenter:
                        DrawBackgroundCentered();
                        break;

                    case BackgroundMode.ImageTile:
                        DrawBackgroundTiled();
                        break;

                    case BackgroundMode.ImageEnvMap:
                        DrawCameraBackground(camera);
                        break;

                    case BackgroundMode.GradientColors:
                        DrawGradientBackground(camera);
                        break;
                }


                // The camera projection and world-to-view matrices are loaded only after the
                // background is drawn. matrixBuffer is a shared field that holds the array handed
                // to GL.
                Gl.glMatrixMode(Gl.GL_PROJECTION);
                matrixBuffer = GetVrc2Npc().AsArray;
                Gl.glLoadMatrixd(matrixBuffer);
                Gl.glMatrixMode(Gl.GL_MODELVIEW);
                matrixBuffer = GetWc2Vrc().AsArray;
                Gl.glLoadMatrixd(matrixBuffer);

                // A DisplayMode without a case here draws no geometry, but the overlays below
                // still run.
                switch (DisplayMode) {
                    case DisplayMode.Wire:
                        RenderEdges();
                        break;

                    case DisplayMode.Flat:
                        RenderFlat(scene, camera);
                        break;

                    case DisplayMode.FlatTextured:
                        RenderFlatTextured(scene,camera);
                        break;

                    case DisplayMode.GouraudTextured:
                        RenderSmoothTextured(scene,camera);
                        break;

                    case DisplayMode.HiddenLine:
                        RenderHiddenLine(scene);
                        break;

                    case DisplayMode.Inklined:
                        RenderInkLines(scene, camera);
                        break;

                    case DisplayMode.FullFeatured:
                        RenderFullFeatured(scene, camera);
                        break;
                }


                Gl.glDisableClientState(Gl.GL_VERTEX_ARRAY);
                Gl.glDisableClientState(Gl.GL_TEXTURE_COORD_ARRAY);
                Gl.glDisableClientState(Gl.GL_NORMAL_ARRAY);

                // Buffer bindings are cleared before the overlays so later vertex calls do not
                // read from a bound buffer.
                Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, 0); //disable VBO
                Gl.glBindBufferARB(Gl.GL_ELEMENT_ARRAY_BUFFER_ARB, 0); //disable VBO

                // onlyPickMode starts false and is passed by reference through each overlay helper
                // that runs.
                bool onlyPickMode = false;

                  
                if (ShowVertexNormals || ShowFaceNormals) {
                    DrawNormals(ShowVertexNormals, ShowFaceNormals, ref onlyPickMode);
                }

                if (SnapPointsVisible) {
                    DrawSnapPoints(scene, ref onlyPickMode);
                }

                if (scene.Lines3D.Count > 0) {
                    DrawLines(scene,ref onlyPickMode);
                }

                if (ShowMeasurements) {
                    DrawMeasures(scene, ref onlyPickMode);
                }

                Gl.glUseProgram(0);
            }
            catch {
                //error handling: back to fixed-pipeline support
                Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, 0); //disable VBO
                // Every exception lands here: client arrays and buffers are released, the program
                // is unbound, and depth, culling and blending are set to fixed values. The warning
                // is logged, and because CanDoGLSL becomes false, the next call returns false at
                // its first check.
                Gl.glBindBufferARB(Gl.GL_ELEMENT_ARRAY_BUFFER_ARB, 0); //disable VBO
                Gl.glDisableClientState(Gl.GL_VERTEX_ARRAY);
                Gl.glDisableClientState(Gl.GL_TEXTURE_COORD_ARRAY);
                Gl.glDisableClientState(Gl.GL_NORMAL_ARRAY);
                Gl.glUseProgram(0);
                Gl.glDepthFunc(Gl.GL_LEQUAL);
                Gl.glDepthMask(Gl.GL_TRUE);
                Gl.glEnable(Gl.GL_CULL_FACE);
                Gl.glCullFace(Gl.GL_BACK);
                Gl.glDisable(Gl.GL_BLEND);
                

                LogWarning(@"RenderGLSL()", "Error while rendering. Disabling GLSL");
                glProperties.CanDoGLSL = false;
      
                return false;
            }
            return true;
        }

        private void SetupLights(ISceneGraph scene) {
            // Lighting is enabled only for these five shaded modes. Wire and HiddenLine turn it
            // off and return before any light is touched.
            if (DisplayMode == DisplayMode.GouraudTextured ||
                DisplayMode == DisplayMode.Flat ||
                DisplayMode == DisplayMode.FlatTextured ||
                DisplayMode == DisplayMode.Inklined ||
                DisplayMode == DisplayMode.FullFeatured) {
                Gl.glEnable(Gl.GL_LIGHTING);
            }
            else {
                Gl.glDisable(Gl.GL_LIGHTING);
                return;
            }
            
            // With no scene lights, the method returns with lighting enabled but leaves the GL
            // lights and the global ambient as earlier calls set them.
            if (scene.Lights.Count <= 0) {
                return;
            }
            Gl.glLightModeli(Gl.GL_LIGHT_MODEL_LOCAL_VIEWER, Gl.GL_TRUE);

            int maxLights = glProperties.MaxLights;

            //disable OpenGL lights:
            for (int i = 0; i < maxLights; i++) {
                // Every GL light up to MaxLights is switched off first, so lights from an earlier
                // frame that are not reassigned below stay dark.
                Gl.glDisable(Gl.GL_LIGHT0 + i);
            }

            Color4 ambient = new Color4();
            ambient.Set(0.0, 0.0, 0.0, 0.0);

            int numLights = (scene.Lights != null) ? scene.Lights.Count : 0;
            // cnt counts the GL lights actually assigned. Scene lights that are null, disabled,
            // invisible, or have neither position nor direction do not advance it, so GL lights
            // are filled from GL_LIGHT0 upward without gaps. Once cnt reaches maxLights, the
            // remaining lights are skipped.
            int cnt = 0;

            //apply the light settings to the OpenGL lights:
            for (int i = 0; i < numLights; i++) {
                ILightNode light = (ILightNode)scene.Lights[i];
                if (light == null || !light.Enabled || !light.Visible || cnt >= maxLights) {
                    continue;
                }
                // Ambient light from every assigned light is summed into one global ambient color
                // instead of being set per light.
                if (light.HasAmbient) {
                    ambient.r += light.LightColor.r * light.AmbientIntensity;
                    ambient.g += light.LightColor.g * light.AmbientIntensity;
                    ambient.b += light.LightColor.b * light.AmbientIntensity;
                }

                if (light.HasPosition && light.HasDirection) {
                    // btm transforms the position. Its copy nt has entries [3,0], [3,1] and [3,2]
                    // zeroed and is used for the spot direction only.
                    Matrix4 btm = new Matrix4(light.WorldTransform.Matrix);
                    Matrix4 nt = new Matrix4(btm);
                    nt[3, 0] = 0;
                    nt[3, 1] = 0;
                    nt[3, 2] = 0;
                    Vector3 wpos = light.Position.Transformed(btm);
                    lightPositionBuffer[0] = (float)wpos.x;
                    lightPositionBuffer[1] = (float)wpos.y;
                    lightPositionBuffer[2] = (float)wpos.z;
                    // w = 1 makes this a positional light in OpenGL, and GL_SPOT_DIRECTION aims
                    // its cone.
                    lightPositionBuffer[3] = 1.0f;
                    Gl.glLightfv(Gl.GL_LIGHT0 + cnt, Gl.GL_POSITION, lightPositionBuffer);

                    Vector3 wdir = light.Direction.Transformed(nt);
                    wdir.Normalize();
                    lightDirectionBuffer[0] = (float)wdir.x;
                    lightDirectionBuffer[1] = (float)wdir.y;
                    lightDirectionBuffer[2] = (float)wdir.z;
                    lightDirectionBuffer[3] = 0.0f;
                    Gl.glLightfv(Gl.GL_LIGHT0 + cnt, Gl.GL_SPOT_DIRECTION, lightDirectionBuffer);
                }
                else if (light.HasDirection) {
                    Matrix4 nt = new Matrix4(light.WorldTransform.Matrix);
                    nt[3, 0] = 0;
                    nt[3, 1] = 0;
                    nt[3, 2] = 0;
                    // With w = 0, OpenGL treats GL_POSITION as a direction pointing toward the
                    // light. That is why the light's direction is negated before it is stored.
                    Vector3 wdir = light.Direction.Transformed(nt);
                    wdir.Normalize();
                    lightDirectionBuffer[0] = (float)-wdir.x;
                    lightDirectionBuffer[1] = (float)-wdir.y;
                    lightDirectionBuffer[2] = (float)-wdir.z;
                    lightDirectionBuffer[3] = 0.0f;
                    Gl.glLightfv(Gl.GL_LIGHT0 + cnt, Gl.GL_POSITION, lightDirectionBuffer);
                }
                else if (light.HasPosition) {
                    // A position-only light is a point light, and its spot cone is set to 180
                    // degrees below because it has no cone.
                    Matrix4 btm = new Matrix4(light.WorldTransform.Matrix);
                    Vector3 wpos = light.Position.Transformed(btm);
                    lightPositionBuffer[0] = (float)wpos.x;
                    lightPositionBuffer[1] = (float)wpos.y;
                    lightPositionBuffer[2] = (float)wpos.z;
                    lightPositionBuffer[3] = 1.0f;
                    Gl.glLightfv(Gl.GL_LIGHT0 + cnt, Gl.GL_POSITION, lightPositionBuffer);
                }
                else {
                    continue;
                }


                if (light.HasCone) {
                    // OpenGL's spot cutoff is a half-angle in degrees, so the cone angle is
                    // converted and halved; for example a cutoff angle of pi/2 becomes 45. The
                    // exponent is scaled onto OpenGL's 0 to 128 range, so 0.5 becomes 64.
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_SPOT_CUTOFF, (float)Util.RadiansToDegrees(light.CutoffAngle) / 2.0f);
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_SPOT_EXPONENT, (float)light.CutoffExponent * 128.0f);
                }
                else {
                    // A cutoff of 180 with exponent 0 is OpenGL's uniform, non-spot light.
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_SPOT_CUTOFF, 180f);
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_SPOT_EXPONENT, 0);
                }
                if (light.HasDistanceAttenuation) {
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_CONSTANT_ATTENUATION, (float)light.ConstantAttenuation);
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_LINEAR_ATTENUATION, (float)light.LinearAttenuation);
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_QUADRATIC_ATTENUATION, (float)light.QuadraticAttenuation);
                }
                else {
                    // Constant 1 with linear and quadratic 0 means no falloff with distance.
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_CONSTANT_ATTENUATION, 1.0f);
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_LINEAR_ATTENUATION, 0.0f);
                    Gl.glLightf(Gl.GL_LIGHT0 + cnt, Gl.GL_QUADRATIC_ATTENUATION, 0.0f);
                }

                // Per-light ambient is set to black because ambient contributions are applied
                // once, through the global light model, at the end.
                lightColorBuffer[0] = 0.0f;
                lightColorBuffer[1] = 0.0f;
                lightColorBuffer[2] = 0.0f;
                lightColorBuffer[3] = 1.0f;
                Gl.glLightfv(Gl.GL_LIGHT0 + cnt, Gl.GL_AMBIENT, lightColorBuffer);

                // Alpha stays 1.0 from the ambient setup. Diffuse and specular share color times
                // intensity; for example color (1, 0.5, 0) at intensity 0.8 gives (0.8, 0.4, 0).
                lightColorBuffer[0] = (float)(light.LightColor.r * light.Intensity);
                lightColorBuffer[1] = (float)(light.LightColor.g * light.Intensity);
                lightColorBuffer[2] = (float)(light.LightColor.b * light.Intensity);
                Gl.glLightfv(Gl.GL_LIGHT0 + cnt, Gl.GL_DIFFUSE, lightColorBuffer);
                Gl.glLightfv(Gl.GL_LIGHT0 + cnt, Gl.GL_SPECULAR, lightColorBuffer);
                Gl.glEnable(Gl.GL_LIGHT0 + cnt);

                cnt++;
            }
            // The summed ambient is passed through Color4.Normalize before it is handed to GL.
            ambient.Normalize();

            lightColorBuffer[0] = (float)ambient.r;
            lightColorBuffer[1] = (float)ambient.g;
            lightColorBuffer[2] = (float)ambient.b;
            lightColorBuffer[3] = 1.0f;

            Gl.glLightModelfv(Gl.GL_LIGHT_MODEL_AMBIENT, lightColorBuffer);
        }

        /// <summary>
        /// Applies blending, texturing and material colors for mat. A repeat call with the same
        /// material is skipped unless lcheck is true; lcheck always forces the full setup and also
        /// turns on the transparency path.
        /// </summary>
        private void ApplyMaterial(IMaterial mat, bool lcheck, Matrix4 cam) {
            if (currentMaterial == mat && !lcheck) {
                return;
            }
            // A fresh array per call holds the RGBA values passed to each glMaterialfv call below.
            float[] colorValues = new float[4];
            Color4 c;

            float basicOpacity = 1.0f;
            bool isTransparent = false;
            //check picture for alpha channel
            if (mat.HasTexture) {
                ITexture t = mat.BaseTexture;
                if (t != null) {
                    isTransparent = t.AlphaChannel;
                }
            }
            if (mat.HasTransparency || isTransparent || lcheck) {
                //if mesh has transparency then make it transparent
                basicOpacity = (float)mat.Transparency;

                if (lcheck) {
                    basicOpacity += 0.35f;
                }
                if (basicOpacity > 0.01f || isTransparent) {
                    Gl.glEnable(Gl.GL_BLEND);
                    Gl.glBlendFunc(Gl.GL_ONE_MINUS_SRC_ALPHA, Gl.GL_SRC_ALPHA);
                    // Blended surfaces stop writing depth, so they do not hide what is drawn after
                    // them.
                    Gl.glDepthMask(Gl.GL_FALSE);
                    // A texture with an alpha channel keeps blending on even when the material's
                    // value is at most 0.01; the value itself is then set to 1.0.
                    if (basicOpacity <= 0.01f && isTransparent) {
                        basicOpacity = 1.0f;
                    }
                }
                else {
                    basicOpacity = 1.0f;
                    Gl.glDisable(Gl.GL_BLEND);
                    Gl.glDepthMask(Gl.GL_TRUE);
                }
            }
            else {
                basicOpacity = 1.0f;
                Gl.glDisable(Gl.GL_BLEND);
                Gl.glDepthMask(Gl.GL_TRUE);
            }


            ITexture tex = null;

            // Textures are used only in the four textured modes. In every other case texturing and
            // texture generation are turned off and the texture matrix is reset to identity.
            if (mat.HasTexture || mat.ReflectionMap ) {
                if (DisplayMode == DisplayMode.GouraudTextured ||
                    DisplayMode == DisplayMode.FlatTextured ||
                    DisplayMode == DisplayMode.Inklined ||
                     DisplayMode == DisplayMode.FullFeatured ) {
                    // With an environment-map background, a reflection-mapped material uses the
                    // background image when one is set and falls back to its own base texture.
                    if (BackgroundMode == BackgroundMode.ImageEnvMap && mat.ReflectionMap) {
                        // use environment image for reflection maps
                        tex = BackgroundImage ?? mat.BaseTexture;
                    }
                    else {
                        tex = mat.BaseTexture;
                    }
                    if (tex != null) {
                        // A negative id from the texture cache means no GL texture is available;
                        // tex is then set to null so the color code below treats the material as
                        // untextured.
                        int glid = textureCache.TextureToGL(tex);
                        if (glid >= 0) {
                            Gl.glEnable(Gl.GL_TEXTURE_2D);
                            Gl.glBindTexture(Gl.GL_TEXTURE_2D, glid);
                        }
                        else {
                            tex = null;
                            Gl.glDisable(Gl.GL_TEXTURE_2D);
                        }
                    }
                    else {
                        Gl.glDisable(Gl.GL_TEXTURE_2D);
                    }
                    if (tex != null && mat.ReflectionMap) {
                        // setup reflection map
                        Gl.glTexGeni(Gl.GL_S, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_SPHERE_MAP);
                        Gl.glTexGeni(Gl.GL_T, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_SPHERE_MAP);
                        Gl.glEnable(Gl.GL_TEXTURE_GEN_S);
                        Gl.glEnable(Gl.GL_TEXTURE_GEN_T);
                        Gl.glMatrixMode(Gl.GL_TEXTURE);
                        Matrix4 m = new Matrix4();
                        m.InitIdentity();
                        m[1, 1] = -1.0;
                        matrixBuffer = m.AsArray;
                        Gl.glLoadMatrixd(matrixBuffer);
                        Gl.glMatrixMode(Gl.GL_MODELVIEW);
                    }
                    else {
                        Gl.glDisable(Gl.GL_TEXTURE_GEN_S);
                        Gl.glDisable(Gl.GL_TEXTURE_GEN_T);
                        // Generation is disabled but its mode is reset to eye-linear. The texture
                        // matrix is loaded from cam when one is given, and from identity
                        // otherwise.
                        Gl.glTexGeni(Gl.GL_S, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
                        Gl.glTexGeni(Gl.GL_T, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
                        Gl.glMatrixMode(Gl.GL_TEXTURE);
                        if (cam != null) {
                            matrixBuffer = cam.AsArray;
                            Gl.glLoadMatrixd(matrixBuffer);
                        }
                        else {
                            Gl.glLoadIdentity();
                        }
                        Gl.glMatrixMode(Gl.GL_MODELVIEW);
                    }
                }
                else {
                    Gl.glDisable(Gl.GL_TEXTURE_2D);
                    Gl.glDisable(Gl.GL_TEXTURE_GEN_S);
                    Gl.glDisable(Gl.GL_TEXTURE_GEN_T);
                    Gl.glTexGeni(Gl.GL_S, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
                    Gl.glTexGeni(Gl.GL_T, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
                    Gl.glMatrixMode(Gl.GL_TEXTURE);
                    Gl.glLoadIdentity();
                    Gl.glMatrixMode(Gl.GL_MODELVIEW);
                }
            }
            else {
                Gl.glDisable(Gl.GL_TEXTURE_2D);
                Gl.glDisable(Gl.GL_TEXTURE_GEN_S);
                Gl.glDisable(Gl.GL_TEXTURE_GEN_T);
                Gl.glTexGeni(Gl.GL_S, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
                Gl.glTexGeni(Gl.GL_T, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
                Gl.glMatrixMode(Gl.GL_TEXTURE);
                Gl.glLoadIdentity();
                Gl.glMatrixMode(Gl.GL_MODELVIEW);
            }

            // An unmodulated texture gets gray ambient and diffuse at DiffuseIntensity, so the
            // texture's own colors show without a tint from the base color.
            if (tex != null && !mat.TextureModulation) {
                colorValues[0] = (float)mat.DiffuseIntensity;
                colorValues[1] = (float)mat.DiffuseIntensity;
                colorValues[2] = (float)mat.DiffuseIntensity;
            }
            else {
                c = mat.BaseColor;
                colorValues[0] = (float)(c.r * mat.DiffuseIntensity);
                colorValues[1] = (float)(c.g * mat.DiffuseIntensity);
                colorValues[2] = (float)(c.b * mat.DiffuseIntensity);
            }
            colorValues[3] = basicOpacity;
            Gl.glMaterialfv(Gl.GL_FRONT_AND_BACK, Gl.GL_AMBIENT, colorValues);

            if (tex != null && !mat.TextureModulation) {
                colorValues[0] = (float)mat.DiffuseIntensity;
                colorValues[1] = (float)mat.DiffuseIntensity;
                colorValues[2] = (float)mat.DiffuseIntensity;
            }
            else if (tex != null && mat.TextureModulation) {
                c = mat.BaseColor;
                // A modulated texture blends between white and the base color by TextureMix, then
                // scales the result by DiffuseIntensity. For example red 0.2, mix 0.5 and
                // intensity 1 gives 0.2*0.5 + 0.5 = 0.6. The ambient set above still uses the
                // unblended base color.
                colorValues[0] = (float)((c.r * (1.0 * mat.TextureMix) + (1.0 - mat.TextureMix)) * mat.DiffuseIntensity);
                colorValues[1] = (float)((c.g * (1.0 * mat.TextureMix) + (1.0 - mat.TextureMix)) * mat.DiffuseIntensity);
                colorValues[2] = (float)((c.b * (1.0 * mat.TextureMix) + (1.0 - mat.TextureMix)) * mat.DiffuseIntensity);
            }
            else {
                c = mat.BaseColor;
                colorValues[0] = (float)(c.r * mat.DiffuseIntensity);
                colorValues[1] = (float)(c.g * mat.DiffuseIntensity);
                colorValues[2] = (float)(c.b * mat.DiffuseIntensity);
            }
            colorValues[3] = basicOpacity;
            Gl.glMaterialfv(Gl.GL_FRONT_AND_BACK, Gl.GL_DIFFUSE, colorValues);

            if (!mat.HasSpecular) {
                colorValues[0] = colorValues[1] = colorValues[2] = 0.0f;
                colorValues[3] = basicOpacity;
                Gl.glMaterialfv(Gl.GL_FRONT_AND_BACK, Gl.GL_SPECULAR, colorValues);
                // Shininess is scaled onto OpenGL's 0 to 128 range, and the single-color model
                // adds specular before texturing.
                Gl.glMaterialf(Gl.GL_FRONT_AND_BACK, Gl.GL_SHININESS, (float)mat.Shininess * 128.0f);
                Gl.glLightModeli(Gl.GL_LIGHT_MODEL_COLOR_CONTROL, Gl.GL_SINGLE_COLOR);
            }
            else {
                c = mat.SpecularColor;
                // Specular intensity is capped at 1.0, so a higher intensity does not brighten
                // highlights beyond the specular color.
                colorValues[0] = (float)(c.r * Math.Min(1.0, mat.SpecularIntensity));
                colorValues[1] = (float)(c.g * Math.Min(1.0, mat.SpecularIntensity));
                colorValues[2] = (float)(c.b * Math.Min(1.0, mat.SpecularIntensity));
                colorValues[3] = basicOpacity;
                Gl.glMaterialfv(Gl.GL_FRONT_AND_BACK, Gl.GL_SPECULAR, colorValues);
                Gl.glMaterialf(Gl.GL_FRONT_AND_BACK, Gl.GL_SHININESS, (float)mat.Shininess * 128.0f);
                // hack to get texture back if specularity is not 0
                if (tex != null) {
                    // Separate specular color makes OpenGL add the specular term after texturing,
                    // so the texture does not absorb the highlight.
                    Gl.glLightModeli(Gl.GL_LIGHT_MODEL_COLOR_CONTROL, Gl.GL_SEPARATE_SPECULAR_COLOR);
                }
                else {
                    Gl.glLightModeli(Gl.GL_LIGHT_MODEL_COLOR_CONTROL, Gl.GL_SINGLE_COLOR);
                }
            }
            if (!mat.HasEmissive) {
                colorValues[0] = colorValues[1] = colorValues[2] = 0.0f;
            }
            else {
                c = mat.EmissiveColor;
                colorValues[0] = (float)(c.r * mat.EmissiveIntensity);
                colorValues[1] = (float)(c.g * mat.EmissiveIntensity);
                colorValues[2] = (float)(c.b * mat.EmissiveIntensity);
            }
            colorValues[3] = basicOpacity;
            Gl.glMaterialfv(Gl.GL_FRONT_AND_BACK, Gl.GL_EMISSION, colorValues);

            // Two-sided materials turn off back-face culling so both sides of each face are drawn.
            if (mat.TwoSided) {
                Gl.glDisable(Gl.GL_CULL_FACE);
            }
            else {
                Gl.glEnable(Gl.GL_CULL_FACE);
            }
            // Caching the material lets the next call with the same material and lcheck false
            // return at once.
            currentMaterial = mat;
        }

        /// <summary>
        /// Nodes without a display list are ignored. The list is created on the first call, and
        /// adding the same node twice keeps both entries.
        /// </summary>
        private void AddTransparentNode(ISceneNode node) {
            if (node.DisplayList == null) {
                return;
            }
            if (selectedNodes == null) {
                selectedNodes = new SceneNodeList();
            }
            selectedNodes.Add(node);
        }

        /// <summary>
        /// Sorting is skipped for fewer than two nodes. Otherwise CameraDepthComparer orders the
        /// nodes by their depth relative to the camera.
        /// </summary>
        private void SortTransparentNodes(ICameraNode camera) {
            if (selectedNodes == null || selectedNodes.Count <= 1) {
                return;
            }
            selectedNodes.Sort(new CameraDepthComparer(camera));
        }
        #endregion
    }
}
