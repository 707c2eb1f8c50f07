using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using System;
using System.Drawing;

namespace App.Rendering
{
    internal class SceneRenderer : IRenderer
    {
        // Implement read and write access to the name of the renderer
        private string name = "";
        public virtual string Name
        {
            set
            {
                name = value;
            }

            get
            {
                return name;
            }
        }

        // Implement read and write access to the GUID of the renderer
        private Guid guid = Guid.NewGuid();
        public virtual Guid GUID
        {
            set
            {
                guid = value;
            }

            get
            {
                return guid;
            }
        }

        // Implement read-only access to a pointer to the creator of the renderer
        private IRendererFactory factory;
        public virtual IRendererFactory Factory
        {
            get
            {
                return factory;
            }
        }
        // Constructor
        public SceneRenderer(IRendererFactory creator)
        {
            factory = creator;
        }

        ~SceneRenderer()
        {
            // Finalizer releases this renderer's hold on the shared background image so its
            // reference count stays balanced.
            if (backgroundImage is object)
                backgroundImage.ReferenceCount -= 1;
            backgroundImage = null;
        }

        // Implement read-only access to the renderer width
        private int viewWidth;
        public virtual int Width
        {
            get
            {
                return viewWidth;
            }
        }

        // Implement read-only access to the renderer height
        private int viewHeight;
        public virtual int Height
        {
            get
            {
                return viewHeight;
            }
        }

        // Implement read-only access to the renderer window
        private IntPtr window = IntPtr.Zero;

        public virtual IntPtr Window
        {
            get
            {
                return window;
            }
        }

        // Implement read and write access to the renderer's display mode
        private DisplayMode displayMode = DisplayMode.GouraudTextured;
        public virtual DisplayMode DisplayMode
        {
            set
            {
                displayMode = value;
            }

            get
            {
                return displayMode;
            }
        }

        // Implement read and write access to the renderer's background drawing method
        private BackgroundMode backgroundMode;
        public virtual BackgroundMode BackgroundMode
        {
            set
            {
                backgroundMode = value;
            }

            get
            {
                return backgroundMode;
            }
        }

        // Implement read and write access to the renderer's background color
        private Color4 backgroundColor = new Color4();
        public virtual Color4 BackgroundColor
        {
            set
            {
                // Values are copied into the owned instance and clipped, so the caller's object is
                // never stored or changed afterwards.
                backgroundColor.CopyValuesFrom(value);
                backgroundColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return backgroundColor;
            }
        }

        // Implement read and write access to the renderer's screen background image
        private ITexture backgroundImage;
        public virtual ITexture BackgroundImage
        {
            set
            {
                // Equal assignment returns early, so the count is not raised and lowered for the
                // same texture.
                if (backgroundImage == value)
                    return;
                var old = backgroundImage;
                backgroundImage = value;
                // The new image is counted before the old is released, so handing the same shared
                // texture between renderers never drops it to zero.
                if (backgroundImage is object)
                    backgroundImage.ReferenceCount += 1;
                if (old is object)
                    old.ReferenceCount -= 1;
            }

            get
            {
                return backgroundImage;
            }
        }

        // Implement read and write access to the renderer's screen background image horisontal offset
        private int imageOffsetX;
        public virtual int ImageOffsetX
        {
            set
            {
                imageOffsetX = value;
            }

            get
            {
                return imageOffsetX;
            }
        }

        // Implement read and write access to the renderer's screen background image vertical offset
        private int imageOffsetY;
        public virtual int ImageOffsetY
        {
            set
            {
                imageOffsetY = value;
            }

            get
            {
                return imageOffsetY;
            }
        }

        // Implement read and write access to the renderer's background top color
        private Color4 topColor = new Color4(0.0d, 0.0d, 0.4d, 0.0d);
        public virtual Color4 TopColor
        {
            set
            {
                topColor.CopyValuesFrom(value);
                topColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return topColor;
            }
        }

        // Implement read and write access to the renderer's background high color
        private Color4 highColor = new Color4(0.5d, 0.5d, 1.0d, 0.0d);
        public virtual Color4 HighColor
        {
            set
            {
                highColor.CopyValuesFrom(value);
                highColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return highColor;
            }
        }

        // Implement read and write access to the renderer's background low color
        private Color4 lowColor = new Color4(0.0d, 0.4d, 0.0d, 0.0d);
        public virtual Color4 LowColor
        {
            set
            {
                lowColor.CopyValuesFrom(value);
                lowColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return lowColor;
            }
        }

        // Implement read and write access to the renderer's background bottom color
        private Color4 bottomColor = new Color4(0.5d, 1.0d, 0.5d, 0.0d);
        public virtual Color4 BottomColor
        {
            set
            {
                bottomColor.CopyValuesFrom(value);
                bottomColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return bottomColor;
            }
        }

        // Implement read and write access to the renderer's "fixed line drawing" mode
        private bool fixedLines = false;
        public virtual bool FixedLines
        {
            set
            {
                fixedLines = value;
            }

            get
            {
                return fixedLines;
            }
        }

        // Implement read and write access to the renderer's "fixed lines" color
        private Color4 fixedLineColor = new Color4(0.0d, 0.0d, 0.0d, 0.0d);
        public virtual Color4 FixedLineColor
        {
            set
            {
                fixedLineColor.CopyValuesFrom(value);
                fixedLineColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return fixedLineColor;
            }
        }

        // Implement read and write access to the renderer's "snap points visible" flag
        private bool snapPointsVisible = false;
        public virtual bool SnapPointsVisible
        {
            set
            {
                snapPointsVisible = value;
            }

            get
            {
                return snapPointsVisible;
            }
        }

        // Implement read and write access to the renderer's snap point radius property
        private int snapPointRadius = 16;
        public virtual int SnapPointRadius
        {
            set
            {
                // Zero and negative radii are ignored, keeping the last positive value.
                if (value > 0)
                    snapPointRadius = value;
            }

            get
            {
                return snapPointRadius;
            }
        }

        // Implement read and write access to the renderer's snap point color
        private Color4 snapPointColor = new Color4(0.5d, 0.0d, 0.0d);
        public virtual Color4 SnapPointColor
        {
            set
            {
                snapPointColor.CopyValuesFrom(value);
                snapPointColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return snapPointColor;
            }
        }

        // Implement read and write access to the renderer's snap point transparency property
        private double snapPointTransparency = 0.25d;
        public virtual double SnapPointTransparency
        {
            set
            {
                // Transparency is clamped to 0..1 rather than rejected.
                if (value < 0.0d)
                {
                    snapPointTransparency = 0.0d;
                }
                else if (value > 1.0d)
                {
                    snapPointTransparency = 1.0d;
                }
                else
                {
                    snapPointTransparency = value;
                }
            }

            get
            {
                return snapPointTransparency;
            }
        }

        // Implement read and write access to the renderer's highlited snap point color
        private Color4 snapPointHiliteColor = new Color4(1.0d, 1.0d, 0.0d);
        public virtual Color4 SnapPointHiliteColor
        {
            set
            {
                snapPointHiliteColor.CopyValuesFrom(value);
                snapPointHiliteColor.Clip();
            }
            // well, at least now is clipped

            get
            {
                return snapPointHiliteColor;
            }
        }

        // Implement read and write access to the renderer's highlited snap point property
        private Vector3 hilitedSnapPoint;
        public virtual Vector3 HilitedSnapPoint
        {
            set
            {
                hilitedSnapPoint = value;
            }

            get
            {
                return hilitedSnapPoint;
            }
        }

        // Implement read and write access to the renderer's measurement drawing property
        private bool showMeasurements = true;
        public virtual bool ShowMeasurements
        {
            set
            {
                showMeasurements = value;
            }

            get
            {
                return showMeasurements;
            }
        }

