/*
 * Shows a set of images as flat textured panels placed on a ring inside a 3D preview, and spins
 * the ring with a timer. CreateCarouselItems measures the first image and calls SetupItems, which
 * builds the ring points in items and one scene node per point, storing each node in its point's
 * Tag. The overload then textures those nodes and attaches reflection children through AddMirror.
 * Each timer tick turns items and moves the nodes to the new positions, mouse movement over the
 * preview sets rotationSpeed, and hovering a panel stops the timer. The click, double-click and
 * pick handlers map a scene node back to its index by comparing it with those Tags.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;

namespace Torvolio.CyGUI.Controls
{
    public delegate void CarouselItemDoubleClicked(object sender, CarouselItemClickedEventArgs e);

    /// <summary>
    /// Handlers receive the panel's index in items as the first value of the event arguments.
    /// </summary>
    public delegate void CarouselItemClicked(object sender, CarouselItemClickedEventArgs e);

    public class Carousel : UserControl
    {
        /// <summary>
        /// Tilt of the ring about the X axis in radians, set through EllipticFactor. Panels only
        /// take the tilted x and y, so the tilt shrinks the ring's depth by its cosine and turns
        /// the circle into an ellipse.
        /// </summary>
        double elementDistance;
        /// <summary>
        /// Ring positions, one per panel, already tilted. Each point's Tag holds that panel's
        /// geometry node and is the only link from a node back to its index.
        /// </summary>
        Poly3 items;
        /// <summary>
        /// Angle in radians that each timer tick turns the ring about Z. SetupItems first uses it
        /// for the angle between neighbours, then sets the tick speed, and HandleMouseMove
        /// overwrites it.
        /// </summary>
        double rotationSpeed;
        bool praesentation;
        bool lockDisplay;
        bool mirror;
        double phase;
        /// <summary>
        /// Panel height in scene units: the first image's height in pixels divided by 100.
        /// </summary>
        double objectHeight;
        Color previewBackColor = Color.Black;
        /// <summary>
        /// Toggled by the s key. When false, hovering a panel no longer stops the timer.
        /// </summary>
        bool doRotate = true;
        /// <summary>
        /// Set when there is tooltip text to show and cleared after one draw, so OnDrawToolTip
        /// paints only once per set.
        /// </summary>
        private bool showTooltip;
        string toolTip;
        private readonly ToolTip tooltip;
        /// <summary>
        /// Calls OnRotationTimerTick every 10 ms. SetupItems and mouse activity start it, and
        /// hovering a panel stops it.
        /// </summary>
        private readonly Timer rotationTimer = new Timer();
      /// <summary>
      /// True when fewer than two images were given. It keeps the ring still and turns off hover
      /// picking.
      /// </summary>
      private bool singleItem = false;

        private IContainer components = null;
        private TorvolioPreview preview;
        private Panel pnlPreview;

        #region Events

        /// <summary>
        /// Raised with the index of a panel that was double-clicked in the preview.
        /// </summary>
        public event CarouselItemDoubleClicked OnCarouselItemDoubleClicked;

        /// <summary>
        /// Raised for a preview object click only while the ring is standing still.
        /// </summary>
        public event CarouselItemClicked OnCarouselItemClicked;

        /// <summary>
        /// Raised when the preview's ObjectPicked event reports a panel, after the timer has been
        /// stopped.
        /// </summary>
        public event CarouselItemClicked CarouselItemPicked;

        #endregion

        #region Ctor

        /// <summary>
        /// The timer is wired here but stays off until SetupItems has built panels. The tooltip is
        /// owner-drawn so OnDrawToolTip can skip repeated draws.
        /// </summary>
        public Carousel()
        {
            InitializeComponent();

            rotationTimer.Tick += OnRotationTimerTick;
            rotationTimer.Interval = 10;
            rotationTimer.Enabled = false;

            tooltip = new ToolTip();
            tooltip.SetToolTip(this, toolTip);
            tooltip.OwnerDraw = true;

            tooltip.Draw += OnDrawToolTip;
            tooltip.InitialDelay = 0;
            tooltip.OwnerDraw = true;
            doRotate = true;
            preview.MenuEnabled = false;
        }

        void OnDrawToolTip(object sender, DrawToolTipEventArgs e)
        {
            // Draws only once per ToolTipText change or hover pick, because the flag is reset at
            // the end.
            if (!showTooltip) return;

            e.Graphics.Clear(tooltip.BackColor);

            e.DrawBackground();
            e.DrawText();
            e.DrawBorder();
            showTooltip = false;
        }

        #endregion

        #region Properties

        public bool PraesentationMode
        {
            get { return praesentation; }
            set
            {
                praesentation = value;
                preview.DisplayMode = praesentation ? DisplayMode.GroundShadows : DisplayMode.Smooth;
            }
        }

        public bool LockDisplay
        {
            get { return lockDisplay; }
            set
            {
                lockDisplay = value;
                preview.ViewLocked = lockDisplay;
            }
        }

        public Color PreviewBackColor
        {
            get { return previewBackColor; }
            set
            {
                previewBackColor = value;
                preview.BackgroundColor = value;
                preview.Redraw();
            }
        }

        [Browsable(false)]
        public bool Mirror
        {
            get { return mirror; }
            set
            {
                mirror = value;
                // Before any panels exist, only the flag is stored. AddMirror reads it when it
                // creates reflections later.
                if (items == null) return;
                foreach (Vector3 element in items.Points)
                {
                    // Child 0 of each panel is the flipped reflection, which AddMirror adds first.
                    // The second child, the background quad, keeps its visibility.
                    ISceneNode floatingMirror = element.Tag as ISceneNode;
                    if (floatingMirror != null)
                        if (floatingMirror.ChildCount > 0)
                            floatingMirror.GetChild(0).Visible = mirror;
                }
                // Showing reflections switches the preview to smooth mode, replacing the
                // ground-shadow mode of presentation.
                if (mirror)
                    preview.DisplayMode = DisplayMode.Smooth;
            }
        }

        public int EllipticFactor
        {
            // Converts the tilt back into steps of π/21 radians. For example, 2π/21 ≈ 0.299 gives
            // 2.
            get { return (int) Math.Round(elementDistance / (Math.PI / 21)); }
            set
            {
                elementDistance = value;
                // Clamps to 0..10 steps. Ten steps is 10π/21 ≈ 1.496 radians, which leaves about
                // 7% of the ring's depth (cos ≈ 0.075); two steps keep about 96%.
                if (value > 10)
                    value = 10;
                if (value < 0)
                    value = 0;

                elementDistance = value != 0 ? Math.PI / 21 * value : 0;
            }
        }

        public string ToolTipText
        {
            set
            {
                // Setting the same text does nothing, so repeated sets do not trigger another
                // tooltip draw.
                if (value == toolTip) return;
                toolTip = value;
                showTooltip = true;
                tooltip.SetToolTip(preview, toolTip);
            }
        }

        #endregion

        #region Public Functions

        public void CreateCarouselItems(List<Image> images)
        {
            // −1 tells the other overload to space the panels at 1.2 times their width.
            CreateCarouselItems(images, -1);
        }

        public void CreateCarouselItems(List<Image> images, double distance)
        {
            // Counted before padding. The loop below pads the caller's list in place at index 1
            // until it holds three entries, so the given images stay at the ends: [A] becomes [A,
            // null, null] and [A, B] becomes [A, null, B]. images[0] must be a real image, because
            // its size sets the scale.
            singleItem = images.Count < 2;

            //for design purpose => left right items first and last items in carousel
            while (images.Count < 3) images.Insert(1, null);
            // The scale is 100 pixels per scene unit. A 400 × 300 image gives a panel 4 wide and 3
            // high, and a default spacing of 4.8.
            double imageWidth = images[0].Width / 100d; // 100
            objectHeight = images[0].Height / 100d;
            if (distance < 0) distance = imageWidth * 1.2;

            SetupItems(images.Count, imageWidth, distance);

            for (int i = 0; i < items.Points.Count; i++)
            {
                IGeometryNode floating = (IGeometryNode) items.Points[i].Tag;
                // A missing Tag ends the loop, leaving any later panels untextured.
                if (floating == null) return;
                floating.Material.BaseTexture = SceneManager.CreateBaseTexture();

                if (images[i] != null)
                {
                    floating.Material.BaseTexture.CreateFromImage((Bitmap) images[i]);
                    AddMirror(floating);
                }
                else
                {
                    // Padding slots keep their node but are hidden, so they still rotate with the
                    // ring.
                    floating.Visible = false;
                }
            }
        }

        /// <summary>
        /// Works from file paths. Only the first file is opened, just to read its size, and it is
        /// disposed at once. The list is not padded: for one or two paths SetupItems still builds
        /// three slots, and the extra ones are hidden below.
        /// </summary>
        public void CreateCarouselItems(List<String> images, double distance)
        {
            singleItem = images.Count < 2;
            System.Drawing.Image img = System.Drawing.Image.FromFile(images[0]);
            double imageWidth = img.Width / 100d; // 100
            objectHeight = img.Height / 100d;
            img.Dispose();

            if (distance < 0) distance = imageWidth * 1.2;

            SetupItems(images.Count, imageWidth, distance);

            for (int i = 0; i < items.Points.Count; i++)
            {
                IGeometryNode floating = (IGeometryNode)items.Points[i].Tag;
                if (floating == null) return;
                if (i >= images.Count)
                {
                    floating.Visible = false;
                    continue;
                }
                floating.Material.BaseTexture = SceneManager.CreateBaseTexture();
                 // The loaded texture replaces the blank one created on the line before.
                 floating.Material.BaseTexture = SceneManager.LoadTexture(images[i]);
                    AddMirror(floating);
            }
        }
        #endregion

        #region Private Functions

        /// <summary>
        /// Hangs two children under a panel. The first is a flipped, 60% transparent copy that
        /// forms the reflection; it is child 0, whose visibility Mirror switches. The second is an
        /// opaque copy tinted with the preview background, placed behind it.
        /// </summary>
        void AddMirror(ISceneNode mirrorObject)
        {
            ISceneNode rootNode = (ISceneNode) ((ICloneable) mirrorObject).Clone();
            rootNode.HardCenterObject();
            rootNode.TransformControl.MoveTo(0, 0, 0);
            // A half turn about Y turns the copy upside down. The texture is then mirrored about X
            // so the image reads as a reflection rather than a rotated copy.
            rootNode.TransformControl.Rotate(rootNode.GetWorldPosition(), Torvolio.CyMath.Vector3.unitY, Math.PI);
            rootNode.Moveable = false;
            rootNode.Material = SceneManager.CreateBaseMaterial();
            rootNode.Material.BaseTexture = mirrorObject.Material.BaseTexture;
            rootNode.Material.Transparency = .6;
            rootNode.Visible = mirror;
            rootNode.TextureTransform.Mirror(rootNode.GetWorldPosition(), Torvolio.CyMath.Vector3.unitX);
            preview.Scene.AddObject(rootNode);
            mirrorObject.AddChild(rootNode);
            // Moves the reflection down by its own height so it hangs below the panel.
            rootNode.TransformControl.MoveBy(0, 0, -rootNode.GetWorldExtends().z);

            // The background copy is cloned from the reflection, so it has the same shape and
            // position.
            ISceneNode background = rootNode.Clone(true, false);
            background.Material.BaseTexture = null;
            preview.Scene.AddObject(background);

            mirrorObject.AddChild(background);
            // Moving 0.05 along +y, the camera's viewing direction from ResetView, puts it just
            // behind the reflection.
            background.TransformControl.MoveBy(0, 0.05, 0);
            background.Material.Transparency = 0;
            // A one-pixel texture in the current background colour. The colour is fixed here, so
            // later PreviewBackColor changes do not recolour existing backgrounds.
            Bitmap img = new Bitmap(1, 1);
            img.SetPixel(0, 0, preview.BackgroundColor);
            background.Material.BaseTexture = SceneManager.CreateBaseTexture();
            background.Material.BaseTexture.CreateFromImage(img);
            background.Material.DiffuseIntensity = .95;
            background.Material.SpecularColor = new Color4(1.0, 1.0, 1.0);

            background.Material.SpecularIntensity = 0;
            background.Material.Shininess = 0;
        }

        /// <summary>
        /// Rebuilds the scene from scratch: ring points, a hidden plate and one upright quad per
        /// point. It then resets the camera and starts the timer. Fewer than three elements are
        /// raised to three.
        /// </summary>
        private void SetupItems(int numberOfElements, double elementWidth, double distance)
        {
            if (numberOfElements < 3)
            {
                numberOfElements = 3;
            }
            // The tilt grows with ring size in integer steps: 3 or 4 elements give 0, 5 to 9 give
            // 1, and 12 gives 2.
            EllipticFactor = numberOfElements/5;

            preview.ClearScene();
            preview.ViewLocked = lockDisplay;
            if (numberOfElements == 0) return;

            rotationTimer.Interval = 10;

            //create circle 2D
            Line2 line = new Line2(0, 0, distance, 0);
            List<Line2> lineList = new List<Line2>();
            lineList.Add(line);
            // At this point the value is the turn between neighbouring segments, 2π/n. It becomes
            // the per-tick speed at the end of the method.
            rotationSpeed = Math.PI*2/numberOfElements;

            var points = new Vector3List();
            phase = rotationSpeed/20.0;

            //create 2D rotation
            for (int i = 1; i < numberOfElements; i++)
            {
                // Each segment starts where the previous one ended and is turned a further 2π/n.
                // So n segments of length distance close into a regular n-gon; for n = 4 and
                // distance 4.8 this is a square with sides of 4.8.
                Line2 o = new Line2(lineList[i - 1]);
                o.Translate(o.p2.x - o.p1.x, o.p2.y - o.p1.y);
                o.Rotate(new Vector2(o.p1), rotationSpeed);
                lineList.Add(o);
            }

            //create 3D points
            foreach (Line2 o in lineList)
            {
                // Panel positions are the segment midpoints, which lie on the n-gon's inscribed
                // circle. For the square above, each lies 2.4 from the centre.
                var center = new Vector2(o.GetBBox().GetCenter());
                o.Rotate(center, -o.Angle);
                points.Add(new Vector3(center.x, center.y, 0));
            }

            items = new Poly3(points);
            // Centring the ring on the origin keeps its centre fixed when OnRotationTimerTick
            // tilts it about the X axis through the origin.
            items.Translate(-items.GetCenter());
            items.Rotate(Vector3.zeroVector, Vector3.unitX, elementDistance);

            //define plate
            IGeometryNode topPlate = preview.CreateConstructor();
            Poly3 plate = new Poly3();
            // The plate is a square at half panel height, reaching |items[0].y| + 20 beyond
            // distance on each side. It is moved down and left hidden.
            var border = Util.Abs(items[0].y) + 20;
            plate.Points.Add(new Vector3(-distance - border, -distance - border, objectHeight/2));
            plate.Points.Add(new Vector3(distance + border, -distance - border, objectHeight/2));
            plate.Points.Add(new Vector3(distance + border, distance + border, objectHeight/2));
            plate.Points.Add(new Vector3(-distance - border, distance + border, objectHeight/2));
            CreateConstructor(topPlate, plate);

            IMaterial topPlateMaterial = preview.CreateMaterial();
            topPlateMaterial.Shininess = .95;
            topPlateMaterial.Transparency = .025;
            topPlateMaterial.BaseColor = new Color4(Color.LightGray);
            topPlateMaterial.DiffuseIntensity = 1;
            topPlateMaterial.SpecularColor = new Color4(1.0, 1.0, 1.0);

            topPlate.RecalcNormals();
            topPlate.Name = "plate";

            topPlate.Material = topPlateMaterial;
            topPlate.RecalcTexcoords(TextureMode.ExtrusionBottom);
            preview.InvalidateCaches();

         
            topPlate.TransformControl.MoveBy(0, 0, -objectHeight / 2);
            topPlate.Visible = false;


            for (int i = 0; i < lineList.Count; i++)
            {
                IMaterial material = preview.CreateMaterial();
                // Each panel is one upright rectangle in the XZ plane, elementWidth by
                // objectHeight, facing along y toward the camera.
                IGeometryNode sphere = preview.CreateConstructor();
                Poly3 poly = new Poly3();
                poly.Points.Add(new Vector3(0, 0, 0));
                poly.Points.Add(new Vector3(elementWidth, 0, 0));
                poly.Points.Add(new Vector3(elementWidth, 0, objectHeight));
                poly.Points.Add(new Vector3(0, 0, objectHeight));
                CreateConstructor(sphere, poly);

                // Panels sit at the ring's x and y with z 0. Dropping the tilted z is what makes
                // the tilt appear as an ellipse.
                sphere.TransformControl.MoveTo(items.Points[i].x, items.Points[i].y, 0);
                // This Tag links point and node; the tick, click and pick handlers all depend on
                // it.
                items.Points[i].Tag = sphere;
                material.BaseColor = new Color4(1.0, 1.0, 1.0);
                material.DiffuseIntensity = 1;
                material.SpecularColor = new Color4(1.0, 1.0, 1.0);
                material.SpecularIntensity = 0;
                material.Shininess = .5;
                material.IsReflective = false;
                sphere.Material = material;
                sphere.Moveable = false;
            }

            ResetView();
            preview.DisplayMode = praesentation ? DisplayMode.GroundShadows : DisplayMode.Smooth;

            // Sets the initial tick speed with the same formula as HandleMouseMove, using a third
            // of its factor and a quarter of the control width as the offset. For n = 4 and both
            // widths 800: 0.1/4/400·(−200) = −0.0125 radians, about 0.7° every 10 ms.
            rotationSpeed = .1/items.PointCount/(preview.Width/2.0)*-Width/4;
            // A single image stays still.
            if (!singleItem) rotationTimer.Start();
        }

        /// <summary>
        /// Places the camera on the y axis, two panel heights in front of the first ring point,
        /// looking along +y with Z up. It reads items[0], so SetupItems must have run first.
        /// </summary>
        public void ResetView()
        {
            preview.Camera.Direction = new Vector3(0, 1, 0);
            preview.Camera.Phi = 0;
            preview.Camera.Psi = 0;
            preview.Camera.Target = new Vector3(0, 5, 0);
            preview.Camera.Up = Vector3.unitZ;
            preview.Camera.Position = new Vector3(0, items[0].y - objectHeight * 2, 0);
            preview.Redraw();
        }

        /// <summary>
        /// Adds the region's points as one face. Texture coordinates come from comparing each point
        /// with point 0, so the panel rectangle (0,0,0), (w,0,0), (w,0,h), (0,0,h) gets (−1,0),
        /// (0,0), (0,−1), (−1,−1).
        /// </summary>
        static void CreateConstructor(IGeometryNode element, Poly3 region)
        {
            for (int i = 0; i < region.PointCount; i++)
                element.AddVertex(region.Points[i].x, region.Points[i].y, region.Points[i].z,
                                  region.Points[0].x - (region.Points[i].x > 0 ? 0 : 1),
                                  region.Points[0].z - (region.Points[i].z == 0 ? 0 : 1));
            element.AddFace();
            element.TransformControl.MoveTo(0, 0, 0);
            // Recentres the geometry on its own centre, so callers place it afterwards with
            // MoveTo.
            element.HardCenterObject();
        }

        void OnHandleObjectClicked(object sender, IObjectPickedEventArgs e)
        {
            // Clicks are ignored while the ring turns, so the reported index always belongs to a
            // panel that is standing still.
            if (items == null || rotationTimer.Enabled) return;

            for (var i = 0; i < items.Points.Count; i++)
            {
                if (items.Points[i].Tag == (object) e.SubNode)
                    if (OnCarouselItemClicked != null)
                        OnCarouselItemClicked.Invoke(this, new CarouselItemClickedEventArgs(i, null));
            }
        }

        void OnHandleObjectPicked(object sender, IObjectPickedEventArgs e)
        {
            // Over a panel, this shows a hand cursor and stops the ring, unless s has turned that
            // off. Anywhere else, it restores the cursor, restarts the ring and hides the tooltip.
            if (items == null || singleItem) return;
            for (var i = 0; i < items.Points.Count; i++)
            {
                if (items.Points[i].Tag == (object) e.SubNode)
                {
                    Cursor = Cursors.Hand;

                    // The tooltip is only reactivated on a pick that arrives while the timer is
                    // still running.
                    if (rotationTimer.Enabled)
                    {
                        tooltip.Active = true;
                        showTooltip = true;
                    }
                    if (doRotate)
                    {
                        rotationTimer.Enabled = false;
                        rotationTimer.Stop();
                    }
                    if (CarouselItemPicked != null)
                    {
                        var args = new CarouselItemClickedEventArgs(i, string.Empty);
                        CarouselItemPicked(this, args);
                    }
                    return;
                }
            }
            Cursor = Cursors.Default;
            rotationTimer.Enabled = true;
            rotationTimer.Start();
            tooltip.Active = false;
        }

        void OnRotationTimerTick(object sender, EventArgs e)
        {
            // Removes the tilt, turns the ring about Z around its centre, then reapplies the tilt.
            // The panels move along the flat circle and are shown squeezed, rather than spinning
            // around a tilted axis.
            items.Rotate(Vector3.zeroVector, Vector3.unitX, -elementDistance);
            items.Rotate(items.GetCenter(), Vector3.unitZ, rotationSpeed);
            items.Rotate(Vector3.zeroVector, Vector3.unitX, elementDistance);
            for (int i = 0; i < items.Points.Count; i++)
            {
                Vector3 item = items.Points[i];

                IGeometryNode floating = (IGeometryNode) item.Tag;
                if (floating == null) break;
                // z stays 0 for every panel; only x and y follow the ring.
                floating.TransformControl.MoveTo(item.x, item.y, 0);
            }
            preview.Redraw();
        }

        void HandleMouseDoubleClick(object sender, MouseEventArgs e)
        {
            ISceneNode dest, obj;
            Vector3 pnt;
            // Picks the object under the cursor; only the second out value is compared with the
            // panels.
            preview.PickObject(e.Location.X, e.Location.Y, out pnt, out obj, out dest);
            if (obj == null) return;
            for (var i = 0; i < items.Points.Count; i++)
            {
                if (items.Points[i].Tag == (object) obj)
                {
                    if (OnCarouselItemDoubleClicked != null)
                        OnCarouselItemDoubleClicked.Invoke(this, new CarouselItemClickedEventArgs(i, null));
                    break;
                }
            }
        }

        void HandleMouseMove(object sender, MouseEventArgs e)
        {
            if (items == null) return;
            var offCSet = e.X - preview.Width/2;
            // Dead zone: offsets from −29 to 29 pixels give speed 0, so the ring stops while the
            // mouse is near the centre.
            if (offCSet < 30 && offCSet > -30)
                offCSet = 0;
            // Speed grows linearly with the distance from centre, and its sign follows the side.
            // With n = 4, preview width 800 and the mouse at x = 600, the offset is 200, giving
            // −0.3/4/400·200 = −0.0375 radians per tick; left of centre turns the other way.
            rotationSpeed = 0.3/items.PointCount/(preview.Width/2.0)*-offCSet;
        }

        void HandleMouseLeave(object sender, EventArgs e)
        {}

        void OnHandlePreviewControlMouseEnter(object sender, EventArgs e)
        {
            if (items == null || singleItem) return;
            // Re-entering the preview resumes rotation at the speed HandleMouseMove last set.
            rotationTimer.Start();
        }

        void OnCarouselKeyPress(object sender, KeyPressEventArgs e)
        {
            // Wired to both the preview and the control itself, so s works whichever one has
            // focus.
            if (e.KeyChar == 's')
                doRotate = !doRotate;
        }

        #endregion

        #region Component Designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // The timer and tooltip are not in components, so they are stopped and released here.
            if (disposing)
            {
                rotationTimer.Stop();
                rotationTimer.Dispose();
                tooltip.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Besides the preview settings, this wires the preview's pick, mouse and key events to the
        /// handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(Carousel));
            this.pnlPreview = new Panel();
            this.preview = new TorvolioPreview();
            this.pnlPreview.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPreview
            // 
            this.pnlPreview.BackColor = Color.Black;
            this.pnlPreview.Controls.Add(this.preview);
            resources.ApplyResources(this.pnlPreview, "pnlPreview");
            this.pnlPreview.Name = "pnlPreview";
            // 
            // preview
            // 
            this.preview.AllowTorvolioTransfer = false;
            this.preview.AllowDrop = true;
            this.preview.BackColor = SystemColors.ControlText;
            this.preview.BackgroundBottomColor = Color.FromArgb(0, 127, 255, 127);
            this.preview.BackgroundColor = Color.FromArgb(0, 0, 0);
            this.preview.BackgroundHighColor = Color.FromArgb(0, 127, 127, 255);
            this.preview.BackgroundLowColor = Color.FromArgb(0, 0, 102, 0);
            this.preview.BackgroundMode = BackgroundMode.Color;
            this.preview.BackgroundTopColor = Color.FromArgb(0, 0, 0, 102);
            this.preview.BackpicURL = "";
            this.preview.CurrentObject = null;
            this.preview.DisplayMode = DisplayMode.Textured;
            resources.ApplyResources(this.preview, "preview");
            this.preview.DrawSnapGhost = true;
            this.preview.FixedLineColor = Color.Black;
            this.preview.FixedLines = false;
            this.preview.InternalLightsOn = true;
            this.preview.MaterialBasePath = "";
            this.preview.MeasurementFactor = 1D;
            this.preview.MeasurementLabel = "m";
            this.preview.MeasurementsVisible = true;
            this.preview.MenuEnabled = true;
            this.preview.Name = "preview";
            this.preview.ObjectBasePath = "";
            this.preview.ObjectsLightsOn = false;
            this.preview.ObjectURL = "";
            this.preview.Ortho = false;
            this.preview.PhiPsiLocked = false;
            this.preview.PickRadius = 7.5D;
            this.preview.RayAntialias = AntialiasMode.Fast;
            this.preview.ShowFaceNormals = false;
            this.preview.ShowVertexNormals = false;
            this.preview.SnapEditing = false;
            this.preview.SnapEnabled = true;
            this.preview.SnapPointColor = Color.FromArgb(127, 0, 0);
            this.preview.SnapPointHighlightColor = Color.FromArgb(255, 255, 0);
            this.preview.SnapPointRadius = 16;
            this.preview.SnapPointsVisible = false;
            this.preview.SnapPointTransparency = 0.25D;
            this.preview.SnapRadius = 0.3D;
            this.preview.SnapsOn = SnapFlags.All;
            this.preview.TextureBasePath = "";
            this.preview.UIEnabled = true;
            this.preview.ViewLocked = false;
            this.preview.Zoom = 100D;
            this.preview.ObjectClicked += new PickedEventFunc(this.OnHandleObjectClicked);
            this.preview.MouseDoubleClick += new MouseEventHandler(this.HandleMouseDoubleClick);
            this.preview.ObjectPicked += new PickedEventFunc(this.OnHandleObjectPicked);
            this.preview.MouseEnter += new EventHandler(this.OnHandlePreviewControlMouseEnter);
            this.preview.KeyPress += new KeyPressEventHandler(this.OnCarouselKeyPress);
            this.preview.MouseMove += new MouseEventHandler(this.HandleMouseMove);
            this.preview.MouseLeave += new EventHandler(this.HandleMouseLeave);
            // 
            // Carousel
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.pnlPreview);
            this.Name = "Carousel";
            this.KeyPress += new KeyPressEventHandler(this.OnCarouselKeyPress);
            this.pnlPreview.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
