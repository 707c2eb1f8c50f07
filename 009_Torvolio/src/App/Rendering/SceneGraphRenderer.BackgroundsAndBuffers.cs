using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Renderer;
using Tao.OpenGl;

namespace App.Rendering
{
	/// <summary>
	/// Renderer that uses OpenGL 2.0 as renderer.
	/// </summary>
	internal partial class SceneGraphRenderer : SceneRenderer
	{
		#region OpenGL background rendering (internal)
		/// <summary>
		/// Renders a text node with OpenGL. This method is used internally.
		/// </summary>
		/// <param name="node">Node containing a single text, the first <see cref="Text3DData" /> element is rendered.
		/// The node itself has no other effects.</param>
		public override void RenderText(ISceneNode node)
		{
			// A node with null or empty TextData draws nothing and changes no GL state.
			if (!(node.TextData?.Count > 0))
				return;

			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();
			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();
			Gl.glDisable(Gl.GL_LIGHTING);
			Gl.glDisable(Gl.GL_TEXTURE_2D);
			Gl.glDisable(Gl.GL_BLEND);

			Matrix4 matWc2Vrc = GetWc2Vrc();
			Matrix4 matVrc2Npc = GetVrc2Npc();

			Text3DData data = node.TextData[0]; // the text to draw
			string str = data.Text;
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
			Color4 col = new Color4(data.Color);
			Gl.glColor4d(col.r, col.g, col.b, 1.0);
			Vector3 v = new Vector3(data.WorldPosition);
			v.Transform(matWc2Vrc);
			// TransformPoint returns the homogeneous w. Dividing by it below turns the view-space
			// point into normalized device coordinates, because both matrices here were reset to
			// identity.
			double view_z = TransformPoint(v, matVrc2Npc);
			v = v * (1.0 / view_z);

			// Text is scaled to a fixed pixel size, whatever the viewport height. The projection
			// is identity, so the viewport height spans 2 units and one glyph unit covers 36 /
			// Height units, which is always 18 pixels. For example, with Height = 720 the scale is
			// 0.05.
			double zoom = 1.0 / Height * 36;

			// Pulling z towards the viewer by 0.05 keeps the label in front of the surface at the
			// anchored point.
			Gl.glTranslated(v.x, v.y, v.z - 0.05);
			Gl.glScaled(zoom, zoom, 1);

			DrawLabelText(str);

			// Blending and texturing are switched on here whether or not they were on before this
			// call.
			Gl.glEnable(Gl.GL_BLEND);
			Gl.glEnable(Gl.GL_TEXTURE_2D);

			// Matrices are popped in reverse order of the pushes: the label matrix, then
			// projection, then the outer modelview.
			Gl.glPopMatrix();
			Gl.glEnable(Gl.GL_LIGHTING);
			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPopMatrix();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Renders the background as a tiled image.
		/// </summary>
		/// <param name="texture">Tiled texture/image. Does not need to tile perfectly.</param>
		private void DrawTiledBackground(ITexture texture)
		{
			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();
			Gl.glOrtho(0, Width, Height, 0, -1, 1);
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();

			int offsetX = ImageOffsetX;
			int offsetY = ImageOffsetY;

			// This shifts the start leftwards by whole tiles until it is at or below zero, so the
			// first column covers the left edge. For example, offset 70 with width 64 becomes -58.
			// Width and Height must be positive, or these loops never end.
			while (offsetX > 0)
				offsetX -= texture.Width;

			while (offsetY > 0)
				offsetY -= texture.Height;

			double tileW = texture.Width;
			double tileH = texture.Height;

			Gl.glBegin(Gl.GL_QUADS);
			Gl.glColor3d(1, 1, 1);

			for (double y = offsetY; y < Height; y += tileH)
				for (double x = offsetX; x < Width; x += tileW)
				{
					Gl.glTexCoord2d(0, 0);
					Gl.glVertex3d(x, y, -0);
					Gl.glTexCoord2d(1, 0);
					Gl.glVertex3d(x + tileW, y, -0);
					Gl.glTexCoord2d(1, 1);
					Gl.glVertex3d(x + tileW, y + tileH, -0);
					Gl.glTexCoord2d(0, 1);
					Gl.glVertex3d(x, y + tileH, -0);
				}

			Gl.glEnd();

			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPopMatrix();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Renders the background as an image stretched to the whole viewport,
		/// distored if the viewport's aspect does not correpond to the image.
		/// </summary>
		private void DrawStretchedBackground()
		{
			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();
			Gl.glOrtho(0, Width, Height, 0, -1, 1);
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();

			Gl.glBegin(Gl.GL_QUADS);
			Gl.glColor3d(1, 1, 1);
			Gl.glTexCoord2d(0, 0);
			Gl.glVertex3d(0, 0, -0);
			Gl.glTexCoord2d(1, 0);
			Gl.glVertex3d(Width, 0, -0);
			Gl.glTexCoord2d(1, 1);
			Gl.glVertex3d(Width, Height, -0);
			Gl.glTexCoord2d(0, 1);
			Gl.glVertex3d(0, Height, -0);
			Gl.glEnd();

			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPopMatrix();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Renders the background as an image centered and not scaled to its original size.
		/// </summary>
		/// <param name="texture">Texture/image.</param>
		private void DrawCenteredBackground(ITexture texture)
		{
			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();
			Gl.glOrtho(0, Width, Height, 0, -1, 1);
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();

			// The integer shift halves the spare space. An image larger than the viewport gives a
			// negative offset and is cropped evenly on both sides. For example, (800 - 512) >> 1 =
			// 144.
			double xOff = (Width - texture.Width) >> 1;
			double yOff = (Height - texture.Height) >> 1;
			double w = texture.Width;
			double h = texture.Height;

			Gl.glBegin(Gl.GL_QUADS);
			Gl.glColor3d(1, 1, 1);
			Gl.glTexCoord2d(0, 0);
			Gl.glVertex3d(xOff, yOff, -0);
			Gl.glTexCoord2d(1, 0);
			Gl.glVertex3d(xOff + w, yOff, -0);
			Gl.glTexCoord2d(1, 1);
			Gl.glVertex3d(xOff + w, yOff + h, -0);
			Gl.glTexCoord2d(0, 1);
			Gl.glVertex3d(xOff, yOff + h, -0);
			Gl.glEnd();

			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPopMatrix();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Renders the background as a textured sphere around the camera, turning with the camera's orientation.
		/// </summary>
		private void DrawEnvironmentSphere(ICameraNode camera)
		{
			ICameraNode cam = camera;
			if (cam == null)
				return;

			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();
			// The sphere has radius 1, which lies between the near plane (0.1) and the far plane
			// (500), so the whole shell is visible.
			Glu.gluPerspective(45, (double)Width / Height, 0.1, 500);
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();

			Vector3 dir = cam.Direction;
			// The eye stays at the origin, so only the camera's orientation moves the backdrop and
			// its position has no effect.
			Glu.gluLookAt(0.0f, 0.0f, 0.0f,
				dir.x, dir.y, dir.z,
				cam.Up.x, cam.Up.y, cam.Up.z);

			// build a sphere made of quads using polar coordinates...
			int numSegments = 40;
			int numSlices = numSegments / 2;
			double i_segments = 1.0 / numSlices;
			double i_slices = 1.0 / numSlices;

			Gl.glBegin(Gl.GL_QUADS);
			Gl.glColor3d(1, 1, 1);
			for (int slice = 0; slice < numSlices; slice++)
			{
				// observe: phi ranges from -PI/2 to +PI/2
				double phi = slice * 2 * Math.PI / numSegments - Math.PI / 2;
				double cphi = Math.Cos(phi);
				double sphi = -Math.Sin(phi);

				double phi2 = (slice + 1) * 2 * Math.PI / numSegments - Math.PI / 2;
				double cphi2 = Math.Cos(phi2);
				double sphi2 = -Math.Sin(phi2);

				double sphi_a = sphi;
				double sphi2_a = sphi2;

				double v = slice * i_slices;
				double v2 = (slice + 1) * i_slices;

				// The first ring's z is pinned to 0.5, and the last ring's z to -0.5 below,
				// instead of the sine value.
				if (slice == 0)
				{
					sphi_a = 0.5;
				}
				else if (slice == numSlices - 1)
				{
					sphi2_a = -0.5;
				}

				for (int segment = 0; segment < numSegments; segment++)
				{
					double theta = segment * 2 * Math.PI / numSlices;
					double ctheta = Math.Cos(theta);
					double stheta = Math.Sin(theta);

					double theta2 = (segment + 1) * 2 * Math.PI / numSlices;
					double ctheta2 = Math.Cos(theta2);
					double stheta2 = Math.Sin(theta2);

					// compute quad points...
					double ct_cp = cphi * ctheta;
					double st_cp = cphi * stheta;

					double ct_sp = cphi2 * ctheta;
					double st_sp = cphi2 * stheta;

					double cp_ct = cphi2 * ctheta2;
					double cp_st = cphi2 * stheta2;

					double sp_ct = cphi * ctheta2;
					double sp_st = cphi * stheta2;

					double u0 = 1.0 - segment * i_segments;
					double u1 = 1.0 - (segment + 1.0) * i_segments;

					Gl.glTexCoord2d(u0, v);
					Gl.glVertex3d(ct_cp, st_cp, sphi_a);

					Gl.glTexCoord2d(u0, v2);
					Gl.glVertex3d(ct_sp, st_sp, sphi2_a);

					Gl.glTexCoord2d(u1, v2);
					Gl.glVertex3d(cp_ct, cp_st, sphi2_a);

					Gl.glTexCoord2d(u1, v);
					Gl.glVertex3d(sp_ct, sp_st, sphi_a);
				}
			}
			Gl.glEnd();
			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPopMatrix();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Renders the background as a gradient color. The gradient is uniform in azimath, it varyies in colatitude.
		/// </summary>
		private void DrawGradientSphere(ICameraNode camera)
		{
			ICameraNode cam = camera;
			if (cam == null)
				return;
			// Smooth shading is needed so the colours set per ring blend across each quad instead
			// of jumping.
			Gl.glShadeModel(Gl.GL_SMOOTH);

			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();
			Glu.gluPerspective(45, (double)Width / Height, 0.1, 500);
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
			Gl.glLoadIdentity();

			Vector3 dir = cam.Direction;
			Glu.gluLookAt(0.0f, 0.0f, 0.0f,
				dir.x, dir.y, dir.z,
				cam.Up.x, cam.Up.y, cam.Up.z);
			// build a sphere made of quads using polar coordinates...
			int numSegments = 40;
			int numSlices = numSegments / 2;

			int halfSlices = numSlices / 2;
			// The upper half of the slices blends from TopColor towards HighColor, and the lower
			// half from LowColor towards BottomColor. Dividing by halfSlices + 1 stops each half
			// one step short of its end colour. With 20 slices, halfSlices is 10 and each step is
			// 1/11 of the difference, so slice 9 ends at 10/11.
			Color4 diff = (HighColor - TopColor) / (halfSlices + 1);
			Color4 diff2 = (BottomColor - LowColor) / (halfSlices + 1);

			Gl.glBegin(Gl.GL_QUADS);
			Gl.glColor3d(1, 1, 1);
			for (int slice = 0; slice < numSlices; slice++)
			{
				// observe: phi ranges from -PI/2 to +PI/2
				double phi = slice * 2 * Math.PI / numSegments - Math.PI / 2;
				double cphi = Math.Cos(phi);
				double sphi = -Math.Sin(phi);

				double phi2 = (slice + 1) * 2 * Math.PI / numSegments - Math.PI / 2;
				double cphi2 = Math.Cos(phi2);
				double sphi2 = -Math.Sin(phi2);

				double sphi_a = sphi;
				double sphi2_a = sphi2;

				if (slice == 0)
				{
					sphi_a = 0.5;
				}
				else if (slice == numSlices - 1)
				{
					sphi2_a = -0.5;
				}

				Color4 col;
				Color4 col2;

				if (slice >= halfSlices)
				{
					col = LowColor + diff2 * (slice - halfSlices);
					col2 = LowColor + diff2 * (slice + 1 - halfSlices);
				}
				else
				{
					col = TopColor + diff * slice;
					col2 = TopColor + diff * (slice + 1);
				}

				for (int segment = 0; segment < numSegments; segment++)
				{
					double theta = segment * 2 * Math.PI / numSlices;
					double ctheta = Math.Cos(theta);
					double stheta = Math.Sin(theta);

					double theta2 = (segment + 1) * 2 * Math.PI / numSlices;
					double ctheta2 = Math.Cos(theta2);
					double stheta2 = Math.Sin(theta2);

					// compute quad points...
					double ct_cp = cphi * ctheta;
					double st_cp = cphi * stheta;

					double ct_sp = cphi2 * ctheta;
					double st_sp = cphi2 * stheta;

					double cp_ct = cphi2 * ctheta2;
					double cp_st = cphi2 * stheta2;

					double sp_ct = cphi * ctheta2;
					double sp_st = cphi * stheta2;

					// The upper edge of the quad takes the next ring's colour and the lower edge
					// takes this ring's colour, so neighbouring slices meet without a visible
					// seam.
					Gl.glColor3d(col2.r, col2.g, col2.b);
					Gl.glVertex3d(ct_sp, st_sp, sphi2_a);
					Gl.glVertex3d(cp_ct, cp_st, sphi2_a);
					
					Gl.glColor3d(col.r, col.g, col.b);
					Gl.glVertex3d(sp_ct, sp_st, sphi_a);
					Gl.glVertex3d(ct_cp, st_cp, sphi_a);
				}
			}
			Gl.glEnd();
			Gl.glMatrixMode(Gl.GL_PROJECTION);
			Gl.glPopMatrix();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Renders the background if supported by OpenGL using a 3D mesh.
		/// </summary>
		/// <param name="camera">Camera whose orientation is used for the environment image and gradient backgrounds.</param>
		private void DrawBackground(ICameraNode camera)
		{
			Color4 bg = BackgroundColor;
			// Alpha is cleared to 0 whatever the background colour is.
			Gl.glClearColor((float)bg.r, (float)bg.g, (float)bg.b, 0.0f);
			Gl.glClear(Gl.GL_COLOR_BUFFER_BIT | Gl.GL_DEPTH_BUFFER_BIT);

			if (BackgroundMode == BackgroundMode.NoBackground)
				return;

			ITexture bgTex = null;

			// Depth testing is off while the backdrop draws, so it never hides scene geometry
			// drawn afterwards.
			Gl.glDisable(Gl.GL_LIGHTING);
			Gl.glDisable(Gl.GL_DEPTH_TEST);
			Gl.glDepthMask(Gl.GL_FALSE);

			Gl.glDisable(Gl.GL_CULL_FACE);

			if (BackgroundMode != BackgroundMode.GradientColors)
			{
				bgTex = BackgroundImage;

				int textureId = textureCache.TextureToGL(bgTex);
				// A negative id means the image has no GL texture. State changed above is restored
				// before the early return, so the scene still renders with depth testing and
				// culling.
				if (textureId < 0)
				{
					Gl.glEnable(Gl.GL_DEPTH_TEST);
					Gl.glDepthMask(Gl.GL_TRUE);
					Gl.glEnable(Gl.GL_CULL_FACE);

					return;
				}

				if (bgTex.AlphaChannel) // bind the texture, its alpha channel and other stuff
					Gl.glEnable(Gl.GL_BLEND); // note that blending must be enabled if you are using alpha border
				else
					Gl.glDisable(Gl.GL_BLEND);

				Gl.glEnable(Gl.GL_TEXTURE_2D);
				Gl.glDisable(Gl.GL_TEXTURE_GEN_S);
				Gl.glDisable(Gl.GL_TEXTURE_GEN_T);
				Gl.glTexGeni(Gl.GL_S, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
				Gl.glTexGeni(Gl.GL_T, Gl.GL_TEXTURE_GEN_MODE, Gl.GL_EYE_LINEAR);
				Gl.glBindTexture(Gl.GL_TEXTURE_2D, textureId);

				// Reset texture coordinates transformation matrix
				Gl.glMatrixMode(Gl.GL_TEXTURE);
				Gl.glLoadIdentity();
				Gl.glMatrixMode(Gl.GL_MODELVIEW);
			}
			else
				Gl.glDisable(Gl.GL_TEXTURE_2D);

			switch (BackgroundMode)
			{
				case BackgroundMode.ImageStretch: DrawStretchedBackground(); break;
				case BackgroundMode.ImageTile: DrawTiledBackground(bgTex); break;
				case BackgroundMode.ImageCenter: DrawCenteredBackground(bgTex); break;
				case BackgroundMode.ImageEnvMap: DrawEnvironmentSphere(camera); break;
				case BackgroundMode.GradientColors: DrawGradientSphere(camera); break;
			}

			Gl.glEnable(Gl.GL_DEPTH_TEST);
			Gl.glDepthMask(Gl.GL_TRUE);
			Gl.glEnable(Gl.GL_CULL_FACE);
		}
		#endregion

		/// <summary>
		/// This methods asks if there is already a buffer allocated for that display list.
		/// </summary>
		/// <param name="dl">Display list for which to search.</param>
		/// <param name="vertexBuffer">OpenGL-ID of the vertex buffer containing the vertex data of the display list. Is -1, if none was found.</param>
		/// <param name="normalBuffer">OpenGL-ID of the vertex buffer containing the normal-vertex data of the display list. Is -1, if none was found.</param>
		/// <param name="texcoordBuffer">OpenGL-ID of the vertex buffer containing the texture coordinate data of the display list. Is -1, if none was found.</param>
		/// <param name="faceNormalBuffer">OpenGL-ID of the vertex buffer containing the normal-face data of the display list. Is -1, if none was found.</param>
		/// <returns>If a buffer entry was found.</returns>
		private bool TryGetBufferIds(IDisplayList dl, out int vertexBuffer, out int normalBuffer, out int texcoordBuffer, out int faceNormalBuffer)
		{
			// The out values are -1 on every path that returns false.
			vertexBuffer = normalBuffer = texcoordBuffer = faceNormalBuffer = -1;

			if (bufferCache == null || dl == null || dl.SceneNode == null)
				return false;

			if (bufferCache.ContainsKey(dl.SceneNode.GUID))
			{
				var listInfo = bufferCache[dl.SceneNode.GUID];
				// Each lookup stamps the current frame, which keeps the entry from being pruned by
				// PruneStaleBuffers.
				listInfo.lastFrame = currentFrame;

				vertexBuffer = listInfo.vertexID;
				normalBuffer = listInfo.normalID;
				texcoordBuffer = listInfo.texcoordID;
				faceNormalBuffer = listInfo.faceNormalID;
				return true;
			}
			else
				return false;
		}

		/// <summary>
		/// Gets the tangent cache of a vertex buffer. Tangents are computed if not cached yet; returns null if no buffer entry exists for <paramref name="dl"/>.
		/// </summary>
		/// <param name="dl">The display-list containing the node.</param>
		/// <returns>Tangents, three floats per face vertex.</returns>
		private float[] GetTangents(IDisplayList dl)
		{
			if (bufferCache == null || dl == null || dl.SceneNode == null)
				return null;

			if (bufferCache.ContainsKey(dl.SceneNode.GUID))
			{
				var listInfo = bufferCache[dl.SceneNode.GUID];

				if (listInfo.tangents == null)
				{
					int[] idx = new int[3];
					// The layout holds three floats per face corner and matches the unindexed
					// vertex buffers, so tangent i lines up with vertex i.
					listInfo.tangents = new float[dl.FaceCount * 3 * 3];

					int t = 0;
					Vector3 v1 = new Vector3(), v2 = new Vector3(), v3 = new Vector3();
					Vector2 vt1 = new Vector2(), vt2 = new Vector2(), vt3 = new Vector2();
					Vector3 normal = new Vector3();

					// Calc tangents for all faces
					for (int i = 0; i < dl.FaceCount; i++)
					{
						dl.GetFaceNormal(i, normal);
						dl.GetFace(i, ref idx[0], ref idx[1], ref idx[2]);

						for (int j = 0; j < 3; j++)
						{
							// For each corner, the other two corners in cyclic order are taken, so
							// every corner gets its own tangent from its neighbouring edges.
							int v0 = j, v0p = (v0 + 1) % 3, v0m = (v0 + 2) % 3;

							dl.GetVertex(idx[v0], v1);
							dl.GetVertex(idx[v0p], v2);
							dl.GetVertex(idx[v0m], v3);
							dl.GetTexcoord(idx[v0], vt1);
							dl.GetTexcoord(idx[v0p], vt2);
							dl.GetTexcoord(idx[v0m], vt3);

							Vector3 e1 = v3 - v2;
							Vector3 e0 = v1 - v2;
							double dU = vt3.x - vt2.x;
							double dU0 = vt1.x - vt2.x;
							Vector3 tangent = e1 * dU0 - e0 * dU;

							// If the u differences give a zero-length tangent, the v differences
							// are used instead.
							if (tangent.Normalize() < double.Epsilon)
							{
								dU = vt3.y - vt2.y;
								dU0 = vt1.y - vt2.y;
								tangent = e1 * dU0 - e0 * dU;
								tangent.Normalize();
							}

							// make sure tangent is orthogonal to normal
							Vector3 t2 = (tangent - normal * normal.DotProduct(tangent)).Normalized();

							listInfo.tangents[t] = (float)t2.x;
							listInfo.tangents[t + 1] = (float)t2.y;
							listInfo.tangents[t + 2] = (float)t2.z;
							t += 3;
						}
					}
				}
				return listInfo.tangents;
			}
			else
				return null;
		}

		/// <summary>
		/// Removes vertex information about a display list from the cache.
		/// </summary>
		/// <param name="dl">Display list to remove from cache.</param>
		private void RemoveBuffers(IDisplayList dl)
		{
			if (bufferCache == null || dl == null || dl.SceneNode == null)
				return;

			if (bufferCache.ContainsKey(dl.SceneNode.GUID))
			{
				var listInfo = bufferCache[dl.SceneNode.GUID];
				// The entry is removed first, so no later lookup can return ids that are being
				// deleted.
				bufferCache.Remove(dl.SceneNode.GUID);

				if (listInfo.vertexID >= 0)
					Gl.glDeleteBuffersARB(1, new int[] { listInfo.vertexID });

				if (listInfo.normalID >= 0)
					Gl.glDeleteBuffersARB(1, new int[] { listInfo.normalID });

				if (listInfo.texcoordID >= 0)
					Gl.glDeleteBuffersARB(1, new int[] { listInfo.texcoordID });

				if (listInfo.faceNormalID >= 0)
					Gl.glDeleteBuffersARB(1, new int[] { listInfo.faceNormalID });

				listInfo.tangents = null;
			}
		}

		/// <summary>
		/// Removes all display list infromation from the buffer cache.
		/// </summary>
		private void ClearBuffers()
		{
			if (bufferCache == null)
				return;

			// The dictionary is not changed while it is enumerated; it is emptied only after every
			// entry has been released.
			foreach (var buf in bufferCache)
			{
				var listInfo = buf.Value;

				if (listInfo != null)
				{
					if (listInfo.vertexID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.vertexID });

					if (listInfo.normalID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.normalID });

					if (listInfo.texcoordID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.texcoordID });

					if (listInfo.faceNormalID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.faceNormalID });

					listInfo.tangents = null;
				}
			}
			bufferCache.Clear();
		}

		/// <summary>
		/// Adds certain vertex buffer information about a display list into the cache.
		/// </summary>
		/// <param name="dl">The display list that was inserted.</param>
		/// <param name="vertexBuffer">OpenGL-ID of the vertex buffer containing the vertex data of the display list. Is -1, if none was found.</param>
		/// <param name="normalBuffer">OpenGL-ID of the vertex buffer containing the normal-vertex data of the display list. Is -1, if none was found.</param>
		/// <param name="texcoordBuffer">OpenGL-ID of the vertex buffer containing the texture coordinate data of the display list. Is -1, if none was found.</param>
		/// <param name="faceNormalBuffer">OpenGL-ID of the vertex buffer containing the normal-face data of the display list. Is -1, if none was found.</param>
		private void AddBufferEntry(IDisplayList dl, int vertexBuffer, int normalBuffer, int texcoordBuffer, int faceNormalBuffer)
		{
			if (dl == null || bufferCache == null || dl.SceneNode == null)
				return;

			BufferEntry listInfo = new BufferEntry();
			listInfo.vertexID = vertexBuffer;
			listInfo.normalID = normalBuffer;
			listInfo.texcoordID = texcoordBuffer;
			listInfo.faceNormalID = faceNormalBuffer;
			listInfo.lastFrame = currentFrame;
			listInfo.tangents = null;

			// Dictionary.Add throws if the key is already present, so callers must check with
			// TryGetBufferIds first, as TryCreateBuffers does.
			bufferCache.Add(dl.SceneNode.GUID, listInfo);
		}

		/// <summary>
		/// Creates a vertex buffer for the contents of a display list and adds it to the buffer cache. It the display list is already in the buffer, no action is performed.
		/// </summary>
		/// <param name="dl">Display list with contents that end up in the vertex buffer cache.</param>
		/// <param name="vertexBuffer">OpenGL-ID of the vertex buffer containing the vertex data of the display list. Is -1, if no vertex buffer object data available.</param>
		/// <param name="normalBuffer">OpenGL-ID of the vertex buffer containing the normal-vertex data of the display list. Is -1, if no normal-vertex buffer object data available.</param>
		/// <param name="texcoordBuffer">OpenGL-ID of the vertex buffer containing the texture coordinate data of the display list. Is -1, if no tex-coord buffer object data available.</param>
		/// <param name="faceNormalBuffer">OpenGL-ID of the vertex buffer containing the normal-face data of the display list. Is -1, if no face-normal buffer object data available.</param>
		/// <returns>If operation succeeded.</returns>
		private bool TryCreateBuffers(IDisplayList dl, out int vertexBuffer, out int normalBuffer, out int texcoordBuffer, out int faceNormalBuffer)
		{
			vertexBuffer = normalBuffer = texcoordBuffer = faceNormalBuffer = -1;

			// A display list with no vertices is never cached, and all of its ids stay -1.
			if (dl == null || dl.SceneNode == null || dl.VertexCount <= 0)
				return false;

			if (TryGetBufferIds(dl, out vertexBuffer, out normalBuffer, out texcoordBuffer, out faceNormalBuffer))
				return true;

			// Create new vertex buffer
			bool success = true;

			try
			{
				// The arrays are unindexed: each face expands into three corners, so shared
				// vertices are duplicated. The face normal is repeated at every corner.
				var vertices = new float[dl.FaceCount * 3 * 3];
				var normals = new float[dl.FaceCount * 3 * 3];
				var texcoords = new float[dl.FaceCount * 3 * 2];
				var faceNormals = new float[dl.FaceCount * 3 * 3];

				var idx = new int[3];
				Vector3 vec = new Vector3(), normal = new Vector3();
				Vector3 faceNormalVec = new Vector3();
				Vector2 texcoord = new Vector2();
				int v = 0, t = 0;
				for (int i = 0; i < dl.FaceCount; i++)
				{
					dl.GetFace(i, ref idx[0], ref idx[1], ref idx[2]);
					dl.GetFaceNormal(i, faceNormalVec);

					for (int j = 0; j < 3; j++)
					{
						dl.GetVertex(idx[j], vec);
						dl.GetNormal(idx[j], normal);
						dl.GetTexcoord(idx[j], texcoord);

						vertices[v] = (float)vec.x;
						vertices[v + 1] = (float)vec.y;
						vertices[v + 2] = (float)vec.z;

						normals[v] = (float)normal.x;
						normals[v + 1] = (float)normal.y;
						normals[v + 2] = (float)normal.z;

						texcoords[t] = (float)texcoord.x;
						texcoords[t + 1] = (float)texcoord.y;

						faceNormals[v] = (float)faceNormalVec.x;
						faceNormals[v + 1] = (float)faceNormalVec.y;
						faceNormals[v + 2] = (float)faceNormalVec.z;

						v += 3;
						t += 2;
					}
				}

				{
					int[] ids = new int[] { -1 };
					Gl.glGenBuffersARB(1, ids);
					vertexBuffer = ids[0];
					Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, vertexBuffer);
					// The byte size must match the array length: faces × 3 corners × components ×
					// 4 bytes.
					IntPtr pointer = new IntPtr(dl.FaceCount * 3 * 3 * sizeof(float));
					Gl.glBufferDataARB(Gl.GL_ARRAY_BUFFER_ARB, pointer, vertices, Gl.GL_STATIC_DRAW_ARB);

					Gl.glGenBuffersARB(1, ids);
					normalBuffer = ids[0];
					Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, normalBuffer);
					pointer = new IntPtr(dl.FaceCount * 3 * 3 * sizeof(float));
					Gl.glBufferDataARB(Gl.GL_ARRAY_BUFFER_ARB, pointer, normals, Gl.GL_STATIC_DRAW_ARB);

					Gl.glGenBuffersARB(1, ids);
					texcoordBuffer = ids[0];
					Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, texcoordBuffer);
					pointer = new IntPtr(dl.FaceCount * 3 * 2 * sizeof(float));
					Gl.glBufferDataARB(Gl.GL_ARRAY_BUFFER_ARB, pointer, texcoords, Gl.GL_STATIC_DRAW_ARB);

					Gl.glGenBuffersARB(1, ids);
					faceNormalBuffer = ids[0];
					Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, faceNormalBuffer);
					pointer = new IntPtr(dl.FaceCount * 3 * 3 * sizeof(float));
					Gl.glBufferDataARB(Gl.GL_ARRAY_BUFFER_ARB, pointer, faceNormals, Gl.GL_STATIC_DRAW_ARB);
				}
			}
			catch
			{
				// On any exception nothing is added to the cache and false is returned.
				success = false;
			}