        // Implement read and write access to the renderer's selection method property
        private SelectionMode selectionMethod = SelectionMode.Material;
        public virtual SelectionMode SelectionMethod
        {
            set
            {
                selectionMethod = value;
            }

            get
            {
                return selectionMethod;
            }
        }

        // Implement read and write access to the renderer's display faceNormels property
        private bool showFaceNormals = false;
        public virtual bool ShowFaceNormals
        {
            set
            {
                showFaceNormals = value;
            }

            get
            {
                return showFaceNormals;
            }
        }

        // Implement read and write access to the renderer's display vertexNormels property
        private bool showVertexNormals = false;
        public virtual bool ShowVertexNormals
        {
            set
            {
                showVertexNormals = value;
            }

            get
            {
                return showVertexNormals;
            }
        }

        // Implement getting, for use only by normal subclass
        public virtual Matrix4 GetWc2Vrc()
        {
            return wc2Vrc;
        }

        public virtual Matrix4 GetVrc2Npc()
        {
            return vrc2Npc;
        }

        // Tell the renderer that it got a new window pointer
        public virtual void GotWindow(IntPtr hWnd)
        {
            window = hWnd;
        }

        // Tell the renderer that it lost the window pointer
        public virtual void LostWindow()
        {
            window = IntPtr.Zero;
        }

        // Tell the renderer that its window has been resized
        public virtual void Resize(int width, int height)
        {
            // Both sizes must be positive since aspect ratios and pixel scales divide by them.
            if (width <= 0)
                throw new BaseArgumentOutOfRangeException("width");
            if (height <= 0)
                throw new BaseArgumentOutOfRangeException("height");
            viewWidth = width;
            viewHeight = height;
        }

        // Matrices for describing transforms in the rendering pipeline
        private Matrix4 wc2Vrc = new Matrix4();
        private Matrix4 vrc2Npc = new Matrix4();

        // Values describing perspective projection volume
        private double nearPlane = 0.1f;
        private double farPlane = 100.0d;

        // View frustum culling planes
        private Plane[] frustumPlanes;

