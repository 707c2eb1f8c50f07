using System;
using System.Text;
using System.Collections.Specialized;
using Tao.OpenGl;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyVisu.Windows;

namespace Torvolio.CyVisu.Renderer
{
    /// <summary>
    /// This class queries and (optionally) reports the OpenGL capabilities.
    /// </summary>
    public class OpenGLProperties
    {
        /////////////////////////////////////////////////////////////////////////
        #region class members

        /// <summary>
        /// True if we should generate the report
        /// </summary>
        private bool doReport;
        /// <summary>
        /// True if fbo are available
        /// </summary>
        private bool fbo;
        /// <summary>
        /// Array storing all the report strings
        /// </summary>
        private StringCollection report = new StringCollection();
        /// <summary>
        /// Best framebuffer color format.
        /// </summary>
        private int fboColorMode = -1;
        /// <summary>
        /// Best framebufferdepth/stencil format.
        /// </summary>
        private int fboDepthStencilMode = -1;
        /// <summary>
        /// Maximum amount of lights that I can use
        /// </summary>
        private int maxLights;
        /// <summary>
        /// Max supported texture size.
        /// </summary>
        private int maxTexSize;
        /// <summary>
        /// Non power of two textures (width or height not 2^n)
        /// </summary>
        private bool nonPow2Tex;
        /// <summary>
        /// Native support for depth textures
        /// </summary>
        private bool depthTextures;
        /// <summary>
        /// Number of bits of stencil
        /// </summary>
        private int stencilBits;
        /// <summary>
        /// Stencil wrapping available
        /// </summary>
        private bool stencilWraps;
        /// <summary>
        /// Vbo's available
        /// </summary>
        private bool vbo;
        /// <summary>
        /// True if glsl shaders are available.
        /// </summary>
        private bool shaders;
        /// <summary>
        /// True if shadow mapping is available.
        /// </summary>
        private bool shadows;
        /// <summary>
        /// OpenGL version.
        /// </summary>
        private string theVersion = "";
        /// <summary>
        /// OpenGL vendor name.
        /// </summary>
        private string theVendor = "";
        /// <summary>
        /// OpenGL renderer (hardware manufactorer).
        /// </summary>
        private string theRenderer = "";
        /// <summary>
        /// OpenGL Extensions.
        /// </summary>
        private string[] theExtensions = null;

        #endregion //class members

        /////////////////////////////////////////////////////////////////////////
        #region public methods

        /// <summary>
        /// Constructor, pass true if you want to generate and store the report.
        /// </summary>
        /// <param name="doReport">Specifies if the report should be generated</param>
        public OpenGLProperties(bool doReport)
        {
            // Every report helper checks this flag, so when it is false the property queries still
            // run but no report text is kept.
            this.doReport = doReport;
        }
        
        /// <summary>
        /// Aquires the properties given a window handle.
        /// </summary>
        /// <param name="windowHandle">Handle to the hardware context device</param>
        public void AquireProperties(IntPtr windowHandle)
        {
            // Clearing first means the report holds only this call's messages, including the
            // failure messages below.
            ClearReport();

            // With a null handle nothing is queried, so all capability values keep whatever an
            // earlier call left in them.
            if (windowHandle == IntPtr.Zero)
            {
                AddToReport("Invalid window handle passed(!)");
                return;
            }

            IntPtr dc = User32Api.GetDC(windowHandle);
            Gdi32Api.SwapBuffers(dc);

            // Asks for a double-buffered RGBA window format with 32 colour, 32 depth and 8 stencil
            // bits. ChoosePixelFormat returns the closest match, so StencilBits later reports what
            // the driver actually granted.
            Gdi32Api.PIXELFORMATDESCRIPTOR pfd =
                new Gdi32Api.PIXELFORMATDESCRIPTOR();
            pfd.nVersion = 1;
            pfd.dwFlags = Gdi32Api.PFD_DRAW_TO_WINDOW |
                Gdi32Api.PFD_SUPPORT_OPENGL | Gdi32Api.PFD_DOUBLEBUFFER;
            pfd.iPixelType = Gdi32Api.PFD_TYPE_RGBA;
            pfd.cColorBits = 32;
            pfd.cRedBits = 0;
            pfd.cRedShift = 0;
            pfd.cGreenBits = 0;
            pfd.cGreenShift = 0;
            pfd.cBlueBits = 0;
            pfd.cBlueShift = 0;
            pfd.cAlphaBits = 0;
            pfd.cAlphaShift = 0;
            pfd.cAccumBits = 0;
            pfd.cAccumRedBits = 0;
            pfd.cAccumGreenBits = 0;
            pfd.cAccumBlueBits = 0;
            pfd.cAccumAlphaBits = 0;
            pfd.cDepthBits = 32;
            pfd.cStencilBits = 8;
            pfd.cAuxBuffers = 0;
            pfd.iLayerType = Gdi32Api.PFD_MAIN_PLANE;
            pfd.bReserved = 0;
            pfd.dwLayerMask = 0;
            pfd.dwVisibleMask = 0;
            pfd.dwDamageMask = 0;

            int pixelFormat = 0;
            // Zero means no format matched. The device context must still be released on this
            // path.
            pixelFormat = Gdi32Api.ChoosePixelFormat(dc, ref pfd);
            if (pixelFormat == 0)
            {
                User32Api.ReleaseDC(windowHandle, dc);
                AddToReport("Failed to choose a matching pixel format(!)");
                return;
            }

            // A window's pixel format can be set only once. A second call with a different format
            // fails, so this probe is meant for a window that has no format yet.
            if (!Gdi32Api.SetPixelFormat(dc, pixelFormat, ref pfd))
            {
                User32Api.ReleaseDC(windowHandle, dc);
                AddToReport("Failed to set pixel format(!)");
                return;
            }

            // Each failure path below releases exactly what was acquired before it, in reverse
            // order.
            IntPtr hglrc = Wgl.CreateContext(dc);
            if (hglrc == IntPtr.Zero)
            {
                User32Api.ReleaseDC(windowHandle, dc);
                AddToReport("Failed to create a rendering context(!)");
                return;
            }

            if (!Wgl.MakeCurrent(dc, hglrc))
            {
                Wgl.DeleteContext(hglrc);
                User32Api.ReleaseDC(windowHandle, dc);
                AddToReport("Failed to make rendering context current(!)");
                return;
            }

            // Every capability is read while this temporary context is current. Entry points
            // loaded by Gl.Load are resolved against it.
            AquireProperties();

            // The context is made non-current before it is deleted, and the device context is
            // released last.
            Wgl.MakeCurrent(IntPtr.Zero, IntPtr.Zero);
            Wgl.DeleteContext(hglrc);
            User32Api.ReleaseDC(windowHandle, dc);
        }

