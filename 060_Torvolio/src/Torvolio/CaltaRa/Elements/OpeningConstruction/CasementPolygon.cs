namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    using System;
    using System.Runtime.Serialization;

    using Torvolio.PrilaZo;

    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;

	/// <summary>
	/// Casement whose quadrilateral outline is bent by per-corner offsets stored in translation.
	/// </summary>
	[Serializable]
    public class CasementPolygon : Casement
    {
        private Quadrangle2 translation;
        /// <summary>
        /// Minimum distance between added polygon points, so vertices that nearly coincide are not
        /// added.
        /// </summary>
        private const double minDist = 0.001;

        /// <summary>Initializes a new instance of the CasementPolygon class.</summary>
        /// <param name="parentConstruction">Parent construction.</param>
        public CasementPolygon(Construction parentConstruction) : base(parentConstruction)
        {
            this.translation = new Quadrangle2();
            this.shape       = new ShapePoly();
        }

        /// <summary>Initializes a new instance of the CasementPolygon class.</summary>
        /// <param name="source">The source information to be copied from.</param>
        public CasementPolygon(CasementPolygon source) : base(source)
        {
            if (source == null) throw new BaseArgumentNullException("source");
            // Deep copy, so later edits to the clone's offsets do not change the source.
            this.translation = new Quadrangle2(source.translation);
        }

        /// <summary>Initializes a new instance of the CasementPolygon class with serialized data.</summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        protected CasementPolygon(SerializationInfo info,  StreamingContext context) : base(info, context)
        {
            this.translation = (Quadrangle2)info.GetValue("translation", typeof(Quadrangle2));
        }

        /// <summary>Creates a new <see cref="CasementPolygon"/> that is a copy of the current instance.</summary>
        /// <returns>A new <see cref="CasementPolygon"/> that is a copy of this instance.</returns>
        public override object Clone()
        {
            CasementPolygon clone = new CasementPolygon(this);
            clone.ReconstructReferences(this.parent);
            return clone;
        }

        /// <summary>Copys the values from source to this instance.</summary>
        /// <param name="source">The source instance to be copied.</param>
        /// <exception cref="BaseArgumentException">'source' does not have the type 'CasementPolygon'.</exception>
        public override void CopyValuesFrom(Casement source)
        {
            base.CopyValuesFrom(source);
            if (source == this) return;

            CasementPolygon sourcePoly = source as CasementPolygon;
            if (sourcePoly == null) throw new BaseArgumentException("Parameter has not type 'CasementPolygon'.", "source");

            // Copied in place when a translation already exists, so anyone holding Translation
            // keeps seeing current values.
            if (this.translation == null) this.translation = new Quadrangle2(sourcePoly.translation);
            else                          this.Translation.CopyValuesFrom(sourcePoly.translation);
        }

        /// <summary>Implements the ISerializable interface and returns the data needed to serialize the object.</summary>
        /// <param name="info">The serializationInfo to populate with data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("translation", this.translation);
        }

        /// <summary>Gets the translation.</summary>
        public Quadrangle2 Translation
        {
            get { return this.translation; }
        }

        /// <summary>Gets the casement type name for representation in UI.</summary>
        /// <returns>The type of this casement.</returns>
        public override string GetTypeName()
        {
            return ResourceHelper.GetString("strCasementPolygon");
        }

        /// <summary>Computes the shape of this instance.</summary>
        protected internal override void ComputeShape()
        {
            Vector2 lbRaster = this.parent.Raster.GetRasterPoint(this.nodeLeftBottom);
            Vector2 rtRaster = this.parent.Raster.GetRasterPoint(this.nodeRightTop);
            // GetTranslation can scale down the offsets in translation itself, so a too small
            // raster shrinks the stored values for good.
            Poly2 poly = GetTranslation(rtRaster.x - lbRaster.x, rtRaster.y - lbRaster.y, this.translation);
            this.shape.Contour.CopyValuesFrom(poly);
            // The contour is set first and then fitted by Compute to the raster rectangle.
            this.shape.Compute(lbRaster, rtRaster);
        }

        /// <summary>Computes the geometry of this instance.</summary>
        protected internal override void ComputeGeometry()
        {
        	Poly2 poly = null;
        	// A single cell casement uses a polygon stored on the raster cell, when there is one,
        	// in place of the translated outline.
        	if (this.SingleCellCasement)
        	{
        		poly = this.parent.GetRasterCell(this.nodeLeftBottom.NodeX, this.nodeLeftBottom.NodeY).Tag as Poly2;
        	}
            if (poly != null)
            {
                this.shape.Contour.CopyValuesFrom(poly);
            }
            else
            {
                // Otherwise the existing contour is fitted to the real cell area bounds.
                Vector2 leftBottom = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, false);
                Vector2 rightTop   = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, true);
                this.shape.Compute(leftBottom, rightTop);
            }
            base.ComputeGeometry();
        }

        /// <summary>Gets the polygon described by the translation.</summary>
        /// <returns>The polygon described by the translation.</returns>
        private static Poly2 GetTranslation(double width, double height, Quadrangle2 tr)
        {
            // When the top corner offsets together exceed the width they are scaled down to fit.
            // For example, 0.6 + 0.6 on width 1.0 scales each by 1/1.2 to 0.5.
            double sumTop = Util.Abs(tr.p1.x) + Util.Abs(tr.p2.x);
            if (sumTop > width)
            {
                tr.p1.x *= width / sumTop;
                tr.p2.x *= width / sumTop;
            }

            double sumBottom = Util.Abs(tr.p3.x) + Util.Abs(tr.p4.x);
            if (sumBottom > width)
            {
                tr.p3.x *= width / sumBottom;
                tr.p4.x *= width / sumBottom;
            }

            double sumLeft = Util.Abs(tr.p1.y) + Util.Abs(tr.p3.y);
            if (sumLeft > height)
            {
                tr.p1.y *= height / sumLeft;
                tr.p3.y *= height / sumLeft;
            }

            double sumRight = Util.Abs(tr.p2.y) + Util.Abs(tr.p4.y);
            if (sumRight > height)
            {
                tr.p2.y *= height / sumRight;
                tr.p4.y *= height / sumRight;
            }

            // Counter-clockwise from the bottom left; a corner with offsets on both axes becomes
            // two points, cutting off that corner.
            Poly2 poly = new Poly2();
            poly.Closed = true;

            // add left, right, top and bottom slope points
            if (!Util.NearZero(tr.p3.x) && !Util.NearZero(tr.p3.y)) poly.AddPoint(new Vector2(tr.p3.x, 0.0));                        // left, bottom
            else                                                    poly.AddPoint(new Vector2(tr.p3.x, tr.p3.y));

            if (!Util.NearZero(tr.p4.x) && !Util.NearZero(tr.p4.y)) { poly.AddPoint(new Vector2(width + tr.p4.x, 0),      minDist);    // right, bottom
                                                                      poly.AddPoint(new Vector2(width, tr.p4.y), minDist); }     // bottom, right
            else                                                      poly.AddPoint(new Vector2(width + tr.p4.x, tr.p4.y), minDist);

            if (!Util.NearZero(tr.p2.x) && !Util.NearZero(tr.p2.y)) { poly.AddPoint(new Vector2(width, height + tr.p2.y), minDist);     // right, top
                                                                      poly.AddPoint(new Vector2(width + tr.p2.x, height), minDist); }   // top, right
            else                                                      poly.AddPoint(new Vector2(width + tr.p2.x, height + tr.p2.y), minDist);

            if (!Util.NearZero(tr.p1.x) && !Util.NearZero(tr.p1.y)) { poly.AddPoint(new Vector2(tr.p1.x, height), minDist);              // left, top
                                                                      poly.AddPoint(new Vector2(0, height + tr.p1.y), minDist); }       // top, left
            else                                                      poly.AddPoint(new Vector2(tr.p1.x, height + tr.p1.y), minDist);

            // Closes the left bottom cut started by the first point; it is omitted when that
            // corner had no cut.
            if (!Util.NearZero(tr.p3.x) && !Util.NearZero(tr.p3.y))   poly.AddPoint(new Vector2(0.0, tr.p3.y), minDist);               // left, bottom

            return poly;
        }
    }
}
