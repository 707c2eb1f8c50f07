/*
 * Renders scene graph nodes in several styles: lit surfaces with an optional offset ghost copy,
 * flat faces with dark outline edges, lit surfaces with edges, and a multi-pass lighting mode with
 * stencil shadow volumes. The multi-pass graph methods set OpenGL state, store a pass number in
 * renderPass, call RenderNodes for that pass, and reset renderPass to 0 at the end. The per-node
 * methods branch on that number to decide what to draw. Passes share state through fields:
 * renderPass, currentMaterial and drawingSelection, and, for shadows, lastPoint and lastScale,
 * which SetupLightsAndRender writes before the passes that extrude silhouette edges. Overlays such
 * as bounds boxes, 3D lines and normals, and snap point collection, run once per node: directly in
 * the pass-free surface method, and in pass 1 or pass 5 of the multi-pass ones.
 */
using System;

using Torvolio.CyMath;

using Torvolio.PrilaZo;

using Tao.OpenGl;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

namespace App.Rendering
		{
		internal partial class SceneGraphRenderer : SceneRenderer
				{
				/// <summary>
				/// Draws one node's surface with its resolved material, then its overlays. Material
				/// precedence is: the shared selection material when SelectionMethod is Material
				/// and the node is selected; else the transparent, highlight or custom scene
				/// material, in that order, per the node's flags; else the display list's own
				/// material or the default. A node whose chosen material has transparency is handed
				/// to AddTransparentNode instead of being drawn, unless drawingSelection is set.
				/// </summary>
				private void RenderNodeSurface(ISceneNode node)
						{
						if(node == null) return;

						IDisplayList displaylist = node.DisplayList;

						// Check if drawable
						if(displaylist != null && displaylist.FaceCount > 0 && displaylist.VertexCount > 0)
								{
								IMaterial material = displaylist.Material;
								// Fallback so that the flag-based choices below start from a
								// material even when the display list carries none.
								if(material == null) material = SceneManager.DefaultMaterial;

								if(SelectionMethod == SelectionMode.Material && node.IsSelected)
										{
										// The shared selection material takes the node's two-sided
										// flag so the selected surface culls like its own
										// material, whether or not the node is highlighted.
										SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
										material = SceneManager.SelectionMaterial;
										}
								else if(node.IsTransparent) material = SceneManager.TransparentMaterial;
								else if(node.IsHighlighted) material = SceneManager.HighlightMaterial;
								else if(node.IsCustomized) material = SceneManager.CustomMaterial;
								
								// Defer transparent rendering to later
								if(material.HasTransparency && !drawingSelection) AddTransparentNode(node);
								else
										{
										// The false argument marks the normal draw; the ghost draw
										// below calls ApplyMaterial with true for the same
										// material.
										ApplyMaterial(material, false, node.TextureTransform.Matrix);
										DrawDisplayList(displaylist);
										}

								// Check if we need 2 pass drawing for volumetric surface
								if(node.HasGhost && !(material.HasTransparency && !drawingSelection))
										{
										// The ghost offset is transformed by the inverse world
										// matrix with its [3,0], [3,1] and [3,2] entries zeroed,
										// so only rotation and scale apply and the node's
										// translation is ignored. Example: for a world transform
										// that only translates by (5,0,0), the zeroed inverse is
										// identity and an offset of (0,0,1) stays (0,0,1).
										Matrix4 mat = new Matrix4(node.WorldTransform.InverseMatrix);
										mat[3, 0] = mat[3, 1] = mat[3, 2] = 0.0;
										Vector3 ghostoffset = node.GhostOffset.Transformed(mat);
										// The modelview is shifted by the negated offset for the
										// ghost draw and shifted back afterwards; the two
										// translations must stay paired or every later node would
										// be drawn displaced.
										Gl.glTranslated(-ghostoffset.x, -ghostoffset.y, -ghostoffset.z);
										ApplyMaterial(material, true, node.TextureTransform.Matrix);
										DrawDisplayList(displaylist);
										Gl.glTranslated(ghostoffset.x, ghostoffset.y, ghostoffset.z);
										}
								}

						// Draw selection overlay
						if(node.Selected && SelectionMethod == SelectionMode.Wireframe)
								{
								// Overlays draw unlit, untextured and opaque. Afterwards the color
								// is reset to white and lighting is re-enabled, but texturing and
								// blending stay off. currentMaterial is cleared because lighting,
								// texture, blend and color were changed here outside
								// ApplyMaterial.
								Gl.glDisable(Gl.GL_LIGHTING);
								Gl.glDisable(Gl.GL_TEXTURE_2D);
								Gl.glDisable(Gl.GL_BLEND);
								DrawBoundsBox(node);
								Gl.glColor3d(1.0, 1.0, 1.0);
								Gl.glEnable(Gl.GL_LIGHTING);
								currentMaterial = null;
								}

						// Draw line overlay
						if(node.HasLines3D)
								{
								// Same state bracket as the bounds-box overlay above, for the
								// node's 3D lines.
								Gl.glDisable(Gl.GL_LIGHTING);
								Gl.glDisable(Gl.GL_TEXTURE_2D);
								Gl.glDisable(Gl.GL_BLEND);
								DrawLines3D(node);
								Gl.glColor3d(1.0, 1.0, 1.0);
								Gl.glEnable(Gl.GL_LIGHTING);
								currentMaterial = null;
								}

						// Draw normals overlay
						if(ShowVertexNormals || ShowFaceNormals)
								{
								// Same state bracket again; the normals overlay runs for every
								// node whenever either normals flag is on.
								Gl.glDisable(Gl.GL_LIGHTING);
								Gl.glDisable(Gl.GL_TEXTURE_2D);
								Gl.glDisable(Gl.GL_BLEND);
								DrawNormals(node, ShowVertexNormals, ShowFaceNormals);
								Gl.glColor3d(1.0, 1.0, 1.0);
								Gl.glEnable(Gl.GL_LIGHTING);
								currentMaterial = null;
								}

						// Snap points are collected for every non-null node, including nodes with
						// no drawable display list and nodes deferred as transparent.
						CollectSnapPoints(node);
						}

				/// <summary>
				/// Sets smooth shading once, then leaves per-node work to RenderNodes without
				/// touching renderPass, so whatever value it holds stays as it is.
				/// </summary>
				private void RenderSmoothGraph(ISceneGraph scene)
						{
						Gl.glShadeModel(Gl.GL_SMOOTH);
						
						RenderNodes(scene);
						}

				/// <summary>
				/// Two-pass outline drawing driven by RenderOutlines. In pass 1 it fills faces in a
				/// flat color with lighting off; in pass 2 it draws a filtered set of edges as
				/// lines over them. Overlays and snap points are handled only in pass 1.
				/// </summary>
				private void RenderNodeOutline(ISceneNode node)
						{
						if(node == null) return;

						IDisplayList displaylist = node.DisplayList;

						// Check if drawable
						if(displaylist != null && displaylist.FaceCount > 0 && displaylist.VertexCount > 0)
								{
								if(renderPass == 1)
										{
										IMaterial material = displaylist.Material;
										if(material == null) material = SceneManager.DefaultMaterial;

										// This return exits the whole method, so a node with a
										// transparent material gets no pass-1 faces, overlays or
										// snap points. Its edges are still drawn in pass 2, which
										// does not check transparency.
										if(material.HasTransparency) return; // Do not render on edge color passes

										// Only the selection branch and the plain branch set a
										// color. The transparent, highlighted and customized
										// branches only reassign material, which nothing here
										// applies, so for those nodes the color set last stays in
										// effect.
										if(SelectionMethod == SelectionMode.Material && node.IsSelected)
												{
												material = SceneManager.SelectionMaterial;
												Gl.glColor3d(material.BaseColor.r, material.BaseColor.g, material.BaseColor.b);
												}
										else if(node.IsTransparent) material = SceneManager.TransparentMaterial;
										else if(node.IsHighlighted) material = SceneManager.HighlightMaterial;
										else if(node.IsCustomized) material = SceneManager.CustomMaterial;
										else Gl.glColor3d(1.0, 1.0, 1.0);

										DrawDisplayList(displaylist);
										}
								else if(renderPass == 2)
										{
										Vector3 a = new Vector3();
										Vector3 b = new Vector3();
										Vector3 n1 = new Vector3(), n2 = new Vector3();
										Matrix4 mat = new Matrix4();
										// The view direction is built from the negated [0,2],
										// [1,2] and [2,2] entries of the current modelview matrix
										// as read into Matrix4, so it is taken fresh for each node
										// from whatever transform is loaded.
										Gl.glGetDoublev(Gl.GL_MODELVIEW_MATRIX, mat.AsArray);
										Vector3 viewDir = new Vector3();
										viewDir.x = -mat[0, 2];
										viewDir.y = -mat[1, 2];
										viewDir.z = -mat[2, 2];

										Gl.glBegin(Gl.GL_LINES);
										for(int i = 0; i < displaylist.EdgeCount; i++)
												{
												VertexEdge edge = displaylist.Edges[i];
												
												// A negative face index means the edge has only one
												// adjacent face; such boundary edges are always
												// drawn.
												if(edge.f1 < 0 || edge.f2 < 0)
														{
														displaylist.GetVertex(edge.v1, a);
														displaylist.GetVertex(edge.v2, b);
														Gl.glVertex3d(a.x, a.y, a.z);
														Gl.glVertex3d(b.x, b.y, b.z);
														}
												else
														{
														// Edge is smooth
														if(edge.dot < 0.01f) continue;

														// For an edge shared by two faces, it is skipped
														// when edge.dot is under 0.01 (before any normals
														// are read), when both faces have a positive dot
														// product with viewDir, or when both do not and
														// edge.dot is above 0.4. One face each way is kept.
														// Example: with both faces pointing away, edge.dot
														// 0.3 is drawn and 0.5 is not.
														displaylist.GetFaceNormal(edge.f1, n1);
														displaylist.GetFaceNormal(edge.f2, n2);

														bool f1 = Vector3.DotProduct(viewDir, n1) > 0;
														bool f2 = Vector3.DotProduct(viewDir, n2) > 0;

														// both sides face away from the view direction
														if(f1 && f2) continue;

														if(!f1 && !f2 && edge.dot > 0.4f)
																{
																continue;
																}

														displaylist.GetVertex(edge.v1, a);
														displaylist.GetVertex(edge.v2, b);
														Gl.glVertex3d(a.x, a.y, a.z);
														Gl.glVertex3d(b.x, b.y, b.z);
														}
												}
										Gl.glEnd();;
										}
								}

						if(renderPass == 1)
								{
								if(node.Selected && SelectionMethod == SelectionMode.Wireframe)
										{
										DrawBoundsBox(node);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								// Draw line overlay
								if(node.HasLines3D)
										{
										DrawLines3D(node);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								// Draw normals overlay
								if(ShowVertexNormals || ShowFaceNormals)
										{
										DrawNormals(node, ShowVertexNormals, ShowFaceNormals);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								CollectSnapPoints(node);
								}
						}

				/// <summary>
				/// Flat outline mode. Pass 1 fills faces, white by default, with a polygon offset
				/// so they sit slightly deeper. Pass 2 draws black antialiased edges with an LEQUAL
				/// depth test so that lines lying on those faces still pass.
				/// </summary>
				private void RenderOutlines(ISceneGraph scene)
						{
						Gl.glDisable(Gl.GL_TEXTURE_2D);
						Gl.glDisable(Gl.GL_LIGHTING);

						// Set default face color
						Gl.glColor3d(1.0, 1.0, 1.0);

						// Set up face offset for coincident wires
						Gl.glPolygonOffset(1, 1);
						// Polygon offset with factor and units of 1 pushes filled faces back in
						// depth; without it the pass-2 lines lying on the same faces would fight
						// them for depth.
						Gl.glEnable(Gl.GL_POLYGON_OFFSET_FILL);
						Gl.glDepthFunc(Gl.GL_LESS);
						// Pass 1 : faces
						renderPass = 1;

						RenderNodes(scene);

						// Restore face settings
						Gl.glDisable(Gl.GL_POLYGON_OFFSET_FILL);

						// Set default edge color
						Gl.glColor3d(0.0, 0.0, 0.0);

						// LEQUAL lets edge fragments at the same depth as the offset faces, or
						// nearer, pass.
						Gl.glDepthFunc(Gl.GL_LEQUAL);
						// Surface silhouette test
						Gl.glEnable(Gl.GL_LINE_SMOOTH);
						Gl.glEnable(Gl.GL_BLEND);
						// Standard alpha blending is what lets GL_LINE_SMOOTH blend line edges
						// into the background.
						Gl.glBlendFunc(Gl.GL_SRC_ALPHA, Gl.GL_ONE_MINUS_SRC_ALPHA);
						// Pass 2 : edges
						renderPass = 2;

						RenderNodes(scene);

						// Restore edge settings
						Gl.glDisable(Gl.GL_LINE_SMOOTH);
						Gl.glDisable(Gl.GL_BLEND);

						renderPass = 0;
						}

				/// <summary>
				/// Like RenderNodeOutline, except that pass 1 draws the full material-shaded
				/// surface, with transparent deferral and the ghost copy. Pass 2 then draws the
				/// same filtered edge set as lines.
				/// </summary>
				private void RenderNodeEdges(ISceneNode node)
						{
						if(node == null) return;

						IDisplayList displaylist = node.DisplayList;

						// Check if drawable
						if(displaylist != null && displaylist.FaceCount > 0 && displaylist.VertexCount > 0)
								{
								if(renderPass == 1)
										{
										IMaterial material = displaylist.Material;
										if(material == null) material = SceneManager.DefaultMaterial;

										if(SelectionMethod == SelectionMode.Material && node.IsSelected)
												{
												// In this mode the two-sided flag is copied even for
												// highlighted selected nodes, as in the plain
												// surface mode.
												SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
												material = SceneManager.SelectionMaterial;
												}
										else if(node.IsTransparent) material = SceneManager.TransparentMaterial;
										else if(node.IsHighlighted) material = SceneManager.HighlightMaterial;
										else if(node.IsCustomized) material = SceneManager.CustomMaterial;

										// Defer transparent rendering to later
										if(material.HasTransparency && !drawingSelection) AddTransparentNode(node);
										else
												{
												// The ghost draw sits inside the non-deferred
												// branch, so a deferred transparent node gets no
												// ghost here, the same condition RenderNodeSurface
												// uses.
												ApplyMaterial(material, false, node.TextureTransform.Matrix);
												DrawDisplayList(displaylist);

												// Check if we need 2 pass drawing for volumetric surface
												if(node.HasGhost)
														{
														// Same local-space ghost offset and paired
														// translations as in RenderNodeSurface.
														Matrix4 mat = new Matrix4(node.WorldTransform.InverseMatrix);
														mat[3, 0] = mat[3, 1] = mat[3, 2] = 0.0;
														Vector3 ghostoffset = node.GhostOffset.Transformed(mat);
														Gl.glTranslated(-ghostoffset.x, -ghostoffset.y, -ghostoffset.z);
														ApplyMaterial(material, true, node.TextureTransform.Matrix);
														DrawDisplayList(displaylist);
														Gl.glTranslated(ghostoffset.x, ghostoffset.y, ghostoffset.z);
														}
												}
										}
								else if(renderPass == 2)
										{
										Vector3 a = new Vector3();
										Vector3 b = new Vector3();
										Vector3 n1 = new Vector3(), n2 = new Vector3();
										Matrix4 mat = new Matrix4();
										Gl.glGetDoublev(Gl.GL_MODELVIEW_MATRIX, mat.AsArray);
										Vector3 viewDir = new Vector3();
										viewDir.x = -mat[0, 2];
										viewDir.y = -mat[1, 2];
										viewDir.z = -mat[2, 2];

										// Edge filtering below follows the same rules as
										// RenderNodeOutline's pass 2.
										Gl.glBegin(Gl.GL_LINES);
										for(int i = 0; i < displaylist.EdgeCount; i++)
												{
												VertexEdge edge = displaylist.Edges[i];

												if(edge.f1 < 0 || edge.f2 < 0)
														{
														displaylist.GetVertex(edge.v1, a);
														displaylist.GetVertex(edge.v2, b);
														Gl.glVertex3d(a.x, a.y, a.z);
														Gl.glVertex3d(b.x, b.y, b.z);
														}
												else
														{
														// Edge is smooth
														if(edge.dot < 0.01f) continue;

														displaylist.GetFaceNormal(edge.f1, n1);
														displaylist.GetFaceNormal(edge.f2, n2);

														bool f1 = Vector3.DotProduct(viewDir, n1) > 0;
														bool f2 = Vector3.DotProduct(viewDir, n2) > 0;

														// both sides face away from the view direction
														if(f1 && f2) continue;

														if(!f1 && !f2 && edge.dot > 0.4f)
																{
																continue;
																}

														displaylist.GetVertex(edge.v1, a);
														displaylist.GetVertex(edge.v2, b);
														Gl.glVertex3d(a.x, a.y, a.z);
														Gl.glVertex3d(b.x, b.y, b.z);
														}
												}
										Gl.glEnd();
										}
								}

						// Unlike in RenderNodeSurface, these overlays do not change lighting,
						// texture or blend state and do not clear currentMaterial; they only
						// restore the black edge color afterwards.
						if(renderPass == 1)
								{
								if(node.Selected && SelectionMethod == SelectionMode.Wireframe)
										{
										DrawBoundsBox(node);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								// Draw line overlay
								if(node.HasLines3D)
										{
										DrawLines3D(node);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								// Draw normals overlay
								if(ShowVertexNormals || ShowFaceNormals)
										{
										DrawNormals(node, ShowVertexNormals, ShowFaceNormals);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								CollectSnapPoints(node);
								}
						}

				/// <summary>
				/// Handles pass numbers 1 to 5 as set in SetupLightsAndRender. Pass 1 writes
				/// ambient and emissive material colors and draws faces. Passes 2 and 3 emit
				/// shadow-volume quads from silhouette edges. Pass 4 draws faces with additive
				/// blending for one light. Pass 5 draws overlays and collects snap points. In
				/// passes 1 to 4, a node whose resolved material has transparency is skipped,
				/// whatever drawingSelection holds.
				/// </summary>
				private void RenderNodeByPass(ISceneNode node)
						{
						if(node == null) return;

						if(renderPass == 1)
								{
								IDisplayList displaylist = node.DisplayList;

								// Check if drawable
								if(displaylist != null && displaylist.FaceCount > 0 && displaylist.VertexCount > 0)
										{
										IMaterial material = displaylist.Material;
										if(material == null) material = SceneManager.DefaultMaterial;

										if(SelectionMethod == SelectionMode.Material && node.IsSelected)
												{
												SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
												material = SceneManager.SelectionMaterial;
												}
										else if(node.IsTransparent) material = SceneManager.TransparentMaterial;
										else if(node.IsHighlighted) material = SceneManager.HighlightMaterial;
										else if(node.IsCustomized) material = SceneManager.CustomMaterial;

										// Defer transparent rendering to later
										if(material.HasTransparency)
												return;

										// Render with current shader
										Color4 diffuse = material.BaseColor;
										// The ambient color is the base color scaled by
										// DiffuseIntensity, with alpha 1, written through
										// glMaterialfv rather than ApplyMaterial. Example: base
										// (0.8, 0.4, 0.2) with DiffuseIntensity 0.5 gives ambient
										// (0.4, 0.2, 0.1, 1). Together with the global ambient set
										// before this pass, it forms the ambient-only base image.
										float[] color = { (float)(diffuse.r * material.DiffuseIntensity),
																			(float)(diffuse.g * material.DiffuseIntensity),
																			(float)(diffuse.b * material.DiffuseIntensity),
																			1.0f};
										Gl.glMaterialfv(Gl.GL_FRONT_AND_BACK, Gl.GL_AMBIENT, color);; // Set OpenGL material(for shader)
										// The same array is reused for emission: black when the
										// material has no emissive part, else EmissiveColor scaled
										// by EmissiveIntensity. Writing black matters because
										// glMaterial state persists into later nodes.
										if(!material.HasEmissive)
												{
												color[0] = color[1] = color[2] = 0;
												}
										else
												{
												Color4 light = material.EmissiveColor;
												color[0] = (float)(light.r * material.EmissiveIntensity);
												color[1] = (float)(light.g * material.EmissiveIntensity);
												color[2] = (float)(light.b * material.EmissiveIntensity);
												}
										color[3] = 1.0f;
										Gl.glMaterialfv(Gl.GL_FRONT_AND_BACK, Gl.GL_EMISSION, color);; // Set OpenGL material(for shader)

										DrawDisplayList(displaylist);
										}
								}

						if(renderPass == 2 || renderPass == 3)
								{
								IDisplayList displaylist = node.DisplayList;

								// Check if drawable
								if(displaylist != null && displaylist.FaceCount > 0 && displaylist.VertexCount > 0)
										{
										IMaterial material = displaylist.Material;
										if(material == null) material = SceneManager.DefaultMaterial;

										if(SelectionMethod == SelectionMode.Material && node.IsSelected)
												{
												SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
												material = SceneManager.SelectionMaterial;
												}
										else if(node.IsTransparent) material = SceneManager.TransparentMaterial;
										else if(node.IsHighlighted) material = SceneManager.HighlightMaterial;
										else if(node.IsCustomized) material = SceneManager.CustomMaterial;

										// Defer transparent rendering to later
										if(material.HasTransparency)
												return;

										Vector3 a = new Vector3();
										Vector3 b = new Vector3();
										Vector3 es = new Vector3();
										Vector3 ee = new Vector3();
										Vector3 n1 = new Vector3(), n2 = new Vector3();
										// Normals go to world space through the inverse-transpose
										// of the world matrix, and vertices through the world
										// matrix itself, so both are in the same space as viewDir.
										// viewDir is lastPoint as stored by SetupLightsAndRender.
										Matrix4 itmat = node.WorldTransform.InverseMatrix.Transposed();
										Vector3 viewDir = lastPoint;

										Gl.glBegin(Gl.GL_QUADS);
										for(int i = 0; i < displaylist.EdgeCount; i++)
												{
												VertexEdge edge = displaylist.Edges[i];

												// An edge with no adjacent face is skipped. With one
												// face missing, the missing normal is taken as the
												// inverse of the present one, so the pair always
												// disagrees unless the dot product is exactly 0. In
												// pass 3 only, such a one-sided edge is skipped
												// first when its present face has a positive dot
												// product with viewDir.
												if(edge.f1 < 0 && edge.f2 < 0)
														{
														continue;
														}
												else if(edge.f1 < 0)
														{
														displaylist.GetFaceNormal(edge.f2, n2);
														n2.TransformDirection(itmat);

														if(Vector3.DotProduct(viewDir, n2) > 0 && renderPass == 3) continue;

														n1 = n2.Inverted();
														}
												else if(edge.f2 < 0)
														{
														displaylist.GetFaceNormal(edge.f1, n1);
														n1.TransformDirection(itmat);

														if(Vector3.DotProduct(viewDir, n1) > 0 && renderPass == 3) continue;

														n2 = n1.Inverted();
														}
												else
														{
														displaylist.GetFaceNormal(edge.f1, n1);
														displaylist.GetFaceNormal(edge.f2, n2);

														n1.TransformDirection(itmat);
														n2.TransformDirection(itmat);
														}

												// An edge is a silhouette when exactly one of its
												// faces has a positive dot product with viewDir.
												// Example: dots of 0.3 and -0.2 give true and false,
												// so the edge is extruded; 0.3 and 0.1 give true and
												// true, so it is skipped.
												bool f1 = Vector3.DotProduct(viewDir, n1) > 0;
												bool f2 = Vector3.DotProduct(viewDir, n2) > 0;

												// one side is back face and the other is not, and so it's a contour edge
												if(f1 == f2) continue;

												displaylist.GetVertex(edge.v1, a);
												displaylist.GetVertex(edge.v2, b);

												a.Transform(node.WorldTransform.Matrix);
												b.Transform(node.WorldTransform.Matrix);

												// Extruding ...
												es.CopyValuesFrom(b); es.Translate(viewDir.x * lastScale, viewDir.y * lastScale, viewDir.z * lastScale);
												ee.CopyValuesFrom(a); ee.Translate(viewDir.x * lastScale, viewDir.y * lastScale, viewDir.z * lastScale);

												// Each silhouette edge becomes the quad a, b, b',
												// a', where the primed points are offset along
												// viewDir times lastScale. Example: a at (0,0,0),
												// viewDir (0,-1,0) and lastScale 10 put a' at
												// (0,-10,0). The winding follows v1 to v2, and the
												// face culling set in SetupLightsAndRender acts on
												// it.
												Gl.glVertex3d(a.x, a.y, a.z);
												Gl.glVertex3d(b.x, b.y, b.z);
												Gl.glVertex3d(es.x, es.y, es.z);
												Gl.glVertex3d(ee.x, ee.y, ee.z);
												}
										Gl.glEnd();
										}
								}

						if(renderPass == 4)
								{
								IDisplayList displaylist = node.DisplayList;

								// Check if drawable
								if(displaylist != null && displaylist.FaceCount > 0 && displaylist.VertexCount > 0)
										{
										IMaterial material = displaylist.Material;
										if(material == null) material = SceneManager.DefaultMaterial;

										if(SelectionMethod == SelectionMode.Material && node.IsSelected)
												{
												SceneManager.SelectionMaterial.TwoSided = material.TwoSided;
												material = SceneManager.SelectionMaterial;
												}
										else if(node.IsTransparent) material = SceneManager.TransparentMaterial;
										else if(node.IsHighlighted) material = SceneManager.HighlightMaterial;
										else if(node.IsCustomized) material = SceneManager.CustomMaterial;

										// Defer transparent rendering to later
										if(material.HasTransparency)
												return;

										// Applies the full material, then additive blending with
										// depth writes off and back-face culling, so this light's
										// contribution adds onto the image without writing depth.
										// This state is set per node and stays in effect after the
										// pass.
										ApplyMaterial(material, false, node.TextureTransform.Matrix);

										Gl.glEnable(Gl.GL_BLEND);
										Gl.glBlendFunc(Gl.GL_ONE, Gl.GL_ONE);
										Gl.glDepthMask(Gl.GL_FALSE);

										Gl.glEnable(Gl.GL_CULL_FACE);
										Gl.glCullFace(Gl.GL_BACK);

										DrawDisplayList(displaylist);
										}
								}

						// Pass 5 only draws overlays and collects snap points, resetting the color
						// to black after each overlay.
						if(renderPass == 5)
								{
								if(node.Selected && SelectionMethod == SelectionMode.Wireframe)
										{
										DrawBoundsBox(node);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								// Draw line overlay
								if(node.HasLines3D)
										{
										DrawLines3D(node);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								// Draw normals overlay
								if(ShowVertexNormals || ShowFaceNormals)
										{
										DrawNormals(node, ShowVertexNormals, ShowFaceNormals);
										Gl.glColor3d(0.0, 0.0, 0.0); // Restore OpenGL edge color
										}

								CollectSnapPoints(node);
								}
						}

				/// <summary>
				/// Lit surfaces with edges. SetupLights runs, then pass 1 draws lit faces with
				/// polygon offset, then pass 2 draws black antialiased lines with an LEQUAL depth
				/// test. Lighting is re-enabled at the end, while texturing and polygon offset stay
				/// off.
				/// </summary>
				private void RenderGraphPasses(ISceneGraph scene)
						{
						SetupLights(scene);

						Gl.glShadeModel(Gl.GL_SMOOTH);

						// Set up face offset for coincident wires
						Gl.glPolygonOffset(1, 1);
						Gl.glEnable(Gl.GL_POLYGON_OFFSET_FILL);
						Gl.glDepthFunc(Gl.GL_LESS);

						// Set default face color
						Gl.glColor3d(1.0, 1.0, 1.0);
						Gl.glEnable(Gl.GL_LIGHTING);

						// Pass 1 : faces
						renderPass = 1;

						RenderNodes(scene);

						// Restore face settings
						Gl.glDisable(Gl.GL_LIGHTING);
						Gl.glDisable(Gl.GL_TEXTURE_2D);
						Gl.glDisable(Gl.GL_POLYGON_OFFSET_FILL);

						// Set default edge color
						Gl.glColor3d(0.0, 0.0, 0.0);
						Gl.glDepthFunc(Gl.GL_LEQUAL);

						// Surface silhouette test
						Gl.glEnable(Gl.GL_LINE_SMOOTH);
						Gl.glEnable(Gl.GL_BLEND);
						Gl.glBlendFunc(Gl.GL_SRC_ALPHA, Gl.GL_ONE_MINUS_SRC_ALPHA);

						// Pass 2 : edges
						renderPass = 2;

						RenderNodes(scene);

						Gl.glEnable(Gl.GL_LIGHTING);
						Gl.glDisable(Gl.GL_LINE_SMOOTH);
						Gl.glDisable(Gl.GL_BLEND);

						renderPass = 0;
						}

				/// <summary>
				/// Multi-pass lighting. An ambient-only pass comes first. Then each of the first
				/// two light entries gets a stencil shadow-volume step, if it casts shadows, and an
				/// additive lit pass through GL_LIGHT0. An overlay pass comes last. Nothing is
				/// drawn when the scene has no lights.
				/// </summary>
				private void SetupLightsAndRender(ISceneGraph scene)
						{
						if(scene.Lights == null || scene.Lights.Count <= 0) return;

						int maxlights = glProperties.MaxLights;

						Gl.glEnable(Gl.GL_LIGHTING);
						// Every light unit up to MaxLights is switched off, so during pass 1 only
						// the global ambient and material emission light the faces, and later only
						// GL_LIGHT0, enabled per light, contributes.
						for(int i = 0; i < maxlights; i++)
								{
								Gl.glDisable(Gl.GL_LIGHT0 + i);
								}

						Color4 ambient = new Color4(0, 0, 0, 0);
						// The ambient contributions of enabled, visible lights with HasAmbient are
						// summed per channel before Normalize is called on the sum; for example,
						// two white lights with AmbientIntensity 0.6 sum to 1.2 per channel. The
						// explicit cast throws if an entry is not an ILightNode.
						for(int i = 0; i < scene.Lights.Count; i++)
								{
								ILightNode light = (ILightNode)scene.Lights[i];
								if(light == null || !light.Enabled || !light.Visible) continue;

								if(!light.HasAmbient) continue;

								ambient.r += light.LightColor.r * light.AmbientIntensity;
								ambient.g += light.LightColor.g * light.AmbientIntensity;
								ambient.b += light.LightColor.b * light.AmbientIntensity;
								}
						ambient.Normalize();

						// Set global ambient
						lightColorBuffer[0] = (float)ambient.r; lightColorBuffer[1] = (float)ambient.g; lightColorBuffer[2] = (float)ambient.b; lightColorBuffer[3] = 1.0f;
						Gl.glLightModelfv(Gl.GL_LIGHT_MODEL_AMBIENT, lightColorBuffer);; // Set scene ambient

						renderPass = 1;
						RenderNodes(scene);

						// Restore global ambient
						lightColorBuffer[0] = 0.0f; lightColorBuffer[1] = 0.0f; lightColorBuffer[2] = 0.0f; lightColorBuffer[3] = 1.0f;
						// The global ambient is reset to black so the later lit passes add only
						// each light's own contribution. lightColorBuffer[3] keeps this 1.0 for
						// the diffuse and specular colors set below.
						Gl.glLightModelfv(Gl.GL_LIGHT_MODEL_AMBIENT, lightColorBuffer);; // Restore scene ambient

						Gl.glDisable(Gl.GL_LIGHTING);
						Gl.glShadeModel(Gl.GL_SMOOTH);

						// Get scene diameter for offsetting directional spotlight
						lastScale = scene.WorldBounds.SphereRadius * 2;

						// Only draw the first 2 lights
						for(int i = 0; i < Math.Min(2, scene.Lights.Count); i++)
								{
								// Only indexes 0 and 1 are considered, so a disabled or invisible
								// light in either slot is not replaced by a later one. Each light
								// reuses GL_LIGHT0, and since its pass 4 is additive, the two
								// lights' results sum.
								ILightNode light = (ILightNode)scene.Lights[i];
								if(light == null || !light.Enabled || !light.Visible) continue;

								Matrix4 mat;

								if(light.HasPosition && light.HasDirection)
										{
										// For a light with both position and direction, the
										// position takes the full world matrix with w set to 1,
										// making it positional. The direction takes a copy with
										// its translation entries zeroed, so only rotation and
										// scale apply, and is then normalized.
										mat = new Matrix4(light.WorldTransform.Matrix);
										Matrix4 imat = new Matrix4(mat);
										imat[3, 0] = imat[3, 1] = imat[3, 2] = 0.0f;

										Vector3 lpos = light.Position.Transformed(mat);
										lightPositionBuffer[0] = (float)(lpos.x); lightPositionBuffer[1] = (float)(lpos.y); lightPositionBuffer[2] = (float)(lpos.z); lightPositionBuffer[3] = 1.0f;
										Gl.glLightfv(Gl.GL_LIGHT0, Gl.GL_POSITION, lightPositionBuffer);; // Set light position
																	  // Rotation only for direction
										Vector3 ldir = light.Direction.Transformed(imat);
										ldir.Normalize();
										lightDirectionBuffer[0] = (float)ldir.x; lightDirectionBuffer[1] = (float)ldir.y; lightDirectionBuffer[2] = (float)ldir.z; lightDirectionBuffer[3] = 0.0f;
										Gl.glLightfv(Gl.GL_LIGHT0, Gl.GL_SPOT_DIRECTION, lightDirectionBuffer);; // Set spot light direction

										// lastPoint is what passes 2 and 3 use as viewDir for the
										// silhouette test and the extrusion; here it is the
										// light's world position.
										lastPoint = lpos;
										}
								else if(light.HasDirection)
										{
										// For a directional light, the world-transformed,
										// normalized direction is negated and written as
										// GL_POSITION with w 0, which OpenGL treats as a direction
										// toward the light. lastPoint keeps the direction without
										// the negation.
										mat = new Matrix4(light.WorldTransform.Matrix);
										mat[3, 0] = mat[3, 1] = mat[3, 2] = 0.0f;

										Vector3 lpos = light.Direction.Transformed(mat);
										lpos.Normalize();
										lightDirectionBuffer[0] = (float)-lpos.x; lightDirectionBuffer[1] = (float)-lpos.y; lightDirectionBuffer[2] = (float)-lpos.z; lightDirectionBuffer[3] = 0.0f;
										Gl.glLightfv(Gl.GL_LIGHT0, Gl.GL_POSITION, lightDirectionBuffer);; // Vector from the point to the light

										lastPoint = lpos;
										}
								else if(light.HasPosition)
										{
										// For a point light, Position takes the full world
										// transform with w 1, and lastPoint becomes that position.
										mat = new Matrix4(light.WorldTransform.Matrix);

										Vector3 lpos = light.Position.Transformed(mat);
										lightPositionBuffer[0] = (float)(lpos.x); lightPositionBuffer[1] = (float)(lpos.y); lightPositionBuffer[2] = (float)(lpos.z); lightPositionBuffer[3] = 1.0f;
										Gl.glLightfv(Gl.GL_LIGHT0, Gl.GL_POSITION, lightPositionBuffer);; // Set light position

										lastPoint = lpos;
										}
								else
										{
										// A light with neither a position nor a direction is
										// skipped entirely, including its shadow and lit passes.
										continue;
										}

								if(light.HasCone)
										{
										// GL_SPOT_CUTOFF is a half angle from the axis, so the
										// angle, converted from radians to degrees, is halved.
										// CutoffExponent is scaled by 128, the top of OpenGL's
										// spot exponent range. Example: a CutoffAngle of π/2 gives
										// 90 degrees and a cutoff of 45; a CutoffExponent of 0.5
										// gives 64.
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_SPOT_CUTOFF, (float)(Util.RadiansToDegrees(light.CutoffAngle) / 2.0f));
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_SPOT_EXPONENT, (float)light.CutoffExponent * 128.0f);
										}
								else
										{
										// A cutoff of 180 is OpenGL's value for a light that
										// shines in all directions, and exponent 0 removes the
										// falloff.
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_SPOT_CUTOFF, 180.0f);
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_SPOT_EXPONENT, 0.0f);
										}

								if(light.HasDistanceAttenuation)
										{
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_CONSTANT_ATTENUATION, (float)light.ConstantAttenuation);
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_LINEAR_ATTENUATION, (float)light.LinearAttenuation);
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_QUADRATIC_ATTENUATION, (float)light.QuadraticAttenuation);
										}
								else
										{
										// Constant 1, linear 0 and quadratic 0 mean no attenuation
										// with distance.
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_CONSTANT_ATTENUATION, 1.0f);
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_LINEAR_ATTENUATION, 0.0f);
										Gl.glLightf(Gl.GL_LIGHT0, Gl.GL_QUADRATIC_ATTENUATION, 0.0f);
										}

								// Diffuse and specular both get LightColor times Intensity.
								lightColorBuffer[0] = (float)(light.LightColor.r * light.Intensity);
								lightColorBuffer[1] = (float)(light.LightColor.g * light.Intensity);
								lightColorBuffer[2] = (float)(light.LightColor.b * light.Intensity);
								Gl.glLightfv(Gl.GL_LIGHT0, Gl.GL_DIFFUSE, lightColorBuffer);
								Gl.glLightfv(Gl.GL_LIGHT0, Gl.GL_SPECULAR, lightColorBuffer);

								if(light.CastsShadows)
										{
										// Setup depth fail shadows
										Gl.glClearStencil(0);
										// Depth-fail shadow volumes. The stencil is cleared for
										// each light, and color and depth writes are turned off.
										// The volume quads from passes 2 and 3 then change the
										// stencil only where they fail the depth test against the
										// depth buffer already filled.
										Gl.glClear(Gl.GL_STENCIL_BUFFER_BIT);
										Gl.glEnable(Gl.GL_STENCIL_TEST);
										Gl.glStencilFunc(Gl.GL_ALWAYS, 0, -1);
										Gl.glStencilMask(-1);

										// Current depth buffer is needed
										Gl.glEnable(Gl.GL_DEPTH_TEST);
										Gl.glDepthFunc(Gl.GL_LESS);
										Gl.glEnable(Gl.GL_CULL_FACE);
										Gl.glDisable(Gl.GL_LIGHTING);
										// Colors should not be changed, disable draw buffers
										Gl.glColorMask(Gl.GL_FALSE, Gl.GL_FALSE, Gl.GL_FALSE, Gl.GL_FALSE);
										Gl.glDepthMask(Gl.GL_FALSE);

										// Pass 2 culls front faces, so the volumes' back faces
										// increment the stencil on depth fail. Pass 3 culls back
										// faces, so their front faces decrement it. A pixel left
										// at a nonzero count lies inside a volume.
										Gl.glCullFace(Gl.GL_FRONT);
										Gl.glStencilOp(Gl.GL_KEEP, Gl.GL_INCR_WRAP, Gl.GL_KEEP);
										renderPass = 2;
										RenderNodes(scene);

										Gl.glCullFace(Gl.GL_BACK);
										Gl.glStencilOp(Gl.GL_KEEP, Gl.GL_DECR_WRAP, Gl.GL_KEEP);
										renderPass = 3;
										RenderNodes(scene);

										// Color writes come back, and the depth test becomes EQUAL
										// so pass 4 only touches surfaces already in the depth
										// buffer. The stencil test passes only at 0, the
										// unshadowed pixels. Depth writes stay off.
										Gl.glColorMask(Gl.GL_TRUE, Gl.GL_TRUE, Gl.GL_TRUE, Gl.GL_TRUE);
										Gl.glDepthFunc(Gl.GL_EQUAL);
										Gl.glStencilFunc(Gl.GL_EQUAL, 0, -1);
										Gl.glStencilOp(Gl.GL_KEEP, Gl.GL_KEEP, Gl.GL_KEEP);
										}
								else
										{
										// Without shadows, pass 4 runs with the stencil test off.
										Gl.glDisable(Gl.GL_STENCIL_TEST);
										}

								Gl.glEnable(Gl.GL_LIGHT0);
								Gl.glEnable(Gl.GL_LIGHTING);
								// Additive ONE, ONE blending adds this light's lit result onto
								// what is already in the color buffer.
								Gl.glEnable(Gl.GL_BLEND);
								Gl.glBlendFunc(Gl.GL_ONE, Gl.GL_ONE);
								renderPass = 4;
								RenderNodes(scene);
								}

						// Light-loop state is restored before the overlay pass: depth writes on,
						// an LEQUAL depth test, stencil off and back-face culling. GL_CULL_FACE
						// and GL_BLEND stay enabled if a shadow step or a pass-4 step turned them
						// on.
						Gl.glDepthMask(Gl.GL_TRUE);
						Gl.glDepthFunc(Gl.GL_LEQUAL);
						Gl.glStencilFunc(Gl.GL_ALWAYS, 0, -1);
						Gl.glDisable(Gl.GL_STENCIL_TEST);
						Gl.glCullFace(Gl.GL_BACK);

						renderPass = 5;
						RenderNodes(scene);

						renderPass = 0;
						}
				}
		}
