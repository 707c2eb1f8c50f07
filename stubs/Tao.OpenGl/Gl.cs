// Stand-in for Tao.OpenGl.Gl (the Tao OpenGL binding, which no package registry serves): the constants and calls that
// Torvolio.CyVisu uses. A call is handed on to OpenTK's GL when a GL context is current on this thread; without one
// (no window system context on this machine) a call does nothing and a query answers as an absent driver would
// (zero ids, empty strings), so the code runs instead of crashing.
using System;
using System.Runtime.InteropServices;
using System.Text;
using OpenTK.Graphics;
using TK = OpenTK.Graphics.OpenGL;

namespace Tao.OpenGl
{
    public static class Gl
    {
        #region constants
        public const int GL_FALSE = 0;
        public const int GL_TRUE = 1;
        public const int GL_ONE = 1;
        public const int GL_LINES = 0x0001;
        public const int GL_TRIANGLES = 0x0004;
        public const int GL_TRIANGLE_STRIP = 0x0005;
        public const int GL_TRIANGLE_FAN = 0x0006;
        public const int GL_QUADS = 0x0007;
        public const int GL_POLYGON_BIT = 0x00000008;
        public const int GL_DEPTH_BUFFER_BIT = 0x0100;
        public const int GL_STENCIL_BUFFER_BIT = 0x0400;
        public const int GL_COLOR_BUFFER_BIT = 0x4000;
        public const int GL_LIST_BIT = 0x00020000;
        public const int GL_LESS = 0x0201;
        public const int GL_EQUAL = 0x0202;
        public const int GL_LEQUAL = 0x0203;
        public const int GL_ALWAYS = 0x0207;
        public const int GL_SRC_ALPHA = 0x0302;
        public const int GL_ONE_MINUS_SRC_ALPHA = 0x0303;
        public const int GL_FRONT = 0x0404;
        public const int GL_BACK = 0x0405;
        public const int GL_FRONT_AND_BACK = 0x0408;
        public const int GL_LINE_SMOOTH = 0x0B20;
        public const int GL_POLYGON_SMOOTH = 0x0B41;
        public const int GL_CULL_FACE = 0x0B44;
        public const int GL_LIGHTING = 0x0B50;
        public const int GL_LIGHT_MODEL_LOCAL_VIEWER = 0x0B51;
        public const int GL_LIGHT_MODEL_AMBIENT = 0x0B53;
        public const int GL_DEPTH_TEST = 0x0B71;
        public const int GL_DEPTH_WRITEMASK = 0x0B72;
        public const int GL_STENCIL_TEST = 0x0B90;
        public const int GL_NORMALIZE = 0x0BA1;
        public const int GL_MODELVIEW_MATRIX = 0x0BA6;
        public const int GL_BLEND = 0x0BE2;
        public const int GL_PERSPECTIVE_CORRECTION_HINT = 0x0C50;
        public const int GL_LINE_SMOOTH_HINT = 0x0C52;
        public const int GL_TEXTURE_GEN_S = 0x0C60;
        public const int GL_TEXTURE_GEN_T = 0x0C61;
        public const int GL_MAX_LIGHTS = 0x0D31;
        public const int GL_MAX_TEXTURE_SIZE = 0x0D33;
        public const int GL_MAX_MODELVIEW_STACK_DEPTH = 0x0D36;
        public const int GL_MAX_PROJECTION_STACK_DEPTH = 0x0D38;
        public const int GL_MAX_TEXTURE_STACK_DEPTH = 0x0D39;
        public const int GL_STENCIL_BITS = 0x0D57;
        public const int GL_TEXTURE_2D = 0x0DE1;
        public const int GL_NICEST = 0x1102;
        public const int GL_AMBIENT = 0x1200;
        public const int GL_DIFFUSE = 0x1201;
        public const int GL_SPECULAR = 0x1202;
        public const int GL_POSITION = 0x1203;
        public const int GL_SPOT_DIRECTION = 0x1204;
        public const int GL_SPOT_EXPONENT = 0x1205;
        public const int GL_SPOT_CUTOFF = 0x1206;
        public const int GL_CONSTANT_ATTENUATION = 0x1207;
        public const int GL_LINEAR_ATTENUATION = 0x1208;
        public const int GL_QUADRATIC_ATTENUATION = 0x1209;
        public const int GL_UNSIGNED_BYTE = 0x1401;
        public const int GL_UNSIGNED_INT = 0x1405;
        public const int GL_FLOAT = 0x1406;
        public const int GL_EMISSION = 0x1600;
        public const int GL_SHININESS = 0x1601;
        public const int GL_MODELVIEW = 0x1700;
        public const int GL_PROJECTION = 0x1701;
        public const int GL_TEXTURE = 0x1702;
        public const int GL_DEPTH_COMPONENT = 0x1902;
        public const int GL_RGBA = 0x1908;
        public const int GL_LINE = 0x1B01;
        public const int GL_FILL = 0x1B02;
        public const int GL_FLAT = 0x1D00;
        public const int GL_SMOOTH = 0x1D01;
        public const int GL_KEEP = 0x1E00;
        public const int GL_VENDOR = 0x1F00;
        public const int GL_RENDERER = 0x1F01;
        public const int GL_VERSION = 0x1F02;
        public const int GL_EXTENSIONS = 0x1F03;
        public const int GL_S = 0x2000;
        public const int GL_T = 0x2001;
        public const int GL_EYE_LINEAR = 0x2400;
        public const int GL_SPHERE_MAP = 0x2402;
        public const int GL_TEXTURE_GEN_MODE = 0x2500;
        public const int GL_NEAREST = 0x2600;
        public const int GL_LINEAR = 0x2601;
        public const int GL_LINEAR_MIPMAP_LINEAR = 0x2703;
        public const int GL_TEXTURE_MAG_FILTER = 0x2800;
        public const int GL_TEXTURE_MIN_FILTER = 0x2801;
        public const int GL_TEXTURE_WRAP_S = 0x2802;
        public const int GL_TEXTURE_WRAP_T = 0x2803;
        public const int GL_REPEAT = 0x2901;
        public const int GL_LIGHT0 = 0x4000;
        public const int GL_POLYGON_OFFSET_FILL = 0x8037;
        public const int GL_INTENSITY = 0x8049;
        public const int GL_RGBA8 = 0x8058;
        public const int GL_VERTEX_ARRAY = 0x8074;
        public const int GL_NORMAL_ARRAY = 0x8075;
        public const int GL_TEXTURE_COORD_ARRAY = 0x8078;
        public const int GL_BGRA = 0x80E1;
        public const int GL_DEPTH_COMPONENT16 = 0x81A5;
        public const int GL_DEPTH_COMPONENT24 = 0x81A6;
        public const int GL_DEPTH_COMPONENT32 = 0x81A7;
        public const int GL_LIGHT_MODEL_COLOR_CONTROL = 0x81F8;
        public const int GL_SINGLE_COLOR = 0x81F9;
        public const int GL_SEPARATE_SPECULAR_COLOR = 0x81FA;
        public const int GL_TEXTURE0_ARB = 0x84C0;
        public const int GL_TEXTURE1_ARB = 0x84C1;
        public const int GL_TEXTURE2_ARB = 0x84C2;
        public const int GL_INCR_WRAP = 0x8507;
        public const int GL_DECR_WRAP = 0x8508;
        public const int GL_TEXTURE_CUBE_MAP = 0x8513;
        public const int GL_DEPTH_TEXTURE_MODE = 0x884B;
        public const int GL_ARRAY_BUFFER_ARB = 0x8892;
        public const int GL_ELEMENT_ARRAY_BUFFER_ARB = 0x8893;
        public const int GL_STATIC_DRAW_ARB = 0x88E4;
        public const int GL_FRAGMENT_SHADER = 0x8B30;
        public const int GL_VERTEX_SHADER = 0x8B31;
        public const int GL_COMPILE_STATUS = 0x8B81;
        public const int GL_LINK_STATUS = 0x8B82;
        public const int GL_INFO_LOG_LENGTH = 0x8B84;
        public const int GL_FRAMEBUFFER_COMPLETE_EXT = 0x8CD5;
        public const int GL_COLOR_ATTACHMENT0_EXT = 0x8CE0;
        public const int GL_DEPTH_ATTACHMENT_EXT = 0x8D00;
        public const int GL_FRAMEBUFFER_EXT = 0x8D40;
        public const int GL_RENDERBUFFER_EXT = 0x8D41;
        public const int GL_NONE = 0;
        public const int GL_VIEWPORT_BIT = 0x00000800;
        public const int GL_PROJECTION_MATRIX = 0x0BA7;
        public const int GL_CLAMP_TO_EDGE = 0x812F;
        public const int GL_TEXTURE_CUBE_MAP_POSITIVE_X = 0x8515;
        public const int GL_TEXTURE_CUBE_MAP_NEGATIVE_X = 0x8516;
        public const int GL_TEXTURE_CUBE_MAP_POSITIVE_Y = 0x8517;
        public const int GL_TEXTURE_CUBE_MAP_NEGATIVE_Y = 0x8518;
        public const int GL_TEXTURE_CUBE_MAP_POSITIVE_Z = 0x8519;
        public const int GL_TEXTURE_CUBE_MAP_NEGATIVE_Z = 0x851A;
        public const int GL_TEXTURE_COMPARE_MODE = 0x884C;
        public const int GL_TEXTURE_COMPARE_FUNC = 0x884D;
        public const int GL_COMPARE_R_TO_TEXTURE = 0x884E;
        #endregion

