/*
 * Draws scene graphs with OpenGL into a Win32 window, and can also draw them into an offscreen
 * bitmap. GotWindow builds the device context, pixel format, GL context and font outline lists,
 * and LostWindow tears them down again in reverse. Render makes the context current under the
 * scene manager's render lock, tries RenderGlsl unless the mode is GouraudTextured, falls back to
 * RenderItGL, then swaps buffers. RenderToImage follows the same drawing path into a temporary
 * framebuffer object and copies the pixels into a Bitmap. If that yields no image, it falls back
 * to a separate "RendererImage" renderer. The texture, shadow map and buffer caches are shared
 * across frames and are advanced or evicted by the render and scene-change callbacks.
 */
using System;
using System.Security;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Collections.Generic;

using Tao.OpenGl;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Renderer;
using Torvolio.CyVisu.Windows;

namespace App.Rendering
{
	internal partial class SceneGraphRenderer : SceneRenderer
	{
		#region instance variables
		private int							frameCounter;
		private const int					SnapPointRadius2 = 25;
		private const int					MaxCachedObjects = 200;

		/// <summary>
		/// Per-frame drawing state; RenderItGL resets currentMaterial to null both before and after
		/// drawing so no material leaks between frames.
		/// </summary>
		private IGeometryNode				currentGeometry;
		private ITexture					currentTexture;
		private OpenGLProperties			glProperties;
		private int							previousFramebuffer;
		private int							renderPass;
		private IMaterial					currentMaterial;
		private ISceneGraph					currentGraph;
		/// <summary>
		/// Incremented once per Render call that has a live context, right before the caches are
		/// advanced to their next frame.
		/// </summary>
		private int							currentFrame;
		/// <summary>
		/// True only while RenderItGL redraws the selected nodes after the main pass.
		/// </summary>
		private bool						drawingSelection;
		/// <summary>
		/// vertexArray, normalArray, texCoordArray and faceIndices hold the arrays of the display
		/// list currently being drawn on the non-VBO paths of DrawDisplayList.
		/// </summary>
		private float[]						vertexArray;
		private float[]						normalArray;
		private float[]						texCoordArray;
		private int[]						faceIndices;
		/// <summary>
		/// Reused buffer for matrices handed to glMultMatrixd and glLoadMatrixd, overwritten on
		/// each transform.
		/// </summary>
		private double[]					matrixBuffer;
		private Vector3						lastPoint;
		private double						lastScale;

		private BufferEntryDictionary		bufferCache = new BufferEntryDictionary();
		private DisplayListList				displayLists = new DisplayListList();
		private DisplayListList				pendingDisplayLists = new DisplayListList();
		private Color4						backgroundColor = new Color4(1, 1, 1, 0);

		private int							fboDepthBuffer = -1;
		private int							depthRenderbuffer = -1;
		private int							colorRenderbuffer = -1;
		private int							shadowMapSize = 2048;
		private int							backgroundTextureId = -1;
		private int							fixedColorVertexShader = -1;
		private int							inklinedListId = -1;
		private int							directionalVertexShader = -1;
		private int							measureListId = -1;
		private int							normalDirectionalVertexShader = -1;
		private int							selectionListId = -1;
		private int							pointVertexShader = -1;
		private int							edgeListId = -1;
		private int							normalPointVertexShader = -1;
		private int							labelListId = -1;
		private int							dimensionListId = -1;
		private int							axisListId = -1;
		private int							gridListId = -1;
		private int							cursorListId = -1;
		private int							pickListId = -1;
		private int							markerListId = -1;
		private int							handleListId = -1;
		private int							anchorListId = -1;
		private int							hatchListId = -1;
		private int							arrowListId = -1;
		private int							ghostListId = -1;
		/// <summary>
		/// GLSL fragment shader that outputs the colour sampled from the bound texture at the first
		/// texture coordinate set.
		/// </summary>
		private string						textureFragmentShader =
			"uniform sampler2D tex;                              \n" +
			"void main()                                         \n" +
			"{                                                   \n" +
			"  gl_FragColor = texture2D(tex, gl_TexCoord[0].st); \n" +
			"}                                                   \n";
		private int							alphaTextureId = -1;
		/// <summary>
		/// GLSL fragment shader that discards every fragment whose sampled alpha is above 0.5 and
		/// writes the sampled colour otherwise.
		/// </summary>
		private string						alphaTestFragmentShader =
			"uniform sampler2D tex;                              \n" +
			"void main()                                         \n" +
			"{                                                   \n" +
			"  vec4 texCol = texture2D(tex, gl_TexCoord[0].st);  \n" +
			"  if (texCol.a > 0.5)                               \n" +
			"    discard;                                        \n" +
			"  gl_FragColor = texCol;                            \n" +
			"}                                                   \n";
		private int							depthTextureId = -1;
		private int							alphaTexturedFragmentShader = -1;
		private int							directionalFragmentShader = -1;
		private int							ambientTextureId = -1;
		private int							lastTextureHandle = -1;
		private int							emissiveTextureId = -1;
		private int							bumpTextureId = -1;
		private int							reflectTextureId = -1;
		private int							normalPointFragmentShader = -1;
		private int							lightmapTextureId = -1;
		private int							decalTextureId = -1;
		private int							overlayTextureId = -1;
		private int							backTextureId = -1;
		private int							frontTextureId = -1;
		private int							shaderHandle21 = -1;
		private int							gradientFragmentShader = -1;
		private int							fontTextureId = -1;
		private int							cursorTextureId = -1;
		private int							programHandle01 = -1;
		private int							gridTextureId = -1;
		private int							hatchTextureId = -1;
		private int							fixedColorProgram = -1;
		private int							programHandle05 = -1;
		private int							directionalProgram = -1;
		private int							auxTextureId = -1;
		private int							programHandle13 = -1;
		private int							lightMapId = -1;
		private int							pointProgram = -1;
		private int							normalBufferId = -1;
		private int							programHandle16 = -1;
		private int							indexBufferId = -1;
		private int							pickBufferId = -1;
		private int							programHandle20 = -1;
		private int							measureBufferId = -1;
		private int							labelBufferId = -1;
		private int							dimensionBufferId = -1;
		private int							alphaTexturedProgram = -1;
		private int							gridBufferId = -1;
		private int							cursorBufferId = -1;
		private int							markerBufferId = -1;
		private int							handleBufferId = -1;