			if (!success)
				return false;

			// Register Info in the buffer table
			AddBufferEntry(dl, vertexBuffer, normalBuffer, texcoordBuffer, faceNormalBuffer);

			return true;
		}

		private void PruneStaleBuffers()
		{
			if (bufferCache == null || bufferCache.Count <= 0)
				return;

			// cleanup all the vertex buffers that where not used for some time
			frameCounter++;
			// The scan runs on every 25th call only. An entry is released once currentFrame is
			// more than 200 past its last use.
			if (frameCounter < 25)
				return;

			frameCounter = 0;

			// Keys are collected and removed after the loop, because removing entries while
			// enumerating a Dictionary throws.
			List<Guid> removeList = null;

			foreach (var buf in bufferCache)
			{
				var listInfo = buf.Value;

				// if the buffer was not used in the last 200 frames destroy it...
				if (listInfo != null && (currentFrame - listInfo.lastFrame) > 200)
				{
					if (listInfo.vertexID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.vertexID });

					if (listInfo.normalID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.normalID });

					if (listInfo.texcoordID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.texcoordID });

					if (listInfo.faceNormalID >= 0)
						Gl.glDeleteBuffersARB(1, new int[] { listInfo.faceNormalID });

					listInfo.tangents = null;

					if (removeList == null)
						removeList = new List<Guid>();

