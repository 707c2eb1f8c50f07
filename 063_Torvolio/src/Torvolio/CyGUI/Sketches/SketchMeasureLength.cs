using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Sketches
{
    /// <summary>
    /// this class defines a sketchItem that draws the measurement of
    /// a line-segment in the corresponding sketch.
    /// i.e. the line and the length of the line are drawn in the same sketch.
    /// </summary>
    public class SketchMeasureLength : SketchPrimitive
    {
        // ------------------------------------------------- [ Member Variables ]
        private bool m_disposed;

        protected int distance;                                 // the distance to the measured line.
        private int m_borderLength = SPACE_BORDER_LENGTH;       // the length of lines that mark the measured distance.
        protected Line2 line = new Line2();                     // the measured line.
        protected Font font = new Font(FontFamily.GenericSansSerif, FONT_SIZE);
        protected System.Drawing.Brush brush = Brushes.Black;   // the brush used for drawing of the distance-text
        protected bool resizeText = true;                       // defines whether the distance-label should change its size depending on the sketch zoom.
        protected bool adjustDistance = true;                   // defines whether the distance should be changed with the current zoom
        protected MoveDirection direction = MoveDirection.Right;
        protected string text = string.Empty;
        protected bool drawText = true;
        private bool m_drawLabel = true;
        private const int SPACE_BORDER_LENGTH = 5;              // constant for the length of the vertical space lines
        private const int INDENT_TEXT = 3;                      // constant for the indentation of the distance text from center
        private const float FONT_SIZE = 7f;

        #region Ctor

        /// <summary>
        /// Constructs a new object of the <see cref="SketchMeasureLength"/> class and sets the specified parent sketch.<br></br>
        /// The length and distance of the markers will be zero by default.
        /// </summary>
        /// <param name="parentSketch">The parent ISketch.</param>
        public SketchMeasureLength(ISketchDynamic parentSketch) :
            base(parentSketch)
        {
            // The parent's transformation at construction time is kept as the reference scale;
            // Draw compares the current scale against it to grow the offset and the font.
            transformation = parent.BaseSketch.Transformation;
        }


        /// <summary>
        /// Constructs a new object of the <see cref="SketchMeasureLength"/> class and sets the specified parent sketch 
        /// <br></br>and the specified <see cref="SketchMeasureLength"/> and distance.
        /// </summary>
        /// <param name="parentSketch">The parent ISketch.</param>
        /// <param name="line">The line to be measured.</param>
        /// <param name="distance">The distance of the measured line and its label.</param>
        public SketchMeasureLength(ISketchDynamic parentSketch, Line2 line, int distance) :
            base(parentSketch)
        {
            this.line.CopyValuesFrom(line);
            // A negative distance flips the dimension to the other side of the line; the magnitude
            // is kept separately in distance.
            if (distance < 0)
            {
                this.direction = MoveDirection.Left;
            }
            this.distance = Util.Abs(distance);
            transformation = parent.BaseSketch.Transformation;
        }


        /// <summary>
        /// Constructs a new object of the <see cref="SketchMeasureLength"/> class and sets the specified parent sketch 
        /// and the specified Line2 and distance.
        /// </summary>
        /// <param name="parentSketch">The parent ISketch.</param>
        /// <param name="line">The line that should be measured.</param>
        /// <param name="distance">The distance of the measured line and its label.</param>
        public SketchMeasureLength(ISketchDynamic parentSketch, Line2 line, double distance) :
            base(parentSketch)
        {
            this.line.CopyValuesFrom(line);
            if (distance < 0)
            {
                this.direction = MoveDirection.Left;
            }
            // The double distance is in world units and is converted to pixels with the parent's
            // current ScaleX, so the stored distance is always a non-negative pixel count; the
            // sign only picks the direction.
            this.distance = Util.RoundToInt(Util.Abs(distance) * parentSketch.BaseSketch.Transformation.ScaleX);
            transformation = parent.BaseSketch.Transformation;
        }

        #endregion

        #region Events

        /// <summary>
        /// Returns an object copied from this one.
        /// </summary>
        /// <returns>A system ready object clone.</returns>
        public override object Clone()
        {
            // The pixel distance is passed through the int constructor, so it is not rescaled
            // again; the direction is taken over by CopyValues, because the stored distance is
            // already non-negative.
            SketchMeasureLength clone = new SketchMeasureLength(this.parent, this.line, this.distance);
            CopyValues(clone);
            return clone;
        }


        /// <summary>
        /// Releases all resources used by this object.
        /// </summary>
        /// <param name="disposing">True, if unmanaged resources should be released, too.</param>
        /// <filterpriority>2</filterpriority>
        protected override void Dispose(bool disposing)
        {
            // m_disposed is set even when disposing is false, so a later Dispose(true) will not
            // dispose the font.
            try
            {
                if (!m_disposed)
                {
                    if (disposing && this.font != null)
                    {
                        this.font.Dispose();
                    }
                }
                m_disposed = true;
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Returns the axes aligned bounding rectangle of this SketchItem.
        /// </summary>
        /// <returns>Returns an Rectangle2D which resembles the bounding area.</returns>
        public override BBox2 GetBox()
        {
            try
            {
                return new BBox2(this.line.p1, this.line.p2);
            }
            catch (Exception e)
            {
                Logging.Log(this, nameof(GetBox), e, LoggingType.Error);
                return null;
            }
        }


        /// <summary>
        /// Draws the sketchItem into the specified graphics path.
        /// </summary> 
        /// <param name="g">The graphics representing the image that should be drawn into.</param>
        public override void Draw(Graphics g, SketchTransformation trans)
        {
            // A zero-length line has no direction to measure along, and the slope and angle math
            // below would divide by zero.
            if (Util.NearZero(this.line.Length))
            {
                return;
            }

            // definition of the label and measurement text visuals
            Pen p = new Pen(selected ? Color.Red : this.lineProps.LineColor);
            this.lineProps.SetPenStyle(p);

            // creation of points defining the line
            Point[] points = new Point[2];
            Point[] borderStart = new Point[2];
            Point[] borderEnd = new Point[2];

            // Example: distance 20 drawn at twice the reference scale gives factor 40; at half the
            // scale it would be 10, but the clamp below keeps it at 20.
            double factor = this.distance;
            if (adjustDistance)
            {
                factor *= (trans.ScaleX / this.transformation.ScaleX);
            }

            // The offset grows when zoomed in but never shrinks below the stored pixel distance.
            if (factor < this.distance)
            {
                factor = this.distance;
            }

            // The direction value multiplies the offset, so it sets which side of the line the
            // dimension is drawn on.
            int iDistance = Util.RoundToInt(factor * (int)this.direction);

            points[0] = trans.ViewManCtoDC(this.line.p1);
            points[1] = trans.ViewManCtoDC(this.line.p2);

            float fontSize = this.font.Size;

            if (this.resizeText)
            {
                fontSize *= (float)(trans.ScaleX / this.transformation.ScaleX);
            }

            // As with the offset, the label never gets smaller than the configured font size when
            // zoomed out.
            if (fontSize < this.font.Size)
            {
                fontSize = this.font.Size;
            }

            // the text used for labeling of the line is created by using the value of the sketch units
            this.text = CyMath.Util.Round(this.line.Length * this.parent.UnitFactor, this.parent.DecimalPlaces).ToString();

            if (this.drawText)
            {
                this.text += " " + this.parent.UnitName;
            }

            // creation of font (with modified size) and string size
            Font font = new Font(this.font.FontFamily, fontSize);
            SizeF stringSize = g.MeasureString(this.text, font);

            // The dimension is first laid out horizontally from p1 with the true on-screen length,
            // then rotated into place below; the projected end point is replaced.
            points[1].X = (int)(points[0].X + this.line.Length * trans.ScaleX);
            points[1].X = (int)(points[0].X + this.line.Length * trans.ScaleX);

            // Both ends are shifted by the same offset so the dimension stays parallel to the
            // measured line before rotation.
            points[0].Y += (int)iDistance;
            points[1].Y = points[0].Y;

            // Angle Calculation
            double dSteigung = (this.line.p2.y - this.line.p1.y) / (this.line.p2.x - this.line.p1.x);
            double dDeltaX = Util.Abs(this.line.p2.x - this.line.p1.x);
            double dDeltaY = Util.Abs(this.line.p2.y - this.line.p1.y);
            double dLength = Util.Sqrt((dDeltaX * dDeltaX) + (dDeltaY * dDeltaY));
            // The asin of dx over the length is the angle from the vertical; adding 270 turns a
            // horizontal line into 0 degrees, e.g. dx = length gives 270 + 90 = 360, which wraps
            // to 0.
            double dAngleTo0 = Util.ASin(dDeltaX / dLength);
            double dAngle = 270 + dAngleTo0 * 180 / Math.PI;

            // angles in the first quadrant have a different angle calc
            // because they are seen positive... somehow... when viewed in screen-coordinates
            if (dSteigung < 0)
            {
                dAngle = 90 - dAngleTo0 * 180 / Math.PI;
            }

            // rotation is being corrected if vector points to west or south
            if (this.line.p1.x > this.line.p2.x)
            {
                // Lines pointing leftward are turned half a turn so the start mark sits at p1.
                dAngle += 180;
            }

            // Keeps the angle in [0, 360) so the range test for mirroring the text works.
            if (dAngle >= 360)
            {
                dAngle -= 360;
            }

            // definition of border lengths of the start and end 
            // they should be perpendicular to the line and equal in camera-position
            borderStart[0] = new Point(points[0].X, points[0].Y + this.m_borderLength);
            borderStart[1] = new Point(points[0].X, points[0].Y - this.m_borderLength);
            borderEnd[0] = new Point(points[1].X, points[1].Y + this.m_borderLength);
            borderEnd[1] = new Point(points[1].X, points[1].Y - this.m_borderLength);

            // the origin of the rotation for the distance-text
            // the text is always printed in a centered position relating to the marked line
            int dpx = Util.Abs(points[0].X - points[1].X) / 2 - (int)stringSize.Width / 2;
            dpx += (points[0].X > points[1].X) ? points[1].X : points[0].X;

            int dpy; // is going be defined later;

            // mirroring the text if it comes out in the wrong position (reads from right to left)
            double fontAngle = dAngle;

            // Between 90 and 270 degrees the text would read upside down, so it is turned by 180
            // degrees and moved to the other side of the marks.
            if (dAngle < 270 && dAngle > 90)
            {
                dpy = (int)(borderEnd[1].Y + 2 + stringSize.Height);
                fontAngle = dAngle - 180;
            }
            else
            {
                dpy = (int)(borderEnd[1].Y - 2 - stringSize.Height);
            }

            // === Setting and rotating transform ===
            // The canvas is moved 
            // * back to its origin
            // * rotated 
            // * moved back to position that is
            // the mark-measurement is always in a correct position rotate.
            Matrix state = g.Transform;

            Matrix mx = new Matrix();

            // The rotation pivot is p1 before the offset was applied, so the line and its offset
            // turn together around the measured point.
            mx.Translate(-points[0].X, -(points[0].Y - iDistance), MatrixOrder.Append);
            mx.Rotate((float)dAngle, MatrixOrder.Append);
            mx.Translate(points[0].X, (points[0].Y - iDistance), MatrixOrder.Append);
            g.Transform = mx;

            // measurement marks for a distance that is smaller than 5px (a "magic number"):
            // the arrows are drawn outside of the marked line.
            Vector2 rotationVector;
            // When the ends are closer than the border length, arrows are drawn pointing inward
            // from outside, with extension lines 10 px long, so the marks stay visible.
            if (Math.Abs(points[0].X - points[1].X) < SPACE_BORDER_LENGTH)
            {
                Point start = new Point(points[0].X - SPACE_BORDER_LENGTH * 2, points[0].Y);
                Point end = new Point(points[1].X + SPACE_BORDER_LENGTH * 2, points[0].Y);
                Point[] lowPolyStart = new Point[3];
                lowPolyStart[0] = new Point(points[0].X - 3, points[0].Y + 3);
                lowPolyStart[1] = new Point(points[0].X - 3, points[0].Y - 3);
                lowPolyStart[2] = new Point(points[0].X, points[0].Y);

                g.FillPolygon(p.Brush, lowPolyStart);
                g.DrawPolygon(p, lowPolyStart);
                Point[] lowPolyEnd = new Point[3];
                lowPolyEnd[0] = new Point(points[1].X + 3, points[0].Y + 3);
                lowPolyEnd[1] = new Point(points[1].X + 3, points[0].Y - 3);
                lowPolyEnd[2] = new Point(points[1].X, points[0].Y);

                g.FillPolygon(p.Brush, lowPolyEnd);
                g.DrawPolygon(p, lowPolyEnd);

                g.DrawLine(p, start, points[0]);
                g.DrawLine(p, points[1], end);
            }
            else
            {
                g.DrawLine(p, points[0], points[1]);
            }

            g.DrawLine(p, borderStart[0], borderStart[1]);
            g.DrawLine(p, borderEnd[0], borderEnd[1]);

            // The same pivot as the drawing matrix, used to rotate the text anchor and the
            // selection polygon by hand.
            rotationVector = new Vector2(points[0].X, points[0].Y - iDistance);

            // === Moving component ===
            if (this.m_drawLabel)
            {
                // Label And Distanz 
                // the string gets rotated as well as the marked line.
                // dpy is a result of dAngle, as is dpx.
                double yPos = dpy + 0.5f * stringSize.Height;
                // A label wider than the line is pushed a further border length away so it does
                // not overlap the marks.
                if (stringSize.Width > Util.Abs(points[0].X - points[1].X))
                {
                    yPos += (dAngle != fontAngle) ? this.m_borderLength : -this.m_borderLength;
                }

                // A mirrored label is anchored at its far end because it is rotated by an extra
                // 180 degrees.
                Vector2 textPoint = new Vector2(((dAngle != fontAngle) ? dpx + stringSize.Width : dpx), yPos);
                textPoint.Rotate(rotationVector, Util.DegreesToRadians(dAngle));

                dpx = (int)textPoint.x;
                dpy = (int)textPoint.y;

                // The text gets its own rotation about its already rotated anchor, using fontAngle
                // so it always reads left to right.
                mx.Dispose();
                mx = new Matrix();
                mx.Translate(-dpx, -dpy, MatrixOrder.Append);
                mx.Rotate((float)fontAngle, MatrixOrder.Append);
                mx.Translate(dpx, dpy, MatrixOrder.Append);
                g.Transform = mx;

                if (selected)
                {
                    g.DrawString(this.text, font, Brushes.Red, dpx, dpy);
                }
                else
                {
                    g.DrawString(this.text, font, this.brush, dpx, dpy);
                }
            }

            // The original transform must be restored before returning, or every later item would
            // be drawn rotated.
            g.Transform = state;
            state.Dispose();
            mx.Dispose();

            // The scaled font is created on each draw and belongs to this call only; the member
            // font is left alone.
            font.Dispose();

            //Measurement Points
            this.selectPoly.Points.Clear();
            // The hit area is the four border mark ends padded by 3 px, rotated like the drawing
            // so clicks match what is shown.
            this.selectPoly.Points.Add(new Vector2(borderStart[0].X, borderStart[0].Y + 3));
            this.selectPoly.Points.Add(new Vector2(borderStart[1].X, borderStart[1].Y - 3));
            this.selectPoly.Points.Add(new Vector2(borderEnd[0].X, borderEnd[0].Y + 3));
            this.selectPoly.Points.Add(new Vector2(borderEnd[1].X, borderEnd[1].Y - 3));
            this.selectPoly.Rotate(rotationVector, Util.DegreesToRadians(dAngle));
            p.Dispose();
        }

        #endregion

        #region File IO
        /// <summary>
        /// Copies the settings the constructor does not take, including font, brush, direction,
        /// text flags and label flag.
        /// </summary>
        protected override void CopyValues(SketchPrimitive clone)
        {
            base.CopyValues(clone);
            SketchMeasureLength c = clone as SketchMeasureLength;

            if (c == null)
            {
                return;
            }

            c.m_borderLength = m_borderLength;
            c.resizeText = resizeText;
            c.adjustDistance = adjustDistance;
            c.direction = direction;
            c.drawText = drawText;
            c.m_drawLabel = m_drawLabel;
            c.brush = brush;
            c.font.Dispose();
            c.font = (Font)font.Clone();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the length of the horizontal measurement lines.
        /// </summary>
        /// <value>The line length.</value>
        public int BorderLength
        {
            // Sets the half-length in pixels of the perpendicular end marks, drawn in both
            // directions from the line.
            get { return m_borderLength; }
            set { m_borderLength = value; }
        }


        /// <summary>
        /// Gets or sets whether or not the text should resize with the sketch's zoom.
        /// </summary>
        /// <value>True, if the textsize should be resized in relation to the sketchsize, false if it shouldn't.</value>
        public bool ResizeText
        {
            get { return resizeText; }
            set { resizeText = value; }
        }


        /// <summary>
        /// Gets or sets the value which defines whether the distance between the measured line and 
        /// its label-text is being changed with the sketch's zoom.
        /// </summary>
        /// <value>The value defining whether the distance between the measured line and its label-text is being changed with the sketch's zoom or not.</value>
        public bool AdjustDistance
        {
            get { return this.adjustDistance; }
            set { this.adjustDistance = value; }
        }

        /// <summary>
        /// Gets or sets the value which defines whether the unit name is appended to the label-text.
        /// </summary>
        /// <value>The value defining whether the unit name should be displayed behind the measured length.</value>
        public bool DrawText
        {
            get { return this.drawText; }
            set { this.drawText = value; }
        }

        /// <summary>
        /// Gets or sets a value which defines whether or not the label should be drawn.
        /// </summary>
        public bool DrawLabel
        {
            get { return this.m_drawLabel; }
            set { this.m_drawLabel = value; }
        }


        /// <summary>
        /// Gets or sets the direction of dimensioning.
        /// </summary>
        /// <value>The direction in which the label and the two lines point.</value>
        public MoveDirection Direction
        {
            get { return this.direction; }
            set { this.direction = value; }
        }

        #endregion
    }
}
