/*
 * Displays a Profile2 as a scaled sketch with a dashed bounding box, a filled outline and small
 * clickable circles at candidate hot spot positions. Setting Profile copies the profile origin
 * into the hot spot, then RebuildupPositionData collects the candidates into spotPositions and
 * Redraw turns each one into a circle tagged with its vector. A click on a tagged circle copies
 * that vector into the hot spot, redraws so the chosen circle takes the selected color, and then
 * raises HotSpotClicked. The color properties only store values, which show at the next redraw.
 */
using System;
using System.ComponentModel;
using System.Drawing;

using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.PrilaZo;
using Brivelin.CyGUI.Drawing;

namespace Brivelin.CyGUI.Sketches
{
    public class SketchProfile : SketchDynamic
    {
        #region Events

        /// <summary>
        /// Hides the base class event of the same name; FireClickedEvent raises it with null event
        /// data, and OnItemClicked calls that after a spot click has updated the hot spot and
        /// redrawn.
        /// </summary>
        public new event EventHandler HotSpotClicked;

        #endregion

        #region Fields

        /// <summary>
        /// Same instance for the control's lifetime; values are copied in, and the first entry of
        /// spotPositions is a copy taken when the positions are rebuilt.
        /// </summary>
        readonly Vector2 bHotSpot = new Vector2();
        /// <summary>
        /// Candidate spot positions filled by RebuildupPositionData; Redraw draws one circle per
        /// entry and passes the entry itself to AddPrimitive.
        /// </summary>
        readonly CyMath.Collections.Vector2List spotPositions = new CyMath.Collections.Vector2List();

        /// <summary>
        /// Defaults for the spot colors, with alpha 128 and 192 of 255; the Reset and
        /// ShouldSerialize methods compare against these.
        /// </summary>
        static readonly Color selColorSpot = Color.FromArgb(128, Color.Salmon);
        static readonly Color selColorSpotSelected = Color.FromArgb(192, Color.Red);

        /// <summary>
        /// Stays null until Profile is set; while it is null, Redraw and RebuildupPositionData
        /// return early.
        /// </summary>
        Profile2 profile = null;
        Color colorBounds = Color.LightGray;
        Color colorFilling = Color.PowderBlue;
        Color colorOutline = Color.Black;
        Color colorSpot = selColorSpot;
        Color colorSpotSelected = selColorSpotSelected;

        #endregion

        #region Constructors

        public SketchProfile()
        {
            InitializeComponent();
        }

        #endregion

        #region Overriden methods

        /// <summary>
        /// Clicks on items whose Tag is not a Vector2 only get the base handling. Redraw runs
        /// before the event so that handlers see the new spot highlighted; the candidate list is
        /// not rebuilt.
        /// </summary>
        protected override void OnItemClicked(SketchItem item)
        {
            base.OnItemClicked(item);

            Vector2 position = item.Tag as Vector2;
            if (position != null)
            {
                bHotSpot.CopyValuesFrom(position);

                Redraw();
                FireClickedEvent();
            }
        }

        #endregion