        // Calculate the projection and viewing transformation matrices based on the camera data, and save them for later access
        private void UpdateMatrices(ISceneGraph scene, ICameraNode camera)  // set the matrices
        {
            // Matrices are reset first so that every early return below leaves identity rather
            // than stale data from the previous camera.
            wc2Vrc.InitIdentity();
            vrc2Npc.InitIdentity();

            if (scene is null || camera is null)
                return;  // no scenegraph or camera defined, so do nothing

            // temporary vectors for holding world to camera coordinate transform
            Vector3 wp = new Vector3(camera.Position);
            Vector3 wt = new Vector3(camera.Target);
            wp.Transform(camera.WorldTransform.Matrix);
            wt.Transform(camera.WorldTransform.Matrix);

            // Create the camera coordinate frame coordinate vectors (ie. the look direction)
            {
                var cw = wp - wt;
                // Normalize returns the length before scaling; a zero length means the camera eye
                // sits on its target, and the matrices stay identity.
                if (cw.Normalize() < double.Epsilon)
                    return;  // perform normalization and check it
                var cu = new Vector3(camera.Up);
                // A zero up vector or one parallel to the look direction leaves the frame
                // undefined, so the identity matrices are kept.
                if (cu.Normalize() < double.Epsilon)
                    return;  // as above
                // Re-deriving up from look and side vectors makes the frame orthonormal even when
                // camera.Up is not perpendicular to the look direction.
                var cv = Vector3.CrossProduct(cu, cw);
                if (cv.Normalize() < double.Epsilon)
                    return;  // as above
                cu = Vector3.CrossProduct(cw, cv);
                if (cu.Normalize() < double.Epsilon)
                    return;  // as above

                // Build the view matrix
                var wpi = wp.Inverted();
                wc2Vrc[0, 0] = cv.x;
                wc2Vrc[0, 1] = cu.x;
                wc2Vrc[0, 2] = cw.x;
                wc2Vrc[0, 3] = 0.0d;
                wc2Vrc[1, 0] = cv.y;
                wc2Vrc[1, 1] = cu.y;
                wc2Vrc[1, 2] = cw.y;
                wc2Vrc[1, 3] = 0.0d;
                wc2Vrc[2, 0] = cv.z;
                wc2Vrc[2, 1] = cu.z;
                wc2Vrc[2, 2] = cw.z;
                wc2Vrc[2, 3] = 0.0d;
                // The bottom row holds the translation: the negated eye position projected onto
                // each camera axis, so the eye maps to the origin.
                wc2Vrc[3, 0] = Vector3.DotProduct(cv, wpi);
                wc2Vrc[3, 1] = Vector3.DotProduct(cu, wpi);
                wc2Vrc[3, 2] = Vector3.DotProduct(cw, wpi);
                wc2Vrc[3, 3] = 1.0d;
            }

            // Calculate the values to use for zNear and zFar
            nearPlane = 0.05d;
            farPlane = 100.0d;
            if (scene.WorldBounds is object)
            {
                double sr = scene.WorldBounds.SphereRadius;
                if (sr > 0.0d)
                {
                    Vector3 sc = scene.WorldBounds.SphereCenter;
                    // Depth range follows the scene sphere; for example eye 10 from center, radius
                    // 2 and target 1 from center give sr 3, far 22 and near 7.
                    var t = sc - wp;
                    var ot = sc - wt;
                    double eyeRadius = t.Length;
                    sr += ot.Length;
                    farPlane = eyeRadius + sr * 4.0d;
                    nearPlane = eyeRadius - sr;
                    // When the eye is inside the enlarged sphere the near plane would be zero or
                    // negative, so a small positive fraction of sr is used instead.
                    if (eyeRadius < sr)
                        nearPlane = sr / 50.0d;
                }
            }

            // Construct the projection matrix
            if (camera.Ortho == true)
            {
                double fov = camera.FieldOfView;
                // Ortho extent is derived from the perspective field of view and the near
                // distance, so the ortho view size tracks the zoom distance.
                double dot = 21.6333d / Math.Tan(fov);
                double w = 24.0d * nearPlane / (2.0d * dot);
                double width = w * ((double)viewWidth / viewHeight);
                double xmin = -width;
                double ymin = -w;
                double zFar = farPlane;
                double zNear = nearPlane;

                // Build projection matrix
                vrc2Npc[0, 0] = 2.0d / (width - xmin);
                vrc2Npc[1, 1] = 2.0d / (w - ymin);
                vrc2Npc[2, 2] = -2.0d / (zFar - zNear);
                vrc2Npc[3, 0] = -(width + xmin) / (width - xmin);
                vrc2Npc[3, 1] = -(w + ymin) / (w - ymin);
                vrc2Npc[3, 2] = -(zFar + zNear) / (zFar - zNear);
            }
            else
            {
                double fov = camera.FieldOfView;
                // Division by viewHeight assumes Resize has been called; before that width and
                // height are zero and the aspect is NaN.
                double aspect = (double)viewWidth / viewHeight;
                double zFar = farPlane;
                double zNear = nearPlane;
                var deltaZ = zFar - zNear;
                double sine = Math.Sin(fov / 2.0d);
                // Cotangent of half the field of view; a field of view of zero makes sine zero and
                // the matrix infinite.
                double cotangent = Math.Cos(fov / 2.0d) / sine;

                // Build projection matrix
                vrc2Npc[0, 0] = cotangent / aspect;
                vrc2Npc[1, 1] = cotangent;
                vrc2Npc[2, 2] = -(zFar + zNear) / deltaZ;
                // This term copies negated view depth into w, giving the perspective divide; slot
                // [3,3] is zeroed below for the same reason.
                vrc2Npc[2, 3] = -1.0d;
                vrc2Npc[3, 2] = -2.0d * zNear * zFar / deltaZ;
                vrc2Npc[3, 3] = 0.0d;
            }

            // Multiply the view transform and the projection transform to get a combined 'view transform' - 
            // the one that takes world coords to NPC, which is what we want.
            {
                var aWc2Vrc = wc2Vrc.AsArray;
                var aVrc2Npc = vrc2Npc.AsArray;
                var aView = new double[16];
                // Row-vector convention: each output element is row i of the view matrix times
                // column j of the projection, so aView maps world coordinates straight to clip
                // space.
                aView[0] = aWc2Vrc[0] * aVrc2Npc[0] + aWc2Vrc[1] * aVrc2Npc[4] + aWc2Vrc[2] * aVrc2Npc[8] + aWc2Vrc[3] * aVrc2Npc[12];
                aView[1] = aWc2Vrc[0] * aVrc2Npc[1] + aWc2Vrc[1] * aVrc2Npc[5] + aWc2Vrc[2] * aVrc2Npc[9] + aWc2Vrc[3] * aVrc2Npc[13];
                aView[2] = aWc2Vrc[0] * aVrc2Npc[2] + aWc2Vrc[1] * aVrc2Npc[6] + aWc2Vrc[2] * aVrc2Npc[10] + aWc2Vrc[3] * aVrc2Npc[14];
                aView[3] = aWc2Vrc[0] * aVrc2Npc[3] + aWc2Vrc[1] * aVrc2Npc[7] + aWc2Vrc[2] * aVrc2Npc[11] + aWc2Vrc[3] * aVrc2Npc[15];
                aView[4] = aWc2Vrc[4] * aVrc2Npc[0] + aWc2Vrc[5] * aVrc2Npc[4] + aWc2Vrc[6] * aVrc2Npc[8] + aWc2Vrc[7] * aVrc2Npc[12];
                aView[5] = aWc2Vrc[4] * aVrc2Npc[1] + aWc2Vrc[5] * aVrc2Npc[5] + aWc2Vrc[6] * aVrc2Npc[9] + aWc2Vrc[7] * aVrc2Npc[13];
                aView[6] = aWc2Vrc[4] * aVrc2Npc[2] + aWc2Vrc[5] * aVrc2Npc[6] + aWc2Vrc[6] * aVrc2Npc[10] + aWc2Vrc[7] * aVrc2Npc[14];
                aView[7] = aWc2Vrc[4] * aVrc2Npc[3] + aWc2Vrc[5] * aVrc2Npc[7] + aWc2Vrc[6] * aVrc2Npc[11] + aWc2Vrc[7] * aVrc2Npc[15];
                aView[8] = aWc2Vrc[8] * aVrc2Npc[0] + aWc2Vrc[9] * aVrc2Npc[4] + aWc2Vrc[10] * aVrc2Npc[8] + aWc2Vrc[11] * aVrc2Npc[12];
                aView[9] = aWc2Vrc[8] * aVrc2Npc[1] + aWc2Vrc[9] * aVrc2Npc[5] + aWc2Vrc[10] * aVrc2Npc[9] + aWc2Vrc[11] * aVrc2Npc[13];
                aView[10] = aWc2Vrc[8] * aVrc2Npc[2] + aWc2Vrc[9] * aVrc2Npc[6] + aWc2Vrc[10] * aVrc2Npc[10] + aWc2Vrc[11] * aVrc2Npc[14];
                aView[11] = aWc2Vrc[8] * aVrc2Npc[3] + aWc2Vrc[9] * aVrc2Npc[7] + aWc2Vrc[10] * aVrc2Npc[11] + aWc2Vrc[11] * aVrc2Npc[15];
                aView[12] = aWc2Vrc[12] * aVrc2Npc[0] + aWc2Vrc[13] * aVrc2Npc[4] + aWc2Vrc[14] * aVrc2Npc[8] + aWc2Vrc[15] * aVrc2Npc[12];
                aView[13] = aWc2Vrc[12] * aVrc2Npc[1] + aWc2Vrc[13] * aVrc2Npc[5] + aWc2Vrc[14] * aVrc2Npc[9] + aWc2Vrc[15] * aVrc2Npc[13];
                aView[14] = aWc2Vrc[12] * aVrc2Npc[2] + aWc2Vrc[13] * aVrc2Npc[6] + aWc2Vrc[14] * aVrc2Npc[10] + aWc2Vrc[15] * aVrc2Npc[14];
                aView[15] = aWc2Vrc[12] * aVrc2Npc[3] + aWc2Vrc[13] * aVrc2Npc[7] + aWc2Vrc[14] * aVrc2Npc[11] + aWc2Vrc[15] * aVrc2Npc[15];

                // use the view matrix to update the view frustum culling planes
                if (frustumPlanes is null)
                {
                    frustumPlanes = new Plane[6]; // left, right, bottom, top, front, back
                    for (int i = 0, loopTo = frustumPlanes.Length - 1; i <= loopTo; i++)
                        frustumPlanes[i] = new Plane();
                }

                // Each plane is the fourth column of the combined matrix plus or minus another
                // column; the signs pick which side of the clip cube the plane bounds.
                frustumPlanes[0].A = aView[3] - aView[0];
                frustumPlanes[0].B = aView[7] - aView[4];
                frustumPlanes[0].C = aView[11] - aView[8];
                frustumPlanes[0].D = aView[15] - aView[12];
                // Normalizing makes A*x+B*y+C*z+D a true signed distance, which CullMe compares
                // against a bounding sphere radius.
                frustumPlanes[0].Normalize();

                frustumPlanes[1].A = aView[3] + aView[0];
                frustumPlanes[1].B = aView[7] + aView[4];
                frustumPlanes[1].C = aView[11] + aView[8];
                frustumPlanes[1].D = aView[15] + aView[12];
                frustumPlanes[1].Normalize();

                frustumPlanes[2].A = aView[3] + aView[1];
                frustumPlanes[2].B = aView[7] + aView[5];
                frustumPlanes[2].C = aView[11] + aView[9];
                frustumPlanes[2].D = aView[15] + aView[13];
                frustumPlanes[2].Normalize();

                frustumPlanes[3].A = aView[3] - aView[1];
                frustumPlanes[3].B = aView[7] - aView[5];
                frustumPlanes[3].C = aView[11] - aView[9];
                frustumPlanes[3].D = aView[15] - aView[13];
                frustumPlanes[3].Normalize();

                frustumPlanes[4].A = aView[3] - aView[2];
                frustumPlanes[4].B = aView[7] - aView[6];
                frustumPlanes[4].C = aView[11] - aView[10];
                frustumPlanes[4].D = aView[15] - aView[14];
                frustumPlanes[4].Normalize();

                frustumPlanes[5].A = aView[3] + aView[2];
                frustumPlanes[5].B = aView[7] + aView[6];
                frustumPlanes[5].C = aView[11] + aView[10];
                frustumPlanes[5].D = aView[15] + aView[14];
                frustumPlanes[5].Normalize();
            }
        }

        // Render a scene graph using a given camera. Default implementation only updates the transformation matrices
        public virtual void Render(ISceneGraph theScene, ICameraNode theCamera)
        {

            // set up projection and view transformation matrices
            UpdateMatrices(theScene, theCamera);
        }

        // Render a scene graph using a given camera to an off-screen buffer that will then be loaded into an image
        // and returned. This image can be of a different resolution than the actual renderer window. Default implementation does nothing
        public virtual Bitmap RenderToImage(ISceneGraph theScene, ICameraNode theCamera, int imageWidth, int imageHeight)
        {
            return null;
        }

        // Set the current transformation ("Save" state)
        public virtual void PushTransform()  // default implementation does nothing
        {
        }

        // Set the current transformation to a new one
        public virtual void SetTransform(Transform3D trans)  // default implementation does nothing
        {
        }