					removeList.Add(buf.Key);
				}
			}

			if (removeList != null)
			{
				foreach (var key in removeList)
					bufferCache.Remove(key);
			}
		}

		private IDisplayList UnitQuadDisplayList
		{
			get
			{
				if (currentGeometry == null)
				{
					currentGeometry = SceneManager.CreateGeometryNode();
					// Each call passes position then texture coordinate, giving a unit square
					// whose texture coordinates equal its x and y.
					currentGeometry.AddVertex(0, 0, 0, 0, 0);
					currentGeometry.AddVertex(1, 0, 0, 1, 0);
					currentGeometry.AddVertex(1, 1, 0, 1, 1);
					currentGeometry.AddVertex(0, 1, 0, 0, 1);
					currentGeometry.AddFace();
				}
				return currentGeometry.DisplayList;
			}
		}

		private ITexture WhiteTexture
		{
			get
			{
				if (currentTexture == null)
				{
					currentTexture = SceneManager.CreateTexture("BaseTexture");
					currentTexture.CreateNew(32, 32);
					currentTexture.Clear(uint.MaxValue);
					currentTexture.Name = "Temporary Renderer Texture (white)";
					// The extra reference keeps the shared texture alive. ReleaseResources gives
					// it back.
					currentTexture.ReferenceCount++; // Do not delete it
				}
				return currentTexture;
			}
		}

		private void ReleaseResources()
		{
			DeleteProgram(ref programHandle01);
			DeleteProgram(ref gridTextureId);
			DeleteProgram(ref hatchTextureId);
			DeleteProgram(ref fixedColorProgram);
			DeleteProgram(ref programHandle05);
			DeleteProgram(ref gridBufferId);
			DeleteProgram(ref cursorBufferId);
			DeleteProgram(ref dimensionBufferId);
			DeleteProgram(ref alphaTexturedProgram);
			DeleteProgram(ref directionalProgram);
			DeleteProgram(ref lightMapId);
			DeleteProgram(ref auxTextureId);
			DeleteProgram(ref programHandle13);
			DeleteProgram(ref pointProgram);
			DeleteProgram(ref normalBufferId);
			DeleteProgram(ref programHandle16);
			DeleteProgram(ref indexBufferId);
			DeleteProgram(ref pickBufferId);
			DeleteProgram(ref measureBufferId);
			DeleteProgram(ref programHandle20);
			DeleteProgram(ref labelBufferId);
			DeleteProgram(ref markerBufferId);
			DeleteProgram(ref handleBufferId);

			DeleteShader(ref fixedColorVertexShader);
			DeleteShader(ref inklinedListId);
			DeleteShader(ref markerListId);
			DeleteShader(ref pickListId);
			DeleteShader(ref directionalVertexShader);
			DeleteShader(ref normalDirectionalVertexShader);
			DeleteShader(ref measureListId);
			DeleteShader(ref selectionListId);
			DeleteShader(ref pointVertexShader);
			DeleteShader(ref normalPointVertexShader);
			DeleteShader(ref edgeListId);
			DeleteShader(ref labelListId);
			DeleteShader(ref dimensionListId);
			DeleteShader(ref gridListId);
			DeleteShader(ref axisListId);
			DeleteShader(ref cursorListId);
			DeleteShader(ref handleListId);
			DeleteShader(ref anchorListId);
			DeleteShader(ref hatchListId);
			DeleteShader(ref arrowListId);
			DeleteShader(ref ghostListId);
			DeleteShader(ref alphaTextureId);
			DeleteShader(ref shaderHandle21);
			DeleteShader(ref gradientFragmentShader);
			DeleteShader(ref depthTextureId);
			DeleteShader(ref alphaTexturedFragmentShader);
			DeleteShader(ref directionalFragmentShader);
			DeleteShader(ref lastTextureHandle);
			DeleteShader(ref ambientTextureId);
			DeleteShader(ref emissiveTextureId);
			DeleteShader(ref bumpTextureId);
			DeleteShader(ref normalPointFragmentShader);
			DeleteShader(ref reflectTextureId);
			DeleteShader(ref lightmapTextureId);
			DeleteShader(ref decalTextureId);
			DeleteShader(ref backTextureId);
			DeleteShader(ref overlayTextureId);
			DeleteShader(ref frontTextureId);
			DeleteShader(ref fontTextureId);
			DeleteShader(ref cursorTextureId);

			SceneManager.DisposeSceneNode(currentGeometry);
			
			currentGeometry = null;

			// This releases the reference taken in WhiteTexture.
			if (currentTexture != null)
				currentTexture.ReferenceCount--;
			
			currentTexture = null;

			OpenGLProperties.DeleteFBO(ref colorRenderbuffer, ref depthRenderbuffer, ref fboDepthBuffer);

			if (backgroundTextureId >= 0)
			{
				Gl.glDeleteTextures(1, new int[] { backgroundTextureId });
				backgroundTextureId = -1;
			}
		}

		private void DeleteShader(ref int id)
		{
			if (id >= 0)
				Gl.glDeleteShader(id);

			// Resetting to -1 makes a second release of the same handle a no-op.
			id = -1;
		}

		private void DeleteProgram(ref int id)
		{
			if (id >= 0)
				Gl.glDeleteProgram(id);

			id = -1;
		}

		/// <summary>
		/// Prints the compiler log for a shader object.
		/// Checks if an error occurred while compiling.
		/// </summary>
		/// <param name="shader">Shader ID to check.</param>
		private void ReportShaderLog(int shader, string file)
		{
			int[] sz = new int[1];
			sz[0] = 0;
			Gl.glGetShaderiv(shader, Gl.GL_INFO_LOG_LENGTH, sz);

			// The reported length includes the terminating null, so only a value above 1 means
			// there is log text.
			if (sz[0] > 1)
			{
				var info = new System.Text.StringBuilder(sz[0] + 2);
				// The buffer is sized one larger than the reported length to leave room for the
				// terminator.
				Gl.glGetShaderInfoLog(shader, sz[0] + 1, null, info);
				LogWarning(file, info.ToString());
			}
			else
				LogWarning(file, "Empty compiler log(?!?)");
		}

		/// <summary>
		/// Prints the compiler log for a program object.
		/// Checks if an error occurred while linking.
		/// </summary>
		/// <param name="prog">Program ID to check.</param>
		private void ReportProgramLog(int prog, string file)
		{
			int[] sz = new int[1];
			sz[0] = 0;
			Gl.glGetProgramiv(prog, Gl.GL_INFO_LOG_LENGTH, sz);

			if (sz[0] > 1)
			{
				var info = new System.Text.StringBuilder(sz[0] + 2);
				Gl.glGetProgramInfoLog(prog, sz[0] + 1, null, info);
				LogWarning(file, info.ToString());
			}
			else
				LogWarning(file, "Empty compiler log(?!?).");
		}

		/// <summary>
		/// Compiles the given shader. 
		/// Checks if an error occurred while compiling.
		/// Returns -1 if an error occurred.
		/// </summary>
		/// <param name="kind">Shader type: <code>GL_FRAGMENT_SHADER</code> or <code>GL_VERTEX_SHADER</code>.</param>
		/// <param name="source">Source code of the shader.</param>
		/// <returns>The shader ID, or -1.</returns>
		private int CompileShader(int kind, string source)
		{
			string[] src = new string[1] { source };

			int shader = Gl.glCreateShader(kind);
			Gl.glShaderSource(shader, 1, src, null); /* load the (single) source string */
			try
			{
				Gl.glCompileShader(shader); /* compile the vertex shader */
			}
			catch
			{
				ReportShaderLog(shader, "CompileShader()");
				return -1;
			}

			/* check if shader compiled */
			int[] errorFlag = new int[1];
			errorFlag[0] = 0;
			Gl.glGetShaderiv(shader, Gl.GL_COMPILE_STATUS, errorFlag);
			// A failed compile returns -1 after logging, and the shader object is deleted
			// here.
			if (errorFlag[0] == Gl.GL_FALSE)
			{
				ReportShaderLog(shader, "CompileShader()");
				Gl.glDeleteShader(shader);
				return -1;
			}
			return shader;
		}
	}
}
