/*
 * Renders per-light shadow maps into framebuffer-attached textures, and draws measurement markers,
 * distance labels and coloured 3D lines as overlays. RenderShadowMap looks up a cached entry for
 * the light node and creates and configures a depth or cube-map texture on first use. It
 * re-renders only when the entry is flagged or the light's position or direction has changed, and
 * it returns the light's view, projection and far plane through ref parameters. DrawMeasures and
 * DrawLines share the fixed-colour program through the isShaderInUse flag, so the program is
 * created and bound only once across calls. RenderShadowMap and DrawMeasures push and pop the
 * matrices they change.
 */
namespace App.Rendering {
	using System;
	using System.Drawing;
	using System.Drawing.Imaging;
	using Torvolio.CyMath;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Collections;
	using Torvolio.CyVisu.Public;

	using Tao.OpenGl;
	using static Tao.OpenGl.Gl;

	internal partial class SceneGraphRenderer : SceneRenderer {
		/// <summary>
		/// Returns the GL texture id holding this light's shadow map, or -1 when shadow mapping is
		/// unavailable, the scene has no extent, or rendering throws. The light type comes from
		/// HasPosition and HasDirection: position only means a point light rendered into six cube
		/// faces, direction only means an orthographic directional light, and both means a
		/// perspective spot light. LightView and LightProjection are written on a cache hit or by
		/// the branch that renders. LightZfar is written only on a cache hit or by the point-light
		/// branch.
		/// </summary>
		private int RenderShadowMap(ILightNode node, ISceneGraph sg, ref Matrix4 LightProjection, ref Matrix4 LightView, ref float LightZfar)
		{
			int depthmap = -1;

			// Check for cached ShadowMap.
			ShadowMapEntry sm = shadowMapCache.FindShadowMap(node);

			if (sm != null) {
				// Check if we need to re-render this ShadowMap.
				if (!sm.needsUpdate) {
					// Staleness is judged from the node's own Position and Direction, before its
					// world transform is applied. They are compared with NearEqual against the
					// copies saved in the finally block after the last render.
					if (node.HasPosition && !node.Position.NearEqual(sm.position)) {
						sm.needsUpdate = true;
					}

					if (node.HasDirection && !node.Direction.NearEqual(sm.direction)) {
						sm.needsUpdate = true;
					}
				}

				// Otherwise, use static ShadowMap.
				if (!sm.needsUpdate) {
					// A cache hit returns the stored matrices and texture without issuing any GL
					// calls.
					LightProjection = sm.lightProjection;
					LightView = sm.lightView;
					LightZfar = (float) sm.lightFarPlane;
					return sm.id;
				}

				// A stale entry keeps its existing texture, and only its contents are re-rendered
				// below.
				depthmap = sm.id;
			} else {
				// Create new depth texture object.
				int[] id = new int[1];
				Gl.glGenTextures(1, id);
				depthmap = id[0];

				// Configure depth texture object based on light type.
				if (node.HasPosition && !node.HasDirection) { // Point Light Source
					// Configure depth texture object to support depth cube maps.
					Gl.glBindTexture(GL_TEXTURE_CUBE_MAP, depthmap);

					// The six face targets are consecutive enum values starting at POSITIVE_X, so
					// POSITIVE_X + i visits every face. Each face gets colour storage in
					// FBOColorMode with no initial data.
					for (int i = 0; i < 6; ++i) {
						Gl.glTexImage2D(
							GL_TEXTURE_CUBE_MAP_POSITIVE_X + i,
							0,
							this.glProperties.FBOColorMode,
							this.shadowMapSize,
							this.shadowMapSize,
							0,
							GL_RGBA,
							GL_UNSIGNED_BYTE,
							System.IntPtr.Zero);
					}

					Gl.glTexParameteri(GL_TEXTURE_CUBE_MAP, GL_TEXTURE_MIN_FILTER, GL_LINEAR);
					Gl.glTexParameterf(GL_TEXTURE_CUBE_MAP, GL_TEXTURE_MAG_FILTER, GL_LINEAR);
					Gl.glTexParameteri(GL_TEXTURE_CUBE_MAP, GL_TEXTURE_WRAP_S, GL_CLAMP_TO_EDGE);
					Gl.glTexParameteri(GL_TEXTURE_CUBE_MAP, GL_TEXTURE_WRAP_T, GL_CLAMP_TO_EDGE);

					// Rendering into the cube faces needs a depth attachment. A single 2D depth
					// texture of shadowMapSize is created on the first point light and reused by
					// every later one through backgroundTextureId.
					if (backgroundTextureId < 0) {
						Gl.glGenTextures(1, id);
						backgroundTextureId = id[0];
						// Buffer used to calculate depth.
						Gl.glBindTexture(GL_TEXTURE_2D, backgroundTextureId);

						Gl.glTexImage2D(
							GL_TEXTURE_2D,
							0,
							this.glProperties.FBODepthMode,
							this.shadowMapSize,
							this.shadowMapSize,
							0,
							GL_DEPTH_COMPONENT,
							GL_UNSIGNED_BYTE,
							System.IntPtr.Zero);

						Gl.glTexParameteri(GL_TEXTURE_2D, GL_DEPTH_TEXTURE_MODE, GL_INTENSITY);
						Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_MIN_FILTER, GL_LINEAR);
						Gl.glTexParameterf(GL_TEXTURE_2D, GL_TEXTURE_MAG_FILTER, GL_LINEAR);
						Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_WRAP_S, GL_CLAMP_TO_EDGE);
						Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_WRAP_T, GL_CLAMP_TO_EDGE);
					}
				} else { // Spot Light
					// Configure depth texture object.
					Gl.glBindTexture(GL_TEXTURE_2D, depthmap);

					// Spot and directional lights store depth directly in a 2D depth texture of
					// shadowMapSize squared.
					Gl.glTexImage2D(
						GL_TEXTURE_2D,
						0,
						this.glProperties.FBODepthMode,
						this.shadowMapSize,
						this.shadowMapSize,
						0,
						GL_DEPTH_COMPONENT,
						GL_UNSIGNED_BYTE,
						System.IntPtr.Zero);

					Gl.glTexParameteri(GL_TEXTURE_2D, GL_DEPTH_TEXTURE_MODE, GL_INTENSITY);
					Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_MIN_FILTER, GL_LINEAR);
					Gl.glTexParameterf(GL_TEXTURE_2D, GL_TEXTURE_MAG_FILTER, GL_LINEAR);
					Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_WRAP_S, GL_CLAMP_TO_EDGE);
					Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_WRAP_T, GL_CLAMP_TO_EDGE);

					// Configure to detect shadows.
					Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_COMPARE_MODE, GL_COMPARE_R_TO_TEXTURE);
					// With compare mode on, sampling returns the LEQUAL comparison of the
					// reference depth against the stored depth, rather than the raw depth value.
					Gl.glTexParameteri(GL_TEXTURE_2D, GL_TEXTURE_COMPARE_FUNC, GL_LEQUAL);
				}

				// Add to known ShadowMaps.
				sm = new ShadowMapEntry();
				// The entry is registered under the node's GUID before any rendering, so a failed
				// or empty render still leaves a cache entry for the finally block to update.
				sm.id = depthmap;
				sm.lastFrame = this.shadowMapCache.CurrentFrame;
				shadowMapCache.Add(node.GUID, sm);

				// Done creating/configuring depth texture object.
				Gl.glBindTexture(GL_TEXTURE_2D, 0);
				// Both targets are unbound, because the code above may have bound either one.
				Gl.glBindTexture(GL_TEXTURE_CUBE_MAP, 0);
			}

			// Check that we can do shadow mapping.
			if (fboDepthBuffer < 0) {
				// The framebuffer is created lazily on the first shadow map. If shadow mapping
				// turns out to be unsupported, the method returns before the try block, so the
				// finally block's state restore and cache update do not run.
				CreateFramebuffer();

				if (!this.glProperties.CanDoShadowMapping) {
					return -1;
				}
			}


			// *********** Generate ShadowMap Texture ************
			bool sceneIsEmpty = false;
			try {
				Gl.glBindTexture(GL_TEXTURE_2D, 0);
				Gl.glBindTexture(GL_TEXTURE_CUBE_MAP, 0);

				// Configure off-screen buffer and shader
				Gl.glBindFramebufferEXT(GL_FRAMEBUFFER_EXT, fboDepthBuffer);
				// Depth writes and the LEQUAL test are enabled here; the finally block turns
				// writes back off and sets the EQUAL test.
				Gl.glDepthMask(GL_TRUE);
				Gl.glDepthFunc(GL_LEQUAL);
				Gl.glEnable(GL_DEPTH_TEST);
				Gl.glDisable(GL_BLEND);
				Gl.glDisable(GL_CULL_FACE);
				Gl.glCullFace(GL_FRONT); // Cull front faces to prevent peter-panning.

				// The viewport is saved here and restored by glPopAttrib in finally, which runs on
				// every exit from the try block.
				Gl.glPushAttrib(GL_VIEWPORT_BIT);
				Gl.glViewport(0, 0, this.shadowMapSize, this.shadowMapSize);

				Gl.glClearDepth(1.0);
				Gl.glClearColor(0, 0, 0, 0);

				// Set polygon offset parameters - needed for shadow mapping.
				Gl.glPolygonOffset(2.0F, 2.0F);
				Gl.glEnable(Gl.GL_POLYGON_OFFSET_FILL);

				#region Calculate ShadowMap
				double radius = sg.WorldBounds.SphereRadius;
				Torvolio.CyMath.Vector3 center = sg.WorldBounds.SphereCenter;

				// An empty scene returns -1. The finally block still stores the entry with
				// needsUpdate true, so the next call tries again instead of reusing an empty map.
				if (radius < 1e-8) { // Scene is empty.
					sceneIsEmpty = true;
					return -1;
				}

				// The depth-only passes draw to no colour buffer; the point-light branch
				// re-enables colour attachment 0 because its cube faces store colour.
				Gl.glDrawBuffer(Gl.GL_NONE);
				Gl.glReadBuffer(Gl.GL_NONE);

				if (!node.HasDirection && node.HasPosition) { // LIGHT IS A POINT LIGHT SOURCE.
					// Compute world position of node.
					Vector3 pos = node.Position.Transformed(node.WorldTransform.Matrix);
					// From a light inside the bounding sphere, any object lies within one
					// diameter, so zFar is set just past 2 × radius. For example, radius 10 gives
					// zFar 20.01.
					double zFar = radius * 2.001;
					double zNear = 0.001;

					LightZfar = (float) zFar;
					// For point lights the view is only a translation by the negated world
					// position, and the projection stays identity; the per-face views are set on
					// the GL stack instead.
					LightView = new Matrix4();
					LightView.InitTranslated(-pos.x, -pos.y, -pos.z);
					LightProjection = new Matrix4();
					LightProjection.InitIdentity();



					// Render scene 6 times - once for each direction of light.
					Gl.glMatrixMode(GL_PROJECTION);
					Gl.glPushMatrix();
					Gl.glLoadIdentity();
					// A 90-degree field of view with aspect 1 makes each cube face cover exactly
					// one sixth of the directions around the light.
					Glu.gluPerspective(90, 1.0, zNear, zFar);


					// Compute light's View Matrix.
					Gl.glMatrixMode(GL_MODELVIEW);
					Gl.glPushMatrix();
					Gl.glLoadIdentity();

					Gl.glEnable(GL_TEXTURE_CUBE_MAP);
					Gl.glDrawBuffer(GL_COLOR_ATTACHMENT0_EXT);
					for (int i = 0; i < 6; ++i) {
						int texture = GL_TEXTURE_CUBE_MAP_POSITIVE_X + i;

						// Bind next cube map side as target for render to texture.
						Gl.glFramebufferTexture2DEXT(GL_FRAMEBUFFER_EXT, GL_COLOR_ATTACHMENT0_EXT, texture, depthmap, 0);
						// The shared depth texture is reattached and cleared for every face, so
						// each face is depth-tested on its own.
						Gl.glFramebufferTexture2DEXT(GL_FRAMEBUFFER_EXT, GL_DEPTH_ATTACHMENT_EXT, GL_TEXTURE_2D, backgroundTextureId, 0);

						// Colour is cleared to near white before each face is drawn.
						Gl.glClearColor(0.99F, 0.99F, 0.99F, 1.0F);
						Gl.glClear(GL_COLOR_BUFFER_BIT | GL_DEPTH_BUFFER_BIT);

						// Set view for this direction of light.
						Gl.glLoadIdentity();

						// The up vectors follow the cube-map face orientation convention: -Y is up
						// for the X and Z faces, and +Z or -Z is up for the Y faces.
						switch (texture) {
							case GL_TEXTURE_CUBE_MAP_POSITIVE_X:
								Glu.gluLookAt(
									pos.x, pos.y, pos.z,
									pos.x + 1.0, pos.y, pos.z, 
									0.0, -1.0, 0.0);
								break;
							case GL_TEXTURE_CUBE_MAP_NEGATIVE_X:
								Glu.gluLookAt(
									pos.x, pos.y, pos.z,
									pos.x - 1.0, pos.y, pos.z, 
									0.0, -1.0, 0.0);
								break;
							case GL_TEXTURE_CUBE_MAP_POSITIVE_Y:
								Glu.gluLookAt(
									pos.x, pos.y, pos.z,
									pos.x, pos.y + 1.0, pos.z, 
									0.0, 0.0, 1.0);
								break;
							case GL_TEXTURE_CUBE_MAP_NEGATIVE_Y:
								Glu.gluLookAt(
									pos.x, pos.y, pos.z,
									pos.x, pos.y - 1.0, pos.z, 
									0.0, 0.0, -1.0);
								break;
							case GL_TEXTURE_CUBE_MAP_POSITIVE_Z:
								Glu.gluLookAt(
									pos.x, pos.y, pos.z,
									pos.x, pos.y, pos.z + 1.0, 
									0.0, -1.0, 0.0);
								break;
							case GL_TEXTURE_CUBE_MAP_NEGATIVE_Z:
								Glu.gluLookAt(
									pos.x, pos.y, pos.z,
									pos.x, pos.y, pos.z - 1.0, 
									0.0, -1.0, 0.0);
								break;
						}


						// The program and texture tracking is reset per face, so the first
						// drawable of each face binds a program.
						int currentShader = -1;
						IMaterial currentMaterial = null;
						ITexture currentTexture = null;

						foreach (IDisplayList dl in sg.DrawableObjects) {
							if (!dl.SceneNode.Visible) {
								continue;
							}

							IMaterial mat = dl.Material;

							// A missing material falls back to the default material. The
							// transparent, highlighted and custom node states then replace it, in
							// that order of priority.
							if (mat == null) {
								mat = SceneManager.DefaultMaterial;
							}

							if (dl.SceneNode.IsTransparent) {
								mat = SceneManager.TransparentMaterial;
							} else if (dl.SceneNode.IsHighlighted) {
								mat = SceneManager.HighlightMaterial;
							} else if (dl.SceneNode.IsCustomized) {
								mat = SceneManager.CustomMaterial;
							}

							// Materials with transparency above 0.02 cast no shadow.
							if (mat.Transparency > 0.02) { // Don't draw transparent objects.
								continue;
							}

							if (!object.ReferenceEquals(currentMaterial, mat)) {
								int shader = -1;
								// Materials whose base texture has an alpha channel bind that
								// texture to unit 0 and use the program built from the textured
								// sources. All other materials use the plain program.
								if (mat.BaseTexture != null && mat.BaseTexture.AlphaChannel) {
									if (!object.ReferenceEquals(mat.BaseTexture, currentTexture)) {
										int tex = this.textureCache.TextureToGL(mat.BaseTexture);
										if (tex >= 0) {
											Gl.glActiveTextureARB(GL_TEXTURE0_ARB);
											Gl.glBindTexture(GL_TEXTURE_2D, tex);

											currentTexture = mat.BaseTexture;
										}
									}

									// EnsureProgram returns the program id and keeps it in the
									// first ref field, and that field is what the id checks below
									// compare against.
									shader = this.EnsureProgram(ref this.handleBufferId, texturedVertexSource2, texturedFragmentSource2, ref this.anchorListId, ref this.cursorTextureId);
								} else {
									shader = this.EnsureProgram(ref this.markerBufferId, plainVertexSource, plainFragmentSource, ref this.handleListId, ref this.fontTextureId);
								}

								// glUseProgram runs only when the program changes. The zFar
								// uniform is set whenever a program is bound, and the textured
								// program also gets sampler unit 0.
								if (shader != currentShader) {
									Gl.glUseProgram(shader);
									if (shader == this.handleBufferId) {
										this.SetUniform(shader, "tex", 0);
									}
									this.SetUniform(shader, "zFar", zFar);
									currentShader = shader;
								}
							}

							// Only the textured program needs the node's texture transform, which
							// is loaded into the texture matrix before the mode switches back.
							if (currentShader == this.handleBufferId) {
								Gl.glMatrixMode(GL_TEXTURE);
								Gl.glLoadIdentity();
								matrixBuffer = dl.SceneNode.TextureTransform.Matrix.AsArray;
								Gl.glLoadMatrixd(matrixBuffer);
								Gl.glMatrixMode(GL_MODELVIEW);
							}

							// The world matrix is pushed and popped around each draw, so the
							// face's look-at view stays on the stack for the next object.
							Gl.glPushMatrix();
							matrixBuffer = dl.SceneNode.WorldTransform.Matrix.AsArray;
							Gl.glMultMatrixd(matrixBuffer);

							DrawQuad(dl, true);
							Gl.glPopMatrix();
						}
					}

					// Pops the projection and modelview matrices pushed at the start of this
					// branch.
					Gl.glDisable(GL_TEXTURE_CUBE_MAP);
					Gl.glMatrixMode(GL_PROJECTION);
					Gl.glPopMatrix();
					Gl.glMatrixMode(GL_MODELVIEW);
					Gl.glPopMatrix();
				} else if (node.HasDirection && !node.HasPosition) { // LIGHT IS AN INFINITE DIRECTIONAL LIGHT SOURCE.
					// Attach depth texture.
					Gl.glFramebufferTexture2DEXT(GL_FRAMEBUFFER_EXT, GL_DEPTH_ATTACHMENT_EXT, GL_TEXTURE_2D, depthmap, 0);
					Gl.glClear(GL_DEPTH_BUFFER_BIT);

					// Compute placement of ortho-projection camera
					Vector3 dir = new Vector3(node.Direction);
					dir.TransformDirection(node.WorldTransform.Matrix);

					// gluLookAt below uses +Z as up, and a view direction parallel to it is
					// degenerate. Directions near ±Z are tilted slightly toward +Y; after
					// normalising, (0, 0.01, 0.99) is about (0, 0.0101, 0.99995).
					if (dir.NearEqual(Vector3.unitZ)) {
						dir = new Vector3(0.0, 0.01, 0.99);
						dir.Normalize();
					} else if (dir.NearEqual(Vector3.negativeUnitZ)) {
						dir = new Vector3(0.0, 0.01, -0.99);
						dir.Normalize();
					}

					// LightDir is the direction of the light, place the camera there.
					Vector3 cameraPos = center - dir * radius;

					// We want an Z-distance so everything fits into the light's view.
					double zFar = radius * 2.002;
					// The camera sits on the bounding sphere at distance radius from the centre,
					// so a far plane of 2.002 × radius reaches just past the opposite side. For
					// example, radius 5 gives zFar 10.01.
					double zNear = 0.001;

					// Render scene from the view of this light, then save depth texture.
					// Set view using gluLookAt(cameraPos, center, to z-axis).
					// Set projection using glOrtho to fit all elements into light's camera.
					Gl.glMatrixMode(GL_MODELVIEW);
					Gl.glPushMatrix();
					Gl.glLoadIdentity();

					Glu.gluLookAt(
						cameraPos.x, cameraPos.y, cameraPos.z, 
						center.x, center.y, center.z, 
						0.0, 0.0, 1.0);

					double[] m = new double[16];
					// The modelview that gluLookAt built is read back, so LightView matches GL
					// exactly.
					Gl.glGetDoublev(Gl.GL_MODELVIEW_MATRIX, m);
					LightView = new Matrix4(m);

					// The bounds are cloned so that transforming them into light space leaves the
					// scene's own bounds unchanged.
					IBounds worldBounds = (IBounds) sg.WorldBounds.Clone();
					worldBounds.Transform(LightView);

					Gl.glMatrixMode(GL_PROJECTION);
					Gl.glPushMatrix();
					Gl.glLoadIdentity();

					// The box extent is divided by 1.95 rather than 2, giving a half-width
					// slightly larger than needed. For example, a width of 10 gives 5.128 instead
					// of 5.
					double orthoWidth = (worldBounds.BoxMax.x - worldBounds.BoxMin.x) / 1.95;
					double orthoHeight = (worldBounds.BoxMax.y - worldBounds.BoxMin.y) / 1.95;

					// Bottom and top are passed as orthoHeight and -orthoHeight, the reverse of
					// the left and right order, so the map's Y axis is mirrored.
					Gl.glOrtho(-orthoWidth, orthoWidth, orthoHeight, -orthoHeight, zNear, zFar);

					double[] m2 = new double[16];
					Gl.glGetDoublev(GL_PROJECTION_MATRIX, m2);
					LightProjection = new Matrix4(m2);

					// Render world to light's depth buffer.
					Gl.glMatrixMode(GL_MODELVIEW);

					// This drawing loop matches the point-light one, but it uses the shadow
					// programs and sets no zFar uniform.
					int currentShader = -1;
					IMaterial currentMaterial = null;
					ITexture currentTexture = null;

					foreach (IDisplayList dl in sg.DrawableObjects) {
						if (!dl.SceneNode.Visible) {
							continue;
						}

						IMaterial mat = dl.Material;

						if (mat == null) {
							mat = SceneManager.DefaultMaterial;
						}

						if (dl.SceneNode.IsTransparent) {
							mat = SceneManager.TransparentMaterial;
						} else if (dl.SceneNode.IsHighlighted) {
							mat = SceneManager.HighlightMaterial;
						} else if (dl.SceneNode.IsCustomized) {
							mat = SceneManager.CustomMaterial;
						}

						if (mat.Transparency > 0.02) { // Don't draw transparent objects.
							continue;
						}

						if (!object.ReferenceEquals(currentMaterial, mat)) {
							int shader = -1;
							if (mat.BaseTexture != null && mat.BaseTexture.AlphaChannel) {
								if (!object.ReferenceEquals(mat.BaseTexture, currentTexture)) {
									int tex = this.textureCache.TextureToGL(mat.BaseTexture);
									if (tex >= 0) {
										Gl.glActiveTextureARB(GL_TEXTURE0_ARB);
										Gl.glBindTexture(GL_TEXTURE_2D, tex);

										currentTexture = mat.BaseTexture;
									}
								}

								// Textured materials with an alpha channel use the program built
								// from the alpha-test sources; gridTextureId identifies it below.
								shader = this.EnsureProgram(ref this.gridTextureId, shadowTexturedVertexSource, alphaTestFragmentShader, ref this.inklinedListId, ref this.alphaTextureId);
							} else {
								shader = this.EnsureProgram(ref this.programHandle01, fixedColorVertexSource, shadowFragmentSource, ref this.fixedColorVertexShader, ref this.hatchListId);
							}

							if (shader != currentShader) {
								Gl.glUseProgram(shader);
								if (shader == this.gridTextureId) {
									this.SetUniform(shader, "tex", 0);
								}
								currentShader = shader;
							}
						}

						if (currentShader == this.gridTextureId) {
							Gl.glMatrixMode(GL_TEXTURE);
							Gl.glLoadIdentity();
							matrixBuffer = dl.SceneNode.TextureTransform.Matrix.AsArray;
							Gl.glLoadMatrixd(matrixBuffer);
							Gl.glMatrixMode(GL_MODELVIEW);
						}

						Gl.glPushMatrix();
						matrixBuffer = dl.SceneNode.WorldTransform.Matrix.AsArray;
						Gl.glMultMatrixd(matrixBuffer);

						DrawQuad(dl, true);
						Gl.glPopMatrix();
					}

					Gl.glMatrixMode(GL_PROJECTION);
					Gl.glPopMatrix();
					Gl.glMatrixMode(GL_MODELVIEW);
					Gl.glPopMatrix();
				} else if (node.HasDirection && node.HasPosition) { // LIGHT IS A SPOT LIGHT SOURCE.
					// Bind render target of this ShadowMap.
					Gl.glFramebufferTexture2DEXT(GL_FRAMEBUFFER_EXT, GL_DEPTH_ATTACHMENT_EXT, GL_TEXTURE_2D, depthmap, 0);

					// Generate lightView matrix.
					Gl.glCullFace(GL_BACK); // Cull back faces.

					// Apply light search direction.
					Vector3 dir = new Vector3(node.Direction);
					// The direction is taken to world space, then nudged away from ±Z for the same
					// up-vector reason as in the directional branch.
					dir.TransformDirection(node.WorldTransform.Matrix);

					if (dir.NearEqual(Vector3.unitZ)) {
						dir = new Vector3(0.0, 0.01, 0.99);
						dir.Normalize();
					} else if (dir.NearEqual(Vector3.negativeUnitZ)) {
						dir = new Vector3(0.0, 0.01, -0.99);
						dir.Normalize();
					}

					// Apply light position.
					Vector3 pos = node.Position.Transformed(node.WorldTransform.Matrix);
					// The spot light uses the same zFar margin as the point light: 2.001 × radius.
					double zFar = radius * 2.001;
					double zNear = 0.001;

					Gl.glClear(GL_DEPTH_BUFFER_BIT);

					// Set view using gluLookAt(cameraPos, cameraDir, to z-axis).
					Gl.glMatrixMode(GL_MODELVIEW);
					Gl.glPushMatrix();
					Gl.glLoadIdentity();

					// The camera looks from the light's world position one unit along its
					// direction, with +Z as up.
					Glu.gluLookAt(
						pos.x, pos.y, pos.z, 
						pos.x + dir.x, pos.y + dir.y, pos.z + dir.z, 
						0.0, 0.0, 1.0);

					// Generate lightView matrix multiplied by the modelView matrix
					double[] m = new double[16];
					Gl.glGetDoublev(Gl.GL_MODELVIEW_MATRIX, m);
					LightView = new Matrix4(m);

					// Set perspective matrix using gluPerspective(...).
					Gl.glMatrixMode(GL_PROJECTION);
					Gl.glPushMatrix();
					Gl.glLoadIdentity();
					// The cutoff angle, converted to degrees, is the full vertical field of view,
					// with aspect 1 for the square map.
					Glu.gluPerspective(Util.RadiansToDegrees(node.CutoffAngle), 1.0, zNear, zFar);

					// Generate lightProjection matrix multiplied by the projection matrix.
					double[] m2 = new double[16];
					Gl.glGetDoublev(Gl.GL_PROJECTION_MATRIX, m2);
					LightProjection = new Matrix4(m2);

					// Render world to light's depth buffer.
					Gl.glMatrixMode(GL_MODELVIEW);


					int currentShader = -1;
					IMaterial currentMaterial = null;
					ITexture currentTexture = null;

					foreach (IDisplayList dl in sg.DrawableObjects) {
						if (!dl.SceneNode.Visible) {
							continue;
						}

						IMaterial mat = dl.Material;

						if (mat == null) {
							mat = SceneManager.DefaultMaterial;
						}

						if (dl.SceneNode.IsTransparent) {
							mat = SceneManager.TransparentMaterial;
						} else if (dl.SceneNode.IsHighlighted) {
							mat = SceneManager.HighlightMaterial;
						} else if (dl.SceneNode.IsCustomized) {
							mat = SceneManager.CustomMaterial;
						}

						if (mat.Transparency > 0.02) { // Don't draw transparent objects.
							continue;
						}

						if (!object.ReferenceEquals(currentMaterial, mat)) {
							int shader = -1;
							if (mat.BaseTexture != null && mat.BaseTexture.AlphaChannel) {
								if (!object.ReferenceEquals(mat.BaseTexture, currentTexture)) {
									int tex = this.textureCache.TextureToGL(mat.BaseTexture);
									if (tex >= 0) {
										Gl.glActiveTextureARB(GL_TEXTURE0_ARB);
										Gl.glBindTexture(GL_TEXTURE_2D, tex);

										currentTexture = mat.BaseTexture;
									}
								}

								shader = this.EnsureProgram(ref this.gridTextureId, shadowTexturedVertexSource, alphaTestFragmentShader, ref this.inklinedListId, ref this.alphaTextureId);
							} else {
								shader = this.EnsureProgram(ref this.programHandle01, fixedColorVertexSource, shadowFragmentSource, ref this.fixedColorVertexShader, ref this.hatchListId);
							}

							if (shader != currentShader) {
								Gl.glUseProgram(shader);
								if (shader == this.gridTextureId) {
									this.SetUniform(shader, "tex", 0);
								}
								currentShader = shader;
							}
						}

						if (currentShader == this.gridTextureId) {
							Gl.glMatrixMode(GL_TEXTURE);
							Gl.glLoadIdentity();
							matrixBuffer = dl.SceneNode.TextureTransform.Matrix.AsArray;
							Gl.glLoadMatrixd(matrixBuffer);
							Gl.glMatrixMode(GL_MODELVIEW);
						}

						Gl.glPushMatrix();
						matrixBuffer = dl.SceneNode.WorldTransform.Matrix.AsArray;
						Gl.glMultMatrixd(matrixBuffer);

						DrawQuad(dl, true);
						Gl.glPopMatrix();
					}

					Gl.glMatrixMode(GL_PROJECTION);
					Gl.glPopMatrix();
					Gl.glMatrixMode(GL_MODELVIEW);
					Gl.glPopMatrix();
				}
				#endregion Calculate ShadowMapping

				// A light with neither position nor direction renders nothing and returns the
				// texture unchanged.
				return depthmap;
			} catch {
				// Any exception yields -1, and the finally block still restores state and updates
				// the entry.
				return -1;
			} finally { // Restore state.
				// Leaves depth writes off, the EQUAL depth test, blending on, back-face culling
				// and the framebuffer stored in previousFramebuffer bound.
				Gl.glDisable(Gl.GL_POLYGON_OFFSET_FILL);
				Gl.glPopAttrib();
				Gl.glDepthMask(GL_FALSE);
				Gl.glDepthFunc(GL_EQUAL);
				Gl.glEnable(GL_BLEND);
				Gl.glCullFace(GL_BACK); // Cull back faces.
				Gl.glBindFramebufferEXT(GL_FRAMEBUFFER_EXT, previousFramebuffer);

				// If caching is used for this shadowmap, save parameters.
				if (node.HasDirection) {
					// The node's Direction and Position are stored untransformed, which is the
					// form compared at the top of the method.
					sm.direction = new Vector3(node.Direction);
				}

				if (node.HasPosition) {
					sm.position = new Vector3(node.Position);
				}
				sm.lightView = LightView;
				sm.lightProjection = LightProjection;
				sm.lightFarPlane = LightZfar;
				// After a render the entry is marked current, unless the scene was empty.
				sm.needsUpdate = sceneIsEmpty;
			}
		}

		/// <summary>
		/// Draws text as display lists starting at fontListBase, centred on the current position.
		/// The width is the sum of the glyph cell advances, and the height is the tallest glyph
		/// black box. Characters are cast to bytes, which keeps their low 8 bits as the list
		/// offset.
		/// </summary>
		private void DrawText(string text)
		{
			double width = 0.0;
			double height = -1.0;
			byte[] chars = new byte[text.Length];

			for (int i = 0; i < text.Length; i++) {
				chars[i] = (byte) text[i];
				width += glyphMetrics[chars[i]].gmfCellIncX;
				if (glyphMetrics[chars[i]].gmfBlackBoxY > height) {
					height = glyphMetrics[chars[i]].gmfBlackBoxY;
				}
			}

			// Center the text around the current position.
			Gl.glTranslated(-width / 2.0, -height / 2.0, 0.0);
			// glPushAttrib saves the list base and polygon state, so glListBase does not outlast
			// this call.
			Gl.glPushAttrib(GL_LIST_BIT | GL_POLYGON_BIT);
			Gl.glListBase(fontListBase);
			// Each byte b calls display list fontListBase + b.
			Gl.glCallLists(text.Length, GL_UNSIGNED_BYTE, chars);
			Gl.glPopAttrib();
		}

		/// <summary>
		/// Draws distance measurements as filled screen-sized discs at both endpoints, a connecting
		/// line and a label. Points are transformed on the CPU, and the results are passed to GL as
		/// homogeneous coordinates under identity matrices. Angle measurements are skipped.
		/// </summary>
		private void DrawMeasures(ISceneGraph sg, ref bool isShaderInUse)
		{
			// Measures are not drawn at all when SnapPointTransparency is above 0.95.
			if (this.SnapPointTransparency > 0.95) return;

			IMeasurement3DList measures = sg.Measures;
			if (measures.Count == 0)
				return;

			// check if correct shader is already created & in use
			int shader = this.fixedColorProgram;
			// When isShaderInUse is already true, the caller has bound fixedColorProgram, so it is
			// reused as is.
			if (!isShaderInUse)
			{
				shader = this.EnsureProgram(ref this.fixedColorProgram, fixedColorVertexSource, fixedColorFragmentSource, ref this.fixedColorVertexShader, ref this.arrowListId);
				Gl.glUseProgram(shader);
				isShaderInUse = true;
			}

			// store matrices
			Gl.glMatrixMode(GL_MODELVIEW);
			Gl.glPushMatrix();
			// Both matrices are identity, because the vertices below are already in projected
			// homogeneous coordinates.
			Gl.glLoadIdentity();

			Gl.glMatrixMode(GL_PROJECTION);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();

			if (this.SnapPointTransparency > 0.05)
			{
				Gl.glEnable(GL_BLEND);
				Gl.glBlendFunc(GL_SRC_ALPHA, GL_ONE_MINUS_SRC_ALPHA);
			}

			// get matrices
			Matrix4 mWC_VRC = this.GetWc2Vrc(); // double/double transformation matrix for conversion from world- to view-reference-coordinates
			Matrix4 mVRC_NPC = this.GetVrc2Npc(); // double/double transformation matrix for conversion from view- to normalized-projection-coordinates

			// Converts SnapPointRadius from pixels to a fraction of the viewport height. For
			// example, height 600 and radius 12 give 0.02.
			double areaSizeInNPCFactor = 1.0 / this.Height * this.SnapPointRadius;
			// The segment count is half the pixel radius, so radius 12 gives 6 segments.
			int facetCount2 = this.SnapPointRadius / 2;

			// Opposite of the first selection state, so the first color is always set.
			bool invSwitch = !measures[0].Selected;

			//measurement
			foreach (Measurement3D m in measures)
			{
				Vector3 transPosition0 = null;
				Vector3 transPosition1 = null;

				Vector3 position0 = null;
				Vector3 position1 = null;

				double w0 = 1.0;
				double w1 = 1.0;

				// The colour uniform changes only when the selection state differs from the
				// previous measure.
				if (m.Selected != invSwitch) 
				{
					Color4 c = m.Selected ? new Color4(this.SnapPointHiliteColor) : new Color4(this.SnapPointColor); 
					// The colour's alpha is inverted before use, so 0.2 becomes 0.8.
					c.a = 1.0 - c.a;
					this.SetUniform(shader, "fixedColor", c);
					invSwitch = m.Selected;
				}

				//2D
				if (!m.IsAngleMeasurement) 
				{
					if (m.Node1 != null && m.Node1.Visible)
					{
						#region x
						transPosition0 = new Vector3(m.Position1);
						transPosition0.Transform(m.Node1.WorldTransform.Matrix);

						position0 = new Vector3(transPosition0);
						transPosition0.Transform(mWC_VRC);
						// The value TransformPoint returns is used as the homogeneous w of the
						// point.
						w0 = this.TransformPoint(transPosition0, mVRC_NPC);
						
						// The Height/Width factor makes the disc round on non-square viewports.
						double facetWidth0 = w0 * ((double)this.Height / (double)this.Width) * areaSizeInNPCFactor;
						double facetHeight0 = w0 * areaSizeInNPCFactor;

						Gl.glBegin(Gl.GL_TRIANGLE_FAN);
						Gl.glVertex4d(transPosition0.x, transPosition0.y, transPosition0.z, w0);
						// The loop runs from 0 to facetCount2 inclusive, so the last rim vertex,
						// at 2π, repeats the first and closes the fan.
						for (int fi = 0; fi <= facetCount2; fi++)
						{
							double fp = ((double)fi) * (2.0 * Math.PI) / facetCount2;
							
							double f_cos = Math.Cos(fp);
							double f_sin = Math.Sin(fp);

							// The offsets are scaled by w, so after the perspective divide the
							// disc keeps a fixed size regardless of depth.
							Gl.glVertex4d(transPosition0.x + facetWidth0 * f_cos, transPosition0.y + facetHeight0 * f_sin, transPosition0.z, w0);
						}
						Gl.glEnd();
						#endregion
					}

					if (m.Node2 != null && m.Node2.Visible)
					{
						#region y
						transPosition1 = new Vector3(m.Position2);
						transPosition1.Transform(m.Node2.WorldTransform.Matrix);

						position1 = new Vector3(transPosition1);
						transPosition1.Transform(mWC_VRC);
						w1 = this.TransformPoint(transPosition1, mVRC_NPC);

						double facetWidth1 = w1 * ((double)this.Height / (double)this.Width) * areaSizeInNPCFactor;
						double facetHeight1 = w1 * areaSizeInNPCFactor;

						Gl.glBegin(Gl.GL_TRIANGLE_FAN);
						Gl.glVertex4d(transPosition1.x, transPosition1.y, transPosition1.z, w1);

						for (int fi = 0; fi <= facetCount2; fi++)
						{
							double fp = ((double)fi) * (2.0 * Math.PI) / facetCount2;
							
							double f_cos = Math.Cos(fp);
							double f_sin = Math.Sin(fp);

							Gl.glVertex4d(transPosition1.x + facetWidth1 * f_cos, transPosition1.y + facetHeight1 * f_sin, transPosition1.z, w1);
						}
						Gl.glEnd();
						#endregion
					}

					#region line
					// The line is drawn only when both endpoints were drawn and they do not
					// coincide.
					if (transPosition0 != null && transPosition1 != null && ! transPosition0.NearEqual(transPosition1))
					{
						Gl.glBegin(Gl.GL_LINES);
						// Depth is shifted by -0.025 after the divide and then multiplied back by
						// w.
						Gl.glVertex4d(transPosition0.x, transPosition0.y, (transPosition0.z / w0 - 0.025) * w0, w0);
						Gl.glVertex4d(transPosition1.x, transPosition1.y, (transPosition1.z / w1 - 0.025) * w1, w1);
						Gl.glEnd();
					}
					#endregion

					#region text
					// The label needs both endpoints to be visible.
					if (position0 == null || position1 == null) continue;
					// The distance is measured between the world-space points and scaled by the
					// measure's Factor.
					double distance = m.Position1.Transformed(m.Node1.WorldTransform.Matrix).GetDistanceTo(m.Position2.Transformed(m.Node2.WorldTransform.Matrix)) * m.Factor; 
					// The "F" format uses the current culture's default number of decimal digits.
					string s = distance.ToString("F") + " " + m.Label;

					Gl.glMatrixMode(GL_MODELVIEW);
					Gl.glPushMatrix();
					Vector3 pos = (position0 + position1) / 2.0;
					pos.Transform(mWC_VRC);
					double w = this.TransformPoint(pos, mVRC_NPC);
					// Dividing by w turns the midpoint into normalised coordinates, because the
					// label is placed through the modelview translation rather than through w.
					pos = pos * (1 / w);
					// The label scale is 24 pixels expressed as a fraction of the viewport height.
					double scale = 1.0 / this.Height * 24;

					// Draw text.
					Gl.glTranslated(pos.x, pos.y, pos.z - 0.05);
					Gl.glScaled(scale, scale, 1.0);
					this.DrawLabelText(s);

					Gl.glPopMatrix();
					#endregion
				}
			}

			if (this.SnapPointTransparency > 0.05)
				Gl.glDisable(GL_BLEND);

			Gl.glMatrixMode(GL_PROJECTION);
			Gl.glPopMatrix();

			Gl.glMatrixMode(GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Draws every scene line in one GL_LINES batch. The batch is ended and restarted only when
		/// the stay-on-top flag, the width or the colour changes, because state and uniforms cannot
		/// change between glBegin and glEnd.
		/// </summary>
		private void DrawLines(ISceneGraph sg, ref bool isShaderInUse)
		{
			// Check if the correct shader is already created & in use.
			int shader = this.fixedColorProgram;
			if (!isShaderInUse) {
				shader = this.EnsureProgram(ref this.fixedColorProgram, fixedColorVertexSource, fixedColorFragmentSource, ref this.fixedColorVertexShader, ref this.arrowListId);
				Gl.glUseProgram(shader);
				isShaderInUse = true;
			}

			#region The Holy Grail - renders lines in world space.
			bool placedOntop = false;
			float linewidth = 1.0F;
			System.Drawing.Color previousselectedcolor = Color.Empty;

			// Loop through all the lines in the scene.
			Gl.glBegin(Tao.OpenGl.Gl.GL_LINES);
			foreach (Torvolio.CyVisu.Public.ColoredLine3 cl in sg.Lines3D) {
				// Displaylist options.
				if (placedOntop != cl.StayOnTop || (Math.Abs(cl.Width - linewidth) > 0.00001F)) {
					Gl.glEnd();

					placedOntop = cl.StayOnTop;
					linewidth = cl.Width;

					if (placedOntop) {
						Gl.glDisable(Tao.OpenGl.Gl.GL_DEPTH_TEST);
					} else {
						Gl.glEnable(Tao.OpenGl.Gl.GL_DEPTH_TEST);
					}

					// Stay-on-top lines are drawn with the depth test off.
					Gl.glLineWidth(cl.Width);

					Gl.glBegin(Tao.OpenGl.Gl.GL_LINES);
				}

				System.Drawing.Color lc;
				if (cl.Selected) {
					// Selected lines use their selected colour.
					cl.SelectedColor.CopyValuesTo(out lc);
				} else {
					cl.Color.CopyValuesTo(out lc);
				}

				// The uniform is likewise only changed outside a glBegin/glEnd pair. The initial
				// empty colour matches no line colour, so the first line always sets it.
				if (lc != previousselectedcolor) {
					Gl.glEnd();
					this.SetUniform(shader, "fixedColor", new Color4(lc));
					previousselectedcolor = lc;
					Gl.glBegin(Tao.OpenGl.Gl.GL_LINES);
				}

				// Endpoints are taken to world space through the parent node's transform.
				Torvolio.CyMath.Vector3 lp1 = cl.Line.p1.Transformed(cl.ParentNode.WorldTransform.Matrix);
				Torvolio.CyMath.Vector3 lp2 = cl.Line.p2.Transformed(cl.ParentNode.WorldTransform.Matrix);

				if (cl.Endless) {
					// Endless lines extend 10000 times the segment in both directions. For
					// example, p1 = (0,0,0) and p2 = (1,0,0) give (10000,0,0) to (-10000,0,0).
					Torvolio.CyMath.Vector3 dir = (lp2 - lp1) * 10000.0;

					Torvolio.CyMath.Vector3 lineMax = lp1 + dir;
					Torvolio.CyMath.Vector3 lineMin = lp1 - dir;

					Gl.glVertex3d(lineMax.x, lineMax.y, lineMax.z); // Line start.
					Gl.glVertex3d(lineMin.x, lineMin.y, lineMin.z); // Line end.
				} else {
					Gl.glVertex3d(lp1.x, lp1.y, lp1.z);
					Gl.glVertex3d(lp2.x, lp2.y, lp2.z);
				}
			}
			// Closes the last batch; with no lines this is an empty glBegin/glEnd pair.
			Gl.glEnd();
			// Re-enable things.
			if (placedOntop) {
				// The depth test is turned back on if the last batch had it off.
				Gl.glEnable(Tao.OpenGl.Gl.GL_DEPTH_TEST);
			}
			#endregion
		}
	}
}