        // Set the current transformation back to the last ("Restore" state)
        public virtual void PopTransform()  // default implementation does nothing
        {
        }

        // Confirm that all display list information for the current model is up to date. 
        public virtual void RenderMe(ISceneNode node) // default implementation does nothing
        {
        }

        // Ask the renderer to perform simple culling of scene objects based on given view frustrum information.
        public virtual bool CullMe(ISceneNode node)  // default implementation
        {
            // Lights, nodes with 3D lines and nodes with snap points are never culled, so those
            // are always offered for drawing and picking.
            if (node is ILightNode || node.HasLines3D || node.HasSnapPoints)
                return false;
            // Requires UpdateMatrices to have run once with a valid scene and camera, otherwise
            // frustumPlanes is still null here.
            var center = node.WorldBounds.SphereCenter;
            double radius = node.WorldBounds.SphereRadius;
            for (int i = 0; i < 6; i++)
            {
                // A sphere is culled only when its center lies at least one radius behind some
                // plane; touching or straddling spheres stay visible.
                if (frustumPlanes[i].A * center.x + frustumPlanes[i].B * center.y + frustumPlanes[i].C * center.z + frustumPlanes[i].D <= -radius)
                {
                    return true;
                }
            }

            return false;
        }

        // Notify the renderer that a texture has been deleted
        public virtual void TextureDeleted(ITexture theTexture) // default implementation does nothing
        {
        }

        public virtual void TextureChanged(ITexture theTexture) // default implementation does nothing
        {
        }

        // Causes the camera to be adjusted to see everything in the scene graph
        public virtual void ShowAll(ISceneGraph theScene, ICameraNode theCamera)
        {
            if (theCamera is null || theScene is null)
                return;

            double sphereRadius = theScene.WorldBounds.SphereRadius;
            var sphereCenter = theScene.WorldBounds.SphereCenter;
            if (sphereRadius > 1e-8d)
            {
                theCamera.Target = sphereCenter;

                // The aspect is folded to at least 1 so the wider axis sets the distance; for
                // example 800 by 400 with radius 5 gives 2 * 10 = 20 above the center.
                double tt = (double)viewWidth / viewHeight;
                if (tt < 1.0d)
                    tt = 1.0d / tt;
                tt = tt * Math.Sqrt(sphereRadius * sphereRadius * 4.0d);
                var pp = new Vector3(sphereCenter.x, sphereCenter.y + tt, sphereCenter.z);
                theCamera.Position = pp;
                // After placing the eye above the center, the camera is turned to fixed angles 310
                // and -30.
                theCamera.SetPhiPsi(310.0d, -30.0d);
            }
        }

        // Ask the renderer for a projection ray at the given pixel in the view window
        public virtual Ray GetRay(double x, double y, ICameraNode theCamera)
        {
            var r = new Ray();
            if (theCamera is null)
            {
                throw new BaseArgumentNullException("theCamera");
            }
            if (theCamera.Ortho == true)
            {
                var wDir = new Vector3(theCamera.Direction);
                var wUp = new Vector3(theCamera.Up);
                var wSide = Vector3.CrossProduct(wUp, wDir);
                wSide.Normalize();
                wUp = Vector3.CrossProduct(wSide, wDir);

                double dx_pix = 2.0d / viewWidth; // scale factor for pixel unit to window space
                double dy_pix = 2.0d / viewHeight; // same in y

                // collect information on frustrum position and orientation
                double fov = theCamera.FieldOfView;
                // viewWidth * viewWidth is computed in int before the cast, so very large sizes
                // would overflow before the square root.
                double d2 = Math.Sqrt((double)(viewWidth * viewWidth + viewHeight * viewHeight)) / (2.0d * Math.Tan(fov));
                double extent = viewHeight * nearPlane / (2.0d * d2);
                double extent_x = extent * ((double)viewWidth / viewHeight);
                wSide = wSide * extent_x;

                wUp *= extent;

                // form vectors along screen edges that are equivalent to ray across screen directly from the plane frustrum info
                r.direction.CopyValuesFrom(wDir);
                r.direction.Invert();
                r.origin.CopyValuesFrom(theCamera.Position);
                // Ortho rays all share the view direction and differ only in origin, shifted
                // across the screen by the pixel position.
                r.origin -= (wSide * (x * dx_pix - 1.0d));
                // Screen y grows downward while view space grows upward, so the pixel row is
                // flipped with viewHeight - y - 1 before mapping to -1..1.
                r.origin -= (wUp * ((viewHeight - y - 1) * dy_pix - 1.0d));
                // Unbounded length; callers that pick shorten it to the scene extent before
                // casting.
                r.length = double.MaxValue;
            }
            else
            {
                var wDir = new Vector3(theCamera.Direction);
                var wUp = new Vector3(theCamera.Up);
                var wSide = Vector3.CrossProduct(wUp, wDir);
                wSide.Normalize();
                wUp = Vector3.CrossProduct(wSide, wDir);

                double dx_pix = 2.0d / viewWidth; // scale factor for pixel unit to window space
                double dy_pix = 2.0d / viewHeight; // same in y

                // collect information on frustrum position and orientation
                double fov = theCamera.FieldOfView / 2.0d;
                double aspect = (double)viewHeight / viewWidth;
                double sine = Math.Sin(fov);
                double tangent = sine / Math.Cos(fov);
                double slope_y = tangent / aspect;

                wSide *= slope_y;
                wUp *= tangent;

                // form vectors along screen edges that are equivalent to ray across screen directly from the plane frustrum info
                r.origin.CopyValuesFrom(theCamera.Position);
                r.direction.CopyValuesFrom(wDir);
                // Perspective rays share the camera origin and tilt their direction by the pixel
                // offset scaled with the half-angle tangent.
                r.direction -= (wSide * (x * dx_pix - 1.0d));
                r.direction -= (wUp * ((viewHeight - y - 1) * dy_pix - 1.0d));
                r.direction.Normalize();
                r.length = double.MaxValue;
            }

            return r;
        }

        // Pick the 3D object most towards the viewer in the scene graph at the given pixel coordinate
        public virtual bool PickObject(double x, double y, ISceneGraph theScene, ICameraNode theCamera, ref ISceneNode node, Vector3 pos, SnapFlags snapsOn, double pickRadius)
        {
            return PickObject(x, y, default, theScene, theCamera, ref node, pos, snapsOn, pickRadius);
        }

        // Pick the 3D object most towards the viewer in the scene graph at the given pixel coordinate
        // ignoring any objects in the given list
        public virtual bool PickObject(double x, double y, ISceneNode ignoreNode, ISceneGraph theScene, ICameraNode theCamera, ref ISceneNode node, Vector3 pos, SnapFlags snapsOn, double pickRadius)
        {
            var r = GetRay(x, y, theCamera);
            // Ray length is cut to eye-to-center distance plus the scene diameter, enough to cross
            // the whole scene from the eye.
            r.length = r.origin.GetDistanceTo(theScene.WorldBounds.SphereCenter) + theScene.WorldBounds.SphereRadius * 2.0d;
            var pixelPos = new Vector2(x, y);
            return PickObject(pixelPos, r, ignoreNode, theScene, theCamera, ref node, pos, snapsOn, pickRadius);
        }