        /// <summary>
        /// Aquire the OpenGL properties. This is expected to be
        /// called with a currently valid OpenGL context.
        /// </summary>
        public void AquireProperties()
        {
            // The order matters. The extension string is read before the function pointers are
            // reloaded. The GLSL check reads the vbo and fbo results, and the shadow check reads
            // shaders, depthTextures, vbo and fbo, so those checks must run before them.
            ClearReport();
            GetGeneralProperties();
            Gl.ReloadFunctions();
            GetMatrixStackProperties();
            GetLightingProperties();
            GetTextureProperties();
            GetStencilProperties();
            GetVertexBufferProperties();
            GetFrameBufferProperties();
            GetGLSLProperties();
            GetShadowMappingProperties();
        }

        /// <summary>
        /// OpenGL Version.
        /// </summary>
        public string OpenGLVersion {
            get { return theVersion; }
        }
        /// <summary>
        /// OpenGL Vendor.
        /// </summary>
        public string OpenGLVendor {
            get { return theVendor; }
        }
        /// <summary>
        /// OpenGL Renderer.
        /// </summary>
        public string OpenGLRenderer {
            get { return theRenderer; }
        }
        /// <summary>
        /// OpenGL Extensions.
        /// </summary>
        public string[] OpenGLExtensions {
            get { return theExtensions; }
        }

        /// <summary>
        /// Returns the maximum amount of lights that are supported
        /// by the graphics card.
        /// </summary>
        public int MaxLights {
            get { return maxLights; }
        }

        /// <summary>
        /// Return the maximum texture size that is supported by
        /// the graphics card.
        /// </summary>
        public int MaxTexSize {
            get { return maxTexSize; }
        }
        /// <summary>
        /// True if the graphics card can do 'non integer power of two'
        /// textures (i.e. textures that wide or height is not
        /// expressible as 2^n. Those textures usually have fewer
        /// restrictions put on them than textures that have wide
        /// and height that can both be expressed as 2^n. Branching
        /// depending on this property should rather not be done.
        /// </summary>
        public bool CanDoNonPow2Textures {
            get { return nonPow2Tex; }
        }
        /// <summary>
        /// True if the hardware can do depth textures.
        /// </summary>
        public bool CanDoDepthTextures {
            get { return depthTextures; }
        }

        /// <summary>
        /// Returns the number of bits in the stencil buffer.
        /// </summary>
        public int StencilBits {
            get { return stencilBits; }
        }
        /// <summary>
        /// True if stencil wrapping is supported.
        /// </summary>
        public bool StencilWraps {
            get { return stencilWraps; }
        }

        /// <summary>
        /// Returns true if the vertex buffer object extension is
        /// available and runtime linked. This extension offers a
        /// vastly faster way of transfering vertex related geometry
        /// to the graphics card.
        /// </summary>
        public bool CanDoVertexBufferObjects {
            get { return vbo; }
            // The setters let a caller turn a feature off by hand after detection. A later
            // AquireProperties overwrites the choice.
            set { 
                vbo = value; 
            }
        }

        /// <summary>
        /// Returns true if the frame buffer object extension is
        /// available and runtime linked. This extension offers a
        /// way of rendering the scene to another surface than the
        /// graphics card memory.
        /// </summary>
        public bool CanDoFrameBufferObjects {
            get { return fbo; }
            set { 
                fbo = value; 
            }
        }

        /// <summary>
        /// Returns the best pixel mode available for the colors in
        /// the frame buffer. Will be -1 if no suitable framebuffer
        /// mode was found or in case there's no framebuffer support.
        /// </summary>
        public int FBOColorMode {
            get { return fboColorMode; }
        }
        /// <summary>
        /// Returns the best pixel mode available for the depth
        /// buffer in the frame buffer. Will be -1 if no suitable
        /// framebuffer mode was found or in case there's no
        /// framebuffer support.
        /// </summary>
        public int FBODepthMode {
            get { return fboDepthStencilMode; }
        }

