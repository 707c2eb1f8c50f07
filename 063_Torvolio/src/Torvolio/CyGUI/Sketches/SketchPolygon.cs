/*
 * Draws a 2D view of a polygon into a sketch, either filled with a brush or clipped to an image
 * that can be rotated, offset and tiled, and outlines it with the line properties inherited from
 * SketchPrimitive. The polygon is always held as a Poly3; Poly2 input is lifted to z 0. Each Draw
 * maps the points to device coordinates, paints the fill, then the outline, and rebuilds the
 * selection polygon from the same device points so hit-testing follows the last drawn view. The
 * cached min and max points are the polygon's extent, used by SetTransformation to fit the polygon
 * into a viewport of a given size.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using PointF = System.Drawing.PointF;

namespace Torvolio.CyGUI.Sketches
{
    /// <summary>
    /// a class representing a sketch-item that draws a possibly filled polygon.
    /// </summary>
    public class SketchPolygon : SketchPrimitive
    {
        #region Member Variables

        /// <summary>
        /// Drawn in the x/y plane; the z values play no part in drawing or in the bounding box.
        /// </summary>
        private Poly3 polygon;                                      // the polygon itself
        private bool m_imageTiled = false;                          // draw image tiled?
        private bool m_disposed;
        /// <summary>
        /// In radians; Draw converts it to degrees for the GDI+ matrix.
        /// </summary>
        private double m_imageRotation = 0.0;                       // rotation of the image
        /// <summary>
        /// Pixel shifts applied to the start row and column of the image tiles in Draw.
        /// </summary>
        private double m_offsetY = 0.0;
        private double m_offsetX = 0.0;

        // for mapping
        private readonly Vector2 maxPoint = new Vector2();
        /// <summary>
        /// Extent of the polygon's points, refreshed only by RecalculateTransformationPoints; these
        /// fixed instances are handed to each new SketchTransformation.
        /// </summary>
        private readonly Vector2 minPoint = new Vector2();

        /// <summary>
        /// Fill settings default to a black hatch; the instance is never replaced, so callers and
        /// CopyValues change it in place.
        /// </summary>
        private readonly FillProperties filling = new FillProperties(FillStyle.Hatch, Color.Black);

        #endregion

        #region Ctor

        /// <summary>
        /// creates a new SketchPolygon with its parent and the poly to draw.
        /// </summary>
        /// <param name="parentSketch">the parent sketch</param>
        /// <param name="poly2">the poly to draw</param>
        public SketchPolygon(ISketchDynamic parentSketch, Poly2 poly2)
            : base(parentSketch)
        {
            // The extent has to be known before SetTransformation can be called.
            this.polygon = new Poly3(poly2, 0.0);
            RecalculateTransformationPoints();
        }

        public SketchPolygon(ISketchDynamic parentSketch, Poly3 poly3)
            : base(parentSketch)
        {
            // Cloned, so later changes to the caller's Poly3 do not reach this item.
            this.polygon = (Poly3)poly3.Clone();
            RecalculateTransformationPoints();
        }
        #endregion

        #region IClonable Members

        /// <summary>
        /// returns a deep copy of the SketchItem
        /// </summary>
        /// <returns>a deep copy of the SketchItem</returns>
        public override object Clone()
        {
            // The constructor clones the polygon, so the clone owns its own points.
            SketchPolygon clone = new SketchPolygon(this.parent, this.polygon);
            CopyValues(clone);
            return clone;
        }

        #endregion

        #region IDisposable implementation


        /// <summary>
        /// Releases all resources used by this object.
        /// </summary>
        /// <param name="disposing">True, if unmanaged resources should be released, too.</param>
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Guards against disposing the fill twice when Dispose is called more than once.
                if (!m_disposed)
                {
                    if (disposing && filling != null)
                    {
                        filling.Dispose();
                    }
                }
                m_disposed = true;
            }
            finally
            {
                // Runs even if releasing the fill throws, so the line properties are always
                // released by the base.
                base.Dispose(disposing);
            }
        }

        #endregion

        #region ISketchItem Members

        /// <summary>
        /// returns a bounding box.
        /// </summary>
        /// <returns>the bounding box</returns>
        public override BBox2 GetBox()
        {
            try
            {
                BBox3 box = this.polygon.GetBBox();
                // The z range of the 3D box is dropped.
                return new BBox2(box.min.x, box.min.y, box.max.x, box.max.y);
            }
            catch (Exception e)
            {
                Logging.Log(this, "GetBBox", e, LoggingType.Error);
                return null;
            }
        }


        /// <summary>
        /// draws the sketchItem into the specified graphics path.
        /// </summary> 
        /// <param name="g">the graphics to draw into</param>
        public override void Draw(Graphics g, SketchTransformation trans)
        {
            // Sized from PointCount while the loop runs to Points.Count; both count the same point
            // list.
            Point[] poly = new Point[this.polygon.PointCount];

            for (int i = 0; i < this.polygon.Points.Count; i++)
            {
                poly[i] = trans.ViewManCtoDC(new Vector2(this.polygon.Points[i]));
            }

            // May return null, in which case no outline is drawn.
            Pen pen = this.lineProps.CreatePen(g);

            if (pen != null && this.selected)
            {
                pen.Color = Color.Red;
            }
            

            // The brush is built for the device-space bounds of the polygon so gradients or
            // hatches line up with what is drawn.
            Brush brush = this.filling.CreateBrush(DrawUtil.ComputeBounds(poly));

            if (this.filling.Image != null)
            {
                // Every path point is marked as a line point, giving a straight-edged clip region
                // through the device points.
                byte[] types = new byte[this.polygon.PointCount];
                for (int i = 0; i < types.Length; i++)
                {
                    types[i] = 1;
                }

                // The saved state holds the clip and transform, and Restore below puts both back
                // after the image is drawn.
                GraphicsState gs = g.Save();
                GraphicsPath clipRegion = new GraphicsPath(poly, types);

                g.SetClip(clipRegion);

                // Calculating of startpoint
                Poly2 bounds = new Poly2();

                foreach (Point p in poly)
                {
                    bounds.Points.Add(new Vector2(p.X, p.Y));
                }

                BBox2 box = bounds.GetBBox();

                // Box size in device pixels, slightly shrunk; height also serves as the y position
                // of the first image drawn.
                int width = (int)(box.max.x - box.min.x) - 2;
                int height = (int)(box.max.y - box.min.y - 1.0);

                Matrix rotation = new Matrix();
                // Image coordinates start at the box's lower-left corner in device space, rotated
                // about that corner by ImageRotation.
                rotation.Translate((float)box.min.x, (float)box.max.y);
                rotation.Rotate((float)Util.RadiansToDegrees(this.m_imageRotation));
                g.Transform = rotation;

                int tileExtent;
                if (box.Width > box.Height) // Horizontal
                {
                    // Whole tiles needed to cover the longer side plus one, in pixels; for a width
                    // of 250 and a 100 px image, 250 / 100 + 1 = 3 tiles, so 300.
                    tileExtent = width / this.filling.Image.Width + 1;
                    tileExtent *= this.filling.Image.Width;
                }
                else // vertical
                {
                    tileExtent = height / this.filling.Image.Height + 1;
                    tileExtent *= this.filling.Image.Height;
                }

                // Tiling starts one tile extent to the left so the rotated image still covers the
                // clip region.
                int startX = -tileExtent + (int)this.m_offsetX;
                // Rounds max.y down to a multiple of the image height; for max.y 530 and height
                // 100 this gives 500.
                int begOffY = (int)(box.max.y / this.filling.Image.Height);
                begOffY *= this.filling.Image.Height;
                int offsetOffY = -tileExtent - begOffY;

                if (box.Width > box.Height) // Horizontal
                {
                    double faktor = (int)(Math.Abs(offsetOffY) + box.min.y) / (double)this.filling.Image.Height;
                    int intFaktor = (int)Math.Ceiling(faktor);
                    offsetOffY = (int)((offsetOffY / faktor) * (intFaktor));
                }
                else if (box.Width < box.Height)
                {
                    // Snaps the start column to a whole number of image widths; with startX -250
                    // and width 100, ceil(2.5) = 3 and startX becomes -300.
                    int intFaktor = (int)Math.Ceiling((double)Math.Abs(startX) / this.filling.Image.Width);
                    startX = -this.filling.Image.Width * intFaktor;
                }

                offsetOffY = offsetOffY - (int)this.m_offsetY;


                while (startX < box.max.x + tileExtent)
                {
                    // Without tiling, exactly one image is drawn and the loop ends at the break
                    // below.
                    g.DrawImage(this.filling.Image, new System.Drawing.Point(startX, height));

                    if (!this.m_imageTiled)
                    {
                        break;
                    }

                    // Draws one column of images from the computed top down past twice the box's
                    // lower edge plus a tile extent.
                    for (height = offsetOffY; height < box.max.y * 2 + tileExtent; height += this.filling.Image.Height)
                    {
                        g.DrawImage(this.filling.Image, new System.Drawing.Point(startX, height));
                    }

                    startX += this.filling.Image.Width;
                }

                // Restores clip and transform before the outline is drawn, so the outline is
                // neither clipped nor rotated.
                g.Restore(gs);
                clipRegion.Dispose();
                rotation.Dispose();
            }
            else if (brush != null)
            {
                // A brush fill is used only when the filling has no image.
                g.FillPolygon(brush, poly);
            }

            if (pen != null)
            {
                g.DrawPolygon(pen, poly);
            }

            #region Selection poly calculation

            // we don't trust selectPoly.points.count here
            selectPoly.Points.Clear();

            for (int i = 0; i < poly.Length; i++)
            {
                // Stored in device coordinates, so hit-testing works on screen positions.
                selectPoly.Points.Add(new Vector2(poly[i].X, poly[i].Y));
            }

            #endregion

            #region release resources
            // Pen and brush are created per draw and released here.
            if (pen != null)
            {
                pen.Dispose();
            }

            if (brush != null)
            {
                brush.Dispose();
            }

            #endregion
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// shows the whole sketch in the windows and sets the transformations.
        /// </summary>
        public SketchTransformation SetTransformation(Size size)
        {
            return SetTransformation(size, false);
        }

        /// <summary>
        /// shows the whole sketch in the windows and sets the transformations.
        /// </summary>
        public SketchTransformation SetTransformation(Size size, bool distorted)
        {
            this.RecalculateTransformationPoints();

            int vWidth = size.Width;
            int vHeight = size.Height;

            // The new transformation is stored as well as returned; distorted is passed through to
            // SketchTransformation unchanged.
            return this.transformation = new SketchTransformation(new System.Drawing.Rectangle(0, 0, vWidth, vHeight), this.minPoint, this.maxPoint, distorted);
        }

        #endregion

        #region Private Functions

        private void RecalculateTransformationPoints()
        {
            // Sentinels so the first point sets both extremes; with no points min stays at 1e99
            // and max at -1e99.
            this.minPoint.SetValues(1e99, 1e99);
            this.maxPoint.SetValues(-1e99, -1e99);

            for (int i = 0; i < this.polygon.PointCount; i++)
            {
                this.minPoint.x = Util.Min(this.minPoint.x, this.polygon.Points[i].x);
                this.minPoint.y = Util.Min(this.minPoint.y, this.polygon.Points[i].y);

                this.maxPoint.x = Util.Max(this.maxPoint.x, this.polygon.Points[i].x);
                this.maxPoint.y = Util.Max(this.maxPoint.y, this.polygon.Points[i].y);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Color & Hatching
        /// </summary>
        public FillProperties Filling
        {
            // Get only; change fill style, color or image on the returned object.
            get { return this.filling; }
        }


        /// <summary>
        /// gets or sets the Polygon as Poly2 (z-value ignored)
        /// </summary>
        public Poly2 Polygon
        {
            // A new Poly2 is built on each get, without the z axis.
            get { return new Poly2(this.polygon, Util.AxisType.Z); }
            set
            {
                this.polygon = new Poly3(value, 0.0);

                // Only when this item is its parent's base sketch is the transformation refitted
                // to the parent's virtual size; otherwise the cached extent keeps its old values
                // until SetTransformation runs.
                if (this.parent.BaseSketch == this)
                {
                    this.SetTransformation(this.parent.VirtualSize);
                }
            }
        }

        public Poly3 Polygon3
        {
            get { return this.polygon; }
            set
            {
                // Stores the given instance itself, unlike the constructor, which clones.
                this.polygon = value;

                if (this.parent.BaseSketch == this)
                {
                    this.SetTransformation(this.parent.VirtualSize);
                }
            }
        }

        /// <summary>
        /// gets or Sets whether the image in the polygon is being drawn as a Tiled Background
        /// </summary>
        public bool ImageTiled
        {
            get { return this.m_imageTiled; }
            set { this.m_imageTiled = value; }
        }

        /// <summary>
        /// Gets or sets the angle of the Filling-Image in radians
        /// </summary>
        public double ImageRotation
        {
            get { return this.m_imageRotation; }
            set { this.m_imageRotation = value; }
        }

        /// <summary>
        /// Sets the Offset of the Filling-Image in the X Axis
        /// </summary>
        public double ImageOffsetX
        {
            get { return this.m_offsetX; }
            set { this.m_offsetX = value; }
        }

        /// <summary>
        /// Pixel shift of the filling image along the y axis.
        /// </summary>
        public double ImageOffsetY
        {
            get { return this.m_offsetY; }
            set { this.m_offsetY = value; }
        }
        #endregion

        #region File IO

        protected override void CopyValues(SketchPrimitive clone)
        {
            base.CopyValues(clone);
            SketchPolygon c = clone as SketchPolygon;

            if (c == null)
            {
                return;
            }

            // Only the fill settings are carried over here; image tiling, rotation and offsets
            // keep their defaults in the clone.
            c.filling.CopyValuesFrom(this.filling);
        }

        #endregion
    }
}