        // Pick the 3D object most towards the viewer in the scene graph at the given pixel coordinate
        public virtual bool PickObject(Vector2 pixelPos, Ray r, ISceneNode ignoreNode, ISceneGraph theScene, ICameraNode theCamera, ref ISceneNode node, Vector3 pos, SnapFlags snapsOn, double pickRadius)
        {
            // Nothing is requested, so node is left untouched; every other path clears it first.
            if (snapsOn == SnapFlags.SnapOnNothing)
                return false;
            node = null;
            int faceHit = -1;

            // go looking for lines first
            // first look through measures
            if ((snapsOn & SnapFlags.SnapOnLines) == SnapFlags.SnapOnLines)
            {
                foreach (var m in theScene.Measures)
                {
                    if (m.Node1 is object && m.Node2 is object && m.Node1 != ignoreNode && m.Node2 != ignoreNode)
                    {
                        var w1 = m.Position1.Transformed(m.Node1.WorldTransform.Matrix);
                        var w2 = m.Position2.Transformed(m.Node2.WorldTransform.Matrix);
                        var isectionPoint1 = new Vector3();
                        var isectionPoint2 = new Vector3();
                        // A positive result means the ray passes near the segment; the two points
                        // are the closest points on ray and line.
                        double dist = r.IntersectsLine(w1, w2, false, isectionPoint1, isectionPoint2);
                        if (dist > 0.0d)
                        {
                            // find pixel radius
                            var dc1 = WCtoDC(isectionPoint1);
                            var dc2 = WCtoDC(isectionPoint2);
                            // Ray-line closeness is judged in screen pixels, so the tolerance does
                            // not change with zoom.
                            dist = dc1.GetDistanceTo(dc2);
                            if (dist <= pickRadius)
                            {
                                // Narrowing pickRadius makes each later candidate need to be
                                // closer on screen than the best so far.
                                pickRadius = dist;
                                if (pos != (object)null)
                                    pos.CopyValuesFrom(isectionPoint1);
                                node = m.Node1;
                                // Shortening the ray lets the face test that follows ignore
                                // geometry behind the picked line.
                                r.length = r.origin.GetDistanceTo(isectionPoint1);
                            }
                        } // timeToIntersect > 0.0d
                    } // measure has nodes
                } // foreach (IMeasurement3D m in theScene.Measures)

                // now look through 'free' 3D lines
                foreach (var l in theScene.Lines3D)
                {
                    if (l.ParentNode != ignoreNode)
                    {
                        var w1 = l.Line.p1;
                        var w2 = l.Line.p2;
                        var isectionPoint1 = new Vector3();
                        var isectionPoint2 = new Vector3();
                        double dist = r.IntersectsLine(w1, w2, l.Endless, isectionPoint1, isectionPoint2);
                        if (dist > 0.0d)
                        {
                            // find pixel radius
                            var dc1 = WCtoDC(isectionPoint1);
                            var dc2 = WCtoDC(isectionPoint2);
                            dist = dc1.GetDistanceTo(dc2);
                            if (dist <= pickRadius)
                            {
                                pickRadius = dist;
                                if (pos != (object)null)
                                    pos.CopyValuesFrom(isectionPoint1);
                                node = l.ParentNode;
                                r.length = r.origin.GetDistanceTo(isectionPoint1);
                            }
                        } // timeToIntersect > 0.0d
                    } // not the ignored node
                } // for l in theScene.Lines3D

                // did we assorb our SnapFlags job?
                if (snapsOn == SnapFlags.SnapOnLines)
                    return node is object;
            } // SnapOnLines

            // if this is requested, we go looking for faces next
            if ((snapsOn & SnapFlags.SnapOnFaces) == SnapFlags.SnapOnFaces || (snapsOn & SnapFlags.SnapOnPoints) == SnapFlags.SnapOnPoints || (snapsOn & SnapFlags.SnapOnEdges) == SnapFlags.SnapOnEdges)
            {
                ISceneNode nodeHit = null;
                var pointHit = new Vector3();
                // A hit is used only when it reports a valid triangle index, which the vertex
                // lookups below depend on.
                if (theScene.GetRayIntersection(r, ignoreNode, ref nodeHit, pointHit, (Vector3)null, (Vector2)null, out faceHit) == true && faceHit >= 0)
                {
                    if (snapsOn == SnapFlags.SnapOnFaces)
                    {
                        // With faces as the only flag, pos must be non-null here, unlike the line
                        // branches that check it.
                        pos.CopyValuesFrom(pointHit);
                        node = nodeHit;
                        return true;
                    }

                    // found a triangle, get its vertices in 3D and in 2D (viewport coords) space
                    int h1 = 0, h2 = 0, h3 = 0;
                    var p1 = new Vector3();
                    var p2 = new Vector3();
                    var p3 = new Vector3();
                    nodeHit.DisplayList.GetFace(faceHit, ref h1, ref h2, ref h3);
                    nodeHit.DisplayList.GetVertex(h1, p1);
                    nodeHit.DisplayList.GetVertex(h2, p2);
                    nodeHit.DisplayList.GetVertex(h3, p3);
                    p1.Transform(nodeHit.WorldTransform.Matrix);
                    p2.Transform(nodeHit.WorldTransform.Matrix);
                    p3.Transform(nodeHit.WorldTransform.Matrix);
                    var vp1 = WCtoDC(p1);
                    var vp2 = WCtoDC(p2);
                    var vp3 = WCtoDC(p3);

                    // look for nearest vertex
                    if ((snapsOn & SnapFlags.SnapOnPoints) == SnapFlags.SnapOnPoints)
                    {
                        double ok1 = Math.Sqrt((vp1.x - pixelPos.x) * (vp1.x - pixelPos.x) + (vp1.y - pixelPos.y) * (vp1.y - pixelPos.y));
                        double ok2 = Math.Sqrt((vp2.x - pixelPos.x) * (vp2.x - pixelPos.x) + (vp2.y - pixelPos.y) * (vp2.y - pixelPos.y));
                        double ok3 = Math.Sqrt((vp3.x - pixelPos.x) * (vp3.x - pixelPos.x) + (vp3.y - pixelPos.y) * (vp3.y - pixelPos.y));
                        // Only the vertex nearest on screen is tried against the radius; ties fall
                        // through to the later vertices.
                        if (ok1 < ok2 && ok1 < ok3)
                        {
                            if (ok1 < pickRadius)
                            {
                                pickRadius = ok1;
                                pos.CopyValuesFrom(p1);
                                node = nodeHit;
                            }
                        }
                        else if (ok2 < ok3)
                        {
                            if (ok2 < pickRadius)
                            {
                                pickRadius = ok2;
                                pos.CopyValuesFrom(p2);
                                node = nodeHit;
                            }
                        }
                        else if (ok3 < pickRadius)
                        {
                            pickRadius = ok3;
                            pos.CopyValuesFrom(p3);
                            node = nodeHit;
                        }
                    }

                    // look if a nearest edge
                    if ((snapsOn & SnapFlags.SnapOnEdges) == SnapFlags.SnapOnEdges)
                    {
                        // Edge candidates are the feet of perpendiculars from the hit point to
                        // each triangle side, measured in pixels from the cursor.
                        var v1 = Line3.PerpendicularPoint(p1, p2, pointHit);
                        var v2 = Line3.PerpendicularPoint(p2, p3, pointHit);
                        var v3 = Line3.PerpendicularPoint(p3, p1, pointHit);
                        vp1 = WCtoDC(v1);
                        vp2 = WCtoDC(v2);
                        vp3 = WCtoDC(v3);
                        double d1 = Math.Sqrt((vp1.x - pixelPos.x) * (vp1.x - pixelPos.x) + (vp1.y - pixelPos.y) * (vp1.y - pixelPos.y));
                        double d2 = Math.Sqrt((vp2.x - pixelPos.x) * (vp2.x - pixelPos.x) + (vp2.y - pixelPos.y) * (vp2.y - pixelPos.y));
                        double d3 = Math.Sqrt((vp3.x - pixelPos.x) * (vp3.x - pixelPos.x) + (vp3.y - pixelPos.y) * (vp3.y - pixelPos.y));
                        if (d1 < d2 && d1 < d3)
                        {
                            if (d1 < pickRadius)
                            {
                                pickRadius = d1;
                                pos.CopyValuesFrom(v1);
                                node = nodeHit;
                            }
                        }
                        else if (d2 < d3)
                        {
                            if (d2 < pickRadius)
                            {
                                pickRadius = d2;
                                pos.CopyValuesFrom(v2);
                                node = nodeHit;
                            }
                        }
                        else if (d3 < pickRadius)
                        {
                            pickRadius = d3;
                            pos.CopyValuesFrom(v3);
                            node = nodeHit;
                        }
                    }

                    // use face? OK
                    if ((snapsOn & SnapFlags.SnapOnFaces) == SnapFlags.SnapOnFaces && node is null)
                    {
                        pickRadius = 0.0d;
                        pos.CopyValuesFrom(pointHit);
                        node = nodeHit;
                    }
                } // triangle found
            } // intersect with faces or nodes

            return node is object;
        }

