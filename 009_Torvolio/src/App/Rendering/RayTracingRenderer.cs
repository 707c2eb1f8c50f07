/*
 * Renders a scene by software ray tracing into a packed 32-bit pixel buffer, splitting the
 * requested region into 32-pixel square tiles that one worker thread per reported processor pulls
 * from a shared counter. Render prepares the shared state in a fixed order (camera vectors, light
 * list, intersection accelerator, tiles) before any worker starts. The calling thread then polls
 * progress and pumps window messages until every tile has been handed out, and joins the workers.
 * Each worker traces pixels through TracePixel, which averages jittered samples and calls the
 * recursive TraceRay for refraction, reflection, emission, ambient occlusion, environment and
 * direct lighting. The whole buffer is copied to the window each time a tile is requested, and
 * Target turns it into a Bitmap on demand.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Renderer;
using Torvolio.Preview;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;

namespace App.Rendering
{
    // Represents a full software ray tracing renderer.
    internal class RayTracingRenderer : SceneRenderer, IRendererImage, IRenderer
    {
        /// <summary>
        /// Distance a secondary ray's origin is pushed off the hit point, along the new ray or
        /// along the surface normal, so the ray does not hit the surface it starts on again. The
        /// straight pass-through case in TraceRay uses ten times this value.
        /// </summary>
        private const double intersectionShiftEps = 0.0005;
        /// <summary>
        /// Recursion limit for TraceRay: a call at this depth returns opaque black without
        /// intersecting. Each worker allocates maxTraceDepth + 1 color and ray slots, and
        /// TracePixel uses the last slot (index 6) for its own sample color, so these counts must
        /// stay in step.
        /// </summary>
        private const int maxTraceDepth = 6;
        /// <summary>
        /// Edge length in pixels of a work tile; tiles at the right and bottom edges of the region
        /// are clipped to the region.
        /// </summary>
        private const int renderTileSize = 32;

        /// <summary>
        /// Priority given to each worker thread when Render creates it, so a change takes effect at
        /// the next Render.
        /// </summary>
        private ThreadPriority threadPriority = ThreadPriority.Normal;

        /// <summary>
        /// Set by AbortRendering or when a progress handler asks to stop; workers check it after
        /// every pixel, and the waiting loop in Render stops polling once it is set.
        /// </summary>
        private bool aborted = false;
        /// <summary>
        /// True while Render runs; it turns nested Render calls and Resize into no-ops so Width and
        /// Height cannot change under the worker threads.
        /// </summary>
        private bool updating_size = false;
        /// <summary>
        /// Serializes tile handout and the window blit in GetNextWorkTile; closed and recreated on
        /// each Render.
        /// </summary>
        private Mutex assignMutex;
        /// <summary>
        /// One generator per worker, indexed by thread number, so random sampling needs no locking
        /// between threads.
        /// </summary>
        private RandomGenerator[] threadRandoms;
        /// <summary>
        /// Index of the next tile to hand out; advanced under assignMutex, read by Render for
        /// progress and forced to tiles on abort.
        /// </summary>
        private int nextTile;
        private RenderTile[] renderTiles;
        private int tiles;
        /// <summary>
        /// Camera position, the origin of every primary ray.
        /// </summary>
        private Vector3 rayOrigin;
        /// <summary>
        /// After SetupCamera, the unnormalized direction toward the top-left corner of the image
        /// plane; rayY and rayZ are the per-pixel steps across and down, combined in CalcPixelRay.
        /// </summary>
        private Vector3 rayX;
        private Vector3 rayY;
        private Vector3 rayZ;
        /// <summary>
        /// Sub-pixel sample offsets built by SetupCamera; TracePixel adds them to the pixel's
        /// corner coordinates.
        /// </summary>
        private Vector2[] aaPattern;
        /// <summary>
        /// Radians per pixel across (panX) and down (panY) in panorama mode.
        /// </summary>
        private double panX;
        private double panY;
        /// <summary>
        /// Number of valid entries in renderLights; the array is only reallocated when this is
        /// nonzero, and every loop reads only lightCount entries.
        /// </summary>
        private int lightCount;
        private RenderLight[] renderLights;
        /// <summary>
        /// Sum of the ambient parts of all enabled lights, used as ambient illumination at each
        /// hit.
        /// </summary>
        private Color4 envLowColor;
        /// <summary>
        /// Largest channel of envLowColor, used to skip ambient shading when it would add too
        /// little.
        /// </summary>
        private double envColorMax;
        /// <summary>
        /// True when environment lighting is on, the background mode is ImageEnvMap and an image is
        /// set; it makes light 0 an environment light and turns off the early exit in TracePixel.
        /// </summary>
        private bool hasEnvTexture;
        private TriRayAccelerator accel;
        /// <summary>
        /// Header handed to StretchDIBits so GDI reads targetData as the screen image.
        /// </summary>
        private Gdi32Api.BITMAPINFO gdi32BitmapInfo;
        /// <summary>
        /// Render output, one packed ARGB int per pixel in row-major order, Width * Height entries;
        /// each worker writes only the pixels of its own tiles.
        /// </summary>
        private int[] targetData;
        /// <summary>
        /// targetWidth is Width cached as the row stride for TracePixel; renderSampleCount is the
        /// AA mode as an integer.
        /// </summary>
        private int targetWidth, renderSampleCount;
        /// <summary>
        /// Bitmap built lazily by Target from targetData; disposed and cleared at the start of each
        /// Render.
        /// </summary>
        private Bitmap targetCache;

        // custom rendering parameters
        private bool renderAmbientOcclusion = false;
        /// <summary>
        /// Number of random hemisphere rays per hit point for ambient occlusion.
        /// </summary>
        private int renderAmbientOcclusionSamples = 10;
        private double renderAmbientOcclusionIntensity = 1.0;
        private bool renderAmbientOcclusionShadowing = false;
        /// <summary>
        /// Maximum length of an occlusion ray; the default is large enough that any hit counts.
        /// </summary>
        private double renderAmbientOcclusionDistance = 1.0E30;
        private bool renderEnvironment = false;
        /// <summary>
        /// Samples per hit point for the environment light when hasEnvTexture is set.
        /// </summary>
        private int renderEnvironmentSamples = 20;
        private double renderEnvironmentIntensity = 3.0;
        private bool renderEnvironmentShadows = true;
        private bool renderPanorama = false;
        private bool renderSmoothShadows = false;
        /// <summary>
        /// A value above zero overrides every light's own shadow sample count; the default -1 keeps
        /// the per-light counts.
        /// </summary>
        private int renderShadowSamples = -1;
        /// <summary>
        /// Its integer value becomes renderSampleCount; values above 1 enable the AA path in
        /// TracePixel with (value - 1) squared offsets.
        /// </summary>
        private AntialiasMode renderAAMode = AntialiasMode.None;

        /// <summary>
        /// Only forwards the factory to the base class; all per-render state is built in Render.
        /// </summary>
        public RayTracingRenderer(IRendererFactory creator)
            : base(creator)
        {
        }

        /// <summary>
        /// Ignores resizes while a render is in progress, keeping the buffer, tiles and camera
        /// vectors consistent with the running workers.
        /// </summary>
        override public void Resize(int width, int height)
        {
            if (updating_size)
                return;

            base.Resize(width, height);
        }

        /// <summary>
        /// Renders the whole current viewport with no initial image; any exception thrown during
        /// rendering is caught here and not passed to the caller.
        /// </summary>
        override public void Render(ISceneGraph theScene, ICameraNode theCamera)
        {
            try
            {
                Render(theScene, theCamera, 0, 0, Width, Height, null);
            }
            catch
            {
                // Catch possible exceptions
            }
        }

        /// <summary>
        /// Traces the pixels inside x1..x2 by y1..y2 (right and bottom exclusive) into a fresh
        /// buffer and blocks until done or aborted. Pixels outside the rectangle keep the content
        /// of initImage when it matches the viewport size, and are zero otherwise. SetupEffects
        /// must run before the RenderWorker objects are built, because each worker sizes its shadow
        /// cache from lightCount, and the accelerator must be compiled before any thread intersects
        /// rays.
        /// </summary>
        public void Render(ISceneGraph theScene, ICameraNode theCamera, int x1, int y1, int x2, int y2, Bitmap initImage)
        {
            // A nested call while rendering does nothing.
            if (updating_size)
                return;

            updating_size = true;

            // An empty or inverted rectangle ends the call before any state changes, after
            // clearing the guard set just above.
            if (x2 <= x1 || y2 <= y1)
            {
                updating_size = false;
                return;
            }

            // Clamp the rectangle to the viewport; this happens after the emptiness check.
            if (x1 < 0)
                x1 = 0;
            if (x2 > Width)
                x2 = Width;
            if (y1 < 0)
                y1 = 0;
            if (y2 > Height)
                y2 = Height;

            // Handle the common parts of a rendering session
            base.Render(theScene, theCamera);

            // Cache the width for efficient access in the threads
            targetWidth = Width;

            // Fetch the number of available cores
            int numProcessors = Environment.ProcessorCount;

            // Initialize some Win32 API structure info for blitting to surface
            if (targetCache != null)
                targetCache.Dispose();
            targetCache = null;

            // Header for a 40-byte BITMAPINFOHEADER: the negative height makes a top-down bitmap
            // so row 0 of targetData is the top row, with 32 bits per pixel uncompressed to match
            // the ints TracePixel writes.
            gdi32BitmapInfo.biSize = 40;
            gdi32BitmapInfo.biWidth = Width;
            gdi32BitmapInfo.biHeight = -Height;
            gdi32BitmapInfo.biPlanes = 1;
            gdi32BitmapInfo.biBitCount = 32;
            gdi32BitmapInfo.biCompression = 0 /* BI_RGB */;
            gdi32BitmapInfo.biSizeImage = 0;
            gdi32BitmapInfo.biXPelsPerMeter = 0;
            gdi32BitmapInfo.biYPelsPerMeter = 0;
            gdi32BitmapInfo.biClrUsed = 0;
            gdi32BitmapInfo.biClrImportant = 0;
            gdi32BitmapInfo.colors = 0;
            // A new zeroed buffer for every render.
            targetData = new int[Width * Height];

            // Progress arguments are only allocated when a handler is attached; every later use
            // sits behind the same null check.
            RenderProgressEventArgs cprogress = null;
            if (ProgressAbort != null)
                cprogress = new RenderProgressEventArgs();

            // Only an image of exactly the viewport size is copied; LockBits with Format32bppArgb
            // gives its pixels in the same packed layout targetData uses.
            if (initImage != null && initImage.Width == Width && initImage.Height == Height)
            {
                // Copy the content to the internal 32-bit BGRA format
                BitmapData data = initImage.LockBits(new System.Drawing.Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
                // Reads Width * Height ints from Scan0 as one continuous run into targetData in
                // row-major order.
                int len = data.Height * data.Width;
                unsafe
                {
                    int* rptr = (int*)data.Scan0.ToPointer();
                    for (int i = 0; i < len; i++)
                    {
                        targetData[i] = *rptr;
                        rptr++;
                    }
                }
                initImage.UnlockBits(data);
            }

            // Initialize one random generator per render thread
            threadRandoms = new RandomGenerator[numProcessors];
            // Every generator gets the same seed, so each thread draws the same sequence and
            // repeated renders of a scene give the same noise.
            for (int i = 0; i < numProcessors; i++)
                threadRandoms[i] = new RandomGenerator(4711);

            // SetupCamera reads Width, Height, Panorama and AAMode; SetupEffects reads the lights
            // and background settings; both fill fields that the workers only read.
            SetupCamera(theCamera);
            SetupEffects(theScene);

            // Build the ray intersection accelerator
            accel = new TriRayAccelerator();
            // Built fresh for each render from the scene's drawable objects and cleared after the
            // workers have joined.
            accel.Compile(theScene.DrawableObjects, numProcessors);

            nextTile = 0;

            // Ceiling division: a 100-pixel wide region gives 100 / 32 = 3, and since 3 * 32 = 96
            // < 100 it becomes 4 tiles, the last one 4 pixels wide.
            int numTilesX = (x2 - x1) / renderTileSize;
            if (numTilesX * renderTileSize < (x2 - x1))
                numTilesX++;
            int numTilesY = (y2 - y1) / renderTileSize;
            if (numTilesY * renderTileSize < (y2 - y1))
                numTilesY++;

            // Tiles are stored row by row, top to bottom and left to right, which is also the
            // order workers pick them up.
            tiles = numTilesX * numTilesY;
            renderTiles = new RenderTile[tiles];

            // Layout the tiles in a 32x32 block layout
            for (int y = y1, current_tile = 0; y < y2; y += renderTileSize)
            {
                for (int x = x1; x < x2; x += renderTileSize)
                {
                    renderTiles[current_tile] = new RenderTile();
                    renderTiles[current_tile].x1 = x;
                    renderTiles[current_tile].y1 = y;
                    // Tile bounds are half-open; the checks below trim the last column and row to
                    // the region.
                    renderTiles[current_tile].x2 = x + renderTileSize;
                    renderTiles[current_tile].y2 = y + renderTileSize;
                    if (renderTiles[current_tile].x2 > x2)
                        renderTiles[current_tile].x2 = x2;
                    if (renderTiles[current_tile].y2 > y2)
                        renderTiles[current_tile].y2 = y2;
                    current_tile++;
                }
            }

            // Initialize our mutual exclusion lock
            aborted = false;
            // Release the previous render's mutex before replacing it.
            if (assignMutex != null)
                assignMutex.Close();
            assignMutex = new Mutex();

            // Workers are created here, after SetupEffects, because each reads lightCount to size
            // its per-light cache.
            RenderWorker[] threadInstances = new RenderWorker[numProcessors];

            // Start the render threads
            Thread[] slam = new Thread[numProcessors];
            for (int i = 0; i < numProcessors; i++)
            {
                threadInstances[i] = new RenderWorker(this, i);
                // The index given to each worker selects its random generator and is passed down
                // as threadNum to the accelerator calls.
                slam[i] = new Thread(new ThreadStart(threadInstances[i].ThreadProc));
                slam[i].Priority = threadPriority;
                slam[i].Start();
            }

            // Wait for the work to finish while reporting progress
            for (; nextTile < tiles && aborted == false; )
            {
                // The loop ends once every tile has been handed out, not finished; DoEvents keeps
                // the window responsive and can run an AbortRendering call.
                Application.DoEvents();
                if (ProgressAbort != null)
                {
                    cprogress.Abort = false;
                    // Progress is the share of tiles handed out: 10 of 40 tiles reports 25.
                    cprogress.Progress = ((double)nextTile / (double)tiles) * 100.0;
                    ProgressAbort(this, cprogress);
                    if (cprogress.Abort || aborted)
                    {
                        // Setting nextTile to tiles makes GetNextWorkTile refuse further tiles,
                        // and aborted stops workers inside their current tile.
                        nextTile = tiles;
                        aborted = true;
                        break;
                    }
                }
                // Polls five times a second.
                Thread.Sleep(200);
            }

            // Wait for all render threads to end
            for (int i = 0; i < numProcessors; i++)
                slam[i].Join();

            // Report the final progress
            if (ProgressAbort != null)
            {
                // This last report comes after the join; after a full run it reports 100.
                cprogress.Abort = false;
                cprogress.Progress = ((double)nextTile / (double)tiles) * 100.0;
                ProgressAbort(this, cprogress);
            }

            // Resize and new renders are accepted again from here on.
            updating_size = false;

            // Release the accelerator data
            accel.Clear();
        }

        /// <summary>
        /// Renders the scene at the given image size and returns the cached target image
        /// </summary>
        public override Bitmap RenderToImage(ISceneGraph theScene, ICameraNode theCamera, int imageWidth, int imageHeight)
        {
            // A null scene or camera or a zero dimension returns null without rendering.
            if (theScene == null || theCamera == null || imageWidth == 0 || imageHeight == 0)
                return null;

            // Resize to a temporary size
            int oldWidth = this.Width;
            int oldHeight = this.Height;
            // Temporarily resize the viewport; the full-frame Render uses this size for its buffer
            // and camera.
            this.Resize(imageWidth, imageHeight);

            this.Render(theScene, theCamera);

            // Target must be read before restoring the size, because it builds the bitmap from
            // Width and Height. The returned bitmap is the same instance as targetCache, which the
            // next Render call disposes.
            Bitmap image = Target;
            this.Resize(oldWidth, oldHeight);
            return image;
        }

        /// <summary>
        /// Read at the start of each render by SetupCamera.
        /// </summary>
        public virtual AntialiasMode AAMode
        {
            get
            {
                return this.renderAAMode;
            }
            set
            {
                this.renderAAMode = value;
            }
        }

        /// <summary>
        /// Converts the render buffer into a Format32bppArgb Bitmap on first access after a render.
        /// </summary>
        public virtual Bitmap Target
        {
            get
            {
                // Built once per render; later reads return the same bitmap until the next Render
                // clears it.
                if (targetCache == null)
                {
                    // Reading Target before any render throws.
                    if (targetData == null)
                        throw new BaseInvalidOperationException("Trying to access the bitmap without rendering");

                    // Copy out the data into a standard bitmap
                    targetCache = new Bitmap(Width, Height, PixelFormat.Format32bppArgb);
                    BitmapData data = targetCache.LockBits(new System.Drawing.Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
                    int len = data.Height * data.Width;

                    unsafe
                    {
                        // Copies the packed ARGB ints straight into the bitmap's pixel memory in
                        // row-major order.
                        uint* wptr = (uint*)data.Scan0.ToPointer();
                        for (int i = 0; i < len; i++)
                        {
                            *wptr = (uint)targetData[i];
                            wptr++;
                        }
                    }
                    targetCache.UnlockBits(data);
                }
                return targetCache;
            }
        }

        /// <summary>
        /// When set, TraceRay shoots occlusion rays at each hit and TracePixel traces every AA
        /// sample without the early exit.
        /// </summary>
        public virtual bool AmbientOcclusion
        {
            get
            {
                return renderAmbientOcclusion;
            }
            set
            {
                renderAmbientOcclusion = value;
            }
        }

        /// <summary>
        /// Scales the occluded share in shadowing mode and the unoccluded share otherwise.
        /// </summary>
        public virtual double AmbientOcclusionIntensity
        {
            get
            {
                return renderAmbientOcclusionIntensity;
            }
            set
            {
                renderAmbientOcclusionIntensity = value;
            }
        }

        /// <summary>
        /// True darkens the surface weights by the occluded share and adds ambient light; false
        /// adds the material color scaled by the unoccluded share.
        /// </summary>
        public virtual bool AmbientOcclusionShadowing
        {
            get
            {
                return renderAmbientOcclusionShadowing;
            }
            set
            {
                renderAmbientOcclusionShadowing = value;
            }
        }

        /// <summary>
        /// Longest distance at which geometry still counts as occluding.
        /// </summary>
        public virtual double AmbientOcclusionDistance
        {
            get
            {
                return renderAmbientOcclusionDistance;
            }
            set
            {
                renderAmbientOcclusionDistance = value;
            }
        }

        /// <summary>
        /// Number of occlusion rays per hit; the occluded share is hits divided by this count.
        /// </summary>
        public virtual int AmbientOcclusionSamples
        {
            get
            {
                return renderAmbientOcclusionSamples;
            }
            set
            {
                renderAmbientOcclusionSamples = value;
            }
        }

        /// <summary>
        /// Only takes effect when the background mode is ImageEnvMap with an image; SetupEffects
        /// then adds an environment light at index 0.
        /// </summary>
        public virtual bool EnvironmentLighting
        {
            get
            {
                return renderEnvironment;
            }
            set
            {
                renderEnvironment = value;
            }
        }

        /// <summary>
        /// Samples averaged per hit for the environment light.
        /// </summary>
        public virtual int EnvironmentLightingSamples
        {
            get
            {
                return renderEnvironmentSamples;
            }
            set
            {
                renderEnvironmentSamples = value;
            }
        }

        /// <summary>
        /// Multiplies the environment texel color to give each sample's light color.
        /// </summary>
        public virtual double EnvironmentLightingIntensity
        {
            get
            {
                return renderEnvironmentIntensity;
            }
            set
            {
                renderEnvironmentIntensity = value;
            }
        }

        /// <summary>
        /// Whether environment samples are shadow tested against the scene.
        /// </summary>
        public virtual bool EnvironmentLightingShadows
        {
            get
            {
                return renderEnvironmentShadows;
            }
            set
            {
                renderEnvironmentShadows = value;
            }
        }

        /// <summary>
        /// Priority of the worker threads created by later renders.
        /// </summary>
        public virtual ThreadPriority Priority
        {
            get
            {
                return threadPriority;
            }

            set
            {
                threadPriority = value;
            }
        }

        /// <summary>
        /// Switches CalcPixelRay to a spherical mapping covering all directions instead of the
        /// camera's perspective.
        /// </summary>
        public virtual bool Panorama
        {
            get
            {
                return renderPanorama;
            }
            set
            {
                renderPanorama = value;
            }
        }

        /// <summary>
        /// Smooth shadows need this flag, the light's own CastsSmoothShadows, a light radius above
        /// 0.01 and more than one shadow sample.
        /// </summary>
        public virtual bool SmoothShadows
        {
            get
            {
                return renderSmoothShadows;
            }
            set
            {
                renderSmoothShadows = value;
            }
        }

        /// <summary>
        /// A value above zero replaces each light's own ShadowSamples.
        /// </summary>
        public virtual int ShadowSampleCount
        {
            get
            {
                return renderShadowSamples;
            }
            set
            {
                renderShadowSamples = value;
            }
        }

        /// <summary>
        /// Only sets the flag; the render stops when the waiting loop or a worker next checks it.
        /// </summary>
        public virtual void AbortRendering()
        {
            aborted = true;
        }

        /// <summary>
        /// Raised on the thread running Render at each poll and once at the end; a handler can set
        /// Abort on the arguments to stop the render.
        /// </summary>
        public event ProgressEventFunc ProgressAbort = null;

        /// <summary>
        /// Returns the next tile to be handled, called concurrently from renderthread tasks
        /// </summary>
        private bool GetNextWorkTile(out int tileNum)
        {
            // Returns false once every tile is handed out or an abort has set nextTile to tiles;
            // tileNum stays -1 then.
            tileNum = -1;

            // Holding the mutex gives each tile index to exactly one worker and keeps blits from
            // overlapping.
            assignMutex.WaitOne();
            // Before each handout the whole buffer, finished or not, is copied to the window,
            // which shows tiles as they complete; with no window there is no blit.
            if (Window != IntPtr.Zero)
            {
                IntPtr dc = User32Api.GetDC(Window);
                // Copies 1:1 from the bitmap described by gdi32BitmapInfo onto the window's device
                // context at the origin.
                Gdi32Api.StretchDIBits(dc, 0, 0, Width, Height, 0, 0, Width, Height, targetData, ref gdi32BitmapInfo, 0, 0x00CC0020 /* SRCCOPY */);
                User32Api.ReleaseDC(Window, dc);
            }
            if (nextTile < tiles)
            {
                tileNum = nextTile;
                nextTile++;
                assignMutex.ReleaseMutex();
                return true;
            }
            else
            {
                assignMutex.ReleaseMutex();
                return false;
            }
        }

        /// <summary>
        /// Traces the background color
        /// </summary>
        private void GetBackground(Ray hitOutcome, double screenX, double screenY, bool panorama, Color4 c)
        {
            // Fills c with the background seen along the ray's direction. The panorama flag
            // chooses screen-space placement (true) or a projection of the direction onto cube
            // faces (false); TraceRay passes true for primary rays and rays refracted or continued
            // from them, and false once a ray has been reflected.
            switch (BackgroundMode)
            {
                case BackgroundMode.SingleColor:
                    c.CopyValuesFrom(BackgroundColor);
                    break;

                case BackgroundMode.GradientColors:
                    // Upward directions blend from HighColor at the horizon to TopColor straight
                    // up; downward ones from LowColor at the horizon to BottomColor straight down.
                    // For z = -0.25, s = 0.75, giving BottomColor + 0.75 * (LowColor -
                    // BottomColor).
                    if (hitOutcome.direction.z > 0)
                    {
                        double s = hitOutcome.direction.z;
                        c.r = HighColor.r + (TopColor.r - HighColor.r) * s;
                        c.g = HighColor.g + (TopColor.g - HighColor.g) * s;
                        c.b = HighColor.b + (TopColor.b - HighColor.b) * s;
                    }
                    else
                    {
                        double s = 1.0 + hitOutcome.direction.z;
                        c.r = BottomColor.r + (LowColor.r - BottomColor.r) * s;
                        c.g = BottomColor.g + (LowColor.g - BottomColor.g) * s;
                        c.b = BottomColor.b + (LowColor.b - BottomColor.b) * s;
                    }
                    break;

                case BackgroundMode.ImageCenter:
                case BackgroundMode.ImageStretch:
                case BackgroundMode.ImageTile:
                case BackgroundMode.ImageEnvMap:
                    // Any image mode without an image falls back to the single background color.
                    if (BackgroundImage == null)
                    {
                        c.CopyValuesFrom(BackgroundColor);
                    }
                    else
                    {
                        if (BackgroundMode == BackgroundMode.ImageEnvMap)
                        {
                            // Spherical maps
                            double v = Math.Acos(hitOutcome.direction.z) / Math.PI;
                            double uh = Math.Sin(v * Math.PI);
                            if (uh > 0.0)
                                uh = Math.Acos(hitOutcome.direction.x / uh) / (2.0 * Math.PI);
                            if (hitOutcome.direction.y >= 0)
                                uh = 1.0 - uh;

                            // The largest coordinates stop one texel short of 1 so the lookup
                            // stays inside the image: a 256-texel wide map gives uMax =
                            // 0.99609375.
                            double uMax = 1.0 - 1.0 / BackgroundImage.Width;
                            double vMax = 1.0 - 1.0 / BackgroundImage.Height;

                            if (uh < 0)
                                uh = 0;
                            if (uh > uMax)
                                uh = uMax;
                            if (v < 0)
                                v = 0;
                            if (v > vMax)
                                v = vMax;

                            BackgroundImage.GetTexel(uh, v, true, c);
                        }
                        else
                        {
                            // part records which cube face matched and only decides whether the
                            // next axis is tried; if no face matches, projX and projY keep the
                            // values from the last x-axis test.
                            int part = -1;
                            double projX = 0;
                            double projY = 0;

                            if (!panorama)
                            {
                                double dist;

                                // Scale the direction so its z component has length 100, then map
                                // the other two components from [-100, 100] to [0, 1]. For
                                // direction (0, 0, 1): dist = 100, projX = projY = 0.5 and the +z
                                // face is chosen, sampling the image center.
                                dist = Math.Abs(100.0 / hitOutcome.direction.z);
                                projX = ((dist * hitOutcome.direction.y) / 100.0 + 1.0) / 2.0;
                                projY = ((dist * hitOutcome.direction.x) / 100.0 + 1.0) / 2.0;
                                if (hitOutcome.direction.z > 0 && projX >= 0.0 && projX <= 1.0 && projY >= 0.0 && projY <= 1.0)
                                {
                                    part = 4;
                                    projX = 1.0 - projX;
                                }
                                else if (hitOutcome.direction.z < 0 && projX >= 0.0 && projX <= 1.0 && projY >= 0.0 && projY <= 1.0)
                                {
                                    part = 5;
                                    projX = 1.0 - projX;
                                    projY = 1.0 - projY;
                                }

                                // The y faces are tried only when neither z face contained the
                                // projection.
                                if (part < 0)
                                {
                                    dist = Math.Abs(100.0 / hitOutcome.direction.y);
                                    projX = ((dist * hitOutcome.direction.x) / 100.0 + 1.0) / 2.0;
                                    projY = ((dist * hitOutcome.direction.z) / 100.0 + 1.0) / 2.0;
                                    if (hitOutcome.direction.y > 0 && projX >= 0.0 && projX <= 1.0 && projY >= 0.0 && projY <= 1.0)
                                    {
                                        part = 0;
                                        projY = 1.0 - projY;
                                    }
                                    else if (hitOutcome.direction.y < 0 && projX >= 0.0 && projX <= 1.0 && projY >= 0.0 && projY <= 1.0)
                                    {
                                        part = 2;
                                        projX = 1.0 - projX;
                                        projY = 1.0 - projY;
                                    }
                                }

                                // The x faces are tried last.
                                if (part < 0)
                                {
                                    dist = Math.Abs(100.0 / hitOutcome.direction.x);
                                    projX = ((dist * hitOutcome.direction.y) / 100.0 + 1.0) / 2.0;
                                    projY = ((dist * hitOutcome.direction.z) / 100.0 + 1.0) / 2.0;
                                    if (hitOutcome.direction.x > 0 && projX >= 0.0 && projX <= 1.0 && projY >= 0.0 && projY <= 1.0)
                                    {
                                        part = 1;
                                        projX = 1.0 - projX;
                                        projY = 1.0 - projY;
                                    }
                                    else if (hitOutcome.direction.x < 0 && projX >= 0.0 && projX <= 1.0 && projY >= 0.0 && projY <= 1.0)
                                    {
                                        part = 3;
                                        projY = 1.0 - projY;
                                    }
                                }
                            }

                            // In screen space, stretch maps the viewport onto the whole image;
                            // otherwise the face coordinates from above are used as they are.
                            if (BackgroundMode == BackgroundMode.ImageStretch)
                            {
                                if (panorama)
                                {
                                    projX = screenX / Width;
                                    projY = screenY / Height;
                                }
                            }
                            else if (BackgroundMode == BackgroundMode.ImageCenter)
                            {
                                // The image is centered in the viewport and pixels outside it show
                                // BackgroundColor. With Width 800 and a 400-pixel image, dx = 200,
                                // so screenX 150 gets the background color and screenX 300 samples
                                // projX = 0.25.
                                double dx = (Width - BackgroundImage.Width) / 2.0;
                                double dy = (Height - BackgroundImage.Height) / 2.0;
                                if (panorama)
                                {
                                    if (screenX < dx || screenX >= dx + BackgroundImage.Width)
                                    {
                                        c.CopyValuesFrom(BackgroundColor);
                                        return;
                                    }
                                    if (screenY < dy || screenY >= dy + BackgroundImage.Height)
                                    {
                                        c.CopyValuesFrom(BackgroundColor);
                                        return;
                                    }
                                    projX = (screenX - dx) / BackgroundImage.Width;
                                    projY = (screenY - dy) / BackgroundImage.Height;
                                }
                                else
                                {
                                    // Face coordinates are turned into viewport pixels first and
                                    // then tested like screen positions.
                                    screenX = Width * projX;
                                    screenY = Height * projY;
                                    if (screenX < dx || screenX >= dx + BackgroundImage.Width)
                                    {
                                        c.CopyValuesFrom(BackgroundColor);
                                        return;
                                    }
                                    if (screenY < dy || screenY >= dy + BackgroundImage.Height)
                                    {
                                        c.CopyValuesFrom(BackgroundColor);
                                        return;
                                    }
                                    projX = (screenX - dx) / BackgroundImage.Width;
                                    projY = (screenY - dy) / BackgroundImage.Height;
                                }
                            }
                            else if (BackgroundMode == BackgroundMode.ImageTile)
                            {
                                // The image offsets form the lower bound of the wrap and the image
                                // size the upper bound. With a 100-pixel image and offset 0,
                                // screenX 250 wraps to 50 and gives projX = 0.5.
                                double u = ImageOffsetX;
                                double v = ImageOffsetY;
                                if (panorama)
                                {
                                    while (screenX < u)
                                        screenX += BackgroundImage.Width;
                                    while (screenX > BackgroundImage.Width)
                                        screenX -= BackgroundImage.Width;
                                    while (screenY < v)
                                        screenY += BackgroundImage.Height;
                                    while (screenY > BackgroundImage.Height)
                                        screenY -= BackgroundImage.Height;
                                    projX = screenX / BackgroundImage.Width;
                                    projY = screenY / BackgroundImage.Height;
                                }
                                else
                                {
                                    screenX = Width * projX;
                                    screenY = Height * projY;
                                    while (screenX < u)
                                        screenX += BackgroundImage.Width;
                                    while (screenX > BackgroundImage.Width)
                                        screenX -= BackgroundImage.Width;
                                    while (screenY < v)
                                        screenY += BackgroundImage.Height;
                                    while (screenY > BackgroundImage.Height)
                                        screenY -= BackgroundImage.Height;
                                    projX = screenX / BackgroundImage.Width;
                                    projY = screenY / BackgroundImage.Height;
                                }
                            }

                            // All three screen-space modes end in this one lookup.
                            BackgroundImage.GetTexel(projX, projY, true, c);
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Stack of the media a ray is currently inside, as object IDs with refraction indices.
        /// Level 0 is the outer medium, ID -1 with index 1.0, and TracePixel calls Reset to return
        /// to it before every primary ray.
        /// </summary>
        private class MediumStack
        {
            public MediumStack()
            {
                objects = new int[512];
                eta = new double[512];
                objects[0] = -1;
                eta[0] = 1.0;
                current_level = 0;
            }

            private int[] objects;
            private double[] eta;
            private int current_level;

            public void Reset()
            {
                // Only the level moves; stale entries above it are overwritten by later pushes.
                current_level = 0;
            }

            public bool Contains(int objID)
            {
                // Searches every level including 0, whose ID is -1.
                for (int i = 0; i <= current_level; i++)
                    if (objects[i] == objID)
                        return true;
                return false;
            }

            public double GetTop()
            {
                return eta[current_level];
            }

            public double GetTopWithout(int objID)
            {
                // The index of the innermost medium once objID is left behind.
                if (current_level > 0 && objects[current_level] == objID)
                    return eta[current_level - 1];
                // When objID is not the innermost medium, the current innermost index is returned
                // unchanged.
                return eta[current_level];
            }

            /// <summary>
            /// No bound check: each push adds one level, so nesting must stay under the 512
            /// allocated levels.
            /// </summary>
            public void Push(int objID, double ior)
            {
                current_level++;
                objects[current_level] = objID;
                eta[current_level] = ior;
            }

            /// <summary>
            /// Removes the innermost entry if it matches, or else the first match among levels 1 to
            /// current_level - 1, shifting the entries above it down; an ID that is not present
            /// leaves the stack unchanged.
            /// </summary>
            public void Remove(int objID)
            {
                if (objects[current_level] == objID)
                {
                    current_level--;
                    return;
                }
                int index = -1;
                for (int i = 1; i < current_level; i++)
                {
                    if (objects[i] == objID)
                    {
                        index = i;
                        break;
                    }
                }
                if (index < 0)
                    return;
                for (int i = index; i < current_level; i++)
                {
                    objects[i] = objects[i + 1];
                    eta[i] = eta[i + 1];
                }
                current_level--;
            }
        }

        /// <summary>
        /// Traces a ray, hits an object if there is one, and returns color information of the result
        /// </summary>
        private void TraceRay(Ray myRay, double screenX, double screenY, int step, bool normalMapFacing, Color4 rcolor, Color4[] colorSlots, Ray[] raySlots, int[] cache, int threadNum, MediumStack renderPath)
        {
            // Computes the color seen along myRay into rcolor from one intersection, then adds in
            // order refraction through transparent material, continuation through one-sided back
            // faces, mirror reflection, emission, ambient or ambient occlusion, and each light's
            // diffuse and specular terms. Every exit starts from opaque black, so a depth cut-off
            // yields (0, 0, 0, 1). colorSlots[step] and raySlots[step] are this depth's scratch,
            // and deeper calls use the next slots, so a child never overwrites its caller's
            // values.
            rcolor.Set(0, 0, 0, 1);

            // At depth 6 the ray is cut off before intersecting, so TraceRay only ever touches
            // slots 0 to 5.
            if (step == maxTraceDepth)
                return;

            TriRayAccelerator.IntersectionResult result = new TriRayAccelerator.IntersectionResult();

            // A miss returns the background along the ray; normalMapFacing is passed on as
            // GetBackground's panorama flag.
            if (accel.Intersection(myRay, ref result, threadNum) == false)
            {
                // No intersections, get the background color
                GetBackground(myRay, screenX, screenY, normalMapFacing, rcolor);
                return;
            }

            // Color from the current trace subtree
            Color4 subColor = colorSlots[step];

            // Ray from the current trace subtree
            Ray subRay = raySlots[step];

            // Does the beam hit the back-facing side of a triangle
            bool faceFlipped = result.fnrm_x * myRay.direction.x + result.fnrm_y * myRay.direction.y + result.fnrm_z * myRay.direction.z > 0;

            // The surface normal is flipped around to always define the front size
            if (faceFlipped)
            {
                // The shading normal now faces the incoming ray; the geometric normal fnrm keeps
                // its original side.
                result.nrm_x = -result.nrm_x;
                result.nrm_y = -result.nrm_y;
                result.nrm_z = -result.nrm_z;
            }

            // Some incoming illumination variable values
            double weightR;
            // weightR, weightG and weightB hold the surface color that scales ambient and direct
            // light; transparency and ambient occlusion reduce them further down.
            double weightG;
            double weightB;

            // Process normal-mapping
            if (result.mat.NormalMap != null)
            {
                // subColor serves as scratch for texel reads here and again below, and finally as
                // the recursive result slot, so each read is consumed before the next one
                // overwrites it.
                result.mat.NormalMap.GetTexel(result.tex_x, result.tex_y, step == 0, subColor);
                // Map each texel channel from [0, 1] to [-1, 1], negate it, and scale x and y by
                // NormalMapGain; a texel of (0.5, 0.5, 0) gives (0, 0, 1).
                double px = (subColor.r - 0.5) * -2.0 * result.mat.NormalMapGain;
                double py = (subColor.g - 0.5) * -2.0 * result.mat.NormalMapGain;
                double pz = (subColor.b - 0.5) * -2.0;
                double plen = Math.Sqrt(px * px + py * py + pz * pz);
                if (plen > double.MinValue)
                {
                    plen = 1.0 / plen;
                    px *= plen;
                    py *= plen;
                    pz *= plen;

                    // Build a rotation that carries the +z axis onto the shading normal. For a
                    // normal of (0, 0, 1), sin and cos are 0 and the matrix is the identity, so
                    // the map's normal is used as it is.
                    double ang = Math.Acos(result.nrm_z);
                    double sin = Math.Sin(ang);
                    double cos = 1.0 - result.nrm_z;

                    double m11 = (cos * (result.nrm_y * result.nrm_y - 1)) + 1;
                    double m12 = -(cos * (result.nrm_y * result.nrm_x));
                    double m13 = -(result.nrm_x * sin);
                    double m21 = -(cos * (result.nrm_y * result.nrm_x));
                    double m22 = (cos * (result.nrm_x * result.nrm_x - 1)) + 1;
                    double m23 = -(result.nrm_y * sin);
                    double m31 = (result.nrm_x * sin);
                    double m32 = (result.nrm_y * sin);
                    double m33 = result.nrm_z;

                    // Rotate the map's vector by that matrix and renormalize it.
                    double dx = px * m11 + py * m21 + pz * m31;
                    double dy = px * m12 + py * m22 + pz * m32;
                    double dz = px * m13 + py * m23 + pz * m33;

                    plen = 1.0 / Math.Sqrt(dx * dx + dy * dy + dz * dz);
                    px = dx * plen;
                    py = dy * plen;
                    pz = dz * plen;

                    // The perturbed normal is turned to the side of the geometric normal fnrm.
                    if (px * result.fnrm_x + py * result.fnrm_y + pz * result.fnrm_z < 0)
                    {
                        result.nrm_x = (float)-px;
                        result.nrm_y = (float)-py;
                        result.nrm_z = (float)-pz;
                    }
                    else
                    {
                        result.nrm_x = (float)px;
                        result.nrm_y = (float)py;
                        result.nrm_z = (float)pz;
                    }
                }
            }

            // Process current point's material properties
            weightR = result.mat.BaseColor.r;
            weightG = result.mat.BaseColor.g;
            weightB = result.mat.BaseColor.b;

            // limit is the texture's alpha; 1.0 without a texture means the surface is fully
            // covered.
            double limit = 1.0;

            // Fetch base color if it exists
            if (result.mat.BaseTexture != null)
            {
                // Handle reflectivity-texturing
                if (result.mat.ReflectionMap)
                {
                    // Reflection mapping replaces the stored texture coordinates with ones taken
                    // from the ray direction, z and x mapped from [-1, 1] to [0, 1].
                    result.tex_x = (float)(myRay.direction.z) / 2.0f + 0.5f;
                    result.tex_y = (float)(myRay.direction.x) / 2.0f + 0.5f;
                }
                result.mat.BaseTexture.GetTexel(result.tex_x, result.tex_y, true, subColor);

                // If the material relates to the texture
                if (result.mat.TextureModulation)
                {
                    // TextureMix blends between the texel alone (mix 0) and base color times texel
                    // (mix 1); with mix 0.5 and base 0.8 the factor is (0.4 + 0.5) * texel = 0.9 *
                    // texel.
                    weightR = (weightR * (1.0 * result.mat.TextureMix) + (1.0 - result.mat.TextureMix)) * subColor.r;
                    weightG = (weightG * (1.0 * result.mat.TextureMix) + (1.0 - result.mat.TextureMix)) * subColor.g;
                    weightB = (weightB * (1.0 * result.mat.TextureMix) + (1.0 - result.mat.TextureMix)) * subColor.b;
                    limit = subColor.a;
                }
                else
                {
                    // Without modulation the texel replaces the base color.
                    weightR = subColor.r;
                    weightG = subColor.g;
                    weightB = subColor.b;
                    limit = subColor.a;
                }
            }

            // Check if we should handle transparency
            if (result.mat.HasTransparency)
            {
                // The opaqueness of the hit point
                double alpha = ((1.0 - limit) + (result.mat.Transparency));

                // alpha here is the share of light passed through: one minus texture coverage plus
                // material transparency, clamped to [0, 1]; coverage 1 and transparency 0.3 give
                // 0.3.
                if (alpha > 1.0)
                    alpha = 1.0;
                else if (alpha < 0.0)
                    alpha = 0.0;

                // Are we inside or outside the object
                bool inside = renderPath.Contains((int)result.objID);

                // If the opaqueness estimation is worth it
                if (alpha > 0.01)
                {
                    // ir is the cosine of the incidence angle between the reversed ray and the
                    // flipped shading normal.
                    double ir = -myRay.direction.x * result.nrm_x + -myRay.direction.y * result.nrm_y + -myRay.direction.z * result.nrm_z;
                    double theta_i = Math.Acos((double)(ir));

                    // Light has passed from material 1 to material 2, eta is ratio of materials' indices of refraction
                    double eta;
                    // eta comes from the stack: leaving uses the object's index over the medium
                    // outside it, entering uses the current medium over the object's index.
                    if (inside)
                    {
                        // We're inside, object to air
                        eta = result.mat.Refraction / renderPath.GetTopWithout((int)result.objID);
                    }
                    else
                    {
                        // We're outside, air to the object
                        eta = renderPath.GetTop() / result.mat.Refraction;
                    }

                    // Reflectance estimate: R0 from eta, raised toward 1 at grazing angles by the
                    // cube of (1 - ir). With eta = 1 / 1.5 at normal incidence, R0 = (0.333 /
                    // 1.667)^2 = 0.04, so an alpha of 0.3 becomes 0.288.
                    double R0 = ((eta - 1) * (eta - 1)) / ((eta + 1) * (eta + 1));
                    double T5 = (1 - ir);
                    double Rf = R0 + (T5 * T5 * T5 * (1 - R0));

                    // If the fresnel coefficient saturates on either side of the zero top bounds,
                    // we clip it and always reserve visibility for background and foreground
                    if (Rf < 0.01)
                        Rf = 0.01;
                    else if (Rf > 0.99)
                        Rf = 0.99;

                    // Fresnel factor downsizes opaqueness while increasing refraction edges
                    alpha *= (1.0 - Rf);

                    // Calculate the new refraction path
                    double sin_theta_t = eta * Math.Sin(theta_i);

                    // Only care if we have not reached a complete reflection on the surface, value has to be on [-1:1] bounds
                    if (sin_theta_t >= -1.0 && sin_theta_t <= 1.0)
                    {
                        // The refracted direction is built in the plane of incidence: v = n x d, u
                        // = unit(v) x n is the tangent toward d, and the new direction is u
                        // sin(theta_t) - n cos(theta_t). When sin_theta_t falls outside [-1, 1] no
                        // refracted ray is traced and nothing is added.
                        double cos_theta_t = Math.Cos(Math.Asin(sin_theta_t));
                        double vx = result.nrm_y * myRay.direction.z - result.nrm_z * myRay.direction.y;
                        double vy = result.nrm_z * myRay.direction.x - result.nrm_x * myRay.direction.z;
                        double vz = result.nrm_x * myRay.direction.y - result.nrm_y * myRay.direction.x;
                        double vlen = 1.0 / Math.Sqrt(vx * vx + vy * vy + vz * vz);
                        double ux = vy * vlen * result.nrm_z - vz * vlen * result.nrm_y;
                        double uy = vz * vlen * result.nrm_x - vx * vlen * result.nrm_z;
                        double uz = vx * vlen * result.nrm_y - vy * vlen * result.nrm_x;

                        subRay.direction.x = (ux) * sin_theta_t - (result.nrm_x) * cos_theta_t;
                        subRay.direction.y = (uy) * sin_theta_t - (result.nrm_y) * cos_theta_t;
                        subRay.direction.z = (uz) * sin_theta_t - (result.nrm_z) * cos_theta_t;
                        subRay.direction.Normalize();

                        // Move the ray origin to the estimated intersection
                        subRay.origin.x = (result.pos_x + subRay.direction.x * intersectionShiftEps);
                        // The origin moves forward along the refracted ray so the new ray starts
                        // past the surface.
                        subRay.origin.y = (result.pos_y + subRay.direction.y * intersectionShiftEps);
                        subRay.origin.z = (result.pos_z + subRay.direction.z * intersectionShiftEps);

                        // Switch between a material entering or exiting through a ray path
                        if (!inside)
                            renderPath.Push((int)result.objID, result.mat.Refraction);

                        // Trace the recursive ray
                        TraceRay(subRay, screenX, screenY, step + 1, normalMapFacing, subColor, colorSlots, raySlots, cache, threadNum, renderPath);

                        // Reflective contributions are attenuated by the underlying transparency (alpha) and fresnel (1.0-alpha) factor
                        if (alpha < 1.1)
                        {
                            // The refracted color is added scaled by alpha and the surface weights
                            // shrink to 1 - alpha, so transmitted light and surface shading share
                            // the result.
                            rcolor.r += subColor.r * alpha;
                            rcolor.g += subColor.g * alpha;
                            rcolor.b += subColor.b * alpha;
                            // Alpha multiplies along the path of refracted rays.
                            rcolor.a *= subColor.a;

                            weightR *= 1.0 - alpha;
                            weightG *= 1.0 - alpha;
                            weightB *= 1.0 - alpha;
                        }
                        else
                        {
                            rcolor.r += subColor.r;
                            rcolor.g += subColor.g;
                            rcolor.b += subColor.b;
                            rcolor.a *= subColor.a;

                            weightR = 0.0;
                            weightG = 0.0;
                            weightB = 0.0;
                        }
                    }
                }

                // In-out status
                if (inside)
                {
                    // Once the refraction has been traced the object is taken off the stack; for a
                    // one-sided object this exit hit ends here with only what the refraction
                    // added.
                    renderPath.Remove((int)result.objID);
                    if (result.mat.TwoSided == false)
                        return;
                }
            }

            // If we hit the front facing side of a shell object (such as a spere) and this
            // shell is set "single-sided", we recursively trace the same ray again to emit
            // through the other side of the body instead.
            if (faceFlipped && !result.mat.TwoSided)
            {
                // The same ray continues from just past the hit, with a tenfold offset, and its
                // result becomes this call's result, since the recursive call starts by clearing
                // rcolor.
                subRay.direction.CopyValuesFrom(myRay.direction);
                subRay.origin.x = (result.pos_x + subRay.direction.x * (intersectionShiftEps * 10.0));
                subRay.origin.y = (result.pos_y + subRay.direction.y * (intersectionShiftEps * 10.0));
                subRay.origin.z = (result.pos_z + subRay.direction.z * (intersectionShiftEps * 10.0));

                // Trace the recursive ray at max visibility (contributes to previously traced refraction)
                TraceRay(subRay, screenX, screenY, step + 1, normalMapFacing, rcolor, colorSlots, raySlots, cache, threadNum, renderPath);
                return;
            }

            // Handle mirroring
            if (result.mat.IsReflective)
            {
                // k = 2 (d · n) and r = d - k n reflects d about the normal. For d = (0, 0, -1)
                // and n = (0, 0, 1), k = -2 and r = (0, 0, 1).
                double k = (myRay.direction.x * result.nrm_x + myRay.direction.y * result.nrm_y + myRay.direction.z * result.nrm_z) * 2.0;

                // Reflected ray is the difference of incoming and 2x normal angle in reverse
                subRay.direction.x = (myRay.direction.x - result.nrm_x * k);
                subRay.direction.y = (myRay.direction.y - result.nrm_y * k);
                subRay.direction.z = (myRay.direction.z - result.nrm_z * k);
                subRay.direction.Normalize();

                subRay.origin.x = (result.pos_x + subRay.direction.x * intersectionShiftEps);
                subRay.origin.y = (result.pos_y + subRay.direction.y * intersectionShiftEps);
                subRay.origin.z = (result.pos_z + subRay.direction.z * intersectionShiftEps);

                // Trace the recursive ray
                TraceRay(subRay, screenX, screenY, step + 1, false, subColor, colorSlots, raySlots, cache, threadNum, renderPath);

                // That color goes into our current result
                double factor = result.mat.SpecularIntensity;
                // Reflected light is tinted by SpecularColor and scaled by SpecularIntensity;
                // reflected rays pass false, so a miss uses the cube projection of the background.
                rcolor.r += subColor.r * result.mat.SpecularColor.r * factor;
                rcolor.g += subColor.g * result.mat.SpecularColor.g * factor;
                rcolor.b += subColor.b * result.mat.SpecularColor.b * factor;
            }

            // Handle the material's own emission
            if (result.mat.EmissiveIntensity > 0.004)
            {
                // Emission is added regardless of lights or shadows.
                rcolor.r += result.mat.EmissiveColor.r * result.mat.EmissiveIntensity;
                rcolor.g += result.mat.EmissiveColor.g * result.mat.EmissiveIntensity;
                rcolor.b += result.mat.EmissiveColor.b * result.mat.EmissiveIntensity;
            }

            // Ambient light is the minimum present visibility
            if (renderAmbientOcclusion)
            {
                // Ambient occlusion shadowing
                int aimlost = renderAmbientOcclusionSamples;
                // aimshoot counts the occluded rays among aimlost samples.
                int aimshoot = 0;
                int aimtotal = 0;
                while (aimtotal < aimlost)
                {
                    double n1, n2, n3;
                    do
                    {
                        // Rejection sampling: points in the unit ball, not too near its center,
                        // and at least a small angle above the tangent plane (dot with the normal
                        // at least 0.1), normalized afterwards.
                        n1 = threadRandoms[threadNum].rand2();
                        n2 = threadRandoms[threadNum].rand2();
                        n3 = threadRandoms[threadNum].rand2();
                    }
                    while ((n1 * n1 + n2 * n2 + n3 * n3) < 0.005 || (n1 * n1 + n2 * n2 + n3 * n3) > 1.0 || (n1 * result.nrm_x + n2 * result.nrm_y + n3 * result.nrm_z) < 0.1);
                    double l = 1.0 / Math.Sqrt(n1 * n1 + n2 * n2 + n3 * n3);
                    n1 *= l;
                    n2 *= l;
                    n3 *= l;
                    // Occlusion rays start just off the surface along the normal.
                    subRay.origin.x = (result.pos_x + result.nrm_x * intersectionShiftEps);
                    subRay.origin.y = (result.pos_y + result.nrm_y * intersectionShiftEps);
                    subRay.origin.z = (result.pos_z + result.nrm_z * intersectionShiftEps);
                    subRay.direction.x = n1;
                    subRay.direction.y = n2;
                    subRay.direction.z = n3;
                    // A result of 0 or more means geometry was hit within
                    // renderAmbientOcclusionDistance.
                    if (accel.Intersects(subRay, (float)renderAmbientOcclusionDistance, ref n1, ref n2, ref n3, subColor, threadNum) >= 0)
                        aimshoot++;
                    aimtotal++;
                }

                if (renderAmbientOcclusionShadowing)
                {
                    // Occluded share times intensity, clamped to [0, 1]: 4 of 10 hits at intensity
                    // 1 give l = 0.4, and the weights keep 60 percent. The reduced weights also
                    // apply to the direct lighting further down.
                    double l = (double)aimshoot / (double)aimlost * renderAmbientOcclusionIntensity;
                    if (l > 1.0)
                        l = 1.0;
                    else if (l < 0.0)
                        l = 0.0;
                    weightR *= 1.0 - l;
                    weightG *= 1.0 - l;
                    weightB *= 1.0 - l;
                    rcolor.r += envLowColor.r * (weightR * result.mat.DiffuseIntensity);
                    rcolor.g += envLowColor.g * (weightG * result.mat.DiffuseIntensity);
                    rcolor.b += envLowColor.b * (weightB * result.mat.DiffuseIntensity);
                }
                else
                {
                    // Without shadowing, the unoccluded share scales the material color directly
                    // and envLowColor is not used.
                    double l = (1.0 - ((double)aimshoot / (double)aimlost)) * renderAmbientOcclusionIntensity * result.mat.DiffuseIntensity;
                    rcolor.r += weightR * l;
                    rcolor.g += weightG * l;
                    rcolor.b += weightB * l;
                }
            }
            else
            {
                // Plain ambient: skipped when the brightest ambient channel times DiffuseIntensity
                // is at most 0.004.
                if ((envColorMax * result.mat.DiffuseIntensity) > 0.004)
                {
                    rcolor.r += envLowColor.r * (weightR * result.mat.DiffuseIntensity);
                    rcolor.g += envLowColor.g * (weightG * result.mat.DiffuseIntensity);
                    rcolor.b += envLowColor.b * (weightB * result.mat.DiffuseIntensity);
                }
            }

            // Relative vector to the point of view
            double ivx = myRay.origin.x - result.pos_x;
            double ivy = myRay.origin.y - result.pos_y;
            double ivz = myRay.origin.z - result.pos_z;
            // Unit vector from the hit back toward the ray's origin, used for the specular half
            // vector.
            double ivl = (1.0 / Math.Sqrt(ivx * ivx + ivy * ivy + ivz * ivz));
            ivx *= ivl;
            ivy *= ivl;
            ivz *= ivl;

            // Handle lambert lighting for all the light sources
            for (int i = 0; i < lightCount; i++)
            {
                // Per-light defaults: a far distance with no attenuation or cone falloff, which
                // directional and environment lights keep.
                double light_dist = 1e+10, lightDepth = 1.0, att = 1.0, special = 1.0;
                double randomX = 0, randomY = 0, randomZ = 0;
                double lightR = 0, lightG = 0, lightB = 0;
                double litR = 0;
                double litG = 0;
                double litB = 0;

                // Directional
                if (renderLights[i].direction != null && renderLights[i].position == null)
                {
                    // Directional light: the lighting vector is the reversed light direction, the
                    // same at every point.
                    randomX = -renderLights[i].direction.x;
                    randomY = -renderLights[i].direction.y;
                    randomZ = -renderLights[i].direction.z;
                    lightR = renderLights[i].color.r;
                    lightG = renderLights[i].color.g;
                    lightB = renderLights[i].color.b;
                }
                // Point (no direction)
                else if (renderLights[i].direction == null && renderLights[i].position != null)
                {
                    // Point light: the vector is taken from the light to the hit, then scaled by
                    // -1 / distance so it is a unit vector from the hit toward the light.
                    randomX = result.pos_x - renderLights[i].position.x;
                    randomY = result.pos_y - renderLights[i].position.y;
                    randomZ = result.pos_z - renderLights[i].position.z;
                    light_dist = Math.Sqrt(randomX * randomX + randomY * randomY + randomZ * randomZ);
                    if (light_dist < 0.0005)
                        continue;
                    double l = (1.0 / -light_dist);
                    randomX *= l;
                    randomY *= l;
                    randomZ *= l;
                    lightDepth = light_dist;
                    // Attenuation is 1 / (c + l d + q d^2); with c = 1, l = 0, q = 0.01 and d = 10
                    // the sum is 2 and att = 0.5. A light whose attenuation falls below 0.004 is
                    // skipped.
                    att = (renderLights[i].constantAttenuation);
                    att += (light_dist * renderLights[i].linearAttenuation);
                    att += (light_dist * light_dist * renderLights[i].quadraticAttenuation);
                    if (att < 0.0005)
                        continue;
                    att = 1.0 / att;
                    if (att < 0.004)
                        continue;
                    lightR = renderLights[i].color.r;
                    lightG = renderLights[i].color.g;
                    lightB = renderLights[i].color.b;
                }
                // Point+Direction (cone)
                else if (renderLights[i].direction != null && renderLights[i].position != null)
                {
                    randomX = result.pos_x - renderLights[i].position.x;
                    randomY = result.pos_y - renderLights[i].position.y;
                    randomZ = result.pos_z - renderLights[i].position.z;
                    light_dist = Math.Sqrt(randomX * randomX + randomY * randomY + randomZ * randomZ);
                    if (light_dist < 0.0005)
                        continue;
                    double l = (1.0 / -light_dist);
                    randomX *= l;
                    randomY *= l;
                    randomZ *= l;
                    lightDepth = light_dist;
                    att = (renderLights[i].constantAttenuation);
                    att += (light_dist * renderLights[i].linearAttenuation);
                    att += (light_dist * light_dist * renderLights[i].quadraticAttenuation);
                    if (att < 0.0005)
                        continue;
                    att = 1.0 / att;
                    if (att < 0.004)
                        continue;

                    // Angle between the spot axis and the direction from the light to the hit.
                    // Inside amin the light is full, beyond amax it is skipped, and between them
                    // it falls off linearly: amin 0.25, amax 0.5 and angle 0.4 give (0.5 - 0.4) *
                    // 4 = 0.4.
                    double acosang = Math.Acos(renderLights[i].direction.x * -randomX + renderLights[i].direction.y * -randomY + renderLights[i].direction.z * -randomZ);
                    if (acosang > renderLights[i].amax)
                        continue;
                    else if (acosang < renderLights[i].amin)
                    {
                        special = 1.0;
                    }
                    else
                    {
                        special = ((renderLights[i].amax - acosang) * renderLights[i].adiv);
                        if (special < 0.004)
                            continue;
                    }

                    if ((att * special) < 0.004)
                        continue;
                    lightR = renderLights[i].color.r;
                    lightG = renderLights[i].color.g;
                    lightB = renderLights[i].color.b;
                }

                // Shadow testing
                if (renderLights[i].castsShadows)
                {
                    // Environment lights, with neither direction nor position, skip this test;
                    // their shadow rays are traced per sample below.
                    if (renderLights[i].direction != null || renderLights[i].position != null)
                    {
                        // Shadow are rendered from intersections between shadow rays and meshes
                        // we are casting the shadow path from the object surface to the light
                        // source.
                        subRay.origin.x = (result.pos_x + result.nrm_x * intersectionShiftEps);
                        // Shadow rays start just off the surface along the normal.
                        subRay.origin.y = (result.pos_y + result.nrm_y * intersectionShiftEps);
                        subRay.origin.z = (result.pos_z + result.nrm_z * intersectionShiftEps);
                        // Smooth shadows jitter the shadow ray over a disk of the light's radius
                        // and average the light that gets through.
                        if (renderLights[i].castsSmoothShadows)
                        {
                            double hits = 0, hitg = 0, hitb = 0;
                            bool hit = false;
                            for (int sample = 0; sample < renderLights[i].shadowSamples; sample++)
                            {
                                do
                                {
                                    double x, y, z;
                                    do
                                    {
                                        // Random point in the unit disk, avoiding its center,
                                        // scaled by the radius, with lightDepth as the distance;
                                        // for a directional light lightDepth stays 1.0, so the
                                        // radius acts as a spread per unit distance.
                                        x = threadRandoms[threadNum].rand2();
                                        y = threadRandoms[threadNum].rand2();
                                    }
                                    while ((x * x + y * y) < 0.005 || (x * x + y * y) > 1.0);
                                    x *= renderLights[i].radius;
                                    y *= renderLights[i].radius;
                                    z = lightDepth;
                                    double len = 1.0 / Math.Sqrt(x * x + y * y + z * z);
                                    x *= len;
                                    y *= len;
                                    z *= len;

                                    // Shoot shadow rays towards an area light, rather than one light point
                                    double derp = Math.Sqrt(randomY * randomY + randomZ * randomZ);
                                    if (derp > 0.0)
                                    {
                                        subRay.direction.x = (derp) * x + (randomX) * z;
                                        subRay.direction.y = (-randomX * randomY * x / derp + randomZ * y / derp) + (randomY) * z;
                                        subRay.direction.z = (-randomX * randomZ * x / derp - randomY * y / derp) + (randomZ) * z;
                                    }
                                    else
                                    {
                                        subRay.direction.x = (randomX) * z;
                                        subRay.direction.y = x;
                                        subRay.direction.z = y;
                                    }
                                }
                                while (!(subRay.direction.Normalize() > double.Epsilon));

                                // cache[i] holds the triangle that last blocked this light for
                                // this worker, or -1. Testing it first avoids a full search while
                                // neighbouring samples and pixels are blocked by the same
                                // triangle; a blocked sample adds nothing but still counts in the
                                // average.
                                if (cache[i] >= 0)
                                {
                                    if (accel.IntersectsTriangle(subRay, (float)(light_dist - 0.0025), cache[i]) == true)
                                        continue;
                                    cache[i] = -1;
                                }

                                // Intersects takes the light color by reference, and the values it
                                // leaves are what this sample contributes when no blocker is
                                // returned.
                                double shadowR = lightR;
                                double shadowG = lightG;
                                double shadowB = lightB;

                                // The maximum distance light_dist - 0.0025 stops the search just
                                // short of the light.
                                cache[i] = accel.Intersects(subRay, (float)(light_dist - 0.0025), ref shadowR, ref shadowG, ref shadowB, subColor, threadNum);
                                if (cache[i] < 0)
                                {
                                    hit = true;
                                    hits += shadowR;
                                    hitg += shadowG;
                                    hitb += shadowB;
                                }
                            }

                            // None of the shadow rays reached the light
                            if (!hit)
                                continue;

                            // Divided by all samples, blocked ones included: 6 of 8 samples
                            // passing at full strength 1.0 give 0.75.
                            lightR = hits / (double)renderLights[i].shadowSamples;
                            lightG = hitg / (double)renderLights[i].shadowSamples;
                            lightB = hitb / (double)renderLights[i].shadowSamples;
                        }
                        else
                        {
                            // Hard shadow logic

                            subRay.direction.x = randomX;
                            subRay.direction.y = randomY;
                            subRay.direction.z = randomZ;

                            // Early bounds testing
                            if (cache[i] >= 0)
                            {
                                // Same cached-triangle check as above; a blocking hit skips the
                                // whole light.
                                if (accel.IntersectsTriangle(subRay, (float)(light_dist - 0.0025), cache[i]) == true)
                                    continue;
                                cache[i] = -1;
                            }

                            // A hit (result 0 or more) is cached and skips the light; otherwise
                            // the light color left in lightR, lightG and lightB is used.
                            var p = accel.Intersects(subRay, (float)(light_dist - 0.0025), ref lightR, ref lightG, ref lightB, subColor, threadNum);
                            cache[i] = p;

                            if (cache[i] >= 0)
                                continue;
                        }
                    }
                }

                // Light samples
                for (int sample = 0; sample < renderLights[i].samples; sample++)
                {
                    // Environment light: random directions on the hemisphere around the
                    // surface normal, lit by the environment map.
                    if (renderLights[i].direction == null && renderLights[i].position == null)
                    {
                        // Environment samples: a random unit direction on the normal's hemisphere
                        // is both the lighting vector and the lookup direction into the
                        // environment image, using the same spherical mapping as GetBackground.
                        double X, Y, len;

                        // Generate random directions from the surface normal direction
                        // on a unit hemisphere.
                        do
                        {
                            // Same rejection sampling as ambient occlusion, with 0.005 as the
                            // minimum dot with the normal.
                            randomX = threadRandoms[threadNum].rand2();
                            randomY = threadRandoms[threadNum].rand2();
                            randomZ = threadRandoms[threadNum].rand2();
                            len = (randomX * randomX + randomY * randomY + randomZ * randomZ);
                        }
                        while (len < 0.005 || len > 1.0 || (randomX * result.nrm_x + randomY * result.nrm_y + randomZ * result.nrm_z) < 0.005);

                        len = 1.0d / Math.Sqrt(len);
                        randomX *= len;
                        randomY *= len;
                        randomZ *= len;

                        // Spherical maps
                        Y = Math.Acos(randomZ) / Math.PI;
                        X = Math.Sin(Y * Math.PI);
                        if (X < double.MaxValue || X > double.MinValue)
                            X = Math.Acos(randomX / X) / (2.0 * Math.PI);
                        if (randomY >= 0)
                            X = 1.0 - X;

                        // Same clamp as GetBackground: coordinates stop one texel short of 1.
                        double uMax = 1.0 - 1.0 / BackgroundImage.Width;
                        double vMax = 1.0 - 1.0 / BackgroundImage.Height;

                        if (X < 0)
                            X = 0;
                        if (X > uMax)
                            X = uMax;
                        if (Y < 0)
                            Y = 0;
                        if (Y > vMax)
                            Y = vMax;

                        // Load in the color intensity
                        BackgroundImage.GetTexel(X, Y, false, subColor);
                        // The texel color times EnvironmentLightingIntensity becomes this sample's
                        // light color.
                        lightR = (subColor.r) * renderEnvironmentIntensity;
                        lightG = (subColor.g) * renderEnvironmentIntensity;
                        lightB = (subColor.b) * renderEnvironmentIntensity;

                        if (renderLights[i].castsShadows)
                        {
                            subRay.origin.x = (result.pos_x + result.nrm_x * intersectionShiftEps);
                            subRay.origin.y = (result.pos_y + result.nrm_y * intersectionShiftEps);
                            subRay.origin.z = (result.pos_z + result.nrm_z * intersectionShiftEps);
                            {
                                subRay.direction.x = (randomX);
                                subRay.direction.y = (randomY);
                                subRay.direction.z = (randomZ);

                                // light_dist is still 1e10 for the environment light, so these
                                // rays find any blocker; a blocked sample adds nothing but still
                                // counts in the division below.
                                if (cache[i] >= 0)
                                {
                                    if (accel.IntersectsTriangle(subRay, (float)(light_dist - 0.0025), cache[i]) == true)
                                        continue;
                                    cache[i] = -1;
                                }

                                cache[i] = accel.Intersects(subRay, (float)(light_dist - 0.0025), ref lightR, ref lightG, ref lightB, subColor, threadNum);

                                if (cache[i] >= 0)
                                    continue;
                            }
                        }
                        // Fall through to standard diffuse lighting
                    }

                    // Diffuse shading depends on material properties
                    double bp = randomX * result.nrm_x + randomY * result.nrm_y + randomZ * result.nrm_z;
                    // bp is the cosine between lighting vector and normal; att, special and
                    // DiffuseIntensity scale it, and terms at or below 0.004 are dropped.
                    if (bp > 0.004)
                    {
                        double d = (bp * att * special) * result.mat.DiffuseIntensity;

                        if (d > 0.004)
                        {
                            litR += (lightR * weightR) * d;
                            litG += (lightG * weightG) * d;
                            litB += (lightB * weightB) * d;

                            // Specular calculation
                            double vx = (randomX + ivx);
                            // Half vector between light and view directions; its cosine with the
                            // normal raised to Shininess * 128 gives the highlight, so Shininess
                            // 0.5 means exponent 64. The specular term is only reached when the
                            // diffuse term was added.
                            double vy = (randomY + ivy);
                            double vz = (randomZ + ivz);
                            double vlen = (1.0 / Math.Sqrt(vx * vx + vy * vy + vz * vz));
                            double specular = (result.nrm_x * vx * vlen + result.nrm_y * vy * vlen + result.nrm_z * vz * vlen);
                            if (specular >= 0.0)
                            {
                                specular = Math.Pow(specular, result.mat.Shininess * 128) * att * special * result.mat.SpecularIntensity;
                                if (specular > 0.004)
                                {
                                    litR += (lightR) * (result.mat.SpecularColor.r) * specular;
                                    litG += (lightG) * (result.mat.SpecularColor.g) * specular;
                                    litB += (lightB) * (result.mat.SpecularColor.b) * specular;
                                }
                            }
                        }
                    }
                }

                // Contribute the average of all samples
                rcolor.r += litR / renderLights[i].samples;
                // For lights with one sample this is the term itself; environment samples are
                // averaged over renderEnvironmentSamples.
                rcolor.g += litG / renderLights[i].samples;
                rcolor.b += litB / renderLights[i].samples;
            }
        }

        /// <summary>
        /// Traces a picture element (pixel) with all aliasing traces that is enabled on the viewport
        /// </summary>
        private void TracePixel(int x, int y, Ray raySlot, Color4 rcolor, Color4[] colorSlots, Ray[] raySlots, int[] cache, int threadNum, MediumStack renderPath)
        {
            // If we have multiple AA samples per pixel, we recursively trace all the
            // sample rays and return the average result. We also optimize this a bit
            // by first scanning for simple centered samples and discarding antialias
            // calculations if all points paint up the same color value. This is called
            // subsampling and significantly speeds up the calculation in high-contrast
            // rendering.
            if (renderSampleCount > 1)
            {
                // Slot 6 is free because TraceRay only uses slots 0 to 5, so each sample's color
                // can live here. Alpha is accumulated from zero and averaged with the colors.
                // After either path the color is scaled by 255 and packed as alpha in bits 24 to
                // 31, red 16 to 23, green 8 to 15 and blue 0 to 7, the layout both the GDI blit
                // and Target read.
                Color4 ray_inner_color = colorSlots[6];
                rcolor.Set(0.0, 0.0, 0.0, 0.0);
                int samples_used = 0;
                int samples_todo = aaPattern.Length;
                // Per-channel range over the first five samples, for the early exit below.
                double subminR = double.MaxValue, subminG = double.MaxValue, subminB = double.MaxValue;
                double submaxR = double.MinValue, submaxG = double.MinValue, submaxB = double.MinValue;

                for (int ofs = 0; ofs < samples_todo; ofs++)
                {
                    // Offsets are added to the pixel's top-left corner, so every sample lies
                    // inside the pixel.
                    double screenX = x + aaPattern[ofs].x;
                    double screenY = y + aaPattern[ofs].y;

                    CalcPixelRay(screenX, screenY, raySlot);
                    // Every sample starts outside all objects.
                    renderPath.Reset();
                    TraceRay(raySlot, screenX, screenY, 0, true, ray_inner_color, colorSlots, raySlots, cache, threadNum, renderPath);
                    rcolor.r += ray_inner_color.r;
                    rcolor.g += ray_inner_color.g;
                    rcolor.b += ray_inner_color.b;
                    rcolor.a += ray_inner_color.a;

                    // See if we should stop subsampling: if the first five samples are
                    // close enough, stop and accept their average value
                    if (ofs < 5 && !renderAmbientOcclusion && !hasEnvTexture)
                    {
                        // Track the color range of the first samples
                        if (ray_inner_color.r < subminR)
                            subminR = ray_inner_color.r;
                        if (ray_inner_color.g < subminG)
                            subminG = ray_inner_color.g;
                        if (ray_inner_color.b < subminB)
                            subminB = ray_inner_color.b;

                        if (ray_inner_color.r > submaxR)
                            submaxR = ray_inner_color.r;
                        if (ray_inner_color.g > submaxG)
                            submaxG = ray_inner_color.g;
                        if (ray_inner_color.b > submaxB)
                            submaxB = ray_inner_color.b;

                        // After the fifth sample the loop stops if every channel varies by less
                        // than 0.075; the increment before break counts that fifth sample. With
                        // ambient occlusion or environment lighting, which use random rays, every
                        // sample in the pattern is traced.
                        if (ofs == 4)
                        {
                            // Check if this is a small diff
                            double dr = submaxR - subminR;
                            double dg = submaxG - subminG;
                            double db = submaxB - subminB;

                            double c = 0.075;

                            if (dr < c && dg < c && db < c)
                            {
                                samples_used++;
                                break;
                            }
                        }
                    }

                    samples_used++;
                }

                // Avarage out the distribution of settled values
                rcolor.r /= samples_used;
                rcolor.g /= samples_used;
                rcolor.b /= samples_used;
                rcolor.a /= samples_used;
            }
            else
            {
                // Single perspective sample per pixel center
                double screenX = x + 0.5;
                // Single-sample mode traces through the pixel center, and TraceRay sets alpha to
                // 1.
                double screenY = y + 0.5;
                CalcPixelRay(screenX, screenY, raySlot);
                renderPath.Reset();
                TraceRay(raySlot, screenX, screenY, 0, true, rcolor, colorSlots, raySlots, cache, threadNum, renderPath);
            }

            // Clamping allowed
            rcolor.Normalize();

            // Write to pixel location, directly to the bitmap's memory section,
            // premultiply with alpha.
            targetData[y * targetWidth + x] = (int)
                (((uint)(rcolor.a * 255.0)) << 24
                | ((uint)(rcolor.r * 255.0)) << 16
                | ((uint)(rcolor.g * 255.0)) << 8
                | ((uint)(rcolor.b * 255.0)));
        }

        /// <summary>
        /// Calculates the ray trajectory for a pixel location
        /// </summary>
        private void CalcPixelRay(double screenX, double screenY, Ray r)
        {
            // The ray always starts at the camera position; only its direction depends on the
            // screen coordinates.
            double wx, wy, wz;

            if (renderPanorama)
            {
                // Spherical panning
                double u1 = panY * screenY;
                double u2 = panX * screenX;

                double t = Math.Sin(u1);
                wx = t * Math.Cos(u2);
                wy = t * Math.Sin(u2);
                wz = Math.Cos(u1);
            }
            else
            {
                // Perspective: start at the top-left corner direction, step right by rayY and down
                // by rayZ; at the image center the corner offsets cancel and the ray points along
                // the camera direction.
                wx = rayX.x + rayY.x * screenX - rayZ.x * screenY;
                wy = rayX.y + rayY.y * screenX - rayZ.y * screenY;
                wz = rayX.z + rayY.z * screenX - rayZ.z * screenY;
            }
            // Normalized here, so the vectors prepared by SetupCamera need not have unit length.
            double wl = Math.Sqrt(wx * wx + wy * wy + wz * wz);
            r.origin.CopyValuesFrom(rayOrigin);
            r.direction.SetValues(wx / wl, wy / wl, wz / wl);
        }

        /// <summary>
        /// Setup the trajectory calculation vectors as defined by the camera node's data fields
        /// </summary>
        private void SetupCamera(ICameraNode camera)
        {
            // Panorama is read here and again per pixel in CalcPixelRay, so it must not change
            // during a render.
            rayOrigin = new Vector3(camera.Position);

            double w = Width;
            double h = Height;

            if (renderPanorama)
            {
                // Height spans pi and width spans 2 pi, covering the whole sphere.
                panY = Math.PI / h;
                panX = (2.0 * Math.PI) / w;
            }
            else
            {
                rayX = new Vector3(camera.Direction);
                // rayY is the unit side vector from up cross direction, and rayZ is perpendicular
                // to both it and the view direction.
                rayY = Vector3.CrossProduct(camera.Up, rayX);
                rayY.Normalize();
                rayZ = Vector3.CrossProduct(rayY, rayX);

                double uPW = 2.0 / w;
                double uPH = 2.0 / h;
                // FieldOfView is halved and passed through Sin and Cos, so it is the full vertical
                // angle in radians: the image spans tan(FOV) above and below the view direction
                // and tan(FOV) * w / h to each side. For 800 x 600 and pi/2 that is ±1 vertically
                // and ±1.333 horizontally.
                double FOV = (camera.FieldOfView) / 2.0;
                double ViewAspect = h / w;

                double uPPX = (Math.Sin(FOV) / Math.Cos(FOV)) / ViewAspect;

                rayY.Scale(-uPPX * uPW, -uPPX * uPW, -uPPX * uPW);
                rayZ.Scale(-Math.Sin(FOV) / Math.Cos(FOV) * uPH, -Math.Sin(FOV) / Math.Cos(FOV) * uPH, -Math.Sin(FOV) / Math.Cos(FOV) * uPH);
                // Move the start from the view center back half the width and up half the height,
                // so screen (0, 0) is the top-left corner.
                rayX = rayX - (rayY * (w * 0.5));
                rayX = rayX - (rayZ * (h * -0.5));
            }

            // The AA value minus one is the grid size per axis: a value of 4 gives a 3 x 3 grid.
            renderSampleCount = (int)AAMode;

            int samples = renderSampleCount - 1;

            // Generate reusable AA pattern
            if (samples > 0)
            {
                // Fixed seed, so the jitter pattern is the same for every render.
                RandomGenerator jitter = new RandomGenerator(4711);
                // Grid cells of width step with centers at halfe + n * step, jittered by at most
                // halfe / 4 either way: for 3 per axis the centers are 1/6, 1/2 and 5/6 with
                // jitter within ±1/24.
                double step = 1.0 / samples;
                double halfe = 0.5 / samples;
                aaPattern = new Vector2[samples * samples];
                int k = 0;
                double i = halfe;
                for (; i < 0.99; )
                {
                    double j = halfe; ;
                    for (; j < 0.99; )
                    {
                        double x = j + (jitter.NextDouble() - 0.5) * (halfe / 2.0);
                        double y = i + (jitter.NextDouble() - 0.5) * (halfe / 2.0);

                        aaPattern[k] = new Vector2(x, y);
                        j += step;
                        k++;
                    }
                    i += step;
                }

                // Sort the pattern to handle maximum spread allocation.
                // We insert the top point first as they're the five most disjoint points
                // possible to AA SS sample.
                if (samples > 3)
                {
                    // rti starts at 0 for each target and ends holding the pattern index nearest
                    // to the center and to each corner; those five are swapped to the front so the
                    // early exit in TracePixel sees spread-out positions first. Only grids larger
                    // than 3 x 3 are reordered.
                    int[] rti = new int[5];
                    Vector2[] top = new Vector2[5];
                    top[0] = new Vector2(0.5, 0.5);
                    top[1] = new Vector2(0.0, 0.0);
                    top[2] = new Vector2(1.0, 0.0);
                    top[3] = new Vector2(0.0, 1.0);
                    top[4] = new Vector2(1.0, 1.0);
                    for (int x = 0; x < samples * samples; x++)
                        for (int y = 0; y < 5; y++)
                            if (top[y].GetDistanceTo(aaPattern[x]) < top[y].GetDistanceTo(aaPattern[rti[y]]))
                                rti[y] = x;
                    for (int x = 0; x < 5; x++)
                    {
                        Vector2 old = aaPattern[x];
                        aaPattern[x] = aaPattern[rti[x]];
                        aaPattern[rti[x]] = old;
                    }
                }
            }
        }

        /// <summary>
        /// Calculates render effects parameters for this frame
        /// </summary>
        private void SetupEffects(ISceneGraph scene)
        {
            // Collects enabled lights that have a position or direction; ambient parts of all
            // enabled lights are summed into envLowColor either way.
            System.Collections.Generic.List<ILightNode> litlights2 = new System.Collections.Generic.List<ILightNode>();

            // Handle ambient light color accumulation
            envLowColor = new Color4();
            envLowColor.Set(0.0, 0.0, 0.0);
            // Nodes that are not light nodes are skipped.
            foreach (ISceneNode obj in scene.Lights)
            {
                ILightNode lp = obj as ILightNode;
                if (lp == null)
                    continue;

                // Ignore disabled (off) lights
                if (lp.Enabled == false)
                    continue;

                // Flatten all the color values on the ambient section
                if (lp.HasAmbient)
                    envLowColor = envLowColor + lp.LightColor * lp.AmbientIntensity;

                if (lp.HasDirection || lp.HasPosition)
                    litlights2.Add(lp);
            }

            // Environment lighting needs the switch, the ImageEnvMap mode and an image; the
            // environment light then takes index 0 with no color, direction or position.
            hasEnvTexture = renderEnvironment && BackgroundMode == BackgroundMode.ImageEnvMap && BackgroundImage != null;

            lightCount = litlights2.Count + (hasEnvTexture ? 1 : 0);
            if (lightCount > 0)
            {
                renderLights = new RenderLight[lightCount];

                int index = 0;
                if (hasEnvTexture)
                {
                    renderLights[index] = new RenderLight();
                    renderLights[index].samples = renderEnvironmentSamples;
                    renderLights[index].castsShadows = renderEnvironmentShadows;
                    index++;
                }

                foreach (ILightNode lp in litlights2)
                {
                    renderLights[index] = new RenderLight();
                    // Scene lights take one sample each, with LightColor times Intensity as their
                    // color.
                    renderLights[index].samples = 1;
                    renderLights[index].color = (lp.LightColor * lp.Intensity);
                    renderLights[index].castsShadows = (lp.CastsShadows);
                    if (renderSmoothShadows && lp.CastsSmoothShadows && renderLights[index].castsShadows)
                    {
                        if (lp.HasPosition || lp.HasDirection)
                        {
                            // ShadowSampleCount above zero overrides the light's own count; smooth
                            // shadows stay off unless the radius exceeds 0.01 and more than one
                            // sample is asked for, leaving hard shadows.
                            int shadowSamples = renderShadowSamples > 0 ? renderShadowSamples : lp.ShadowSamples;

                            if (lp.Radius > 0.01 && shadowSamples > 1)
                            {
                                renderLights[index].shadowSamples = shadowSamples;
                                renderLights[index].radius = lp.Radius;
                                renderLights[index].castsSmoothShadows = true;
                            }
                        }
                    }
                    if (lp.HasPosition)
                    {
                        // Position and direction are brought to world space with the light's world
                        // transform.
                        renderLights[index].position = lp.Position.Transformed(lp.WorldTransform.Matrix);
                        renderLights[index].constantAttenuation = (lp.ConstantAttenuation);
                        renderLights[index].linearAttenuation = (lp.LinearAttenuation);
                        renderLights[index].quadraticAttenuation = (lp.QuadraticAttenuation);
                    }
                    if (lp.HasDirection)
                    {
                        renderLights[index].direction = new Vector3(lp.Direction);
                        renderLights[index].direction.TransformDirection(lp.WorldTransform.Matrix);
                        renderLights[index].direction.Normalize();

                        // Directions within a small angle of straight up or down are replaced by a
                        // fixed direction slightly off the z axis with the same sign of z.
                        if (renderLights[index].direction.z > 0.999)
                        {
                            renderLights[index].direction.SetValues(0.001, 0.001, 0.999998);
                            renderLights[index].direction.Normalize();
                        }
                        else if (renderLights[index].direction.z < -0.999)
                        {
                            renderLights[index].direction.SetValues(0.001, 0.001, -0.999998);
                            renderLights[index].direction.Normalize();
                        }

                        if (lp.HasCone)
                        {
                            // Cone limits: amax is half the cutoff angle and amin shrinks from it
                            // as CutoffExponent grows; cutoff 1.0 and exponent 0.5 give amin 0.25,
                            // amax 0.5 and adiv 4.
                            renderLights[index].amin = ((lp.CutoffAngle) * (1.0 - (lp.CutoffExponent)) / 2.0);
                            renderLights[index].amax = ((lp.CutoffAngle) / 2.0);
                            renderLights[index].adiv = (1.0 / (renderLights[index].amax - renderLights[index].amin));
                        }
                    }
                    index++;
                }
            }

            // Ambient lighting intensity through the hole scene
            envColorMax = envLowColor.r;
            // envColorMax ends as the largest of the three ambient channels.
            if (envLowColor.g > envColorMax)
                envColorMax = envLowColor.g;
            if (envLowColor.b > envColorMax)
                envColorMax = envLowColor.b;
        }

        /// <summary>
        /// Mersenne Twister based random number generator, one instance per render thread.
        /// </summary>
        private class RandomGenerator
        {
            /// <summary>
            /// 624-word state, the next read position, and the two values chosen by the low bit
            /// during regeneration.
            /// </summary>
            private uint[] mt;
            private int index;
            private uint[] mag01;

            /// <summary>
            /// Initializes the generator state from a seed
            /// </summary>
            public RandomGenerator(uint seed)
            {
                mt = new uint[624];
                mag01 = new uint[2];

                mag01[0] = 0x0u;
                mag01[1] = 0x9908b0dfu;
                uint step_mult = 373737u;

                // Fill the table by repeated multiplication by 69069 starting from the seed, then
                // xor entries 1 to 623 with an evolving mixer value; entry 0 keeps the seed.
                mt[0] = seed & 0xffffffffu;
                index = 1;
                while (index < 624)
                {
                    mt[index] = (69069u * mt[index - 1]) & 0xffffffffu;
                    index++;
                }

                index = 1;
                while (index < 624)
                {
                    mt[index] ^= step_mult;
                    step_mult = (step_mult * 5531u + 81547u);
                    step_mult ^= (step_mult >> 9) ^ (step_mult << 19);
                    index++;
                }
            }

            /// <summary>
            /// Generates the value to the next request.
            /// </summary>
            public double NextDouble()
            {
                uint y;

                // index is 624 after construction, so the first call regenerates the whole table.
                if (index >= 624)
                {
                    int kk;
                    // Regeneration: each entry combines its top bit with the next entry's lower 31
                    // bits and mixes in the entry 397 ahead; from index 227 on that partner wraps
                    // to kk - 227, and the last entry pairs with entry 0 and entry 396.
                    for (kk = 0; kk < 227; kk++)
                    {
                        y = (mt[kk] & 0x80000000u) | (mt[kk + 1] & 0x7fffffffu);
                        mt[kk] = mt[kk + 397] ^ (y >> 1) ^ mag01[(int)y & 0x1];
                    }

                    for (; kk < 623; kk++)
                    {
                        y = (mt[kk] & 0x80000000u) | (mt[kk + 1] & 0x7fffffffu);
                        mt[kk] = mt[kk + -227] ^ (y >> 1) ^ mag01[(int)y & 0x1];
                    }

                    y = (mt[623] & 0x80000000u) | (mt[0] & 0x7fffffffu);
                    mt[623] = mt[396] ^ (y >> 1) ^ mag01[(int)y & 0x1];
                    index = 0;
                }

                // Temper the next word with shifts and masks, then scale it down to a fraction;
                // rand2 relies on it lying between 0 and 1.
                y = mt[index++];
                y ^= y >> 11;
                y ^= (y << 7) & 0x9d2c5680;
                y ^= (y << 15) & 0xefc60000;
                y ^= y >> 18;
                return (double)y * (2.3283064370807974E-10);
            }

            /// <summary>
            /// Generates the value to the next request on the range [-1:1].
            /// </summary>
            public double rand2()
            {
                // Maps [0, 1] onto [-1, 1]: 0.25 becomes -0.5.
                double val = NextDouble();
                return ((val - 0.5) * 2.0);
            }
        }

        /// <summary>
        /// The main rendering thread task
        /// </summary>
        private class RenderWorker
        {
            /// <summary>
            /// Per-thread scratch, so workers share no mutable tracing state: one color and ray
            /// slot per depth plus one spare, a per-light cache of the last blocking triangle, and
            /// a medium stack.
            /// </summary>
            private RayTracingRenderer parent;

            private Color4[] colorSlots;
            private Ray[] raySlots;
            private int[] cache;

            private MediumStack renderPath;

            private int threadID = -1;

            private Ray innerRay = new Ray();
            private Color4 innerColor = new Color4();

            public RenderWorker(RayTracingRenderer src, int threadID)
            {
                this.threadID = threadID;
                this.parent = src;
                // Seven slots: depths 0 to 5 for TraceRay and index 6 for TracePixel's sample
                // color.
                colorSlots = new Color4[7];
                raySlots = new Ray[7];
                for (int i = 0; i <= 6; i++)
                {
                    colorSlots[i] = new Color4();
                    raySlots[i] = new Ray();
                }
                // Sized by the parent's lightCount at construction, which SetupEffects must
                // already have set; -1 means no cached blocker.
                cache = new int[src.lightCount];
                for (int i = 0; i < src.lightCount; i++)
                    cache[i] = -1;
                this.renderPath = new MediumStack();
            }

            public void ThreadProc()
            {
                int ocurrent;

                // Takes tiles until none are left; the abort check after each pixel ends the
                // thread in the middle of a tile.
                while (parent.GetNextWorkTile(out ocurrent) == true)
                {
                    RenderTile tile = parent.renderTiles[ocurrent];

                    for (int y = tile.y1; y < tile.y2; y++)
                    {
                        for (int x = tile.x1; x < tile.x2; x++)
                        {
                            parent.TracePixel(x, y, innerRay, innerColor, colorSlots, raySlots, cache, threadID, renderPath);

                            if (parent.aborted)
                                return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Pixel bounds of one tile, x2 and y2 exclusive.
        /// </summary>
        private struct RenderTile
        {
            public int x1;
            public int y1;
            public int x2;
            public int y2;
        };

        /// <summary>
        /// Light data prepared by SetupEffects: which of position and direction are null decides
        /// the kind, both null for the environment light, direction only for directional, position
        /// only for point, both for a spot.
        /// </summary>
        private struct RenderLight
        {
            /// <summary>
            /// Number of lighting samples averaged per hit.
            /// </summary>
            public int samples;
            public Vector3 position;
            public Vector3 direction;
            public Color4 color;
            public bool castsShadows;
            public double constantAttenuation, linearAttenuation, quadraticAttenuation;
            /// <summary>
            /// amin and amax are cone angles compared against a Math.Acos result; adiv is 1 / (amax
            /// - amin) for the linear falloff.
            /// </summary>
            public double amin, amax, adiv;
            public bool castsSmoothShadows;
            public double radius;
            public int shadowSamples;
        }
    }
}