        #region context and pointer helpers
        /// <summary>True when a GL context is current, so that calls can reach the driver.</summary>
        private static bool Live
        {
            // OpenTK's CurrentContext is the context current on the calling thread, so a call from
            // a thread with no current context is dropped here even if another thread has one;
            // Tao's calls always go to the driver.
            get { return GraphicsContext.CurrentContext != null; }
        }

        /// <summary>Hands a pinned address of a managed array (or the given IntPtr) to the call.</summary>
        private static void Pinned(object data, Action<IntPtr> call)
        {
            if (data == null) { call(IntPtr.Zero); return; }
            if (data is IntPtr) { call((IntPtr)data); return; }
            GCHandle handle = GCHandle.Alloc(data, GCHandleType.Pinned);
            try { call(handle.AddrOfPinnedObject()); }
            finally { handle.Free(); }
        }

        private static void Fill(int[] ids, int n)
        {
            // Without a driver no object names are handed out: a zero name means "none".
            if (ids != null) Array.Clear(ids, 0, Math.Min(n, ids.Length));
        }
        #endregion

        #region set-up
        /// <summary>Reloads the entry points for the current context.</summary>
        public static void ReloadFunctions()
        {
            if (Live) GraphicsContext.CurrentContext.LoadAll();
        }

        /// <summary>True when the current context has an entry point of this name.</summary>
        public static bool Load(string functionName)
        {
            IGraphicsContextInternal context = GraphicsContext.CurrentContext as IGraphicsContextInternal;
            return context != null && context.GetAddress(functionName) != IntPtr.Zero;
        }

