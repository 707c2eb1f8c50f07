/*
 * Renders the scene graph's display lists through GLSL programs in two phases, plus optional
 * overlays. RenderScene first draws an ambient-plus-emissive pass that writes depth. It then adds
 * one blended pass for each enabled light with a position or direction, limited to that depth and
 * optionally using shadow maps and normal maps. Each pass resolves an object's material through
 * the same override chain: selection, then transparent, highlighted, customized, and finally the
 * list's own material or the default. DrawNormals, DrawSnapPoints and RenderEdges draw with the
 * fixed-color program, and the RenderFlat/Textured helpers only fix RenderScene's flags. The
 * current program, bound textures and culling state are tracked in locals so that redundant GL
 * calls are skipped.
 */
#region namespaces

using System;

using Tao.OpenGl;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

#endregion

namespace App.Rendering
{
    internal partial class SceneGraphRenderer : SceneRenderer
    {
        #region methods

        /// <summary>
        /// Draws each display list's vertex normals as green segments and its face normals as red
        /// segments, in world space. If the caller has already activated the fixed-color program,
        /// passing programCurrent as true skips EnsureProgram and glUseProgram. After activation
        /// the flag is set to true, so later overlays drawn with the same flag also skip it.
        /// </summary>
        private void DrawNormals(Boolean drawVertexNormals, Boolean drawFaceNormals, ref Boolean programCurrent)
        {
            // When programCurrent is already true, the cached fixedColorProgram handle is used
            // only as the target of the uniform updates.
            int index = fixedColorProgram;
            if (!programCurrent)
            {
                index = EnsureProgram(ref fixedColorProgram, fixedColorVertexSource, fixedColorFragmentSource, ref fixedColorVertexShader, ref arrowListId);
                Gl.glUseProgram(index);
                programCurrent = true;
            }

            foreach (IDisplayList drawList in displayLists)
            {
                IBounds bounds = drawList.SceneNode.WorldBounds;
                // Segment length is one sixtieth of the world bounding-box diagonal, so normals
                // scale with the object. A box from (0,0,0) to (60,0,0) gives t = 1. A box whose
                // corners coincide gives t = 0 and zero-length segments.
                double t = bounds.BoxMax.GetDistanceTo(bounds.BoxMin) / 60.0;

                Matrix4 worldTransform = drawList.SceneNode.WorldTransform.Matrix;
                Matrix4 worldNormalTransform = new Matrix4(worldTransform);
                // Clearing the first three entries of row 3 drops the translation. The
                // inverse-transpose of the remaining linear part maps normals correctly under
                // non-uniform scaling, where worldTransform itself would tilt them.
                worldNormalTransform[3, 0] = 0.0; worldNormalTransform[3, 1] = 0.0; worldNormalTransform[3, 2] = 0.0;
                worldNormalTransform = worldNormalTransform.Inverse().Transposed();

                // These three vectors are passed to GetVertex, GetNormal and GetFaceNormal as the
                // targets to fill, and they are reused for every vertex and face of the list.
                Vector3 p = new Vector3();
                Vector3 n = new Vector3();
                Vector3 q = new Vector3();

                if (drawVertexNormals)
                {
                    SetUniform(index, "fixedColor", new Color4(0.0, 1.0, 0.0));
                    // Each vertex issues two glVertex3d calls, so GL_LINES pairs them into one
                    // segment running from the point along the scaled unit normal.
                    Gl.glBegin(Gl.GL_LINES);
                    for (int i = 0; i < drawList.VertexCount; i++)
                    {
                        drawList.GetVertex(i, p);
                        drawList.GetNormal(i, n);
                        p.Transform(worldTransform);
                        n.Transform(worldNormalTransform);
                        // The inverse-transpose generally changes a normal's length, so
                        // normalizing keeps every segment exactly t long.
                        n.Normalize();

                        Gl.glVertex3d(p.x, p.y, p.z);
                        Gl.glVertex3d(p.x + n.x * t, p.y + n.y * t, p.z + n.z * t);
                    }
                    Gl.glEnd();
                }

                if (drawFaceNormals)
                {
                    SetUniform(index, "fixedColor", new Color4(1.0, 0.0, 0.0));
                    Gl.glBegin(Gl.GL_LINES);
                    for (int i = 0; i < drawList.FaceCount; i++)
                    {
                        int v0 = 0, v1 = 0, v2 = 0;
                        // GetFace writes the face's three vertex indices through the ref
                        // arguments.
                        drawList.GetFace(i, ref v0, ref v1, ref v2);

                        drawList.GetVertex(v0, p);
                        drawList.GetVertex(v1, q);
                        // p accumulates v0 + v1, then v2 is added, and the sum is divided by 3 to
                        // give the face centroid. For example, (0,0,0), (3,0,0) and (0,3,0) give
                        // (1,1,0). Averaging in object space and then transforming gives the same
                        // point as transforming first, because the transform is affine.
                        p.Translate(q);
                        drawList.GetVertex(v2, q);
                        p.Translate(q);
                        p.x /= 3.0; p.y /= 3.0; p.z /= 3.0;
                        p.Transform(worldTransform);
                        drawList.GetFaceNormal(i, n);
                        n.Transform(worldNormalTransform);
                        n.Normalize();

                        Gl.glVertex3d(p.x, p.y, p.z);
                        Gl.glVertex3d(p.x + n.x * t, p.y + n.y * t, p.z + n.z * t);
                    }
                    Gl.glEnd();
                }
            }
        }