		private TextureCache				textureCache = new TextureCache();
		private ShadowMapCache				shadowMapCache = new ShadowMapCache();
		/// <summary>
		/// Starts true and is set true again whenever DisplayMode changes; DrawDisplayList clears
		/// it when glDrawElements throws, which switches drawing to glBegin/glEnd.
		/// </summary>
		private bool						useElementArrays = true;
		/// <summary>
		/// Both handles stay zero until GotWindow succeeds; Render draws only when both are
		/// non-zero.
		/// </summary>
		private IntPtr						deviceContext = IntPtr.Zero;
		private IntPtr						glRenderContext = IntPtr.Zero;
		/// <summary>
		/// Base id of 256 consecutive display lists, one per character code 0 to 255; -1 while none
		/// exist.
		/// </summary>
		private int							fontListBase = -1;
		/// <summary>
		/// Filled by UseFontOutlinesW with one entry per character for which a list is built.
		/// </summary>
		private Gdi32Api.GLYPHMETRICSFLOAT[] glyphMetrics = new Gdi32Api.GLYPHMETRICSFLOAT[256];

		/// <summary>
		/// RenderItGL sets this to null before drawing, and redraws whatever it holds after the
		/// main pass.
		/// </summary>
		private SceneNodeList				selectedNodes = new SceneNodeList();
		private float[]						lightPositionBuffer = new float[4];
		private float[]						lightColorBuffer = new float[4];
		private float[]						lightDirectionBuffer = new float[4];
		/// <summary>
		/// Cleared and hilitedSnapIndex reset to -1 at the start of each RenderItGL; snap points
		/// are drawn only if the list is non-empty afterwards.
		/// </summary>
		private List<Vector4>				projectedSnapPoints = new List<Vector4>();
		private int							hilitedSnapIndex = -1;
		#endregion

		#region constructors and destructors

		public SceneGraphRenderer(IRendererFactory creator) : base(creator) { glProperties = new OpenGLProperties(true); }
		#endregion
		#region methods from superclass

		public override ITexture BackgroundImage
		{
			get { return base.BackgroundImage; }
			set
			{
				// Assigning the same reference is a no-op, so the cached GL texture of the current
				// image is not evicted needlessly.
				if (base.BackgroundImage == value)
				{
					return;
				}
				// The old image's cached texture is removed before the new image is stored.
				textureCache.RemoveTexture(base.BackgroundImage);
				base.BackgroundImage = value;
			}
		}

		public override DisplayMode DisplayMode
		{
			get { return base.DisplayMode; }
			set
			{
				base.DisplayMode = value;
				// A mode change re-enables the glDrawElements path, so a fallback to immediate
				// mode lasts only until the next mode switch.
				useElementArrays = true;
			}
		}