        public static bool IsExtensionSupported(string extension)
        {
            string all = glGetString(GL_EXTENSIONS);
            if (string.IsNullOrEmpty(all) || string.IsNullOrEmpty(extension)) return false;
            return Array.IndexOf(all.Split(' '), extension) >= 0;
        }

        public static string glGetString(int name)
        {
            // Without a current context this stub answers null, so IsExtensionSupported then
            // reports every extension as unsupported, whereas Tao's call asks the driver.
            return Live ? TK.GL.GetString((TK.StringName)name) : null;
        }

        public static void glGetIntegerv(int pname, int[] data)
        {
            // Without a current context this stub zeroes the whole array, so a limit such as
            // GL_MAX_TEXTURE_SIZE or GL_STENCIL_BITS reads as 0, whereas Tao's call gets the
            // driver's value.
            if (Live) TK.GL.GetInteger((TK.GetPName)pname, data); else Fill(data, data == null ? 0 : data.Length);
        }

        public static void glGetDoublev(int pname, double[] data)
        {
            // Without a current context the array is left exactly as the caller filled it, unlike
            // glGetIntegerv here, while Tao's call writes the driver's values into it.
            if (Live) TK.GL.GetDouble((TK.GetPName)pname, data);
        }
        #endregion

        #region immediate mode and state
        public static void glBegin(int mode) { if (Live) TK.GL.Begin((TK.PrimitiveType)mode); }
        public static void glEnd() { if (Live) TK.GL.End(); }
        public static void glVertex3d(double x, double y, double z) { if (Live) TK.GL.Vertex3(x, y, z); }
        public static void glVertex4d(double x, double y, double z, double w) { if (Live) TK.GL.Vertex4(x, y, z, w); }
        public static void glNormal3d(double x, double y, double z) { if (Live) TK.GL.Normal3(x, y, z); }
        public static void glColor3d(double r, double g, double b) { if (Live) TK.GL.Color3(r, g, b); }
        public static void glColor4d(double r, double g, double b, double a) { if (Live) TK.GL.Color4(r, g, b, a); }
        public static void glTexCoord2d(double s, double t) { if (Live) TK.GL.TexCoord2(s, t); }
        public static void glEnable(int cap) { if (Live) TK.GL.Enable((TK.EnableCap)cap); }
        public static void glDisable(int cap) { if (Live) TK.GL.Disable((TK.EnableCap)cap); }
        public static void glEnableClientState(int array) { if (Live) TK.GL.EnableClientState((TK.ArrayCap)array); }
        public static void glDisableClientState(int array) { if (Live) TK.GL.DisableClientState((TK.ArrayCap)array); }
        public static void glMatrixMode(int mode) { if (Live) TK.GL.MatrixMode((TK.MatrixMode)mode); }
        public static void glPushMatrix() { if (Live) TK.GL.PushMatrix(); }
        public static void glPopMatrix() { if (Live) TK.GL.PopMatrix(); }
        public static void glLoadIdentity() { if (Live) TK.GL.LoadIdentity(); }
        public static void glLoadMatrixd(double[] m) { if (Live) TK.GL.LoadMatrix(m); }
        public static void glMultMatrixd(double[] m) { if (Live) TK.GL.MultMatrix(m); }
        public static void glTranslated(double x, double y, double z) { if (Live) TK.GL.Translate(x, y, z); }
        public static void glScaled(double x, double y, double z) { if (Live) TK.GL.Scale(x, y, z); }
        public static void glOrtho(double l, double r, double b, double t, double n, double f) { if (Live) TK.GL.Ortho(l, r, b, t, n, f); }
        public static void glViewport(int x, int y, int w, int h) { if (Live) TK.GL.Viewport(x, y, w, h); }
        public static void glPushAttrib(int mask) { if (Live) TK.GL.PushAttrib((TK.AttribMask)mask); }
        public static void glPopAttrib() { if (Live) TK.GL.PopAttrib(); }
        public static void glClear(int mask) { if (Live) TK.GL.Clear((TK.ClearBufferMask)mask); }
        public static void glClearColor(float r, float g, float b, float a) { if (Live) TK.GL.ClearColor(r, g, b, a); }
        public static void glClearDepth(double depth) { if (Live) TK.GL.ClearDepth(depth); }
        public static void glClearStencil(int s) { if (Live) TK.GL.ClearStencil(s); }
        public static void glBlendFunc(int src, int dst) { if (Live) TK.GL.BlendFunc((TK.BlendingFactorSrc)src, (TK.BlendingFactorDest)dst); }
        public static void glDepthFunc(int func) { if (Live) TK.GL.DepthFunc((TK.DepthFunction)func); }
        public static void glDepthMask(int flag) { if (Live) TK.GL.DepthMask(flag != 0); }
        public static void glColorMask(int r, int g, int b, int a) { if (Live) TK.GL.ColorMask(r != 0, g != 0, b != 0, a != 0); }
        public static void glCullFace(int mode) { if (Live) TK.GL.CullFace((TK.CullFaceMode)mode); }
        public static void glShadeModel(int mode) { if (Live) TK.GL.ShadeModel((TK.ShadingModel)mode); }
        public static void glPolygonMode(int face, int mode) { if (Live) TK.GL.PolygonMode((TK.MaterialFace)face, (TK.PolygonMode)mode); }
        public static void glPolygonOffset(float factor, float units) { if (Live) TK.GL.PolygonOffset(factor, units); }
        public static void glHint(int target, int mode) { if (Live) TK.GL.Hint((TK.HintTarget)target, (TK.HintMode)mode); }
        public static void glLineWidth(float width) { if (Live) TK.GL.LineWidth(width); }
        public static void glStencilFunc(int func, int reference, int mask) { if (Live) TK.GL.StencilFunc((TK.StencilFunction)func, reference, mask); }
        public static void glStencilOp(int fail, int zfail, int zpass) { if (Live) TK.GL.StencilOp((TK.StencilOp)fail, (TK.StencilOp)zfail, (TK.StencilOp)zpass); }
        public static void glStencilMask(int mask) { if (Live) TK.GL.StencilMask(mask); }
        public static void glDrawBuffer(int mode) { if (Live) TK.GL.DrawBuffer((TK.DrawBufferMode)mode); }
        public static void glReadBuffer(int mode) { if (Live) TK.GL.ReadBuffer((TK.ReadBufferMode)mode); }
        public static void glReadPixels(int x, int y, int w, int h, int format, int type, object pixels)
        {
            // Without a current context the pixel buffer is left untouched, whereas Tao's call
            // reads the frame buffer into it.
            if (Live) Pinned(pixels, p => TK.GL.ReadPixels(x, y, w, h, (TK.PixelFormat)format, (TK.PixelType)type, p));
        }
        #endregion