        /// <summary>
        /// Projects every snap point into the coordinates produced by vrc2npc and stores them in
        /// projectedSnapPoints. Each point is then drawn as a filled disc with identity modelview
        /// and projection, so the disc has a fixed pixel size. hilitedSnapIndex records which point
        /// equals HilitedSnapPoint and selects the highlight color. pointsMadeCurrent plays the
        /// same role as programCurrent in DrawNormals.
        /// </summary>
        private void DrawSnapPoints(ISceneGraph scene, ref Boolean pointsMadeCurrent)
        {
            Matrix4 vrc2npc = GetVrc2Npc();

            // The list is rebuilt on every call, so it holds only this frame's points. An index of
            // -1 means no point is highlighted unless a match is found below.
            projectedSnapPoints.Clear();
            hilitedSnapIndex = -1;
            int estimatedSize = 0;
            foreach (ISceneNode node in scene.ObjectsWithSnapPoints)
            {
                foreach (Vector3 sp in node.SnapPoints)
                {
                    // Points are compared with ==. If several points match, the last one wins,
                    // because the index is overwritten on each match.
                    if (sp == HilitedSnapPoint)
                    {
                        hilitedSnapIndex = estimatedSize;
                    }
                    // estimatedSize counts the points added so far, so when a match is recorded it
                    // equals that point's index in projectedSnapPoints.
                    estimatedSize++;
                    Vector3 p = new Vector3(sp);
                    // Each snap point goes from object coordinates to world coordinates to view
                    // reference coordinates. TransformPoint then applies vrc2npc, and its return
                    // value becomes the fourth component stored with p.
                    p.Transform(node.WorldTransform.Matrix);
                    p.Transform(GetWc2Vrc());

                    double radius = TransformPoint(p, vrc2npc);

                    Vector4 sphere = new Vector4(p.x, p.y, p.z, radius);
                    projectedSnapPoints.Add(sphere);
                }
            }

            // With no snap points nothing is drawn and no GL state, including the active program,
            // is touched.
            if (projectedSnapPoints.Count == 0)
            {
                return;
            }

            int index = fixedColorProgram;
            if (!pointsMadeCurrent)
            {
                index = EnsureProgram(ref fixedColorProgram, fixedColorVertexSource, fixedColorFragmentSource, ref fixedColorVertexShader, ref arrowListId);
                Gl.glUseProgram(index);
                pointsMadeCurrent = true;
            }

            // The starting color depends on whether point 0 is highlighted. In both colors alpha
            // is flipped to 1 - a, so a stored alpha of 0.2 is sent as 0.8.
            if (hilitedSnapIndex == 0)
            {
                Color4 invHiliteColor = new Color4(SnapPointHiliteColor);
                invHiliteColor.a = 1.0 - invHiliteColor.a;
                SetUniform(index, "fixedColor", invHiliteColor);
            }
            else
            {
                Color4 invSpColor = new Color4(SnapPointColor);
                invSpColor.a = 1.0 - invSpColor.a;
                SetUniform(index, "fixedColor", invSpColor);
            }

            // Both matrices are pushed and set to identity so the stored coordinates reach clip
            // space unchanged. They are popped in reverse order at the end.
            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            Gl.glPushMatrix();
            Gl.glLoadIdentity();

            Gl.glMatrixMode(Gl.GL_PROJECTION);
            Gl.glPushMatrix();
            Gl.glLoadIdentity();

            // Blending is enabled only when SnapPointTransparency exceeds 0.05. The same test
            // disables it after drawing, so the two thresholds must stay equal.
            if (SnapPointTransparency > 0.05)
            {
                Gl.glEnable(Gl.GL_BLEND);
                Gl.glBlendFunc(Gl.GL_SRC_ALPHA, Gl.GL_ONE_MINUS_SRC_ALPHA);
            }

            // The factors are in normalized units, where the viewport spans 2 units on each axis.
            // With Height 600, Width 800 and SnapPointRadius 10, factorY = 10/600 ≈ 0.0167 and
            // factorX = 10/800 = 0.0125. Both give 5 pixels on screen, so the disc is round with a
            // radius of SnapPointRadius/2 pixels.
            double factorY = 1.0 / Height * SnapPointRadius;
            double factorX = factorY * ((double)Height / (double)Width);

            int j = 0;
            Boolean hiliteStarted = false;

            foreach (Vector4 sphere in projectedSnapPoints)
            {
                // The color uniform changes when the highlighted index is reached. After that,
                // hiliteStarted stays true, so every later point sends the normal color again.
                if (j == hilitedSnapIndex)
                {
                    Color4 invHiliteColor = new Color4(SnapPointHiliteColor);
                    invHiliteColor.a = 1.0 - invHiliteColor.a;
                    SetUniform(index, "fixedColor", invHiliteColor);
                    hiliteStarted = true;
                }
                else if (hiliteStarted)
                {
                    Color4 invSpColor = new Color4(SnapPointColor);
                    invSpColor.a = 1.0 - invSpColor.a;
                    SetUniform(index, "fixedColor", invSpColor);
                }
                j++;

                // Vertices are passed with w = sphere.w, and GL divides by w. Scaling the offsets
                // by w makes (x + w·fx·cos)/w = x/w + fx·cos, so the disc's screen size does not
                // depend on w.
                double adaptedFactorX = sphere.w * factorX;
                double adaptedFactorY = sphere.w * factorY;

                Gl.glBegin(Gl.GL_TRIANGLE_FAN);
                // The centre vertex comes first, followed by numberOfEdges + 1 rim vertices. The
                // last rim vertex repeats angle 0 at 2π to close the fan.
                Gl.glVertex4d(sphere.x, sphere.y, sphere.z, sphere.w);

                // This is integer division, so SnapPointRadius 10 gives 5 rim segments, and 11
                // also gives 5.
                int numberOfEdges = SnapPointRadius / 2;

                for (int i = 0; i <= numberOfEdges; i++)
                {
                    double alpha = i * 2.0 * Math.PI / numberOfEdges;
                    double cx = Math.Cos(alpha);
                    double cy = Math.Sin(alpha);
                    Gl.glVertex4d(sphere.x + adaptedFactorX * cx, sphere.y + adaptedFactorY * cy, sphere.z, sphere.w);
                }
                Gl.glEnd();
            }

            // Matches the enable test above, so blending is turned off only if it was turned on.
            if (SnapPointTransparency > 0.05)
            {
                Gl.glDisable(Gl.GL_BLEND);
            }

            // Pops in the reverse order of the pushes and leaves MODELVIEW as the current matrix
            // mode.
            Gl.glMatrixMode(Gl.GL_PROJECTION);
            Gl.glPopMatrix();

            Gl.glMatrixMode(Gl.GL_MODELVIEW);
            Gl.glPopMatrix();
        }