        // Pick the snapped 3D object most towards the viewer in the scene graph at the given pixel coordinate
        public virtual bool SnapCursor(double x, double y, ISceneGraph theScene, ICameraNode theCamera, ISceneNode ignoreNode, SnapFlags snapsOn, double pickRadius, out SnapResult result)
        {
            // Wraps a single ignored node in a list so both overloads share the same ray cast.
            ISceneNodeList ignoreList = null;
            if (ignoreNode is object)
                ignoreList = new SceneNodeList(1)
                {
                    ignoreNode
                };
            return SnapCursor(x, y, theScene, theCamera, ignoreList, snapsOn, pickRadius, out result);
        }

        // Pick the snapped 3D object most towards the viewer in the scene graph at the given pixel coordinate
        // ignoring any objects in the given list
        public virtual bool SnapCursor(double x, double y, ISceneGraph theScene, ICameraNode theCamera, ISceneNodeList ignoreNodes, SnapFlags snapsOn, double pickRadius, out SnapResult result)
        {
            // clear the result
            result.hit = false;
            result.FaceHit = -1;
            result.LineHit = null;
            result.NodeHit = null;
            result.PointHit = new Vector3();
            result.PlaneHit = null;
            result.SnappedOn = SnapFlags.SnapOnNothing;
            if (snapsOn == SnapFlags.SnapOnNothing)
                return false;

            // cast the ray from the camera
            var r = GetRay(x, y, theCamera);
            r.length = r.origin.GetDistanceTo(theScene.WorldBounds.SphereCenter) + theScene.WorldBounds.SphereRadius * 2.0d;

            // perform the pick
            result.hit = theScene.GetRayIntersection(r, ignoreNodes, ref result.NodeHit, result.PointHit, (Vector3)null, (Vector2)null, out result.FaceHit);

            // if looking for faces onlle, return now
            if (snapsOn == SnapFlags.SnapOnFaces)
            {
                if (result.hit)
                {
                    result.SnappedOn = SnapFlags.SnapOnFaces;

                    // found a triangle, get its vertices in 3D and in 2D (viewport coords) space
                    int t1 = 0, t2 = 0, t3 = 0;
                    var fp1 = new Vector3();
                    var fp2 = new Vector3();
                    var fp3 = new Vector3();
                    result.NodeHit.DisplayList.GetFace(result.FaceHit, ref t1, ref t2, ref t3);
                    result.NodeHit.DisplayList.GetVertex(t1, fp1);
                    result.NodeHit.DisplayList.GetVertex(t2, fp2);
                    result.NodeHit.DisplayList.GetVertex(t3, fp3);
                    fp1.Transform(result.NodeHit.WorldTransform.Matrix);
                    fp2.Transform(result.NodeHit.WorldTransform.Matrix);
                    fp3.Transform(result.NodeHit.WorldTransform.Matrix);
                    result.PlaneHit = new Plane(fp1, fp2, fp3);
                }

                return result.hit;
            }

            // not looking for faces but at least we got a hit
            if ((snapsOn & SnapFlags.SnapOnFaces) != SnapFlags.SnapOnFaces)
                result.hit = false;

            // now look for lines
            if ((snapsOn & SnapFlags.SnapOnLines) == SnapFlags.SnapOnLines)
            {
                // first look through measures
                foreach (var m in theScene.Measures)
                {
                    if (m.Node1 is object && m.Node2 is object)
                    {
                        if (ignoreNodes is null || ignoreNodes.IndexOf(m.Node1) < 0 && ignoreNodes.IndexOf(m.Node2) < 0)
                        {
                            // transform line
                            var w1 = m.Position1.Transformed(m.Node1.WorldTransform.Matrix);
                            var w2 = m.Position2.Transformed(m.Node2.WorldTransform.Matrix);
                            var isectionPoint1 = new Vector3();
                            var isectionPoint2 = new Vector3();
                            if (r.IntersectsLine(w1, w2, false, isectionPoint1, isectionPoint2) > 0.0d)
                            {
                                var dist = isectionPoint1.GetDistanceTo(r.origin);
                                // Only lines nearer than the current ray end count; taking a line
                                // shortens the ray so farther ones lose.
                                if (dist < r.length)
                                {
                                    // got a line hit. select the nearest point to the cursor
                                    var v1 = WCtoDC(w1);
                                    var v2 = WCtoDC(w2);
                                    var iv1 = WCtoDC(isectionPoint1);
                                    var iv2 = WCtoDC(isectionPoint2);
                                    // An endpoint within the radius takes priority over the
                                    // crossing point, so the result snaps onto the measure's end.
                                    if (v1.GetDistanceTo(iv2) <= pickRadius)
                                    {
                                        r.length = dist;
                                        result.FaceHit = -1;
                                        result.PointHit = w1;
                                        result.NodeHit = m.Node1;
                                        result.LineHit = null;
                                        pickRadius = v1.GetDistanceTo(iv2);
                                        result.SnappedOn = SnapFlags.SnapOnPoints;
                                        result.hit = true;
                                    }
                                    else if (v2.GetDistanceTo(iv2) <= pickRadius)
                                    {
                                        r.length = dist;
                                        result.FaceHit = -1;
                                        result.PointHit = w2;
                                        result.NodeHit = m.Node2;
                                        result.LineHit = null;
                                        pickRadius = v2.GetDistanceTo(iv2);
                                        result.SnappedOn = SnapFlags.SnapOnPoints;
                                        result.hit = true;
                                    }
                                    else if (iv1.GetDistanceTo(iv2) <= pickRadius)
                                    {
                                        r.length = dist;
                                        result.FaceHit = -1;
                                        result.PointHit = isectionPoint1;
                                        result.NodeHit = m.Node1;
                                        result.LineHit = new Line3(w1, w2);
                                        pickRadius = iv1.GetDistanceTo(iv2);
                                        result.SnappedOn = SnapFlags.SnapOnLines;
                                        result.hit = true;
                                    }
                                }
                            }
                        }
                    }
                }

                // now look through 'free' 3D lines
                foreach (var l in theScene.Lines3D)
                {
                    if (ignoreNodes is null || ignoreNodes.IndexOf(l.ParentNode) < 0)
                    {
                        // transform line
                        var w1 = l.Line.p1;
                        var w2 = l.Line.p2;
                        var isectionPoint1 = new Vector3();
                        var isectionPoint2 = new Vector3();
                        if (r.IntersectsLine(w1, w2, l.Endless, isectionPoint1, isectionPoint2) > 0.0d)
                        {
                            var dist = isectionPoint1.GetDistanceTo(r.origin);
                            if (dist < r.length)
                            {
                                // got a line hit. select the nearest point to the cursor
                                var iv1 = WCtoDC(isectionPoint1);
                                var iv2 = WCtoDC(isectionPoint2);
                                if (iv1.GetDistanceTo(iv2) <= pickRadius)
                                {
                                    r.length = dist;
                                    result.FaceHit = -1;
                                    result.PointHit = isectionPoint1;
                                    result.NodeHit = l.ParentNode;
                                    result.LineHit = new Line3(w1, w2);
                                    pickRadius = iv1.GetDistanceTo(iv2);
                                    result.SnappedOn = SnapFlags.SnapOnLines;
                                    result.hit = true;
                                }
                            }
                        }
                    }
                }
            }

            // nothing to look more for?
            if (result.NodeHit is null || result.FaceHit < 0)
                return result.hit;

            // look on the triangle first and get its vertices in 3D and in 2D (viewport coords) space
            int h1 = 0, h2 = 0, h3 = 0;
            var p1 = new Vector3();
            var p2 = new Vector3();
            var p3 = new Vector3();
            result.NodeHit.DisplayList.GetFace(result.FaceHit, ref h1, ref h2, ref h3);
            result.NodeHit.DisplayList.GetVertex(h1, p1);
            result.NodeHit.DisplayList.GetVertex(h2, p2);
            result.NodeHit.DisplayList.GetVertex(h3, p3);
            p1.Transform(result.NodeHit.WorldTransform.Matrix);
            p2.Transform(result.NodeHit.WorldTransform.Matrix);
            p3.Transform(result.NodeHit.WorldTransform.Matrix);
            var vp1 = WCtoDC(p1);
            var vp2 = WCtoDC(p2);
            var vp3 = WCtoDC(p3);
            result.PlaneHit = new Plane(p1, p2, p3);

            // check the "border bit" in the graph for point and line snapping ... much faster than 3D calculations
            result.NodeHit.GetFaceBorderInfo(result.FaceHit, out bool border1, out bool border2, out bool border3);
            if ((snapsOn & SnapFlags.SnapOnPoints) == SnapFlags.SnapOnPoints)
            {
                // look for nearest vertex
                if (border1 | border3)
                {
                    double ok1 = Math.Sqrt((vp1.x - x) * (vp1.x - x) + (vp1.y - y) * (vp1.y - y));
                    if (ok1 < pickRadius)
                    {
                        pickRadius = ok1;
                        result.PointHit = p1;
                        result.SnappedOn = SnapFlags.SnapOnPoints;
                        result.hit = true;
                    }
                }

                if (border1 | border2)
                {
                    double ok2 = Math.Sqrt((vp2.x - x) * (vp2.x - x) + (vp2.y - y) * (vp2.y - y));
                    if (ok2 < pickRadius)
                    {
                        pickRadius = ok2;
                        result.PointHit = p2;
                        result.SnappedOn = SnapFlags.SnapOnPoints;
                        result.hit = true;
                    }
                }

                if (border2 | border3)
                {
                    double ok3 = Math.Sqrt((vp3.x - x) * (vp3.x - x) + (vp3.y - y) * (vp3.y - y));
                    if (ok3 < pickRadius)
                    {
                        pickRadius = ok3;
                        result.PointHit = p3;
                        result.SnappedOn = SnapFlags.SnapOnPoints;
                        result.hit = true;
                    }
                }
            }

            // look for nearest edge
            if ((snapsOn & SnapFlags.SnapOnEdges) == SnapFlags.SnapOnEdges && result.SnappedOn != SnapFlags.SnapOnPoints)
            {
                if (border1)
                {
                    // Projects the current hit onto the edge, so the snapped point is the closest
                    // edge point to where the ray landed.
                    var t = Line3.PerpendicularPoint(p1, p2, result.PointHit);
                    var v = WCtoDC(t);
                    double tt = Math.Sqrt((v.x - x) * (v.x - x) + (v.y - y) * (v.y - y));
                    if (tt < pickRadius)
                    {
                        pickRadius = tt;
                        result.LineHit = new Line3(p1, p2);
                        result.PointHit = t;
                        result.SnappedOn = SnapFlags.SnapOnEdges;
                        result.hit = true;
                    }
                }

                if (border2)
                {
                    var t = Line3.PerpendicularPoint(p2, p3, result.PointHit);
                    var v = WCtoDC(t);
                    double tt = Math.Sqrt((v.x - x) * (v.x - x) + (v.y - y) * (v.y - y));
                    if (tt < pickRadius)
                    {
                        pickRadius = tt;
                        result.LineHit = new Line3(p2, p3);
                        result.PointHit = t;
                        result.SnappedOn = SnapFlags.SnapOnEdges;
                        result.hit = true;
                    }
                }

                if (border3)
                {
                    var t = Line3.PerpendicularPoint(p3, p1, result.PointHit);
                    var v = WCtoDC(t);
                    double tt = Math.Sqrt((v.x - x) * (v.x - x) + (v.y - y) * (v.y - y));
                    if (tt < pickRadius)
                    {
                        pickRadius = tt;
                        result.LineHit = new Line3(p3, p1);
                        result.PointHit = t;
                        result.SnappedOn = SnapFlags.SnapOnEdges;
                        result.hit = true;
                    }
                }
            }

            return result.hit;
        }