        #region Public properties

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(null)]
        public Profile2 Profile
        {
            get
            {
                return profile;
            }
            set
            {
                profile = value;

                // Must come before RebuildupPositionData, which adds a copy of the hot spot as its
                // first candidate, so the origin becomes a selectable spot. With a null profile
                // the HotSpot setter ignores the null and keeps the old position, and nothing is
                // rebuilt or redrawn.
                HotSpot = (profile != null) ? profile.origin : null;

                if (profile != null)
                {
                    RebuildupPositionData();
                    Redraw();
                }
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(null)]
        public Vector2 HotSpot
        {
            get
            {
                // Returns the internal instance, not a copy, so changes made through it alter
                // which spot Redraw highlights.
                return bHotSpot;
            }
            set
            {
                // Null is ignored; otherwise values are copied into the existing instance.
                if (value != null)
                {
                    bHotSpot.CopyValuesFrom(value);
                }
            }
        }

        /// <summary>
        /// The DefaultValue matches the field initializer, so the designer can skip serializing an
        /// unchanged color.
        /// </summary>
        [Category("Sketch"),
        DefaultValue(typeof(Color), "LightGray"),
        Browsable(true)]
        public Color ColorBounds
        {
            get
            {
                return colorBounds;
            }
            set
            {
                colorBounds = value;
            }
        }

        /// <summary>
        /// Its default is a computed color, so ResetColorSpot and ShouldSerializeColorSpot below
        /// take the place of a DefaultValue attribute.
        /// </summary>
        [Category("Sketch"),
        Browsable(true)]
        public Color ColorSpot
        {
            get
            {
                return colorSpot;
            }
            set
            {
                colorSpot = value;
            }
        }

        [Category("Sketch"),
        Browsable(true)]
        public Color ColorSpotSelected
        {
            get
            {
                return colorSpotSelected;
            }
            set
            {
                colorSpotSelected = value;
            }
        }

        [Category("Sketch"),
        DefaultValue(typeof(Color), "PowderBlue"),
        Browsable(true)]
        public Color ColorFilling
        {
            get
            {
                return colorFilling;
            }
            set
            {
                colorFilling = value;
            }
        }

        [Category("Sketch"),
        DefaultValue(typeof(Color), "Black"),
        Browsable(true)]
        public Color ColorOutline
        {
            get
            {
                return colorOutline;
            }
            set
            {
                colorOutline = value;
            }
        }

        public void ResetColorSpot()
        {
            colorSpot = selColorSpot;
        }

        public bool ShouldSerializeColorSpot()
        {
            return colorSpot != selColorSpot;
        }

        public void ResetColorSpotSelected()
        {
            colorSpotSelected = selColorSpotSelected;
        }

        public bool ShouldSerializeColorSpotSelected()
        {
            return colorSpotSelected != selColorSpotSelected;
        }

        #endregion

        #region Instance utilities

        /// <summary>
        /// Handlers receive null as event data, so they must not read e.
        /// </summary>
        protected void FireClickedEvent()
        {
            if (HotSpotClicked != null)
            {
                HotSpotClicked(this, null);
            }
        }

        /// <summary>
        /// AutoScrollMinSize equals the initial 200 by 240 size, so scroll bars appear once the
        /// client area becomes smaller than that.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScroll = true;

            this.AutoScrollMinSize = new System.Drawing.Size(200, 240);
            this.Size = new Size(200, 240);

            this.ResumeLayout(false);
        }

        /// <summary>
        /// Leaves spotPositions empty when the bounding box is null or empty, and Redraw then draws
        /// no spots.
        /// </summary>
        private void RebuildupPositionData()
        {
            if (profile == null)
            {
                return;
            }

            spotPositions.Clear();

            BBox2 bbox = profile.GetBBox();
            if (bbox == null || bbox.IsEmpty)
            {
                return;
            }
            
            // Adds a copy of the hot spot, so the spot selected at rebuild time stays
            // selectable.
            spotPositions.Add(new Vector2(bHotSpot.x, bHotSpot.y));

            // Add bbox a center point and bounding corners.
            Vector2 bboxCenter = bbox.GetCenter();
            spotPositions.Add(bboxCenter);

            // The centroid and the polygon vertices are added only when the profile's shape is a
            // Poly2.
            Poly2 poly2 = profile.profile as Poly2;
            if (poly2 != null)
            {
                spotPositions.Add(poly2.GetCentroid());
            }

            if (poly2 != null)
            {
                spotPositions.AddRange(poly2.Points);
            }

            // Add all corners.
            spotPositions.Add(new Vector2(bbox.min.x, bbox.min.y));
            spotPositions.Add(new Vector2(bbox.min.x, bboxCenter.y));
            spotPositions.Add(new Vector2(bbox.min.x, bbox.max.y));
            spotPositions.Add(new Vector2(bboxCenter.x, bbox.max.y));
            spotPositions.Add(new Vector2(bbox.max.x, bbox.max.y));
            spotPositions.Add(new Vector2(bbox.max.x, bboxCenter.y));
            spotPositions.Add(new Vector2(bbox.max.x, bbox.min.y));
            spotPositions.Add(new Vector2(bboxCenter.x, bbox.min.y));

            // Removes duplicate candidates, such as a hot spot lying on a bbox point, so they are
            // not drawn twice. For a box from (0,0) to (10,4), the eight edge points above are
            // (0,0), (0,2), (0,4), (5,4), (10,4), (10,2), (10,0) and (5,0).
            spotPositions.RemoveDuplicates();
        }

