namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    using System;
    using System.Runtime.Serialization;

    using Torvolio.PrilaZo;

    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyVisu;
    using Torvolio.CySolid;
    using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

	/// <summary>
	/// Casement with a round or pointed arch outline; the top and bottom rises are kept in sync
	/// with its ShapeArch.
	/// </summary>
	[Serializable]
    public class CasementArch : Casement
    {
        private double archRiseTop    = 0.0;
        private double archRiseBottom = 0.0;

        /// <summary>Initializes a new instance of the CasementArch class.</summary>
        /// <param name="parentConstruction">Parent construction.</param>
		/// <param name="archType">Type of the round or pointed arch.</param>
		public CasementArch(Construction parentConstruction, ArchType archType) : this(parentConstruction, archType, null)
		{
		}
		
        /// <summary>Initializes a new instance of the CasementArch class.</summary>
        /// <param name="parentConstruction">Parent construction.</param>
		/// <param name="archType">Type of the round or pointed arch.</param>
		/// <param name="shape">The shape.</param>
        protected CasementArch(Construction parentConstruction, ArchType archType, ShapeArch shape) : base(parentConstruction)
        {
            // Derived classes may pass their own ShapeArch; otherwise a new one is created, and in
            // both cases the arch type is then applied to it.
            if (shape == null) this.shape = new ShapeArch();
            else               this.shape = shape;
            this.Shape.Type = archType;
            this.archRiseTop    = 0.0;
            this.archRiseBottom = 0.0;
        }

        /// <summary>Initializes a new instance of the CasementArch class.</summary>
        /// <param name="source">The source information to be copied from.</param>
        public CasementArch(CasementArch source) : base(source)
        {
            if (source == null) throw new BaseArgumentNullException("source");
            this.archRiseTop    = source.archRiseTop;
            this.archRiseBottom = source.archRiseBottom;
        }

        /// <summary>Initializes a new instance of the CasementArch class with serialized data.</summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        protected CasementArch(SerializationInfo info,  StreamingContext context) : base(info, context)
        {
            this.archRiseTop    = info.GetDouble("archRiseTop");
            this.archRiseBottom = info.GetDouble("archRiseBottom");
        }
		
        /// <summary>Creates a new <see cref="CasementArch"/> that is a copy of the current instance.</summary>
        /// <returns>A new <see cref="CasementArch"/> that is a copy of this instance.</returns>
        public override object Clone()
        {
            CasementArch clone = new CasementArch(this);
            // The copy constructor leaves parent references pointing at the source, so they are
            // rebound here to the same parent construction.
            clone.ReconstructReferences(this.parent);
            return clone;
        }

        /// <summary>Copys the values from source to this instance.</summary>
        /// <param name="source">The source instance to be copied.</param>
        /// <exception cref="BaseArgumentException">'source' does not have the type 'CasementArch'.</exception>
        public override void CopyValuesFrom(Casement source)
        {
            // The base copy runs before the self and type checks, so a source of the wrong type
            // still has its base values copied before the exception.
            base.CopyValuesFrom(source);
            if (source == this) return;

            CasementArch sourceArch = source as CasementArch;
            if (sourceArch == null) throw new BaseArgumentException("Parameter has not type 'CasementArch'.", "source");

            this.archRiseTop    = sourceArch.archRiseTop;
            this.archRiseBottom = sourceArch.archRiseBottom;
        }

        /// <summary>Implements the ISerializable interface and returns the data needed to serialize the object.</summary>
        /// <param name="info">The serializationInfo to populate with data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("archRiseTop",    this.archRiseTop);
            info.AddValue("archRiseBottom", this.archRiseBottom);
        }
        
        /// <summary>Gets or sets the type of the round or pointed arch.</summary>
        public ArchType ArchType
        {
	        get { return this.Shape.Type; }
	        set { this.Shape.Type = value; }
        }
        
        /// <summary>Gets or sets the arch top rise.</summary>
        public double ArchRiseTop
        {
        	get { return this.archRiseTop; }
        	set
        	{
                this.archRiseTop  = value;
                // Also pushed into the shape so the next Compute uses the new rise right away.
                this.Shape.ArchRiseTop = this.archRiseTop;
        	}
        }
        
        /// <summary>Gets or sets the arch bottom rise.</summary>
        public double ArchRiseBottom
        {
        	get { return this.archRiseBottom; }
        	set
        	{
	            this.archRiseBottom  = value;
	            this.Shape.ArchRiseBottom = this.archRiseBottom;
        	}
        }
        
        /// <summary>Gets the shape.</summary>
        new private ShapeArch Shape
        {
            // Hides the base Shape with a typed view; this returns null only if the shape field
            // was replaced with a non-arch shape.
            get { return this.shape as ShapeArch; }
        }
        
        /// <summary>Gets the casement type name for representation in UI.</summary>
        /// <returns>The Name for this casement type.</returns>
        public override string GetTypeName()
        {
            if (this.ArchType == ArchType.Pointed) return ResourceHelper.GetString("strCasementArchPointed");
            else return ResourceHelper.GetString("strCasementArch");
        }

        /// <summary>Computes the shape of this instance.</summary>
        protected internal override void ComputeShape()
        {
            Vector2 lbRaster = this.parent.Raster.GetRasterPoint(this.nodeLeftBottom);
            Vector2 rtRaster = this.parent.Raster.GetRasterPoint(this.nodeRightTop);

            if (this.nodeLeftOutside != null)
            {
                Vector2 loRaster = this.parent.Raster.GetRasterPoint(this.nodeLeftOutside);
                // Distance from the outer left node to this casement's left edge in raster units,
                // measured before the shape is computed.
                this.Shape.DistanceLeft = lbRaster.x - loRaster.x;
            }

            if (this.nodeRightOutside != null)
            {
                Vector2 roRaster = this.parent.Raster.GetRasterPoint(this.nodeRightOutside);
                this.Shape.DistanceRight = roRaster.x - rtRaster.x;
            }

            this.shape.Compute(lbRaster, rtRaster);

            // Compute may change the rises, for example by clamping, so the fields take their
            // values back from the shape.
            this.archRiseTop    = this.Shape.ArchRiseTop;
            this.archRiseBottom = this.Shape.ArchRiseBottom;
        }

        /// <summary>Computes the geometry of this instance.</summary>
        protected internal override void ComputeGeometry()
        {
            double rasterHeight = this.GetRasterHeight();
			Vector2 leftBottom = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, false);
			Vector2 rightTop   = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, true);

            // The rises are stored in raster units and scaled to the real cell height. For
            // example, rise 0.5 with raster height 1 and cell height 1.2 gives 0.6.
            this.Shape.ArchRiseTop    *= (rightTop.y - leftBottom.y) / rasterHeight;
            this.Shape.ArchRiseBottom *= (rightTop.y - leftBottom.y) / rasterHeight;
            this.shape.Compute(leftBottom, rightTop);
            // Restores the raster-unit rises after computing, so calling this again does not
            // compound the scaling.
            this.Shape.ArchRiseTop    = this.archRiseTop;
            this.Shape.ArchRiseBottom = this.archRiseBottom;

			// The base geometry step must run after the real-size shape has been computed.
			base.ComputeGeometry();
        }
    }
}