        /// <summary>
        /// Returns true if the graphics card is capable of using the
        /// glsl shading language. GLSL allows using programmable
        /// units instead of using the default transformation and
        /// lighting functions.
        /// </summary>
        public bool CanDoGLSL {
            get { return shaders; }
            set {
                shaders = value;
            }
        }

        /// <summary>
        /// Returns true if the graphics card can do shadow mapping.
        /// Shadow mapping allows the rendering of a shadow-like effect
        /// which can significantly increase the realism of a scene
        /// being rendered.
        /// </summary>
        public bool CanDoShadowMapping {
            get { return shadows; }
            set { 
                shadows = value;
            }
        }

        /// <summary>
        /// Returns the results of the hardware query as a humanly
        /// readable string.
        /// Is only valid if the constructor was told to generate the
        /// report.
        /// </summary>
        public string Report {
            get {
                // An empty string is returned whenever reporting is currently off, even if lines
                // were collected while it was on.
                if (!doReport) {
                    return "";
                }
                // Each collected line ends with a line break in the output.
                StringBuilder report = new StringBuilder();
                for (int i = 0; i < this.report.Count; i++)
                {
                    report.AppendLine(this.report[i]);
                }
                return report.ToString();
            }
        }
        /// <summary>
        /// Indicates if the graphics card testing was done with
        /// report generation enabled.
        /// </summary>
        public bool ReportEnabled {
            // Turning this on after a query does not bring back lines that were skipped. Only the
            // next query collects them.
            get { return doReport; }
            set { doReport = value; }
        }

        #endregion //public methods

        /////////////////////////////////////////////////////////////////////////
        #region private methods

        /// <summary>
        /// Grabs the general properties of the graphics card, like the
        /// version and vendor.
        /// </summary>
        private void GetGeneralProperties()
        {
            // The values are reset so a failed query leaves no stale data. theExtensions stays
            // null when the extension string could not be read, which tells that apart from an
            // empty array.
            theVersion = "";
            theVendor = "";
            theRenderer = "";
            theExtensions = null;
            SectionHeader("General");

            string versionStr = Gl.glGetString(Gl.GL_VERSION);
            if (!String.IsNullOrEmpty(versionStr))
            {
                theVersion = versionStr;
                AddToReport("OpenGL version: " + theVersion);
            }
            else
            {
                AddToReport("Failed to retrieve OpenGL version(!!!!)");
            }

            versionStr = Gl.glGetString(Gl.GL_VENDOR);
            if (!String.IsNullOrEmpty(versionStr))
            {
                theVendor = versionStr;
                AddToReport("Hardware vendor: " + theVendor);
            }
            else
            {
                AddToReport("Failed to retrieve hardware vendor(!!!!)");
            }

            versionStr = Gl.glGetString(Gl.GL_RENDERER);
            if (!String.IsNullOrEmpty(versionStr))
            {
                theRenderer = versionStr;
                AddToReport("Hardware platform: " + theRenderer);
            }
            else
            {
                AddToReport("Failed to retrieve hardware platform(!!!!)");
            }

            versionStr = Gl.glGetString(Gl.GL_EXTENSIONS);
            if (!String.IsNullOrEmpty(versionStr))
            {
                // Extension names are space separated. RemoveEmptyEntries drops the empty items
                // caused by doubled or trailing spaces.
                theExtensions =
                    versionStr.Split(new Char[] { ' ' },
                                     StringSplitOptions.RemoveEmptyEntries);
                AddToReport("Supported extensions:");
                if (theExtensions.Length == 0)
                {
                    AddToReport("  None.");
                }
                else
                {
                    for (int i = 0; i < theExtensions.Length; i++)
                    {
                        AddToReport("  " + theExtensions[i]);
                    }
                }
            }
            else
            {
                AddToReport("Failed to retrieve extensions(!!!!)");
            }
        }

        /// <summary>
        /// Get the maximum dpeth of the modelview, texture and
        /// projection matrix stacks.
        /// </summary>
        private void GetMatrixStackProperties()
        {
            SectionHeader("Matrix Stacks");
            try
            {
                // glGetIntegerv writes into an array, so one element is reused for each query.
                // These values are only reported and never stored.
                int[] dummy = new int[1];
                Gl.glGetIntegerv(Gl.GL_MAX_MODELVIEW_STACK_DEPTH, dummy);
                AddToReport("Maximum depth of modelview matrix stack: " +
                            dummy[0].ToString());
                Gl.glGetIntegerv(Gl.GL_MAX_PROJECTION_STACK_DEPTH, dummy);
                AddToReport("Maximum depth of projection matrix stack: " +
                            dummy[0].ToString());
                Gl.glGetIntegerv(Gl.GL_MAX_TEXTURE_STACK_DEPTH, dummy);
                AddToReport("Maximum depth of texture matrix stack: " +
                            dummy[0].ToString());
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while retrieving " +
                            "matrix properties: " + e.Message);
            }
        }