        #region lights and materials
        public static void glLightf(int light, int pname, float value) { if (Live) TK.GL.Light((TK.LightName)light, (TK.LightParameter)pname, value); }
        public static void glLightfv(int light, int pname, float[] values) { if (Live) TK.GL.Light((TK.LightName)light, (TK.LightParameter)pname, values); }
        public static void glLightModeli(int pname, int value) { if (Live) TK.GL.LightModel((TK.LightModelParameter)pname, value); }
        public static void glLightModelfv(int pname, float[] values) { if (Live) TK.GL.LightModel((TK.LightModelParameter)pname, values); }
        public static void glMaterialf(int face, int pname, float value) { if (Live) TK.GL.Material((TK.MaterialFace)face, (TK.MaterialParameter)pname, value); }
        public static void glMaterialfv(int face, int pname, float[] values) { if (Live) TK.GL.Material((TK.MaterialFace)face, (TK.MaterialParameter)pname, values); }
        #endregion

        #region display lists
        /// <summary>
        /// Without a current context this stub answers 0, which is also what GL gives when it
        /// cannot hand out the lists.
        /// </summary>
        public static int glGenLists(int range) { return Live ? TK.GL.GenLists(range) : 0; }
        public static void glDeleteLists(int list, int range) { if (Live) TK.GL.DeleteLists(list, range); }
        public static void glListBase(int listBase) { if (Live) TK.GL.ListBase(listBase); }
        public static void glCallLists(int n, int type, object lists)
        {
            if (Live) Pinned(lists, p => TK.GL.CallLists(n, (TK.ListNameType)type, p));
        }
        #endregion