		public override void GotWindow(IntPtr hWnd)
		{
			SceneManager.GetRenderLock();
			try
			{
				// A renderer already attached to a window ignores further calls.
				if (Window != IntPtr.Zero)
				{
					return;
				}
				base.GotWindow(hWnd);
				deviceContext = User32Api.GetDC(hWnd);
				Gdi32Api.SwapBuffers(deviceContext);

				Gdi32Api.PIXELFORMATDESCRIPTOR pfd = new Gdi32Api.PIXELFORMATDESCRIPTOR();
				pfd.nVersion = 1;
				// PFD_DRAW_TO_WINDOW | PFD_SUPPORT_OPENGL | PFD_DOUBLEBUFFER
				pfd.dwFlags = 37;
				// iPixelType 0 is PFD_TYPE_RGBA and iLayerType 0 is PFD_MAIN_PLANE.
				pfd.iPixelType = 0;
				pfd.cColorBits = 32;
				pfd.cDepthBits = 32;
				pfd.cStencilBits = 8;
				pfd.iLayerType = 0;

				// ChoosePixelFormat returns 0 when no format matches; each failing step below
				// calls LostWindow to release what was acquired so far.
				int pixelFormat = Gdi32Api.ChoosePixelFormat(deviceContext, ref pfd);
				if (pixelFormat == 0)
				{
					LostWindow();
					return;
				}
				if (!Gdi32Api.SetPixelFormat(deviceContext, pixelFormat, ref pfd))
				{
					LostWindow();
					return;
				}
				try
				{
					// Failure may surface either as an exception or as a zero handle, so both are
					// mapped to IntPtr.Zero and handled by the same check.
					glRenderContext = Wgl.CreateContext(deviceContext);
				}
				catch
				{
					glRenderContext = IntPtr.Zero;
				}
				if (glRenderContext == IntPtr.Zero)
				{
					LostWindow();
					return;
				}
				bool isCurrent = false;
				try
				{
					isCurrent = Wgl.MakeCurrent(deviceContext, glRenderContext);
				}
				catch
				{
					isCurrent = false;
				}
				if (!isCurrent)
				{
					LostWindow();
					return;
				}
				// Runs only after MakeCurrent has succeeded; glProperties is later read for
				// MaxTexSize and the FBO and VBO capability flags.
				glProperties.AquireProperties();

				// A negative height asks GDI to match a character height of 12 units; weight 900
				// is the heaviest standard weight.
				IntPtr font = Gdi32Api.CreateFont(-12, 0, 0, 0, 900, false, false, false, 0, 4, 0, 4, 0, "Arial");
				IntPtr oldFont = Gdi32Api.SelectObject(deviceContext, font);
				fontListBase = Gl.glGenLists(256);
				// Builds lists for characters 0 to 255 starting at fontListBase; format 1 is
				// WGL_FONT_POLYGONS, producing filled glyph outlines.
				Wgl.UseFontOutlinesW(deviceContext, 0, 255, fontListBase, 0f, 0f, 1, glyphMetrics);
				// SelectObject returns the font it replaces, which is the created font, so that
				// font is deleted once the old one is restored.
				Gdi32Api.DeleteObject(Gdi32Api.SelectObject(deviceContext, oldFont));

				SetupOpenGL();
			}
			finally
			{
				SceneManager.ReleaseRenderLock();
			}
		}

		public override void LostWindow()
		{
			SceneManager.GetRenderLock();
			try
			{
				if (deviceContext != IntPtr.Zero && glRenderContext != IntPtr.Zero)
				{
					// The context is made current first so the texture, buffer and list deletions
					// below apply to this renderer's context.
					Wgl.MakeCurrent(deviceContext, glRenderContext);
				}
				textureCache.RemoveAllTextures();
				ClearBuffers();
				shadowMapCache.RemoveAllShadowMaps();
				ReleaseResources();
				Gl.glDeleteLists(fontListBase, 256);
				fontListBase = -1;
				if (glRenderContext != IntPtr.Zero)
				{
					// The context is released from the thread before it is deleted, and the DC is
					// released only after the context is gone.
					Wgl.MakeCurrent(IntPtr.Zero, IntPtr.Zero);
					Wgl.DeleteContext(glRenderContext);
					glRenderContext = IntPtr.Zero;
				}
				if (deviceContext != IntPtr.Zero)
				{
					User32Api.ReleaseDC(Window, deviceContext);
					deviceContext = IntPtr.Zero;
				}
				base.LostWindow();
			}
			finally
			{
				SceneManager.ReleaseRenderLock();
			}
		}

		public override void Resize(int width, int height)
		{
			base.Resize(width, height);
		}

		public override void Render(ISceneGraph theScene, ICameraNode theCamera)
		{
			try
			{
				// The base class sees every call, including null scenes; exceptions anywhere in
				// Render are swallowed.
				base.Render(theScene, theCamera);
				if (theScene == null || theCamera == null)
				{
					return;
				}
				if (deviceContext != IntPtr.Zero && glRenderContext != IntPtr.Zero)
				{
					SceneManager.GetRenderLock();
					currentFrame++;
					textureCache.NextFrame();
					shadowMapCache.NextFrame();
					try
					{
						try
						{
							Wgl.MakeCurrent(deviceContext, glRenderContext);
							// When the mode is GouraudTextured, RenderGlsl is not called at all;
							// otherwise a false result from it selects the fixed-function path.
							if (DisplayMode == DisplayMode.GouraudTextured || !RenderGlsl(theScene, theCamera))
							{
								RenderItGL(theScene, theCamera);
							}
							Gdi32Api.SwapBuffers(deviceContext);
						}
						catch
						{
						}
					}
					finally
					{
						// Runs even when drawing threw, so stale buffers are pruned and the render
						// lock released on every frame that took it.
						PruneStaleBuffers();
						SceneManager.ReleaseRenderLock();
					}
				}
			}
			catch
			{
			}
		}