        // Heuristically pan the camera, keeping target and position in sync
        // useful to get consistant axis alignment etc
        public virtual void PanBy(int dx, int dy, ISceneGraph theScene, ICameraNode theCamera)
        {
            var wt = theCamera.Target;
            // The target is moved through screen space and back, so a pan of dx,dy pixels moves
            // the scene by that many pixels at the target depth.
            var dc = WCtoDC3(wt);
            dc.x += dx;
            dc.y += dy;
            var delta = DCtoWC3(dc) - wt;
            theCamera.Target = theCamera.Target + delta;
            theCamera.Position = theCamera.Position + delta;
            // Matrices are rebuilt at once because later picking and transforms read them.
            UpdateMatrices(theScene, theCamera);
        }

        // Pan the camera by the difference between two points on the viewport (from and to)
        public virtual void Pan(Point from, Point to, ISceneGraph theScene, ICameraNode theCamera)
        {
            var r1 = GetRay(from.X, from.Y, theCamera);
            var r2 = GetRay(to.X, to.Y, theCamera);
            // Both rays meet the same frustum plane, so the pan is the world distance between the
            // two cursor positions on that plane.
            var t1 = r1.IntersectsPlane(frustumPlanes[5]);
            var t2 = r2.IntersectsPlane(frustumPlanes[5]);
            var pos2 = r2.origin + r2.direction * t2.Distance;
            var pos1 = r1.origin + r1.direction * t1.Distance;
            // from minus to moves the camera opposite the drag, so the scene follows the cursor.
            var delta = pos1 - pos2;
            theCamera.Target += delta;
            theCamera.Position += delta;
            UpdateMatrices(theScene, theCamera);
        }

        // Zoom in or out from the current target by the given factor, but stick to sensible limits
        public virtual void ZoomFactor(double factor, ISceneGraph theScene, ICameraNode theCamera)
        {
            var delta = theCamera.Target - theCamera.Position;
            double dist = delta.Length;
            double radius = theScene.WorldBounds.SphereRadius;
            // An empty scene or a camera sitting on its target gives no usable direction, so the
            // zoom is ignored.
            if (radius > 1.0e-8d && dist > 0.001d)
            {
                delta /= dist;
                dist = dist * factor;
                // The new distance is clamped to 0.0005 to 1000 scene radii; for example radius 2
                // keeps it between 0.001 and 2000.
                if (dist < 0.0005d * radius)
                    dist = 0.0005d * radius;
                else if (dist > 1000.0d * radius)
                    dist = 1000.0d * radius;
                theCamera.Position = theCamera.Target - delta * dist;
                UpdateMatrices(theScene, theCamera);
            }
        }