        /// <summary>
        /// Phase one draws ambient and emissive colour with depth writes, skipping materials whose
        /// Transparency exceeds 0.02. Phase two adds one blended pass per light, with depth writes
        /// off and the depth test set to EQUAL. flat selects GL_FLAT and face-normal buffers;
        /// textured uses material base textures instead of WhiteTexture; normalMapped enables the
        /// normal-map path; shadows requests shadow maps. GL state is restored at the end.
        /// </summary>
        private void RenderScene(ISceneGraph scene, ICameraNode camera, Boolean flat, Boolean textured, Boolean normalMapped, Boolean shadows)
        {
            // Set culling
            Gl.glEnable(Gl.GL_CULL_FACE);
            // Culling starts on, and twoSided starts false to match; it tracks whether culling has
            // been disabled for a two-sided material.
            Gl.glCullFace(Gl.GL_BACK);

            // initialize lightning attributes
            Boolean twoSided = false;

            // don't use blending.
            Gl.glDisable(Gl.GL_BLEND);
            Gl.glBlendFunc(Gl.GL_ONE, Gl.GL_ONE);

            if (flat)
            {
                Gl.glShadeModel(Gl.GL_FLAT);
            }
            else
            {
                Gl.glShadeModel(Gl.GL_SMOOTH);
            }

            // texture remembers the ITexture last bound to unit 0, so consecutive materials
            // sharing a texture skip the rebind.
            ITexture texture = null;

            Color4 c = new Color4(0, 0, 0, 0);

            // Sums LightColor × AmbientIntensity over enabled, visible lights that have ambient.
            // Two lights with r = 1 at intensities 0.3 and 0.5 give r = 0.8 before Normalize. The
            // explicit cast throws on a non-null node that is not an ILightNode, while a null node
            // passes the null test and is skipped.
            foreach (ISceneNode o in scene.Lights)
            {
                ILightNode node = (ILightNode)o;

                if ((node != null) && node.Enabled && node.Visible && node.HasAmbient)
                {
                    c.r += node.LightColor.r * node.AmbientIntensity;
                    c.g += node.LightColor.g * node.AmbientIntensity;
                    c.b += node.LightColor.b * node.AmbientIntensity;
                }
            }

            // The summed colour goes through Color4.Normalize and is then used as lt_color for
            // every phase-one program.
            c.Normalize();

            // render all objects
            IMaterial material = null; // current material
            // currentProgram starts at -1 and material starts at null, so the first list always
            // activates a program and applies its material.
            int currentProgram = -1; // current program
            Color4 factorized_ambient = null; // ambient shade color, modulated by texture

            foreach (IDisplayList list in displayLists)
            {
                // Resolution order: the selection material when SelectionMethod is Material and
                // the node is selected, then transparent, highlighted and customized. The shared
                // SelectionMaterial receives the underlying material's TwoSided value first, so
                // culling follows the object.
                IMaterial drawMaterial = list.Material;

                if (drawMaterial == null)
                {
                    drawMaterial = SceneManager.DefaultMaterial;
                }

                if (SelectionMethod == SelectionMode.Material && list.SceneNode.IsSelected)
                {
                    SceneManager.SelectionMaterial.TwoSided = drawMaterial.TwoSided;
                    drawMaterial = SceneManager.SelectionMaterial;
                }
                else
                {
                    if (list.SceneNode.IsTransparent)
                    {
                        drawMaterial = SceneManager.TransparentMaterial;
                    }
                    else
                    {
                        if (list.SceneNode.IsHighlighted)
                        {
                            drawMaterial = SceneManager.HighlightMaterial;
                        }
                        else
                        {
                            if (list.SceneNode.IsCustomized)
                            {
                                drawMaterial = SceneManager.CustomMaterial;
                            }
                        }
                    }
                }

                // These materials get no ambient pass and are drawn only by the light passes
                // below.
                if (drawMaterial.Transparency > 0.02)
                {
                    continue;
                }

                // set material
                if (material != drawMaterial)
                {
                    // factorized materials
                    Color4 matColor = drawMaterial.BaseColor;
                    // A textured material without modulation uses backgroundColor as its base
                    // colour. A base colour of (1,0,0) with DiffuseIntensity 0.4 gives an ambient
                    // colour of (0.4,0,0).
                    if (drawMaterial.HasTexture && !drawMaterial.TextureModulation)
                    {
                        matColor = backgroundColor;
                    }
                    factorized_ambient = matColor * drawMaterial.DiffuseIntensity;

                    // two sided tasks
                    if (drawMaterial.TwoSided != twoSided)
                    {
                        // Two-sided materials turn culling off, and one-sided materials turn it
                        // back on. GL is called only when the tracked state changes.
                        if (drawMaterial.TwoSided)
                        {
                            Gl.glDisable(Gl.GL_CULL_FACE);
                        }
                        else
                        {
                            Gl.glEnable(Gl.GL_CULL_FACE);
                        }
                        twoSided = drawMaterial.TwoSided;
                    }

                    // diffuse texture tasks
                    ITexture maybe = drawMaterial.BaseTexture;

                    // WhiteTexture stands in when texturing is off or the material has no base
                    // texture, so the textured programs always sample a bound texture.
                    if (!textured || (maybe == null))
                    {
                        maybe = WhiteTexture;
                    }

                    if (maybe != texture)
                    {
                        int textureid = textureCache.TextureToGL(maybe);
                        // A negative id leaves the previous texture bound and the texture variable
                        // unchanged, so a later material retries the bind.
                        if (textureid >= 0)
                        {
                            Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                            Gl.glBindTexture(Gl.GL_TEXTURE_2D, textureid);
                            texture = maybe;
                        }
                    }

                    int idx = -1;

                    // The phase-one program depends only on whether the chosen texture has an
                    // alpha channel.
                    if (maybe.AlphaChannel)
                    {
                        idx = EnsureProgram(ref alphaTexturedProgram, texturedVertexSource, alphaTexturedFragmentSource, ref pickListId, ref alphaTexturedFragmentShader);
                    }
                    else
                    {
                        idx = EnsureProgram(ref dimensionBufferId, texturedVertexSource, texturedFragmentSource, ref pickListId, ref depthTextureId);
                    }

                    // tex and lt_color are the same for every list, so they are sent only when the
                    // program changes. The ambient and emissive colours below change per material.
                    if (idx != currentProgram)
                    {
                        Gl.glUseProgram(idx);
                        SetUniform(idx, "tex", 0);
                        SetUniform(idx, "lt_color", c);

                        currentProgram = idx;
                    }

                    SetUniform(idx, "ambient_color", factorized_ambient);
                    // The emissive colour is scaled by EmissiveIntensity before upload.
                    SetUniform(idx, "emissive_color", drawMaterial.EmissiveColor * drawMaterial.EmissiveIntensity);

                    material = drawMaterial;
                }

                // per-object tasks

                Gl.glMatrixMode(Gl.GL_TEXTURE);
                // Unit 0's texture matrix is replaced with the node's TextureTransform, and the
                // mode is then set back to MODELVIEW.
                Gl.glLoadIdentity();
                matrixBuffer = list.SceneNode.TextureTransform.Matrix.AsArray;
                Gl.glLoadMatrixd(matrixBuffer);

                Gl.glMatrixMode(Gl.GL_MODELVIEW);
                // Push, multiply and pop apply each object's world transform on top of the
                // caller's modelview without accumulating across lists.
                Gl.glPushMatrix();
                matrixBuffer = list.SceneNode.WorldTransform.Matrix.AsArray;
                Gl.glMultMatrixd(matrixBuffer);

                DrawQuad(list, flat);
                Gl.glPopMatrix();
            }

            // render scene lights
            Gl.glEnable(Gl.GL_BLEND);
            // ONE,ONE blending adds each light's result to the colour buffer. With depth writes
            // off and the depth test set to EQUAL, only fragments matching the depth stored in
            // phase one are lit.
            Gl.glBlendFunc(Gl.GL_ONE, Gl.GL_ONE);
            Gl.glDepthMask((sbyte)Gl.GL_FALSE);
            Gl.glDepthFunc(Gl.GL_EQUAL);

            // depthMaskEnabled tracks whether the depth test is currently LEQUAL for a transparent
            // material; false matches the EQUAL set just above.
            Boolean depthMaskEnabled = false;

            // per-object tasks
            texture = null;
            // Clearing texture forces the first phase-two material to rebind its texture. texture
            // and normalTexture persist across lights.
            ITexture normalTexture = null;
            Matrix4 wc2vrcInverse = null;
            if (shadows)
            {
                // The inverse maps view coordinates back to world coordinates for the shadow
                // texture matrix; it is computed only when shadows are requested.
                wc2vrcInverse = GetWc2Vrc().Inverse();
            }

            // accommodate all lights
            foreach (ISceneNode o in scene.Lights)
            {
                // The cast behaves as in the ambient loop: a non-ILightNode throws, and null is
                // skipped.
                ILightNode lightNode = (ILightNode)o;

                if ((lightNode != null) && lightNode.Enabled && lightNode.Visible)
                {
                    // Lights with neither a position nor a direction contribute only the ambient
                    // term in phase one.
                    if (!lightNode.HasPosition && !lightNode.HasDirection)
                    {
                        continue;
                    }

                    // light shader uniform variable indices
                    int diffuse_colorLocation = -1;
                    // Locations start at -1 for each light. GL silently ignores glUniform calls
                    // with location -1, so uniforms a program lacks are harmless.
                    int colorTextureLocation = -1;

                    int specularColorLocation = -1;
                    int shininessLocation = -1;
                    int transparencyLocation = -1;

                    int normalTextureLocation = -1;
                    int tangentLocation = -1;
                    int normalGainLocation = -1;

                    // material things

                    material = null;

                    Color4 diffuseColor = null;
                    Color4 specularColor = null;
                    double shininess = 0;
                    double normalGainFactor = 1;
                    ITexture normalMap = null;
                    double alpha = 1;
                    Boolean materialJustSwitched = false;

                    // shadow things

                    Boolean shadowMapped = false;
                    int shadowTexture = -1;
                    float shadowMapMaxDistance = -1;
                    // Resetting currentProgram makes the light uniforms go to the first program
                    // used for this light, even if that program was active for the previous light.
                    currentProgram = -1;

                    // A shadow map is used only when shadows are requested, the GL supports shadow
                    // mapping and the light casts shadows. A negative return from RenderShadowMap
                    // leaves shadowMapped false, and the unshadowed programs are used instead.
                    if (shadows && glProperties.CanDoShadowMapping && (lightNode.CastsShadows))
                    {
                        // Create shadow map

                        Matrix4 packingMatrix = null;
                        Matrix4 lightProjectionMatrix = null;

                        if ((shadowTexture = RenderShadowMap(lightNode, scene, ref packingMatrix, ref lightProjectionMatrix, ref shadowMapMaxDistance)) >= 0)
                        {
                            // Unit 2's texture matrix becomes
                            // [T·S·packing]·lightProjection·wc2vrcInverse, applied right to left
                            // to view-space points. The bracketed bias is used for directional and
                            // spot lights but not for point lights. The bias maps -1 to 0 and 1 to
                            // 1.
                            Gl.glActiveTextureARB(Gl.GL_TEXTURE2_ARB);
                            Gl.glMatrixMode(Gl.GL_TEXTURE);
                            Gl.glLoadIdentity();
                            if (!lightNode.HasPosition || lightNode.HasDirection)
                            {
                                Gl.glTranslated(0.5, 0.5, 0.5);
                                Gl.glScaled(0.5, 0.5, 0.5);
                                matrixBuffer = packingMatrix.AsArray;
                                Gl.glMultMatrixd(matrixBuffer);
                            }
                            matrixBuffer = lightProjectionMatrix.AsArray;
                            Gl.glMultMatrixd(matrixBuffer);
                            matrixBuffer = wc2vrcInverse.AsArray;
                            Gl.glMultMatrixd(matrixBuffer);
                            Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                            Gl.glMatrixMode(Gl.GL_MODELVIEW);
                            shadowMapped = true;
                            // Only the tracked culling flag is reset here. The next two-sided
                            // material then compares unequal and disables culling again.
                            twoSided = false; // force rebinding
                        }
                    }
                    // from now on use the properly shadow-mapped shading programs

                    Vector3 direction = null;
                    Vector3 position = null;
                    Color4 color = null;
                    double cutoffMin = 0.0;
                    double cutoffMax = 1.0;

                    // A spot light needs both values. The direction goes through world and view
                    // transforms, is normalized, and is then inverted.
                    if (lightNode.HasPosition && lightNode.HasDirection)
                    {
                        direction = new Vector3(lightNode.Direction);
                        direction.TransformDirection(lightNode.WorldTransform.Matrix);
                        direction.TransformDirection(GetWc2Vrc());
                        direction.Normalize();
                        direction.Invert();

                        position = lightNode.Position.Transformed(lightNode.WorldTransform.Matrix);
                        position.Transform(GetWc2Vrc());

                        // Math.Cos treats CutoffAngle as radians. With angle π/2 and exponent 0.5,
                        // a_max = cos(π/4) ≈ 0.707 and a_min = cos(π/8) ≈ 0.924.
                        cutoffMin = Math.Cos(lightNode.CutoffAngle * (1.0 - lightNode.CutoffExponent) / 2.0);
                        cutoffMax = Math.Cos(lightNode.CutoffAngle / 2.0);
                    }
                    else
                    {
                        // With only a direction the light is directional. Otherwise it is a point
                        // light, placed in view coordinates.
                        if (lightNode.HasDirection)
                        {
                            direction = new Vector3(lightNode.Direction);
                            direction.TransformDirection(lightNode.WorldTransform.Matrix);
                            direction.TransformDirection(GetWc2Vrc());
                            direction.Normalize();
                            direction.Invert();
                        }
                        else
                        {
                            position = new Vector3(lightNode.Position);
                            position.Transform(lightNode.WorldTransform.Matrix);
                            position.Transform(GetWc2Vrc());
                        }
                    }

                    // The light colour is scaled by Intensity, so (1, 0.5, 0) at intensity 2
                    // becomes (2, 1, 0).
                    color = new Color4(
                        lightNode.LightColor.r * lightNode.Intensity,
                        lightNode.LightColor.g * lightNode.Intensity,
                        lightNode.LightColor.b * lightNode.Intensity);

                    // per-object tasks
                    foreach (IDisplayList list in displayLists)
                    {
                        // This chain must stay identical to phase one, or the ambient and lit
                        // passes would use different materials for the same object.
                        IMaterial drawMaterial = list.Material;

                        if (drawMaterial == null)
                        {
                            drawMaterial = SceneManager.DefaultMaterial;
                        }

                        if (SelectionMethod == SelectionMode.Material && list.SceneNode.IsSelected)
                        {
                            SceneManager.SelectionMaterial.TwoSided = drawMaterial.TwoSided;
                            drawMaterial = SceneManager.SelectionMaterial;
                        }
                        else
                        {
                            if (list.SceneNode.IsTransparent)
                            {
                                drawMaterial = SceneManager.TransparentMaterial;
                            }
                            else
                            {
                                if (list.SceneNode.IsHighlighted)
                                {
                                    drawMaterial = SceneManager.HighlightMaterial;
                                }
                                else
                                {
                                    if (list.SceneNode.IsCustomized)
                                    {
                                        drawMaterial = SceneManager.CustomMaterial;
                                    }
                                }
                            }
                        }


                        if (material != drawMaterial)
                        {
                            // material settings

                            Color4 matColor = drawMaterial.BaseColor;
                            if (drawMaterial.HasTexture && !drawMaterial.TextureModulation)
                            {
                                matColor = backgroundColor;
                            }
                            // Shininess is scaled by 128, so 0.25 becomes 32. SpecularIntensity is
                            // capped at 1, so an intensity of 3 leaves SpecularColor unscaled.
                            diffuseColor = matColor * drawMaterial.DiffuseIntensity;
                            shininess = drawMaterial.Shininess * 128.0;
                            specularColor = drawMaterial.SpecularColor * Math.Min(1, drawMaterial.SpecularIntensity);

                            ITexture maybe = drawMaterial.BaseTexture;

                            if (!textured || (maybe == null))
                            {
                                maybe = WhiteTexture;
                            }

                            if (maybe != texture)
                            {
                                int textureid = textureCache.TextureToGL(maybe);
                                if (textureid >= 0)
                                {
                                    Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                                    Gl.glBindTexture(Gl.GL_TEXTURE_2D, textureid);
                                    texture = maybe;
                                }
                            }

                            // When normalMapped is false, normalMap stays null for the whole
                            // light, and the non-normal-mapped programs are chosen. A material's
                            // normal map is bound on unit 1, and unit 0 is made active again
                            // afterwards.
                            if (normalMapped)
                            {
                                normalMap = drawMaterial.NormalMap;
                                if ((normalMap != null) && (normalMap != normalTexture))
                                {
                                    Gl.glActiveTextureARB(Gl.GL_TEXTURE1_ARB);
                                    int texid = textureCache.NormalMapToGL(normalMap);
                                    if (texid >= 0)
                                    {
                                        Gl.glActiveTextureARB(Gl.GL_TEXTURE1_ARB);
                                        Gl.glBindTexture(Gl.GL_TEXTURE_2D, texid);
                                    }

                                    Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                                }

                                normalGainFactor = drawMaterial.NormalMapGain;
                                normalTexture = normalMap;
                            }
                            else
                            {
                                normalTexture = null;
                            }

                            // alpha becomes 1 - Transparency, so 0.3 gives 0.7. Transparent
                            // materials switch the depth test to LEQUAL, because EQUAL would
                            // reject any surface whose depth was not written in phase one.
                            Boolean transparency = drawMaterial.HasTransparency;

                            alpha = 1.0;

                            if (transparency)
                            {
                                alpha = 1.0 - drawMaterial.Transparency;
                            }

                            if (transparency != depthMaskEnabled)
                            {
                                if (transparency)
                                {
                                    Gl.glDepthFunc(Gl.GL_LEQUAL);
                                }
                                else
                                {
                                    Gl.glDepthFunc(Gl.GL_EQUAL);
                                }

                                depthMaskEnabled = transparency;
                            }

                            // The same Boolean is reused to hold the two-sided flag.
                            transparency = drawMaterial.TwoSided;

                            if (transparency != twoSided)
                            {
                                // two sided material?
                                if (transparency)
                                {
                                    Gl.glDisable(Gl.GL_CULL_FACE);
                                }
                                else
                                {
                                    Gl.glEnable(Gl.GL_CULL_FACE);
                                }

                                twoSided = transparency;
                            }

                            material = drawMaterial;
                            // Forces the material uniforms to be uploaded below.
                            materialJustSwitched = true;
                        }

                        // shader switching

                        int idx = -1;

                        // Both vectors present means a spot light, only a direction means a
                        // directional light, and otherwise it is a point light. shadowMapped and
                        // normalMap then pick one of the four variants.
                        if ((direction != null) && (position != null))
                        {
                            if (shadowMapped)
                            {
                                if (normalMap != null)
                                {
                                    idx = EnsureProgram(ref labelBufferId, shadowNormalSpotVertexSource, shadowNormalSpotFragmentSource, ref cursorListId, ref frontTextureId);
                                }
                                else
                                {
                                    idx = EnsureProgram(ref programHandle20, shadowSpotVertexSource, shadowSpotFragmentSource, ref axisListId, ref overlayTextureId);
                                }
                            }
                            else
                            {
                                if (normalMap != null)
                                {
                                    idx = EnsureProgram(ref measureBufferId, normalSpotVertexSource, fallbackShaderSource, ref gridListId, ref backTextureId);
                                }
                                else
                                {
                                    idx = EnsureProgram(ref pickBufferId, spotVertexSource, spotFragmentSource, ref dimensionListId, ref decalTextureId);
                                }
                            }
                        }
                        else if (direction != null)
                        {
                            if (shadowMapped)
                            {
                                if (normalMap != null)
                                {
                                    idx = EnsureProgram(ref programHandle13, shadowNormalDirectionalVertexSource, shadowNormalDirectionalFragmentSource, ref selectionListId, ref emissiveTextureId);
                                }
                                else
                                {
                                    idx = EnsureProgram(ref auxTextureId, shadowDirectionalVertexSource, shadowDirectionalFragmentSource, ref measureListId, ref ambientTextureId);
                                }
                            }
                            else
                            {
                                if (normalMap != null)
                                {
                                    idx = EnsureProgram(ref lightMapId, normalDirectionalVertexSource, normalDirectionalFragmentSource, ref normalDirectionalVertexShader, ref lastTextureHandle);
                                }
                                else
                                {
                                    idx = EnsureProgram(ref directionalProgram, directionalVertexSource, directionalFragmentSource, ref directionalVertexShader, ref directionalFragmentShader);
                                }
                            }
                        }
                        else
                        {
                            if (shadowMapped)
                            {
                                if (normalMap != null)
                                {
                                    idx = EnsureProgram(ref indexBufferId, shadowNormalPointVertexSource, shadowNormalPointFragmentSource, ref labelListId, ref lightmapTextureId);
                                }
                                else
                                {
                                    idx = EnsureProgram(ref programHandle16, shadowPointVertexSource, shadowPointFragmentSource, ref edgeListId, ref reflectTextureId);
                                }
                            }
                            else
                            {
                                if (normalMap != null)
                                {
                                    idx = EnsureProgram(ref normalBufferId, normalPointVertexSource, normalPointFragmentSource, ref normalPointVertexShader, ref normalPointFragmentShader);
                                }
                                else
                                {
                                    idx = EnsureProgram(ref pointProgram, pointVertexSource, pointFragmentSource, ref pointVertexShader, ref bumpTextureId);
                                }
                            }
                        }

                        // Light uniforms are sent only when the program changes. Switching between
                        // normal-mapped and plain programs within one light therefore re-sends
                        // them.
                        if (idx != currentProgram)
                        {
                            Gl.glUseProgram(idx);

                            if ((direction != null) && (position != null)) // spot light shading switching
                            {
                                SetUniform(idx, "beam_dir", direction);
                                SetUniform(idx, "lt_pos", position);

                                SetUniform(idx, "c_att", lightNode.ConstantAttenuation);
                                SetUniform(idx, "l_att", lightNode.LinearAttenuation);
                                SetUniform(idx, "q_att", lightNode.QuadraticAttenuation);

                                SetUniform(idx, "a_min", cutoffMin);
                                SetUniform(idx, "a_max", cutoffMax);

                                // The shadow map uses unit 2 when a normal map occupies unit 1,
                                // and unit 1 otherwise. pcfBias is half a texel: a shadowMapSize
                                // of 1024 gives about 0.00049.
                                if (shadowMapped)
                                {
                                    if (normalMap != null)
                                    {
                                        Gl.glActiveTextureARB(Gl.GL_TEXTURE2_ARB);
                                        Gl.glBindTexture(Gl.GL_TEXTURE_2D, shadowTexture);

                                        SetUniform(idx, "shadowMap", 2);
                                    }
                                    else
                                    {
                                        Gl.glActiveTextureARB(Gl.GL_TEXTURE1_ARB);
                                        Gl.glBindTexture(Gl.GL_TEXTURE_2D, shadowTexture);

                                        SetUniform(idx, "shadowMap", 1);
                                    }
                                    Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                                    SetUniform(idx, "pcfBias", 0.5 / shadowMapSize);
                                }
                            }
                            else if (direction != null) // directional light shading switching
                            {
                                SetUniform(idx, "lt_dir", direction);

                                if (shadowMapped)
                                {
                                    if (normalMap != null)
                                    {
                                        Gl.glActiveTextureARB(Gl.GL_TEXTURE2_ARB);
                                        Gl.glBindTexture(Gl.GL_TEXTURE_2D, shadowTexture);

                                        SetUniform(idx, "shadowMap", 2);
                                    }
                                    else
                                    {
                                        Gl.glActiveTextureARB(Gl.GL_TEXTURE1_ARB);
                                        Gl.glBindTexture(Gl.GL_TEXTURE_2D, shadowTexture);

                                        SetUniform(idx, "shadowMap", 1);
                                    }
                                    Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                                    SetUniform(idx, "pcfBias", 0.5 / shadowMapSize);
                                }
                            }
                            else // point light shading switching
                            {
                                SetUniform(idx, "lt_pos", position);

                                SetUniform(idx, "c_att", lightNode.ConstantAttenuation);
                                SetUniform(idx, "l_att", lightNode.LinearAttenuation);
                                SetUniform(idx, "q_att", lightNode.QuadraticAttenuation);

                                if (shadowMapped)
                                {
                                    // Point-light shadows use a cube map, and zFar receives the
                                    // distance reported by RenderShadowMap.
                                    Gl.glEnable(Gl.GL_TEXTURE_CUBE_MAP);
                                    if (normalMap != null)
                                    {
                                        Gl.glActiveTextureARB(Gl.GL_TEXTURE2_ARB);
                                        Gl.glBindTexture(Gl.GL_TEXTURE_CUBE_MAP, shadowTexture);

                                        SetUniform(idx, "shadowMap", 2);
                                    }
                                    else
                                    {
                                        Gl.glActiveTextureARB(Gl.GL_TEXTURE1_ARB);
                                        Gl.glBindTexture(Gl.GL_TEXTURE_CUBE_MAP, shadowTexture);

                                        SetUniform(idx, "shadowMap", 1);
                                    }
                                    Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                                    SetUniform(idx, "zFar", shadowMapMaxDistance);
                                }
                            }

                            SetUniform(idx, "lt_color", color);

                            // Locations are fetched once per program switch and reused for later
                            // materials. Setting materialJustSwitched ensures the new program
                            // receives the material uniforms even when the material is unchanged.
                            diffuse_colorLocation = Gl.glGetUniformLocation(idx, "diffuse_color");
                            colorTextureLocation = Gl.glGetUniformLocation(idx, "colorTexture");

                            specularColorLocation = Gl.glGetUniformLocation(idx, "specular_color");
                            shininessLocation = Gl.glGetUniformLocation(idx, "shininess");
                            transparencyLocation = Gl.glGetUniformLocation(idx, "transparency");

                            if (normalMap != null)
                            {
                                normalTextureLocation = Gl.glGetUniformLocation(idx, "normalTexture");
                                tangentLocation = Gl.glGetAttribLocation(idx, "tangent");
                                normalGainLocation = Gl.glGetUniformLocation(idx, "normalGain");
                            }

                            currentProgram = idx;
                            materialJustSwitched = true;
                        }

                        if (materialJustSwitched)
                        {
                            // The colour texture is sampled from unit 0, and the normal map below
                            // from unit 1.
                            Gl.glUniform3f(diffuse_colorLocation, (float)diffuseColor.r, (float)diffuseColor.g, (float)diffuseColor.b);
                            Gl.glUniform1i(colorTextureLocation, 0);
                            Gl.glUniform3f(specularColorLocation, (float)specularColor.r, (float)specularColor.g, (float)specularColor.b);
                            Gl.glUniform1f(shininessLocation, (float)shininess);
                            Gl.glUniform1f(transparencyLocation, (float)alpha);

                            if (normalMap != null)
                            {
                                Gl.glUniform1i(normalTextureLocation, 1);
                                Gl.glUniform1f(normalGainLocation, (float)normalGainFactor);
                            }

                            materialJustSwitched = false;
                        }

                        // Unit 0 is the active texture unit here, so this sets the per-object
                        // texture transform for the colour texture.
                        Gl.glMatrixMode(Gl.GL_TEXTURE);
                        matrixBuffer = list.SceneNode.TextureTransform.Matrix.AsArray;
                        Gl.glLoadMatrixd(matrixBuffer);

                        Gl.glMatrixMode(Gl.GL_MODELVIEW);
                        Gl.glPushMatrix();
                        matrixBuffer = list.SceneNode.WorldTransform.Matrix.AsArray;
                        Gl.glMultMatrixd(matrixBuffer);

                        // The normal-mapped path draws FaceCount × 3 non-indexed vertices from
                        // buffers made by TryCreateBuffers. When flat is set, face normals replace
                        // vertex normals. If the buffers cannot be created, the object is not
                        // drawn in this light pass.
                        if (normalMapped && normalMap != null)
                        {
                            int vertexBuffer, normalBuffer, textureCoordBuffer, faceNormalBuffer;

                            if (TryCreateBuffers(list, out vertexBuffer, out normalBuffer, out textureCoordBuffer, out faceNormalBuffer))
                            {
                                Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, vertexBuffer);
                                Gl.glVertexPointer(3, Gl.GL_FLOAT, 0, (object)null);
                                Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, textureCoordBuffer);
                                Gl.glTexCoordPointer(2, Gl.GL_FLOAT, 0, (object)null);
                                Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, flat ? faceNormalBuffer : normalBuffer);
                                Gl.glNormalPointer(Gl.GL_FLOAT, 0, (object)null);
                                float[] tangents = GetTangents(list);

                                if (tangents != null)
                                {
                                    Gl.glEnableVertexAttribArray(tangentLocation);
                                    // With ARRAY_BUFFER unbound, GL reads the tangent pointer from
                                    // client memory rather than from a buffer object.
                                    Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, 0);
                                    Gl.glVertexAttribPointer(tangentLocation, 3, Gl.GL_FLOAT, Gl.GL_FALSE, 0, tangents);
                                }

                                Gl.glDrawArrays(Gl.GL_TRIANGLES, 0, list.FaceCount * 3);

                                if (tangents != null)
                                {
                                    Gl.glDisableVertexAttribArray(tangentLocation);
                                }
                            }
                        }
                        else
                        {
                            DrawQuad(list, flat);
                        }