		public override unsafe Bitmap RenderToImage(ISceneGraph theScene, ICameraNode theCamera, int imageWidth, int imageHeight)
		{
			// Returns null when neither the DC nor the GL context exists; a request larger than
			// glProperties.MaxTexSize is clamped, e.g. 5000 with a maximum of 4096 becomes 4096.
			if (theScene == null || theCamera == null || imageWidth == 0 || imageHeight == 0)
			{
				return null;
			}
			if (deviceContext == IntPtr.Zero && glRenderContext == IntPtr.Zero)
			{
				return null;
			}
			if (imageWidth > glProperties.MaxTexSize)
			{
				imageWidth = glProperties.MaxTexSize;
			}
			if (imageHeight > glProperties.MaxTexSize)
			{
				imageHeight = glProperties.MaxTexSize;
			}

			int oldWidth = Width;
			int oldHeight = Height;
			// The renderer is resized to the image size for this draw and restored to oldWidth and
			// oldHeight in the finally block.
			Resize(imageWidth, imageHeight);
			base.Render(theScene, theCamera);
			SceneManager.GetRenderLock();

			int frameBuffer = -1;
			int colorBuffer = -1;
			int depthBuffer = -1;
			int colorTexture = -1;
			int depthTexture = -1;
			Bitmap image = null;
			try
			{
				Wgl.MakeCurrent(deviceContext, glRenderContext);
				if (glProperties.CanDoFrameBufferObjects)
				{
					int[] ids = new int[1];
					Gl.glGenFramebuffersEXT(1, ids);
					frameBuffer = ids[0];
					Gl.glBindFramebufferEXT(Gl.GL_FRAMEBUFFER_EXT, frameBuffer);

					Gl.glGenRenderbuffersEXT(1, ids);
					colorBuffer = ids[0];
					Gl.glBindRenderbufferEXT(Gl.GL_RENDERBUFFER_EXT, colorBuffer);
					Gl.glRenderbufferStorageEXT(Gl.GL_RENDERBUFFER_EXT, glProperties.FBOColorMode, imageWidth, imageHeight);
					Gl.glFramebufferRenderbufferEXT(Gl.GL_FRAMEBUFFER_EXT, Gl.GL_COLOR_ATTACHMENT0_EXT, Gl.GL_RENDERBUFFER_EXT, colorBuffer);

					Gl.glGenRenderbuffersEXT(1, ids);
					depthBuffer = ids[0];
					Gl.glBindRenderbufferEXT(Gl.GL_RENDERBUFFER_EXT, depthBuffer);
					Gl.glRenderbufferStorageEXT(Gl.GL_RENDERBUFFER_EXT, glProperties.FBODepthMode, imageWidth, imageHeight);
					Gl.glFramebufferRenderbufferEXT(Gl.GL_FRAMEBUFFER_EXT, Gl.GL_DEPTH_ATTACHMENT_EXT, Gl.GL_RENDERBUFFER_EXT, depthBuffer);

					// An incomplete framebuffer is deleted and previousFramebuffer left at 0, so
					// no pixels are read and the software fallback below produces the image.
					if (Gl.glCheckFramebufferStatusEXT(Gl.GL_FRAMEBUFFER_EXT) != Gl.GL_FRAMEBUFFER_COMPLETE_EXT)
					{
						previousFramebuffer = 0;
						Gl.glBindFramebufferEXT(Gl.GL_FRAMEBUFFER_EXT, previousFramebuffer);
						OpenGLProperties.DeleteFBO(ref colorBuffer, ref depthBuffer, ref frameBuffer);
					}
					else
					{
						// On a complete framebuffer, the attachments are replaced by a colour
						// texture and a depth texture of the same size.
						Gl.glGenTextures(1, ids);
						colorTexture = ids[0];
						Gl.glBindTexture(Gl.GL_TEXTURE_2D, colorTexture);
						Gl.glTexImage2D(Gl.GL_TEXTURE_2D, 0, glProperties.FBOColorMode, imageWidth, imageHeight, 0, Gl.GL_RGBA, Gl.GL_UNSIGNED_BYTE, IntPtr.Zero);
						Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MIN_FILTER, Gl.GL_NEAREST);
						Gl.glTexParameterf(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MAG_FILTER, Gl.GL_NEAREST);

						Gl.glGenTextures(1, ids);
						depthTexture = ids[0];
						Gl.glBindTexture(Gl.GL_TEXTURE_2D, depthTexture);
						Gl.glTexImage2D(Gl.GL_TEXTURE_2D, 0, glProperties.FBODepthMode, imageWidth, imageHeight, 0, Gl.GL_DEPTH_COMPONENT, Gl.GL_UNSIGNED_BYTE, IntPtr.Zero);
						Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_DEPTH_TEXTURE_MODE, Gl.GL_INTENSITY);
						Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MIN_FILTER, Gl.GL_NEAREST);
						Gl.glTexParameterf(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MAG_FILTER, Gl.GL_NEAREST);
						Gl.glBindTexture(Gl.GL_TEXTURE_2D, 0);

						Gl.glFramebufferTexture2DEXT(Gl.GL_FRAMEBUFFER_EXT, Gl.GL_COLOR_ATTACHMENT0_EXT, Gl.GL_TEXTURE_2D, colorTexture, 0);
						Gl.glFramebufferTexture2DEXT(Gl.GL_FRAMEBUFFER_EXT, Gl.GL_DEPTH_ATTACHMENT_EXT, Gl.GL_TEXTURE_2D, depthTexture, 0);
						// From here previousFramebuffer doubles as the flag that an offscreen
						// framebuffer is bound, checked both before readback and during cleanup.
						previousFramebuffer = frameBuffer;
						Gl.glDrawBuffer(Gl.GL_COLOR_ATTACHMENT0_EXT);
					}
				}