        // Zoom in to fit the given rectangle in the current view exactly
        public virtual void ZoomRect(Torvolio.CyMath.Geo2D.BBox2 zoomBox, ISceneGraph theScene, ICameraNode theCamera)
        {
            // start with same clip planes for now
            double ry = viewHeight;
            double rx = viewWidth;

            // find new target
            var twoD = zoomBox.GetCenter();
            double dist = theCamera.Position.GetDistanceTo(theCamera.Target);
            var pickRay = GetRay(twoD.x, twoD.y, theCamera);
            // The new target stays at the old eye-to-target distance along the ray through the box
            // center.
            theCamera.Target = pickRay.origin + pickRay.direction * dist;
            UpdateMatrices(theScene, theCamera);

            // find new posn
            double dX = rx - zoomBox.Width;
            double dY = ry - zoomBox.Height;
            double scaleFactor = 1.0d;
            var normal =new Vector3(theCamera.Direction);

            // are we centering verticaly?
            if (dY < dX)
            {
                scaleFactor = zoomBox.Height / ry;
            }
            else
            {
                scaleFactor = zoomBox.Width / rx;
            }

            // Position and target move together along the view direction, so only the distance to
            // the scene changes.
            theCamera.Position += normal * scaleFactor;
            theCamera.Target += normal * scaleFactor;
        }

        // Find the 3D vector required to move the closest members of two scene nodes together. Returns
        // true if the closest points are less than passed snap radius.
        public virtual bool SnapObjects(double SnapRadius, ISceneNodeList SnapSources, ISceneNodeList SnapTargets, Vector3 MoveDir)
        {
            MoveDir.SetValues(0.0d, 0.0d, 0.0d);
            // Empty lists give no move and return false, with MoveDir already zeroed.
            if (SnapSources.Count == 0 || SnapTargets.Count == 0)
                return false;

            // get the snap points from all nodes
            var vs = new Torvolio.CyMath.Collections.Vector3List();
            foreach (var n1 in SnapSources)
                n1.ExtractSnapPoints(vs, true);
            var vt = new Torvolio.CyMath.Collections.Vector3List();
            foreach (var n2 in SnapTargets)
                n2.ExtractSnapPoints(vt, true);

            // look for closest points
            double smallestDist1 = double.MaxValue;
            Vector3 closestPoint1 = null;
            Vector3 closestPoint2 = null;
            foreach (var p1 in vs)
            {
                foreach (var p2 in vt)
                {
                    double dist = p1.GetDistanceTo(p2);
                    if (dist < smallestDist1)
                    {
                        closestPoint1 = p1;
                        closestPoint2 = p2;
                        smallestDist1 = dist;
                    }
                }
            }

            // OK, did we get a snap?
            if (closestPoint1 is null || closestPoint2 is null || smallestDist1 > SnapRadius)
                return false;

            // yes - here's the info
            var moveDir = closestPoint2 - closestPoint1;
            MoveDir.CopyValuesFrom(moveDir);
            return true;
        }

        // Find the 3D vector required to move the closest members of two scene nodes together in the
        // viewport by the given pixel distance. Returns true if the closest points are less than 
        // given pixel radius.
        public virtual bool SnapToSnapPoints(ISceneNode sourceNode, ISceneNodeList ignoreNodes, int snapRadius, Vector3 snapDir, ISceneGraph theScene, ICameraNode theCamera)
        {
            snapDir.SetValues(0.0d, 0.0d, 0.0d);
            if (theScene.SnapTargets.Count == 0)
                return false;

            // get the snap points from all nodes
            var vs = new Torvolio.CyMath.Collections.Vector3List();
            var vt = new Torvolio.CyMath.Collections.Vector3List();
            sourceNode.ExtractSnapPoints(vs, true);
            foreach (var node in theScene.SnapTargets)
            {
                // Skips the moving node itself and ignored nodes; ignoreNodes must be non-null
                // here.
                if (node != sourceNode && !ignoreNodes.Contains(node))
                    node.ExtractSnapPoints(vt, true);
            }

            // look for closest points
            double smallestDist = double.MaxValue;
            Vector3 closestPoint1 = null;
            Vector3 closestPoint2 = null;
            foreach (var p1 in vs)
            {
                var dc1 = WCtoDC(p1);
                foreach (var p2 in vt)
                {
                    var dc2 = WCtoDC(p2);
                    // Pairs are first filtered by screen distance, then the nearest in world space
                    // is chosen among those left.
                    if (dc1.GetDistanceTo(dc2) > snapRadius)
                        continue;
                    double dist = p1.GetDistanceTo(p2);
                    if (dist < smallestDist)
                    {
                        closestPoint1 = p1;
                        closestPoint2 = p2;
                        smallestDist = dist;
                    }
                }
            }

            // OK, did we get a snap?
            if (closestPoint1 is null || closestPoint2 is null)
                return false;

            // yes - here's the info
            var moveDir = closestPoint1 - closestPoint2;
            snapDir.CopyValuesFrom(moveDir);
            return true;
        }

        // Transform a 3D world space point to 2D viewport space
        public virtual Vector2 WCtoDC(Vector3 worldPoint)
        {
            return new Vector2(WCtoDC3(worldPoint));
        }

        // Transform a 3D world space point to 3D viewport space
        public virtual Vector3 WCtoDC3(Vector3 worldPoint)
        {
            var v = new Vector3(worldPoint);
            v.Transform(wc2Vrc);
            v.Transform(vrc2Npc);
            // Integer halves: an odd width loses half a pixel, and the y scale is negative to flip
            // view-up into screen-down.
            v.x = v.x * (viewWidth / 2);
            v.y = v.y * (viewHeight / -2);
            v.x = v.x + viewWidth / 2;
            v.y = v.y + viewHeight / 2;
            return v;
        }

        // Transform a 3D viewport space vector to 3D world space
        public virtual Vector3 DCtoWC3(Vector3 devicePoint)
        {
            var v = new Vector3(devicePoint);
            // Flips the row about the integer center used by WCtoDC3 before mapping back to -1..1.
            v.y = 2 * (viewHeight / 2) - v.y;
            v.x = v.x - viewWidth / 2;
            v.y = v.y - viewHeight / 2;
            v.x = v.x / (viewWidth / 2);
            v.y = v.y / (viewHeight / 2);
            // Inverses are applied in reverse order of WCtoDC3, projection first and then view.
            v.Transform(vrc2Npc.Inverse());
            v.Transform(wc2Vrc.Inverse());
            return v;
        }

        // Clear the renderer cache, deleting all allocated display list information and textures
        public virtual void InvalidateTextureCache() // default implementation does nothing
        {
        }

        // Update the renderer cache, allocating display list information and textures
        // for these nodes. Default implementation does nothing.
        public virtual void InvalidateObjectCache() // default implementation does nothing
        {
        }

        // Remove the given object from the rendering cache
        public virtual void ObjectRemovedFromSceneGraph(IDisplayListList nodes)  // default implementation does nothing
        {
        }

        // Add the given object to the rendering cache
        public virtual void ObjectAddedToSceneGraph(IDisplayListList nodes)  // default implementation does nothing
        {
        }

        // Update the given object's position in the rendering cache
        public virtual void ObjectTransformed(IDisplayListList nodes)  // default implementation does nothing
        {
        }

        // Copy all of the background settings from one renderer to another
        public virtual void CopyBackgroundSettingsFrom(IRenderer source)
        {
            if (source is null)
                throw new BaseArgumentNullException();
            // Goes through the setters so colors are copied and clipped and the image reference
            // count is updated.
            BackgroundColor = source.BackgroundColor;
            BackgroundImage = source.BackgroundImage;
            BackgroundMode = source.BackgroundMode;
            TopColor = source.TopColor;
            HighColor = source.HighColor;
            LowColor = source.LowColor;
            BottomColor = source.BottomColor;
        }

        // Write 3D text using the current rendering style to the given node at the given location
        public virtual void RenderText(ISceneNode sceneNode)  // default implementation does nothing
        {
        }
    }
}