        /// <summary>
        /// Gets the number of hardware lighting sources and
        /// set the members.
        /// </summary>
        private void GetLightingProperties()
        {
            // The value is reset first and again in the catch, so a failure always leaves zero
            // lights.
            maxLights = 0;
            SectionHeader("Light Sources");
            try
            {
                int[] dummy = new int[1];
                Gl.glGetIntegerv(Gl.GL_MAX_LIGHTS, dummy);
                maxLights = dummy[0];
                AddToReport("Maximum number of light sources: " +
                            maxLights.ToString());
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while retrieving " +
                            "light source properties: " + e.Message);
                maxLights = 0;
            }
        }

        /// <summary>
        /// Gets the texture properties (like available texture size)
        /// </summary>
        private void GetTextureProperties()
        {
            // All texture values fall back to zero or false if any query in this block throws.
            maxTexSize = 0;
            nonPow2Tex = false;
            depthTextures = false;

            SectionHeader("Textures");
            try
            {
                int[] dummy = new int[1];
                Gl.glGetIntegerv(Gl.GL_MAX_TEXTURE_SIZE, dummy);
                maxTexSize = dummy[0];
                AddToReport("Maximum size: " + maxTexSize.ToString());
                // Only the texture rectangle extensions are checked here.
                nonPow2Tex =
                    (Gl.IsExtensionSupported("GL_ARB_texture_rectangle") ||
                    Gl.IsExtensionSupported("GL_EXT_texture_rectangle"));
                AddToReport("Supports non power of two texture dimensions: " +
                            (nonPow2Tex ? "Yes" : "No"));

                depthTextures =
                    Gl.IsExtensionSupported("GL_ARB_depth_texture");
                AddToReport("Native support for depth textures: " +
                            (depthTextures ? "Yes" : "No"));
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while retrieving " +
                            "texture properties: " + e.Message);
                maxTexSize = 0;
                nonPow2Tex = false;
                depthTextures = false;
            }
        }

        /// <summary>
        /// Gets the properties of the stencil buffer that is available,
        /// if any.
        /// </summary>
        private void GetStencilProperties()
        {
            stencilBits = 0;
            stencilWraps = false;
            SectionHeader("Stencil Buffer");
            try
            {
                int[] dummy = new int[1];
                Gl.glGetIntegerv(Gl.GL_STENCIL_BITS, dummy);
                stencilBits = dummy[0];

                // Wrap support is recorded even when there are no stencil bits. It is only
                // reported when a stencil buffer exists.
                stencilWraps =
                    (Gl.IsExtensionSupported("GL_EXT_stencil_wrap"));

                // Zero bits means the chosen pixel format has no stencil buffer.
                if (stencilBits != 0)
                {
                    AddToReport("Found a working stencil buffer.");
                    AddToReport("Bit depth: " + stencilBits.ToString());
                    AddToReport("Supports wrapping: " +
                                (stencilWraps ? "Yes" : "No"));
                }
                else
                {
                    AddToReport("No usable stencil buffer found.");
                }
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while retrieving " +
                            "stencil buffer properties: " + e.Message);
                stencilBits = 0;
                stencilWraps = false;
            }
        }

        /// <summary>
        /// Get the properties of the vertex buffer extension, and load
        /// the necessary functions, if it's available.
        /// </summary>
        private void GetVertexBufferProperties()
        {
            // Stays false unless both the extension and every listed entry point are present.
            vbo = false;
            SectionHeader("Vertex Buffer Objects");
            try
            {
                vbo = Gl.IsExtensionSupported("GL_ARB_vertex_buffer_object");
                AddToReport("Extension available: " + (vbo ? "Yes" : "No"));

                // Check all necessary functions
                if (vbo)
                {
                    // LoadAndTest does nothing once the flag is false, so only the first missing
                    // function is reported.
                    LoadAndTest("glGenBuffersARB", ref vbo);
                    LoadAndTest("glBindBufferARB", ref vbo);
                    LoadAndTest("glBufferDataARB", ref vbo);
                    LoadAndTest("glDeleteBuffersARB", ref vbo);
                    if (vbo)
                    {
                        AddToReport("All required entry points found.");
                    }
                    else
                    {
                        AddToReport("An error occured while loading " +
                                    "the required functions.");
                    }
                }

                if (vbo)
                {
                    AddToReport("Enabling vertex buffer objects.");
                }
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while checking for " +
                            "the extension: " + e.Message);
                vbo = false;
            }
        }

        /// <summary>
        /// Get the properties of the frame buffer object extension, and load
        /// the necessary functions, if it's available.
        /// </summary>
        private void GetFrameBufferProperties()
        {
            // -1 is the "no format found" value returned by FBOColorMode and FBODepthMode.
            fbo = false;
            fboColorMode = -1;
            fboDepthStencilMode = -1;
            SectionHeader("Frame Buffer Objects");
            try
            {
                fbo = Gl.IsExtensionSupported("GL_EXT_framebuffer_object");
                AddToReport("Extension available: " + (fbo ? "Yes" : "No"));

                // Check all necessary functions
                if (fbo)
                {
                    LoadAndTest("glGenFramebuffersEXT", ref fbo);
                    LoadAndTest("glBindFramebufferEXT", ref fbo);
                    LoadAndTest("glFramebufferTexture2DEXT", ref fbo);
                    LoadAndTest("glCheckFramebufferStatusEXT", ref fbo);
                    LoadAndTest("glGenRenderbuffersEXT", ref fbo);
                    LoadAndTest("glBindRenderbufferEXT", ref fbo);
                    LoadAndTest("glRenderbufferStorageEXT", ref fbo);
                    LoadAndTest("glFramebufferRenderbufferEXT", ref fbo);
                    LoadAndTest("glBindFramebufferEXT", ref fbo);
                    LoadAndTest("glDeleteFramebuffersEXT", ref fbo);
                    LoadAndTest("glDeleteRenderbuffersEXT", ref fbo);
                    if (fbo)
                    {
                        AddToReport("All required entry points found.");
                    }
                    else
                    {
                        AddToReport("An error occured while loading " +
                                    "the required functions.");
                    }
                }

                if (fbo)
                {
                    // The probe uses 256x256 renderbuffers. Colour formats are tried from RGBA8 to
                    // RGBA, and depth formats from 32 bits down to the driver default. The first
                    // complete pair wins. For example, if RGBA8 with DEPTH32 is incomplete but
                    // RGBA8 with DEPTH24 is complete, the result is RGBA8 and DEPTH24.
                    int dim = 256;
                    int colorRBO = -1;
                    int depthRBO = -1;
                    int theFBO = -1;
                    // One array element receives each generated name in turn, so each name is
                    // copied out before the next call.
                    int[] dummy = new int[1];
                    Gl.glGenFramebuffersEXT(1, dummy);
                    theFBO = dummy[0];
                    Gl.glBindFramebufferEXT(Gl.GL_FRAMEBUFFER_EXT, theFBO);
                    try
                    {
                        Gl.glGenRenderbuffersEXT(1, dummy);
                        depthRBO = dummy[0];
                        Gl.glGenRenderbuffersEXT(1, dummy);
                        colorRBO = dummy[0];

                        int[] colorModes = { Gl.GL_RGBA8, Gl.GL_RGBA };
                        int[] depthModes =
                          { Gl.GL_DEPTH_COMPONENT32, Gl.GL_DEPTH_COMPONENT24,
                            Gl.GL_DEPTH_COMPONENT16, Gl.GL_DEPTH_COMPONENT };

                        for (int i = 0; i < colorModes.Length; i++)
                        {
                            // Fill in dummy color data
                            Gl.glBindRenderbufferEXT(Gl.GL_RENDERBUFFER_EXT,
                                                     depthRBO);
                            Gl.glRenderbufferStorageEXT(Gl.GL_RENDERBUFFER_EXT,
                                                        colorModes[i], dim,dim);
                            Gl.glFramebufferRenderbufferEXT(
                                Gl.GL_FRAMEBUFFER_EXT,
                                Gl.GL_COLOR_ATTACHMENT0_EXT,
                                Gl.GL_RENDERBUFFER_EXT, depthRBO);

                            Gl.glBindRenderbufferEXT(Gl.GL_RENDERBUFFER_EXT,
                                                     colorRBO);
                            // Each depth format replaces the storage of the same renderbuffer
                            // before completeness is checked again.
                            for(int j=0; j<depthModes.Length; j++)
                            {
                                // Fill in dummy depth data
                                Gl.glRenderbufferStorageEXT(
                                    Gl.GL_RENDERBUFFER_EXT,
                                    depthModes[j], dim,dim);
                                Gl.glFramebufferRenderbufferEXT(
                                    Gl.GL_FRAMEBUFFER_EXT,
                                    Gl.GL_DEPTH_ATTACHMENT_EXT,
                                    Gl.GL_RENDERBUFFER_EXT, colorRBO);

                                // If complete, use the combination
                                if (Gl.glCheckFramebufferStatusEXT(
                                        Gl.GL_FRAMEBUFFER_EXT) ==
                                        Gl.GL_FRAMEBUFFER_COMPLETE_EXT)
                                {
                                    fboColorMode = colorModes[i];
                                    fboDepthStencilMode = depthModes[j];
                                    // This break leaves only the depth loop. The check below then
                                    // ends the colour loop.
                                    break;
                                }
                            }

                            // Both values stay -1 until a complete pair is found, so this test
                            // only succeeds after the inner break.
                            if (fboColorMode >= 0 &&
                                fboDepthStencilMode >= 0)
                            {
                                break;
                            }
                        }

                        if (fboColorMode >= 0 &&
                            fboDepthStencilMode >= 0)
                        {
                            // Only the formats in the probe lists can be selected, so every case
                            // reports one of them.
                            switch (fboColorMode)
                            {
                            case Gl.GL_RGBA:
                                AddToReport("Selected RGBA color format.");
                                break;
                            case Gl.GL_RGBA8:
                                AddToReport("Selected RGBA8 color format.");
                                break;
                            }

                            switch (fboDepthStencilMode)
                            {
                            case Gl.GL_DEPTH_COMPONENT16:
                                AddToReport("Selected 16 bits for the " +
                                            "depth buffer.");
                                break;
                            case Gl.GL_DEPTH_COMPONENT24:
                                AddToReport("Selected 24 bits for the " +
                                            "depth buffer.");
                                break;
                            case Gl.GL_DEPTH_COMPONENT32:
                                AddToReport("Selected 32 bits for the " +
                                            "depth buffer.");
                                break;
                            case Gl.GL_DEPTH_COMPONENT:
                                AddToReport("Selected default number of " +
                                            "bits for the depth buffer.");
                                break;
                            }
                        }
                        else
                        {
                            AddToReport("Failed to select a suitable " +
                                        "frame buffer format.");
                            // The extension being present is not enough. Without a complete format
                            // pair, frame buffer objects are turned off.
                            fbo = false;
                        }
                    }
                    finally
                    {
                        // The default framebuffer is rebound even if the probe throws, so later
                        // drawing does not go to the probe object.
                        Gl.glBindFramebufferEXT(Gl.GL_FRAMEBUFFER_EXT, 0);
                    }

                    // The names were generated in this method, so they are freed here. If the
                    // probe throws, this line is skipped and the outer catch turns fbo off.
                    DeleteFBO(ref depthRBO, ref colorRBO, ref theFBO);
                }
                if (fbo)
                {
                    AddToReport("Enabling frame buffer objects.");
                }
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while checking for " +
                            "the extension: " + e.Message);
                fbo = false;
            }
        }

        /// <summary>
        /// Frame Buffer Object deletion helper. Given references to the
        /// render buffers and the frame buffer, free the allocated
        /// resources.
        /// </summary>
        /// <param name="colorRbo">Color render buffer handle</param>
        /// <param name="depthRbo">Depth render buffer handle</param>
        /// <param name="theFbo">The Increadible Frame Buffer Object handle</param>
        public static void DeleteFBO(ref int colorRbo,
                                     ref int depthRbo, ref int theFbo)
        {
            int[] dummy = new int[1];
            if (colorRbo >= 0)
            {
                dummy[0] = colorRbo;
                Gl.glDeleteRenderbuffersEXT(1, dummy);
                colorRbo = -1;
            }
            if (depthRbo >= 0)
            {
                dummy[0] = depthRbo;
                Gl.glDeleteRenderbuffersEXT(1, dummy);
                depthRbo = -1;
            }
            if (theFbo >= 0)
            {
                dummy[0] = theFbo;
                Gl.glDeleteFramebuffersEXT(1, dummy);
                theFbo = -1;
            }
        }

        /// <summary>
        /// Determines if the glsl shading language is supported.
        /// </summary>
        private void GetGLSLProperties()
        {
            shaders = false;
            SectionHeader("GLSL");
            try
            {
                // All four extensions must be present. Each && stops checking once one is missing.
                shaders = Gl.IsExtensionSupported("GL_ARB_shader_objects");
                shaders = shaders &&
                    Gl.IsExtensionSupported("GL_ARB_shading_language_100");
                shaders = shaders &&
                    Gl.IsExtensionSupported("GL_ARB_vertex_shader");
                shaders = shaders &&
                    Gl.IsExtensionSupported("GL_ARB_fragment_shader");

                AddToReport("Extension available: " + (shaders ? "Yes" : "No"));

                // Check all necessary functions
                if (shaders)
                {
                    LoadAndTest("glGetShaderiv", ref shaders);
                    LoadAndTest("glGetShaderInfoLog", ref shaders);
                    LoadAndTest("glGetProgramiv", ref shaders);
                    LoadAndTest("glGetProgramInfoLog", ref shaders);
                    LoadAndTest("glCreateShader", ref shaders);
                    LoadAndTest("glShaderSource", ref shaders);
                    LoadAndTest("glCompileShader", ref shaders);
                    LoadAndTest("glCreateProgram", ref shaders);
                    LoadAndTest("glAttachShader", ref shaders);
                    LoadAndTest("glLinkProgram", ref shaders);
                    LoadAndTest("glDeleteShader", ref shaders);
                    LoadAndTest("glDeleteProgram", ref shaders);
                    LoadAndTest("glUseProgram", ref shaders);
                    LoadAndTest("glActiveTexture", ref shaders);
                    LoadAndTest("glGetUniformLocation", ref shaders);
                    LoadAndTest("glUniform1i", ref shaders);
                    LoadAndTest("glUniform1f", ref shaders);
                    LoadAndTest("glUniform2f", ref shaders);
                    LoadAndTest("glUniform3f", ref shaders);
                    LoadAndTest("glUniform4f", ref shaders);
                    LoadAndTest("glEnableVertexAttribArray", ref shaders);
                    LoadAndTest("glVertexAttribPointer", ref shaders);
                    LoadAndTest("glDisableVertexAttribArray", ref shaders);
                    // The ARB multitexture entry points are required too, alongside the core
                    // names.
                    LoadAndTest("glActiveTextureARB", ref shaders);
                    LoadAndTest("glClientActiveTextureARB", ref shaders);
                    LoadAndTest("glGetAttribLocation", ref shaders);

                    if (shaders)
                    {
                        AddToReport("All required entry points found.");
                    }
                    else
                    {
                        AddToReport("An error occured while loading " +
                                    "the required functions.");
                    }
                }

                // Create a test shader if we have all the functions we need.
                if (shaders)
                {
                    // A minimal vertex and fragment shader are compiled and linked. A driver that
                    // lists the extensions but cannot build a program is treated as having no GLSL
                    // support.
                    string[] vstring = new string[1];
                    int[] val = new int[1];

                    string vSource =
                        "void main()                   \n" +
                        "{                             \n" +
                        "  gl_Position = ftransform(); \n" +
                        "}                             \n";

                    vstring[0] = vSource;
                    int hVert = Gl.glCreateShader(Gl.GL_VERTEX_SHADER);
                    // A null length array means the source string is taken whole.
                    Gl.glShaderSource(hVert, 1, vstring, (int[])null);

                    // An exception during compiling also disables shaders. Only the compile status
                    // checks below read the compiler log.
                    try
                    {
                        Gl.glCompileShader(hVert);
                    }
                    catch (Exception e)
                    {
                        AddToReport("An Exception occured while compiling the "+
                                    "test vertex shader:" + e.Message);
                        AddToReport("Disabling shader support.");
                        shaders = false;
                        return;
                    }

                    // val is reset to 0 first, so if the status is never written it counts as a
                    // failure.
                    val[0] = 0;
                    Gl.glGetShaderiv(hVert, Gl.GL_COMPILE_STATUS, val);
                    if (val[0] == 0)
                    {
                        AddToReport("An error occured while "+
                            "compiling the test vertex shader. Compiler log:");
                        AddToReport(GetShaderLog(hVert));
                        AddToReport("Disabling shader support.");
                        shaders = false;
                        Gl.glDeleteShader(hVert);
                        return;
                    }
                    AddToReport("Test vertex shader compiled successfully.");

                    string fSource =
                        "uniform vec3 fixedColor;                \n" +
                        "void main()                             \n" +
                        "{                                       \n" +
                        "  gl_FragColor = vec4(fixedColor, 1.0); \n" +
                        "}                                       \n";

                    // The string array is reused for the fragment source after the vertex shader
                    // has taken its copy.
                    vstring[0] = fSource;
                    int hFrag = Gl.glCreateShader(Gl.GL_FRAGMENT_SHADER);
                    Gl.glShaderSource(hFrag, 1, vstring, (int[])null);

                    try
                    {
                        Gl.glCompileShader(hFrag);
                    }
                    catch (Exception e)
                    {
                        AddToReport("An Exception occured while compiling the "+
                                    "test fragment shader:" + e.Message);
                        AddToReport("Disabling shader support.");
                        // The vertex shader has already compiled, so it is deleted on every
                        // fragment or link failure path.
                        Gl.glDeleteShader(hVert);
                        shaders = false;
                        return;
                    }

                    val[0] = 0;
                    Gl.glGetShaderiv(hFrag, Gl.GL_COMPILE_STATUS, val);
                    if (val[0] == 0)
                    {
                        AddToReport("An error occured while "+
                        "compiling the test fragment shader. Compiler log:");
                        AddToReport(GetShaderLog(hFrag));
                        AddToReport("Disabling shader support.");
                        shaders = false;
                        Gl.glDeleteShader(hVert);
                        Gl.glDeleteShader(hFrag);
                        return;
                    }
                    AddToReport("Test fragment shader compiled successfully.");

                    int hPro = Gl.glCreateProgram();
                    Gl.glAttachShader(hPro, hVert);
                    Gl.glAttachShader(hPro, hFrag);
                    try
                    {
                        Gl.glLinkProgram(hPro);
                    }
                    catch (Exception e)
                    {
                        AddToReport("An Exception occured while linking the " +
                                    "test shaders:" + e.Message);
                        AddToReport("Disabling shader support.");
                        Gl.glDeleteShader(hVert);
                        Gl.glDeleteShader(hFrag);
                        shaders = false;
                        return;
                    }

                    val[0] = 0;
                    Gl.glGetProgramiv(hPro, Gl.GL_LINK_STATUS, val);
                    if (val[0] == 0)
                    {
                        AddToReport("An error occured while " +
                                    "linking the test shader. Linker log:");
                        AddToReport(GetProgramLog(hPro));
                        AddToReport("Disabling shader support.");
                        Gl.glDeleteShader(hVert);
                        Gl.glDeleteShader(hFrag);
                        Gl.glDeleteProgram(hPro);
                        shaders = false;
                        return;
                    }
                    // The test objects are deleted on success too. Only the flag is kept.
                    Gl.glDeleteShader(hVert);
                    Gl.glDeleteShader(hFrag);
                    Gl.glDeleteProgram(hPro);
                    AddToReport("Test program linked successfully.");
                }

                // Disable shaders if required extensions are not available
                if (shaders)
                {
                    // Shader support also needs vertex and frame buffer objects. This relies on
                    // their checks having run earlier in AquireProperties.
                    if (!vbo)
                    {
                        AddToReport("Extension is available but " +
                                    "vertex buffers are not, " +
                                    "disabling shader support");
                        shaders=false;
                    }

                    if (!fbo)
                    {
                        AddToReport("Extension is available but " +
                                    "frame buffers are not, " +
                                    "disabling shader support");
                        shaders=false;
                    }
                }

                if (shaders)
                {
                    AddToReport("Enabling shader support.");
                }
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while checking for " +
                            "the extension: " + e.Message);
                shaders = false;
            }
        }

        /// <summary>
        /// Gets the shadow mapping properties of the graphics card
        /// </summary>
        private void GetShadowMappingProperties()
        {
            shadows = false;
            SectionHeader("Shadow Mapping");
            try
            {
                shadows = Gl.IsExtensionSupported("GL_ARB_shadow");
                AddToReport("Extension available: " + (shadows ? "Yes" : "No"));

                // Disable shadow mapping if reuired extensions are not available
                if (shadows)
                {
                    // Shadow mapping needs shaders, depth textures, vertex buffers and frame
                    // buffers. Each missing one is reported separately.
                    if (!shaders)
                    {
                        AddToReport("Extension is available but " +
                                    "shaders are not, disabling shadows");
                        shadows=false;
                    }

                    if (!depthTextures)
                    {
                        AddToReport("Extension is available but " +
                                    "depth textures are not, " +
                                    "disabling shadows");
                        shadows=false;
                    }

                    if (!vbo)
                    {
                        AddToReport("Extension is available but " +
                                    "vertex buffers are not, " +
                                    "disabling shadows");
                        shadows=false;
                    }

                    if (!fbo)
                    {
                        AddToReport("Extension is available but " +
                                    "frame buffers are not, " +
                                    "disabling shadows");
                        shadows=false;
                    }

                }


                if (shadows)
                {
                    AddToReport("Enabling shadow mapping.");
                }
            }
            catch (Exception e)
            {
                AddToReport("An exception occured while retrieving " +
                            "shadow mapping properties: " + e.Message);
                shadows = false;
            }
        }

        /// <summary>
        /// Checks for the extension and binds the function the progra.
        /// If there's an error in one of those steps the extension is
        /// marked as unavailable.
        /// </summary>
        /// <param name="name">Name of function to load and test</param>
        /// <param name="available">Reference to property that specifies whether the
        ///                          extension should be set to false in case of error</param>
        private void LoadAndTest(string name, ref bool available)
        {
            // Once the flag is false, later names are not loaded or reported. A chain of calls
            // therefore stops at the first missing entry point.
            if (available)
            {
                available = Gl.Load(name);
                if (!available)
                {
                    AddToReport("Failed to load function: " + name);
                }
            }
        }

        /// <summary>
        /// Returns the compiler log for the shader whose handle is given
        /// </summary>
        /// <param name="shaderHandle">Handle to shader to inspect</param>
        /// <returns>Latest compiler log for that program</returns>
        private string GetShaderLog(int shaderHandle)
        {
            int[] val = new int[1];
            val[0] = 0;
            Gl.glGetShaderiv(shaderHandle, Gl.GL_INFO_LOG_LENGTH, val);
            // The length includes the terminating null, so a value of 1 or less means the log is
            // empty.
            if (val[0] > 1)
            {
                // The buffer capacity and the length passed to the driver both leave room beyond
                // the reported length, including its terminator. For example, a length of 40 gives
                // a capacity of 42 and passes 41.
                StringBuilder log = new StringBuilder(val[0] + 2);
                Gl.glGetShaderInfoLog(shaderHandle,
                    val[0] + 1, (int[])null, log);
                return log.ToString();
            }
            return "Empty compiler log(?!?)";
        }

        /// <summary>
        /// Returns the linker log for the program whose handle is given
        /// </summary>
        /// <param name="programHandle">Handle to program to inspect</param>
        /// <returns>Latest link log for that program</returns>
        private string GetProgramLog(int programHandle)
        {
            int[] val = new int[1];
            val[0] = 0;
            Gl.glGetProgramiv(programHandle, Gl.GL_INFO_LOG_LENGTH, val);
            // As with shader logs, a length of 1 holds only the terminator.
            if (val[0] > 1)
            {
                StringBuilder log = new StringBuilder(val[0] + 2);
                Gl.glGetProgramInfoLog(programHandle,
                    val[0] + 1, (int[])null, log);
                return log.ToString();
            }
            return "Empty compiler log(?!?)";
        }

        /// <summary>
        /// Clears all report strings if we have enabled report generation.
        /// Otherwise it does nothing. Should be called in the beginning of
        /// report generation.
        /// </summary>
        private void ClearReport()
        {
            if (!doReport) {
                return;
            }

            report.Clear();
        }

        /// <summary>
        /// Adds a line of text to the report.
        /// </summary>
        /// <param name="text">Line to append to report</param>
        private void AddToReport(string text)
        {
            if (!doReport) {
                return;
            }

            // Null or empty lines are dropped, so an empty driver log adds no line.
            if (!String.IsNullOrEmpty(text))
            {
                report.Add(text);
            }
        }

        /// <summary>
        /// Helper main that formats a section header, that will
        /// look something like this:
        /// --------------------------------------------------------------------------------
        /// - General
        /// --------------------------------------------------------------------------------
        /// </summary>
        /// <param name="text">Text to put inside the section banner</param>
        private void SectionHeader(string text)
        {
            if (!doReport) {
                return;
            }

            // The leading newline puts a blank line before each banner when the report is joined.
            AddToReport("\n--------------------------------------------------------------------------------");
            AddToReport("- " + text);
            AddToReport("--------------------------------------------------------------------------------");
        }

        #endregion //private methods
    }
}