				if (DisplayMode == DisplayMode.GouraudTextured || !RenderGlsl(theScene, theCamera))
				{
					RenderItGL(theScene, theCamera);
				}

				if (previousFramebuffer != 0)
				{
					// Each uint holds one RGBA pixel as read into memory; on little-endian
					// hardware red is the low byte, e.g. bytes R=0x10, G=0x20, B=0x30, A=0xFF give
					// 0xFF302010.
					uint[] pixels = new uint[imageWidth * imageHeight];
					Gl.glReadPixels(0, 0, imageWidth, imageHeight, Gl.GL_RGBA, Gl.GL_UNSIGNED_BYTE, pixels);

					image = new Bitmap(imageWidth, imageHeight, PixelFormat.Format24bppRgb);
					BitmapData data = image.LockBits(new System.Drawing.Rectangle(0, 0, imageWidth, imageHeight), ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb);
					byte* dst = (byte*)data.Scan0.ToPointer();
					// Bitmap rows are padded to a multiple of 4 bytes, e.g. width 5 gives 15 bytes
					// of pixels in a 16-byte stride, so 1 byte is skipped after each row.
					int padding = data.Stride - imageWidth * 3;
					for (int row = 0; row < imageHeight; row++)
					{
						// OpenGL delivers the rows bottom-up
						int src = (imageHeight - 1 - row) * imageWidth;
						for (int col = 0; col < imageWidth; col++)
						{
							uint rgba = pixels[src];
							// Format24bppRgb stores bytes in blue, green, red order, so red goes
							// to offset 2 and blue to offset 0; alpha is dropped.
							dst[2] = (byte)(rgba & 0xFF);
							dst[1] = (byte)((rgba >> 8) & 0xFF);
							dst[0] = (byte)((rgba >> 16) & 0xFF);
							dst += 3;
							src++;
						}
						dst += padding;
					}
					image.UnlockBits(data);
				}
			}
			catch
			{
				image = null;
			}
			finally
			{
				// The default framebuffer and back draw buffer are restored before the temporary
				// framebuffer and textures are deleted, so the window's context is usable again
				// for Render.
				if (previousFramebuffer != 0)
				{
					previousFramebuffer = 0;
					Gl.glBindFramebufferEXT(Gl.GL_FRAMEBUFFER_EXT, previousFramebuffer);
					Gl.glDrawBuffer(Gl.GL_BACK);
					OpenGLProperties.DeleteFBO(ref colorBuffer, ref depthBuffer, ref frameBuffer);
					Gl.glBindTexture(Gl.GL_TEXTURE_2D, 0);
					int[] ids = new int[1];
					if (colorTexture >= 0)
					{
						ids[0] = colorTexture;
						Gl.glDeleteTextures(1, ids);
					}
					if (depthTexture >= 0)
					{
						ids[0] = depthTexture;
						Gl.glDeleteTextures(1, ids);
					}
				}
				SceneManager.ReleaseRenderLock();
				Resize(oldWidth, oldHeight);
			}

			if (image == null)
			{
				// Fallback when no image was read back: a "RendererImage" renderer draws the scene
				// with the same background settings and middle antialiasing. Its target is copied
				// into a new Bitmap before that renderer is released and disposed.
				IRendererImage imageRenderer = (IRendererImage)SceneManager.CreateRenderer("RendererImage");
				imageRenderer.GotWindow(IntPtr.Zero);
				imageRenderer.Resize(imageWidth, imageHeight);
				imageRenderer.CopyBackgroundSettingsFrom(this);
				imageRenderer.AAMode = Torvolio.Preview.AntialiasMode.Middle;
				((IRenderer)imageRenderer).Render(theScene, theCamera);
				image = new Bitmap((System.Drawing.Image)imageRenderer.Target);
				imageRenderer.LostWindow();
				SceneManager.DisposeRenderer(imageRenderer);
			}
			return image;
		}

		/// <summary>
		/// PushTransform and PopTransform save and restore the modelview matrix, and calls must
		/// pair up.
		/// </summary>
		public override void PushTransform()
		{
			base.PushTransform();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPushMatrix();
		}

		/// <summary>
		/// A null transform or matrix is ignored; otherwise the matrix is multiplied onto the
		/// current matrix rather than replacing it.
		/// </summary>
		public override void SetTransform(Transform3D trans)
		{
			if (ReferenceEquals(trans, null) || trans.Matrix == null)
			{
				return;
			}
			base.SetTransform(trans);
			matrixBuffer = trans.Matrix.AsArray;
			Gl.glMultMatrixd(matrixBuffer);
		}

		public override void PopTransform()
		{
			base.PopTransform();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
			Gl.glPopMatrix();
		}

		/// <summary>
		/// Draws a single node in the style of the current display mode; GouraudTextured and
		/// FullFeatured share the same routine, any other mode draws nothing, and errors are
		/// swallowed.
		/// </summary>
		public override void RenderMe(ISceneNode node)
		{
			try
			{
				base.RenderMe(node);
				switch (DisplayMode)
				{
					case DisplayMode.Wire:
						RenderNodeForPass(node);
						break;
					case DisplayMode.Flat:
						RenderNodeWithOverlays(node);
						break;
					case DisplayMode.FlatTextured:
						RenderNodeBasic(node);
						break;
					case DisplayMode.GouraudTextured:
						RenderNodeSurface(node);
						break;
					case DisplayMode.HiddenLine:
						RenderNodeOutline(node);
						break;
					case DisplayMode.Inklined:
						RenderNodeEdges(node);
						break;
					case DisplayMode.FullFeatured:
						RenderNodeSurface(node);
						break;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// A deleted or changed texture is evicted from the GL texture cache.
		/// </summary>
		public override void TextureDeleted(ITexture theTexture)
		{
			base.TextureDeleted(theTexture);
			textureCache.RemoveTexture(theTexture);
		}

		public override void TextureChanged(ITexture theTexture)
		{
			base.TextureChanged(theTexture);
			textureCache.RemoveTexture(theTexture);
		}

		public override void InvalidateTextureCache()
		{
			textureCache.RemoveAllTextures();
		}

		public override void InvalidateObjectCache()
		{
			ClearBuffers();
		}

		/// <summary>
		/// A null or empty list returns before the shadow maps are invalidated; otherwise each
		/// list's buffers are freed first.
		/// </summary>
		public override void ObjectRemovedFromSceneGraph(IDisplayListList nodes)
		{
			if (nodes == null || nodes.Count == 0)
			{
				return;
			}
			foreach (IDisplayList dl in nodes)
			{
				RemoveBuffers(dl);
			}
			shadowMapCache.InvalidateShadowMaps();
		}

		/// <summary>
		/// Additions and transforms free nothing and only invalidate the shadow maps.
		/// </summary>
		public override void ObjectAddedToSceneGraph(IDisplayListList nodes)
		{
			shadowMapCache.InvalidateShadowMaps();
		}

		public override void ObjectTransformed(IDisplayListList nodes)
		{
			shadowMapCache.InvalidateShadowMaps();
		}

		static public void PreloadOpenGL()
		{
			// The returned version string is discarded.
			Gl.glGetString(Gl.GL_VERSION);
		}

		protected void SetupOpenGL()
		{
			Gl.glShadeModel(Gl.GL_SMOOTH);
			Gl.glClearDepth(1.0);
			Gl.glEnable(Gl.GL_DEPTH_TEST);
			// LEQUAL lets later passes over the same geometry pass the depth test at equal depth.
			Gl.glDepthFunc(Gl.GL_LEQUAL);
			Gl.glHint(Gl.GL_PERSPECTIVE_CORRECTION_HINT, Gl.GL_NICEST);
			Gl.glCullFace(Gl.GL_BACK);
			// Sets source weight 1 minus alpha and destination weight alpha, while blending itself
			// stays disabled until enabled elsewhere.
			Gl.glBlendFunc(Gl.GL_ONE_MINUS_SRC_ALPHA, Gl.GL_SRC_ALPHA);
			Gl.glDisable(Gl.GL_BLEND);
			Gl.glDisable(Gl.GL_POLYGON_SMOOTH);
			Gl.glHint(Gl.GL_LINE_SMOOTH_HINT, Gl.GL_NICEST);
			Gl.glLineWidth(1.0f);
			Gl.glEnable(Gl.GL_NORMALIZE);

			Gl.glMatrixMode(Gl.GL_TEXTURE);
			Gl.glLoadIdentity();
			Gl.glMatrixMode(Gl.GL_MODELVIEW);
		}

		protected void RenderItGL(ISceneGraph theScene, ICameraNode theCamera)
		{
			try
			{
				#region viewport scaling considering zoomscaling
				// 1 - (1 - ScaleF) equals ScaleF, and the 1e-5 margins keep values near 1 on the
				// plain viewport. With Width 800 and ScaleF 1.5, virtWidth is 1200 and widthDiff
				// is 400, so the viewport starts at x = -200 and the enlarged image stays centred.
				if (theCamera.ScaleF > 1.00001)
				{
					int virtWidth = (int)(Width * (1.0f - (1.0f - theCamera.ScaleF)));
					int virtHeight = (int)(Height * (1.0f - (1.0f - theCamera.ScaleF)));

					int widthDiff = virtWidth - Width;
					int heightDiff = virtHeight - Height;

					Gl.glViewport(-widthDiff / 2, -heightDiff / 2, virtWidth, virtHeight);
				}
				else if (theCamera.ScaleF < 0.99999)
				{
					// With Width 800 and ScaleF 0.5, virtWidth is 400 and the viewport becomes 800
					// wide, combined with a scale of 2.
					int virtWidth = (int)(Width * (1.0f - (1.0f - theCamera.ScaleF)));
					int virtHeight = (int)(Height * (1.0f - (1.0f - theCamera.ScaleF)));

					Gl.glViewport(0, 0, virtWidth * 2, virtHeight * 2);
					Gl.glScaled(2, 2, 2);
				}
				else
				{
					Gl.glViewport(0, 0, Width, Height);
				}
				#endregion

				// Culling, blending, texturing and depth writes are reset to a known state before
				// the background is drawn.
				Gl.glEnable(Gl.GL_CULL_FACE);
				Gl.glCullFace(Gl.GL_BACK);
				Gl.glDisable(Gl.GL_BLEND);
				Gl.glDisable(Gl.GL_TEXTURE_2D);
				Gl.glDepthMask(Gl.GL_TRUE);
				DrawBackground(theCamera);

				// The projection matrix is loaded from GetVrc2Npc and the modelview matrix from
				// GetWc2Vrc, replacing any earlier matrix in each mode.
				Gl.glMatrixMode(Gl.GL_PROJECTION);
				matrixBuffer = GetVrc2Npc().AsArray;
				Gl.glLoadMatrixd(matrixBuffer);
				Gl.glMatrixMode(Gl.GL_MODELVIEW);
				matrixBuffer = GetWc2Vrc().AsArray;
				Gl.glLoadMatrixd(matrixBuffer);


				SetupLights(theScene);

				currentMaterial = null;
				selectedNodes = null;
				projectedSnapPoints.Clear();
				hilitedSnapIndex = -1;

				// now 'draw' the sceneGraph
				switch (DisplayMode)
				{
					case DisplayMode.Wire:
						RenderTwoPasses(theScene);
						break;
					case DisplayMode.Flat:
						RenderFlat(theScene);
						break;
					case DisplayMode.FlatTextured:
						RenderFlatScene(theScene);
						break;
					case DisplayMode.GouraudTextured:
						RenderSmoothGraph(theScene);
						break;
					case DisplayMode.HiddenLine:
						RenderOutlines(theScene);
						break;
					case DisplayMode.Inklined:
						RenderGraphPasses(theScene);
						break;
					case DisplayMode.FullFeatured:
						RenderSmoothGraph(theScene);
						break;
				}


				if (ShowMeasurements == true)
				{
					DrawMeasures(theScene);
				}

				// Selected nodes are redrawn after the main pass with their world transforms and
				// drawingSelection set; Wire and HiddenLine have no case here, so nothing is
				// redrawn for them.
				if (selectedNodes != null && selectedNodes.Count > 0)
				{
					SortTransparentNodes(theCamera);
					this.drawingSelection = true;
					foreach (ISceneNode node in selectedNodes)
					{
						this.PushTransform();
						SetTransform(node.WorldTransform);

						switch (DisplayMode)
						{
							case DisplayMode.Flat:
								RenderNodeWithOverlays(node);
								break;
							case DisplayMode.FlatTextured:
								RenderNodeBasic(node);
								break;
							case DisplayMode.GouraudTextured:
								RenderNodeSurface(node);
								break;
							case DisplayMode.Inklined:
								RenderNodeEdges(node);
								break;
							case DisplayMode.FullFeatured:
								RenderNodeSurface(node);
								break;
						}
						this.PopTransform();
					}
					// Cleared after drawing so that the next frame starts from an empty selection.
					selectedNodes.Clear();

					this.drawingSelection = false;
				}
				if (this.SnapPointsVisible && this.projectedSnapPoints.Count > 0)
				{
					DrawSnapPoints();
				}

				currentMaterial = null;
			}
			catch
			{
				// suppress any rendering errors for now
			}
		}

		private void LogWarning(string msgTitle, string msg)
		{
			// Writes the message at Debug level.
			Logging.Log(this, msgTitle, msg, LoggingType.Debug);
		}
		
		/// <summary>
		/// Hands the base texture of every drawable object's material to the texture cache; objects
		/// without a material or a base texture are skipped.
		/// </summary>
		public void PrebuildTextureCache(ISceneGraph sceneGraph)
		{
			foreach (IDisplayList dl in sceneGraph.DrawableObjects)
			{
				IMaterial mat = dl.Material;
				if (mat != null)
				{
					ITexture tex = mat.BaseTexture;
					if (tex != null)
					{
						this.textureCache.TextureToGL(tex);
					}
				}
			}
		}
		
		/// <summary>
		/// Tries three strategies in order: vertex buffer objects, client arrays drawn with
		/// glDrawElements, and glBegin/glEnd. A failure turns a strategy off for later calls by
		/// clearing the glProperties or useElementArrays flag, then recurses, so recursion ends at
		/// glBegin/glEnd. If TryCreateBuffers returns false, only this call falls through to the
		/// client-array path.
		/// </summary>
		private void DrawDisplayList(IDisplayList dataTrialangles)
		{
			if (glProperties.CanDoVertexBufferObjects)
			{
				try
				{
					int idVertices;
					int idNormals;
					int idTexCoords;
					int idFaces;
					if (TryCreateBuffers(dataTrialangles, out idVertices, out idNormals, out idTexCoords, out idFaces))
					{
						#region draw it
						Gl.glEnableClientState(Gl.GL_VERTEX_ARRAY);
						Gl.glEnableClientState(Gl.GL_NORMAL_ARRAY);
						Gl.glEnableClientState(Gl.GL_TEXTURE_COORD_ARRAY);

						Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, idVertices);
						// With a buffer bound, the null pointer means offset 0 into that buffer.
						Gl.glVertexPointer(3, Gl.GL_FLOAT, 0, (object)null);
						Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, idNormals);
						Gl.glNormalPointer(Gl.GL_FLOAT, 0, (object)null);
						Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, idTexCoords);
						Gl.glTexCoordPointer(2, Gl.GL_FLOAT, 0, (object)null);
						try
						{
							// Draws FaceCount * 3 consecutive vertices without indices, e.g. 10
							// faces give 30 vertices.
							Gl.glDrawArrays(Gl.GL_TRIANGLES, 0, dataTrialangles.FaceCount * 3);
						}
						catch
						{
							// relegate vbo to unsupported
							try
							{
								Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, 0);
								Gl.glBindBufferARB(Gl.GL_ELEMENT_ARRAY_BUFFER_ARB, 0);
								Gl.glDisableClientState(Gl.GL_VERTEX_ARRAY);
								Gl.glDisableClientState(Gl.GL_NORMAL_ARRAY);
								Gl.glDisableClientState(Gl.GL_TEXTURE_COORD_ARRAY);
								glProperties.CanDoVertexBufferObjects = false;
								DrawDisplayList(dataTrialangles);
								return;
							}
							catch(Exception ex)
							{
								Logging.Log(this, "DrawDisplayList", ex, LoggingType.Fatal);
								glProperties.CanDoVertexBufferObjects = false;
								DrawDisplayList(dataTrialangles);
								return;
							}
						}
						// Buffers are unbound afterwards because, while an array buffer is bound,
						// later pointer arguments would be read as offsets into it.
						Gl.glBindBufferARB(Gl.GL_ARRAY_BUFFER_ARB, 0);
						Gl.glBindBufferARB(Gl.GL_ELEMENT_ARRAY_BUFFER_ARB, 0);
						Gl.glDisableClientState(Gl.GL_VERTEX_ARRAY);
						Gl.glDisableClientState(Gl.GL_NORMAL_ARRAY);
						Gl.glDisableClientState(Gl.GL_TEXTURE_COORD_ARRAY);
						return;
						#endregion
					}
				}
				catch
				{
					glProperties.CanDoVertexBufferObjects = false;
					DrawDisplayList(dataTrialangles);
					return;
				}
			}

			this.vertexArray = dataTrialangles.Vertices.Vertices;
			this.normalArray = dataTrialangles.Vertices.Normals;
			this.texCoordArray = dataTrialangles.Vertices.TexCoords;
			this.faceIndices = dataTrialangles.Faces;

			if (useElementArrays)
			{
				try
				{
					// test vertex array
					Gl.glVertexPointer(3, Gl.GL_FLOAT, 0, this.vertexArray);
					Gl.glEnableClientState(Gl.GL_VERTEX_ARRAY);

					Gl.glNormalPointer(Gl.GL_FLOAT, 0, this.normalArray);
					Gl.glEnableClientState(Gl.GL_NORMAL_ARRAY);

					Gl.glTexCoordPointer(2, Gl.GL_FLOAT, 0, texCoordArray);
					Gl.glEnableClientState(Gl.GL_TEXTURE_COORD_ARRAY);

					Gl.glDrawElements(Gl.GL_TRIANGLES, dataTrialangles.FaceCount * 3, Gl.GL_UNSIGNED_INT, faceIndices);

					return;
				}
				catch
				{
					this.useElementArrays = false;

					this.DrawDisplayList(dataTrialangles);
					return;
				}
			}
			// Each index fi addresses three floats for position and normal and two for the texture
			// coordinate, e.g. fi = 4 reads v[12..14], n[12..14] and tex[8..9].
			if (this.useElementArrays == false)
			{
				int c = dataTrialangles.FaceCount * 3;
				
				int[] f = this.faceIndices;
				float[] v = this.vertexArray;
				float[] n = this.normalArray;
				float[] tex = this.texCoordArray;
				Gl.glBegin(Gl.GL_TRIANGLES);
				try
				{
					for (int i = 0; i < c; i++)
					{
						int fi = f[i];
						int fi3 = fi * 3;
						int fi2 = fi * 2;
						Gl.glNormal3d(n[fi3], n[fi3 + 1], n[fi3 + 2]);
						Gl.glTexCoord2d(tex[fi2], tex[fi2 + 1]);
						Gl.glVertex3d(v[fi3], v[fi3 + 1], v[fi3 + 2]);
					}
				}
				catch
				{
				}
				finally
				{
					// glEnd runs even if the loop throws, e.g. on an out-of-range index, so the
					// begin block is always closed.
					Gl.glEnd();
				}
			}
		}
		#endregion
	}
}