        #region textures
        /// <summary>
        /// Without a current context the first n entries come back as 0 (see Fill), whereas Tao's
        /// call gets fresh names from the driver.
        /// </summary>
        public static void glGenTextures(int n, int[] textures) { if (Live) TK.GL.GenTextures(n, textures); else Fill(textures, n); }
        public static void glDeleteTextures(int n, int[] textures) { if (Live) TK.GL.DeleteTextures(n, textures); }
        public static void glBindTexture(int target, int texture) { if (Live) TK.GL.BindTexture((TK.TextureTarget)target, texture); }
        public static void glActiveTextureARB(int texture) { if (Live) TK.GL.Arb.ActiveTexture((TK.TextureUnit)texture); }
        public static void glTexParameteri(int target, int pname, int value) { if (Live) TK.GL.TexParameter((TK.TextureTarget)target, (TK.TextureParameterName)pname, value); }
        public static void glTexParameterf(int target, int pname, float value) { if (Live) TK.GL.TexParameter((TK.TextureTarget)target, (TK.TextureParameterName)pname, value); }
        public static void glTexGeni(int coord, int pname, int value) { if (Live) TK.GL.TexGen((TK.TextureCoordName)coord, (TK.TextureGenParameter)pname, value); }
        public static void glTexImage2D(int target, int level, int internalFormat, int width, int height, int border, int format, int type, object pixels)
        {
            if (Live) Pinned(pixels, p => TK.GL.TexImage2D((TK.TextureTarget)target, level, (TK.PixelInternalFormat)internalFormat, width, height, border, (TK.PixelFormat)format, (TK.PixelType)type, p));
        }
        #endregion