                        if (list.SceneNode.HasGhost)
                        {
                            // The inverse world matrix with its translation cleared turns the
                            // world-space GhostOffset into an object-space offset. The ghost is
                            // then drawn shifted by its negation, using whatever arrays are
                            // currently bound.
                            Matrix4 matrix = new Matrix4(list.SceneNode.WorldTransform.InverseMatrix);
                            matrix[3, 0] = matrix[3, 1] = matrix[3, 2] = 0;
                            Vector3 ghostOffset = list.SceneNode.GhostOffset.Transformed(matrix);

                            Gl.glTranslated(-ghostOffset.x, -ghostOffset.y, -ghostOffset.z);
                            // The ghost copy is drawn at half the material's opacity; the
                            // transparency uniform is set back to the full value afterwards.
                            SetUniform(idx, "transparency", alpha * 0.5);
                            Gl.glDrawArrays(Gl.GL_TRIANGLES, 0, list.FaceCount * 3);
                            SetUniform(idx, "transparency", alpha);
                        }
                        Gl.glPopMatrix();
                    }

                    // After each shadowed light, cube mapping is disabled and unit 2 is unbound
                    // before unit 0 is made active again.
                    if (shadowMapped)
                    {
                        Gl.glDisable(Gl.GL_TEXTURE_CUBE_MAP);
                        Gl.glActiveTextureARB(Gl.GL_TEXTURE2_ARB);
                        Gl.glBindTexture(Gl.GL_TEXTURE_2D, 0);
                        Gl.glActiveTextureARB(Gl.GL_TEXTURE0_ARB);
                    }
                }
            }

            // restore scene state
            Gl.glDepthFunc(Gl.GL_LEQUAL);
            Gl.glDepthMask((sbyte)Gl.GL_TRUE);

            // reset gl settings
            Gl.glEnable(Gl.GL_CULL_FACE);
            Gl.glCullFace(Gl.GL_BACK);

            Gl.glDisable(Gl.GL_BLEND);

            // Program 0 returns to fixed-function rendering, and smooth shading is restored if
            // flat shading was used.
            Gl.glUseProgram(0);

            if (flat)
            {
                Gl.glShadeModel(Gl.GL_SMOOTH);
            }
        }

        /// <summary>
        /// Draws visible edges as a hidden-line overlay. The first pass writes only depth, with a
        /// polygon offset pushing filled faces back. The second pass draws every object as
        /// smoothed, blended lines, so edges behind surfaces fail the depth test while an object's
        /// own edges are not hidden by its faces.
        /// </summary>
        private void RenderEdges()
        {
            int index = EnsureProgram(ref fixedColorProgram, fixedColorVertexSource, fixedColorFragmentSource, ref fixedColorVertexShader, ref arrowListId);
            Gl.glUseProgram(index);

            // Polygon offset tasks
            Gl.glDisable(Gl.GL_TEXTURE_2D);
            Gl.glEnable(Gl.GL_POLYGON_OFFSET_FILL);
            // Polygon offset with factor 5 and units 0.1 moves filled polygons' depth farther
            // away.
            Gl.glPolygonOffset(5.0f, 0.1f);

            // Draw polygons only to z buffer first...
            Gl.glPolygonMode(Gl.GL_FRONT_AND_BACK, Gl.GL_FILL);
            // The colour mask is off, so the first pass fills only the depth buffer.
            Gl.glColorMask((sbyte)Gl.GL_FALSE, (sbyte)Gl.GL_FALSE, (sbyte)Gl.GL_FALSE, (sbyte)Gl.GL_FALSE);
            Gl.glDepthMask((sbyte)Gl.GL_TRUE);

            foreach (IDisplayList list in displayLists)
            {
                Gl.glMatrixMode(Gl.GL_MODELVIEW);
                Gl.glPushMatrix();
                Gl.glMultMatrixd(list.SceneNode.WorldTransform.Matrix.AsArray);
                DrawQuad(list, true);
                Gl.glPopMatrix();
            }

            // ... and then draw the edges of all objects
            Gl.glColorMask((sbyte)Gl.GL_TRUE, (sbyte)Gl.GL_TRUE, (sbyte)Gl.GL_TRUE, (sbyte)Gl.GL_TRUE);
            Gl.glPolygonMode(Gl.GL_FRONT_AND_BACK, Gl.GL_LINE);
            Gl.glDisable(Gl.GL_POLYGON_OFFSET_FILL);

            Gl.glEnable(Gl.GL_LINE_SMOOTH);
            Gl.glEnable(Gl.GL_BLEND);
            Gl.glBlendFunc(Gl.GL_SRC_ALPHA, Gl.GL_ONE_MINUS_SRC_ALPHA);

            foreach (IDisplayList list in displayLists)
            {
                Gl.glMatrixMode(Gl.GL_MODELVIEW);
                Gl.glPushMatrix();
                Gl.glMultMatrixd(list.SceneNode.WorldTransform.Matrix.AsArray);

                // material
                IMaterial drawMaterial = list.Material;

                if (drawMaterial == null)
                {
                    drawMaterial = SceneManager.DefaultMaterial;
                }

                if (SelectionMethod == SelectionMode.Material && list.SceneNode.IsSelected)
                {
                    SceneManager.SelectionMaterial.TwoSided = drawMaterial.TwoSided;
                    drawMaterial = SceneManager.SelectionMaterial;
                }
                else
                {
                    if (list.SceneNode.IsTransparent)
                    {
                        drawMaterial = SceneManager.TransparentMaterial;
                    }
                    else
                    {
                        if (list.SceneNode.IsHighlighted)
                        {
                            drawMaterial = SceneManager.HighlightMaterial;
                        }
                        else
                        {
                            if (list.SceneNode.IsCustomized)
                            {
                                drawMaterial = SceneManager.CustomMaterial;
                            }
                        }
                    }
                }

                // Materials without a colour draw edges as (1,1,1,0). When FixedLines is set,
                // every object uses FixedLineColor instead.
                Color4 matColor = drawMaterial.BaseColor;
                if (!drawMaterial.HasColor)
                {
                    matColor.Set(1, 1, 1, 0);
                }
                if (FixedLines)
                {
                    matColor = FixedLineColor;
                }
                SetUniform(index, "fixedColor", matColor);

                DrawQuad(list, true);
                Gl.glPopMatrix();
            }

            // Restores fill mode and turns blending and line smoothing back off.
            Gl.glPolygonMode(Gl.GL_FRONT_AND_BACK, Gl.GL_FILL);
            Gl.glDisable(Gl.GL_BLEND);
            Gl.glDisable(Gl.GL_LINE_SMOOTH);
        }

        /// <summary>
        /// Flat shading with no textures, normal maps or shadows.
        /// </summary>
        private void RenderFlat(ISceneGraph scene, ICameraNode camera)
        {
            RenderScene(scene, camera, true, false, false, false);
        }

        private void RenderFlatTextured(ISceneGraph scene, ICameraNode camera)
        {
            // Flat shading with base textures, but no normal maps or shadows.
            RenderScene(scene, camera, true, true, false, false);
        }

        private void RenderSmoothTextured(ISceneGraph scene, ICameraNode camera)
        {
            // Smooth shading with base textures, but no normal maps or shadows.
            RenderScene(scene, camera, false, true, false, false);
        }
        #endregion
    }
}