        private void Redraw()
        {
            // Clear all previous sketch primitives.
            Clear(true);
            
            // Clear runs before this check, so a null profile leaves an empty sketch.
            if (profile == null)
            {
                return;
            }

            try
            {
                // Fix scroll zoom to fit existing horizontal profile.
                BBox2 bbox = profile.GetBBox();
                // The world area is 10% larger than the box and centered on it; a box from (0,0)
                // to (10,4) gives an 11 by 4.4 world with origin (5,2). A null box throws here and
                // ends in the catch below.
                this.WorldWidth = bbox.Width * 1.1;
                this.WorldHeight = bbox.Height * 1.1;
                this.WorldOrigin = new Vector2(bbox.min.x + 0.5 * bbox.Width, bbox.min.y + 0.5 * bbox.Height);

                // Add bounding box lines going from the top left 
                // corner clockwise.

                SketchLine sketchLine;

                sketchLine = new SketchLine(this, new Line2(bbox.min.x, bbox.min.y, bbox.min.x, bbox.max.y));
                sketchLine.LineProps.LineColor = colorBounds;
                sketchLine.LineProps.PenStyle = Brivelin.CyGUI.Drawing.PenStyle.Dash;
                AddPrimitive(sketchLine);
                
                sketchLine = new SketchLine(this, new Line2(bbox.min.x, bbox.max.y, bbox.max.x, bbox.max.y));
                sketchLine.LineProps.LineColor = colorBounds;
                sketchLine.LineProps.PenStyle = Brivelin.CyGUI.Drawing.PenStyle.Dash;
                AddPrimitive(sketchLine);
                
                sketchLine = new SketchLine(this, new Line2(bbox.max.x, bbox.min.y, bbox.max.x, bbox.max.y));
                sketchLine.LineProps.LineColor = colorBounds;
                sketchLine.LineProps.PenStyle = Brivelin.CyGUI.Drawing.PenStyle.Dash;
                AddPrimitive(sketchLine);

                sketchLine = new SketchLine(this, new Line2(bbox.min.x, bbox.min.y, bbox.max.x, bbox.min.y));
                sketchLine.LineProps.LineColor = colorBounds;
                sketchLine.LineProps.PenStyle = Brivelin.CyGUI.Drawing.PenStyle.Dash;
                AddPrimitive(sketchLine);
                
                // Add the profile polygon.
                Poly3 poly3 = profile.GetPoly3(false);
                // Skipped when GetPoly3 returns null; otherwise the polygon is filled with
                // colorFilling and outlined with colorOutline.
                if (poly3 != null)
                {
                    SketchPolygon sketchPoly = new SketchPolygon(this, poly3);
                    sketchPoly.Filling.FillStyle = FillStyle.Solid;
                    sketchPoly.Filling.FillColor = colorFilling;
                    sketchPoly.LineProps.LineColor = colorOutline;
                    AddPrimitive(sketchPoly);
                }

                // Build up clickable hotspot data.
                double r = 0.03 * Util.Max(bbox.Width, bbox.Height);
                // The spot radius is 3% of the larger box side, for example 0.3 for a 10 by 4 box.
                foreach (Vector2 point in spotPositions)
                {
                    Circle2 circle = new Circle2(point, r);

                    SketchPolygon sketchPoly = new SketchPolygon(this, circle.Discretize(16));
                    sketchPoly.Filling.FillStyle = FillStyle.Solid;
                    // A spot gets the selected color when it nearly equals the hot spot; the copy
                    // added at rebuild time keeps the current hot spot among the candidates.
                    sketchPoly.Filling.FillColor = (point.NearEqual(bHotSpot)) ? colorSpotSelected : colorSpot;
                    sketchPoly.LineProps.LineStyle = LineStyle.Empty;
                    // The position goes along with the primitive; OnItemClicked reads a Vector2
                    // back from the clicked item's Tag.
                    AddPrimitive(sketchPoly, point);
                }
            }
            catch (Exception ex)
            {
                // Errors are logged, not thrown, which leaves any primitives added before the
                // failure.
                Logging.Log(this, "Redraw", ex, LoggingType.Error);
            }
        }
        #endregion
    }
}
