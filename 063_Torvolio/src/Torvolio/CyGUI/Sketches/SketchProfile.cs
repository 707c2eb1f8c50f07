using System;
using System.ComponentModel;
using System.Drawing;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Sketches
{
    /// <summary>
    /// Displays a <see cref="Profile2"/> graphically including measure lines and consistent scaling.
    /// </summary>
    public class SketchProfile : SketchDynamic
    {
        #region Member Variables & Constants

        /// <summary>
        /// Spot colours are semi-transparent so the profile stays visible underneath.
        /// </summary>
        private static readonly Color colorSpotDefault = Color.FromArgb(128, Color.Salmon);
        private static readonly Color colorSpotSelDefault = Color.FromArgb(192, Color.Red);

        protected Profile2 profile = null;
        protected readonly Vector2List hotSpots = new Vector2List();
        protected Color colorSpotSel = colorSpotSelDefault;

        private readonly Vector2 hotSpot = new Vector2();
        private Color colorBounds = Color.LightGray;
        private Color colorFilling = Color.PowderBlue;
        private Color colorOutline = Color.Black;
        private Color colorSpot = colorSpotDefault;

        #endregion

        #region Events

        /// <summary>
        /// Indicates that the user clicked a hot spot.
        /// </summary>
        public event EventHandler HotSpotClicked;

        /// <summary>
        /// Initializes a new instance of the <see cref="SketchProfile"/> class.
        /// </summary>
        public SketchProfile() { InitializeComponent(); }

        protected override void OnItemClicked(SketchItem item)
        {
            base.OnItemClicked(item);

            // notify external observers
            Vector2 hotSpot = item.Tag as Vector2;
            if (hotSpot != null)
            {
                this.hotSpot.CopyValuesFrom(hotSpot);

                // redraw to select the clicked hot spot
                this.Redraw();
                // The redraw happens before the event, so handlers already see the new selection
                // drawn.
                this.FireClickedEvent();
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the profile to display in this sketch.
        /// </summary>
        [Browsable(false)]
        [DefaultValue((string)null)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Profile2 Profile
        {
            get { return this.profile; }
            set
            {
                this.profile = value;

                // reset hot spot for selected profile
                this.HotSpot = this.profile != null ? this.profile.origin : null;

                // update content only if set to a valid value
                if (this.profile != null)
                {
                    // Hot spots must be rebuilt before Redraw, which draws from the list; a null
                    // profile keeps the old content until the next Redraw clears it.
                    this.RebuildHotSpots();
                    this.Redraw();
                }
            }
        }

        /// <summary>
        /// Gets or sets the current hot spot.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue((string)null)]
        public Vector2 HotSpot
        {
            get { return this.hotSpot; }
            set 
            {
                if (value != null)
                {
                    // Values are copied into the fixed instance; the first entry of hotSpots is a
                    // copy taken when the hot spots are rebuilt.
                    this.hotSpot.CopyValuesFrom(value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the color of the lines displaying the measure boundaries.
        /// </summary>
        [Category("Sketch")]
        [Browsable(true)]
        [DefaultValue(typeof(Color), "LightGray")]
        public Color ColorBounds
        {
            get { return this.colorBounds; }
            set { this.colorBounds = value; }
        }

        /// <summary>
        /// Gets or sets the color of the spot character.
        /// </summary>
        [Browsable(true)]
        [Category("Sketch")]
        public Color ColorSpot
        {
            get { return this.colorSpot; }
            set { this.colorSpot = value; }
        }

        /// <summary>
        /// Gets or sets the color of the selected spot character.
        /// </summary>
        [Browsable(true)]
        [Category("Sketch")]
        public Color ColorSpotSelected
        {
            get { return this.colorSpotSel; }
            set { this.colorSpotSel = value; }
        }

        /// <summary>
        /// Gets or sets the fill color of the profile.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(typeof(Color), "PowderBlue")]
        [Category("Sketch")]
        public Color ColorFilling
        {
            get { return this.colorFilling; }
            set { this.colorFilling = value; }
        }

        /// <summary>
        /// Gets or sets the outline color of the profile.
        /// </summary>
        [Category("Sketch")]
        [Browsable(true)]
        [DefaultValue(typeof(Color), "Black")]
        public Color ColorOutline
        {
            get { return this.colorOutline; }
            set { this.colorOutline = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to create hot spot entries or not.
        /// </summary>
        /// <value><c>true</c> to supress creation of hot spots; otherwise, <c>false</c>.</value>
        public bool HideHotSpots { get; set; }

        #endregion

        #region Public Functions

        /// <summary>
        /// Resets <see cref="ColorSpot"/> to its default value.
        /// </summary>
        public void ResetColorSpot() { this.colorSpot = colorSpotDefault; }

        /// <summary>
        /// Indicates whether <see cref="ColorSpot"/> has to be serialized
        /// because it differs from its default value.
        /// </summary>
        /// <returns><c>true</c> if <see cref="ColorSpot"/> has to be serialized; otherwise, <c>false</c>.</returns>
        public bool ShouldSerializeColorSpot() { return this.colorSpot != colorSpotDefault; }

        /// <summary>
        /// Resets <see cref="ColorSpotSelected"/> to its default value.
        /// </summary>
        public void ResetColorSpotSelected() { this.colorSpotSel = colorSpotSelDefault; }

        /// <summary>
        /// Indicates whether <see cref="ColorSpotSelected"/> has to be serialized
        /// because it differs from its default value.
        /// </summary>
        /// <returns><c>true</c> if <see cref="ColorSpotSelected"/> has to be serialized; otherwise, <c>false</c>.</returns>
        public bool ShouldSerializeColorSpotSelected() { return this.colorSpotSel != colorSpotSelDefault; }

        #endregion

        #region Protected Functions

        /// <summary>
        /// Fires the clicked event.
        /// </summary>
        protected void FireClickedEvent()
        {
            if (this.HotSpotClicked != null)
            {
                this.HotSpotClicked(this, null);
            }
        }

        /// <summary>
        /// The list is ordered as the current spot, the box centre, the centroid, the polygon
        /// vertices, then the corners and edge midpoints going counter-clockwise from min.
        /// </summary>
        protected virtual void RebuildHotSpots()
        {
            if (profile == null)
            {
                return;
            }

            // recompute hot spots
            this.hotSpots.Clear();
            BBox2 box = profile.GetBBox();
            // An empty box leaves the list cleared, so no spots are drawn.
            if (box == null || box.IsEmpty)
            {
                return;
            }

            this.hotSpots.Add(new Vector2(this.hotSpot.x, this.hotSpot.y));
            Vector2 center = box.GetCenter();
            this.hotSpots.Add(center);

            // add measure points
            Poly2 measurePoly = profile.profile as Poly2;
            if (measurePoly != null)
            {
                this.hotSpots.Add(measurePoly.GetCentroid());
            }

            if (measurePoly != null)
            {
                this.hotSpots.AddRange(measurePoly.Points);
            }

            // add corner and side center points
            this.hotSpots.Add(new Vector2(box.min.x, box.min.y));
            this.hotSpots.Add(new Vector2(box.min.x, center.y));
            this.hotSpots.Add(new Vector2(box.min.x, box.max.y));
            this.hotSpots.Add(new Vector2(center.x, box.max.y));
            this.hotSpots.Add(new Vector2(box.max.x, box.max.y));
            this.hotSpots.Add(new Vector2(box.max.x, center.y));
            this.hotSpots.Add(new Vector2(box.max.x, box.min.y));
            this.hotSpots.Add(new Vector2(center.x, box.min.y));

            // remove duplicates
            this.hotSpots.RemoveDuplicates();
        }

        protected virtual void Redraw()
        {
            // clear content before re-creation
            this.Clear(true);

            // update content only if set to a valid value
            if (this.profile == null)
            {
                return;
            }

            try
            {
                /****************************************
                *                                       *
                *  +-----------------------------+      *
                *  |                             |      *
                *  |                             |      *
                *  |                             |      *
                *  |      +-----------+          |      *
                *  |      |           |          |      *
                *  |      |           |          |      *
                *  |      |           |          |      *
                *  |      +-----------+          |      *
                *  |                             |      *
                *  |                             |      *
                *  |                             |      *
                *  +-----------------------------+      *
                *                                       *
                ****************************************/
                BBox2 box = profile.GetBBox();

                // rescale and center the working area
                WorldWidth = box.Width * 1.1;
                WorldHeight = box.Height * 1.1;
                WorldOrigin = new Vector2(box.min.x + 0.5 * box.Width, box.min.y + 0.5 * box.Height);

                // create a measurement
                SketchLine line1 = new SketchLine(this, new Line2(box.min.x, box.min.y, box.min.x, box.max.y));
                line1.LineProps.LineColor = this.colorBounds;
                line1.LineProps.PenStyle = Drawing.PenStyle.Dash;
                this.AddPrimitive(line1);

                SketchLine line2 = new SketchLine(this, new Line2(box.min.x, box.max.y, box.max.x, box.max.y));
                line2.LineProps.LineColor = this.colorBounds;
                line2.LineProps.PenStyle = Drawing.PenStyle.Dash;
                this.AddPrimitive(line2);

                SketchLine line3 = new SketchLine(this, new Line2(box.max.x, box.min.y, box.max.x, box.max.y));
                line3.LineProps.LineColor = this.colorBounds;
                line3.LineProps.PenStyle = Drawing.PenStyle.Dash;
                this.AddPrimitive(line3);

                SketchLine line4 = new SketchLine(this, new Line2(box.min.x, box.min.y, box.max.x, box.min.y));
                line4.LineProps.LineColor = this.colorBounds;
                line4.LineProps.PenStyle = Drawing.PenStyle.Dash;
                this.AddPrimitive(line4);

                // create a filled polygon
                Poly3 poly = profile.GetPoly3(false);
                if (poly != null && poly.PointCount > 0)
                {
                    SketchPolygon polyItem = new SketchPolygon(this, poly);
                    polyItem.Filling.FillStyle = Drawing.FillStyle.Solid;
                    polyItem.Filling.FillColor = this.colorFilling;
                    polyItem.LineProps.LineColor = this.colorOutline;
                    this.AddPrimitive(polyItem);
                }

                if (!HideHotSpots)
                {
                    // create points
                    double size = 0.03 * Util.Max(box.Width, box.Height);
                    foreach (Vector2 hotSpot in this.hotSpots)
                    {
                        // create a symbol
                        Circle2 circle = new Circle2(hotSpot, size);
                        Poly2 poly2 = circle.Discretize(16, true);
                        SketchPolygon symbol = new SketchPolygon(this, poly2);
                        symbol.Filling.FillStyle = Drawing.FillStyle.Solid;
                        // NearEqual is used so a spot matching the selected point up to tolerance
                        // is highlighted.
                        symbol.Filling.FillColor = hotSpot.NearEqual(this.hotSpot) ? this.colorSpotSel : this.colorSpot;
                        symbol.LineProps.LineStyle = LineStyle.Empty;

                        // add the spot and remember the coordinates for spot
                        this.AddPrimitive(symbol, hotSpot);
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, nameof(Redraw), e, LoggingType.Error);
            }
        }

        #endregion

        #region Private Functions

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScroll = true;
            this.AutoScrollMinSize = new Size(200, 240);
            this.Size = new Size(200, 240);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