        #region vertex arrays and buffers
        public static void glVertexPointer(int size, int type, int stride, object pointer)
        {
            if (Live) Pinned(pointer, p => TK.GL.VertexPointer(size, (TK.VertexPointerType)type, stride, p));
        }
        public static void glNormalPointer(int type, int stride, object pointer)
        {
            if (Live) Pinned(pointer, p => TK.GL.NormalPointer((TK.NormalPointerType)type, stride, p));
        }
        public static void glTexCoordPointer(int size, int type, int stride, object pointer)
        {
            if (Live) Pinned(pointer, p => TK.GL.TexCoordPointer(size, (TK.TexCoordPointerType)type, stride, p));
        }
        public static void glDrawArrays(int mode, int first, int count) { if (Live) TK.GL.DrawArrays((TK.PrimitiveType)mode, first, count); }
        public static void glDrawElements(int mode, int count, int type, object indices)
        {
            if (Live) Pinned(indices, p => TK.GL.DrawElements((TK.PrimitiveType)mode, count, (TK.DrawElementsType)type, p));
        }
        public static void glGenBuffersARB(int n, int[] buffers) { if (Live) TK.GL.Arb.GenBuffers(n, buffers); else Fill(buffers, n); }
        public static void glDeleteBuffersARB(int n, int[] buffers) { if (Live) TK.GL.Arb.DeleteBuffers(n, buffers); }
        public static void glBindBufferARB(int target, int buffer) { if (Live) TK.GL.Arb.BindBuffer((TK.BufferTargetArb)target, buffer); }
        public static void glBufferDataARB(int target, IntPtr size, object data, int usage)
        {
            if (Live) Pinned(data, p => TK.GL.Arb.BufferData((TK.BufferTargetArb)target, size, p, (TK.BufferUsageArb)usage));
        }
        public static void glVertexAttribPointer(int index, int size, int type, int normalized, int stride, object pointer)
        {
            if (Live) Pinned(pointer, p => TK.GL.VertexAttribPointer(index, size, (TK.VertexAttribPointerType)type, normalized != 0, stride, p));
        }
        public static void glEnableVertexAttribArray(int index) { if (Live) TK.GL.EnableVertexAttribArray(index); }
        public static void glDisableVertexAttribArray(int index) { if (Live) TK.GL.DisableVertexAttribArray(index); }
        #endregion

        #region frame buffer objects
        public static void glGenFramebuffersEXT(int n, int[] ids) { if (Live) TK.GL.Ext.GenFramebuffers(n, ids); else Fill(ids, n); }
        public static void glDeleteFramebuffersEXT(int n, int[] ids) { if (Live) TK.GL.Ext.DeleteFramebuffers(n, ids); }
        public static void glBindFramebufferEXT(int target, int id) { if (Live) TK.GL.Ext.BindFramebuffer((TK.FramebufferTarget)target, id); }
        public static void glGenRenderbuffersEXT(int n, int[] ids) { if (Live) TK.GL.Ext.GenRenderbuffers(n, ids); else Fill(ids, n); }
        public static void glDeleteRenderbuffersEXT(int n, int[] ids) { if (Live) TK.GL.Ext.DeleteRenderbuffers(n, ids); }
        public static void glBindRenderbufferEXT(int target, int id) { if (Live) TK.GL.Ext.BindRenderbuffer((TK.RenderbufferTarget)target, id); }
        public static void glRenderbufferStorageEXT(int target, int format, int width, int height)
        {
            if (Live) TK.GL.Ext.RenderbufferStorage((TK.RenderbufferTarget)target, (TK.RenderbufferStorage)format, width, height);
        }
        public static void glFramebufferRenderbufferEXT(int target, int attachment, int rbTarget, int id)
        {
            if (Live) TK.GL.Ext.FramebufferRenderbuffer((TK.FramebufferTarget)target, (TK.FramebufferAttachment)attachment, (TK.RenderbufferTarget)rbTarget, id);
        }
        public static void glFramebufferTexture2DEXT(int target, int attachment, int texTarget, int texture, int level)
        {
            if (Live) TK.GL.Ext.FramebufferTexture2D((TK.FramebufferTarget)target, (TK.FramebufferAttachment)attachment, (TK.TextureTarget)texTarget, texture, level);
        }
        public static int glCheckFramebufferStatusEXT(int target)
        {
            // Without a context no frame buffer can be complete.
            return Live ? (int)TK.GL.Ext.CheckFramebufferStatus((TK.FramebufferTarget)target) : 0;
        }
        #endregion

        #region shaders
        public static int glCreateShader(int type) { return Live ? TK.GL.CreateShader((TK.ShaderType)type) : 0; }
        public static void glShaderSource(int shader, int count, string[] sources, int[] lengths)
        {
            if (Live) TK.GL.ShaderSource(shader, count, sources, lengths);
        }
        public static void glCompileShader(int shader) { if (Live) TK.GL.CompileShader(shader); }
        public static void glGetShaderiv(int shader, int pname, int[] values)
        {
            // Without a current context only values[0] is set, to 0; for GL_COMPILE_STATUS that
            // equals GL_FALSE, so every shader reads as not compiled, whereas Tao's call gets the
            // driver's status.
            if (Live) TK.GL.GetShader(shader, (TK.ShaderParameter)pname, values); else Fill(values, 1);
        }
        public static void glGetShaderInfoLog(int shader, int maxLength, int[] length, StringBuilder infoLog)
        {
            // Without a current context neither length nor infoLog is written, whereas Tao's call
            // fills both from the driver.
            if (!Live) return;
            int written;
            TK.GL.GetShaderInfoLog(shader, maxLength, out written, infoLog);
            if (length != null && length.Length > 0) length[0] = written;
        }
        public static int glCreateProgram() { return Live ? TK.GL.CreateProgram() : 0; }
        public static void glAttachShader(int program, int shader) { if (Live) TK.GL.AttachShader(program, shader); }
        public static void glLinkProgram(int program) { if (Live) TK.GL.LinkProgram(program); }
        public static void glGetProgramiv(int program, int pname, int[] values)
        {
            // As with glGetShaderiv, GL_LINK_STATUS reads as 0 (GL_FALSE) without a current
            // context, so every program reads as not linked.
            if (Live) TK.GL.GetProgram(program, (TK.GetProgramParameterName)pname, values); else Fill(values, 1);
        }
        public static void glGetProgramInfoLog(int program, int maxLength, int[] length, StringBuilder infoLog)
        {
            if (!Live) return;
            int written;
            TK.GL.GetProgramInfoLog(program, maxLength, out written, infoLog);
            if (length != null && length.Length > 0) length[0] = written;
        }
        public static void glUseProgram(int program) { if (Live) TK.GL.UseProgram(program); }
        public static void glDeleteShader(int shader) { if (Live) TK.GL.DeleteShader(shader); }
        public static void glDeleteProgram(int program) { if (Live) TK.GL.DeleteProgram(program); }
        /// <summary>
        /// Without a current context this stub answers -1, the value GL gives for a name that is
        /// not an active uniform.
        /// </summary>
        public static int glGetUniformLocation(int program, string name) { return Live ? TK.GL.GetUniformLocation(program, name) : -1; }
        public static int glGetAttribLocation(int program, string name) { return Live ? TK.GL.GetAttribLocation(program, name) : -1; }
        public static void glUniform1i(int location, int v) { if (Live) TK.GL.Uniform1(location, v); }
        public static void glUniform1f(int location, float v) { if (Live) TK.GL.Uniform1(location, v); }
        public static void glUniform2f(int location, float x, float y) { if (Live) TK.GL.Uniform2(location, x, y); }
        public static void glUniform3f(int location, float x, float y, float z) { if (Live) TK.GL.Uniform3(location, x, y, z); }
        public static void glUniform4f(int location, float x, float y, float z, float w) { if (Live) TK.GL.Uniform4(location, x, y, z, w); }
        #endregion
    }
}
