namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    using System;
	using System.Runtime.Serialization;

    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Serialization;

    using Torvolio.CyCore.Serialization;

	using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;

    using Torvolio.CySolid;
    using Torvolio.CySolid.Collections;

	/// <summary>
	/// Abstract infill of a casement; derived classes set shape and build the solids.
	/// </summary>
	[Serializable]
    public abstract class Filling : ICloneable, ICopyable<Filling>, ISerializable
    {
        /// <summary>
        /// The parent casement.
        /// </summary>
        protected Casement parent;

        /// <summary>Filling depth.</summary>
        protected double depth;

        /// <summary>Filling depth offset.</summary>
        /// <remarks>Offset from inside to outside. Zero value means, the filling is centered.</remarks>
        protected double depthOffset;

        /// <summary>Material index for inside of the filling.</summary>
        protected int matIndexInside;

        /// <summary>Material index for outside of the filling.</summary>
        protected int matIndexOutside;

        /// <summary>The shape.</summary>
        protected Shape2 shape;

        /// <summary>Arrangement of bars.</summary>
        protected BarArrangement barArrangement;
        
        /// <summary>Creates a new <see cref="Filling"/> object that is a copy of the current instance.</summary>
        /// <returns>A new <see cref="Filling"/> object that is a copy of this instance.</returns>
        public abstract object Clone();

        /// <summary>Creates the solids.</summary>
        /// <param name="solids">The solids.</param>
        public abstract void CreateSolids(SolidCollList solids);

        /// <summary>Initializes a new instance of the Filling class.</summary>
        /// <param name="parentCasement">The parent casement.</param>
        public Filling(Casement parentCasement)
        {
            // Defaults are a depth of 0.01 with the same material on both sides, centered, with no
            // bars until requested.
            if (parentCasement == null) throw new BaseArgumentNullException("parentCasement");
            this.parent = parentCasement;
            this.depth = 0.01;
            this.depthOffset = 0.0;
            this.matIndexInside  = 1;
            this.matIndexOutside = 1;
            this.barArrangement = null;
        }

        /// <summary>Initializes a new instance of the Filling class.</summary>
        /// <param name="source">The source information to be copied from.</param>
        public Filling(Filling source)
        {
            if (source == null) throw new BaseArgumentNullException("source");
            // The shape is cloned and must not be null in the source; parent and bars are taken
            // over by CopyFillingValuesTo.
            this.shape = (Shape2)source.shape.Clone();
            source.CopyFillingValuesTo(this);
        }

        /// <summary>Initializes a new instance of the Filling class with serialized data.</summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        protected Filling(SerializationInfo info,  StreamingContext context)
        {
            this.depth           = info.GetDouble("depth");
            this.depthOffset     = info.GetDouble("depthOffset");
            this.matIndexInside  = info.GetInt32 ("matIndexInside");
            this.matIndexOutside = info.GetInt32 ("matIndexOutside");
            // parent is not set here; ReconstructReferences must be called before using Parent or
            // BarArrangement.
            this.shape           = (Shape2)info.GetValue("shape", typeof(Shape2));
            
            this.barArrangement = null;
            try
            {
                SerializationContext sc = context.Context as SerializationContext;

                // Bars are read only from file versions that contain them, or when loading through
                // ObjectGroupLoader; otherwise they stay null.
                if (DocumentLoader.CheckFileVersion(context, 0, 6) || ConstructionLoader.CheckFileVersion(context, 0, 2) ||
                    (sc != null ? sc.CurrentLoader : null) is ObjectGroupLoader)
                {
                    barArrangement = (BarArrangement)info.GetValue("barArrangement", typeof(BarArrangement));
                }
            }
            catch (Exception e)
            {
                // Any failure only leaves the bars null and is logged at debug level, so loading
                // still succeeds.
                Logging.Log(this, "Deserialization constructor", e, LoggingType.Debug);
            }
        }

        #region ICopyable<Filling> Members

        /// <summary>Copies the values from this instance to another.</summary>
        /// <param name="destination">The object the values shall be copied to.</param>
        public virtual void CopyValuesTo(Filling destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            if (destination == this) return;
            destination.CopyValuesFrom(this);
        }

        /// <summary>Copies the values from the source to this instance.</summary>
        /// <param name="source">The object the values be copied from.</param>
        public virtual void CopyValuesFrom(Filling source)
        {
            if (source == null) throw new BaseArgumentNullException("source");
            if (source == this) return;

            source.CopyFillingValuesTo(this);
            // Copied into the existing shape so references to it stay valid; this requires
            // this.shape to be non-null.
            this.shape.CopyValuesFrom(source.shape);
        }

        #endregion

        #region ISerializable Members

        /// <summary>Implements the ISerializable interface and returns the data needed to serialize the object.</summary>
        /// <param name="info">The serializationInfo to populate with data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("depth",           this.depth);
            info.AddValue("depthOffset",     this.depthOffset);
            info.AddValue("matIndexInside",  this.matIndexInside);
            info.AddValue("matIndexOutside", this.matIndexOutside);
            info.AddValue("shape",           this.shape);
            info.AddValue("barArrangement",  this.barArrangement);
        }

        #endregion

        #region properties

        /// <summary>Gets the parent casement.</summary>
        public Casement Parent
        {
            get { return this.parent; }
        }

        /// <summary>Gets or sets the depth.</summary>
        public double Depth
        {
            get { return this.depth; }
            set { this.depth = value; }
        }

        /// <summary>Gets or sets the depth offset.</summary>
        /// <remarks>Offset from the casement depth offset. Zero value means, the filling is centered.</remarks>
        public double DepthOffset
        {
            get { return this.depthOffset; }
            set { this.depthOffset = value; }
        }

        /// <summary>Gets or sets the material index.</summary>
        public int MaterialIndex
        {
            // Returns -1 when the two sides differ, so a caller can show a mixed state; setting
            // assigns both sides.
            get { if (this.matIndexInside == this.matIndexOutside) return matIndexOutside; else return -1; }
            set { this.matIndexInside = value; this.matIndexOutside = value; }
        }

        /// <summary>Gets or sets the material index for inside the frame.</summary>
        public int MaterialIndexInside
        {
            get { return this.matIndexInside; }
            set { this.matIndexInside = value; }
        }

        /// <summary>Gets or sets the material index for outside the frame.</summary>
        public int MaterialIndexOutside
        {
            get { return this.matIndexOutside; }
            set { this.matIndexOutside = value; }
        }

        /// <summary>Gets the shape.</summary>
        public Shape2 Shape
        {
            get { return this.shape; }
        }

        /// <summary>Gets the bar arrangement.</summary>
        /// <returns>The bar arrangement</returns>
        public BarArrangement BarArrangement
        {
            get
            {
                // Created on first access with the parent's default bar profile, so reading this
                // property can add bars to a filling.
                if (this.barArrangement == null)
                {
                    this.barArrangement = new BarArrangement(this, this.parent.Parent.DefaultBarsProfile);
                }
                return this.barArrangement;
            }
        }

        #endregion

        /// <summary>Recompute references after deserialization.</summary>
        /// <param name="parentCasement">The parent casement.</param>
        protected internal virtual void ReconstructReferences(Casement parentCasement)
        {
            this.parent = parentCasement;
            // Bars get their owner back after the parent is set, so the order matters.
            if (this.barArrangement != null) this.barArrangement.ReconstructReferences(this);
        }

        /// <summary>Compute geometry.</summary>
        /// <param name="innerContour">The inner contour.</param>
        protected internal virtual void ComputeGeometry(Poly2 innerContour)
        {
            this.shape.Contour.CopyValuesFrom(innerContour);
            // Bars are recomputed only after the new contour is in place.
            if (this.barArrangement != null) barArrangement.ComputeGeometry();
        }

        /// <summary>Copies the filling values of this instance to another filling.</summary>
        /// <param name="destination">The filling which receives the values from this instance.</param>
        private void CopyFillingValuesTo(Filling destination)
        {
            // The destination takes on the source's parent, so a clone attached elsewhere needs
            // ReconstructReferences.
            destination.parent          = this.parent;
            destination.depth           = this.depth;
            destination.depthOffset     = this.depthOffset;
            destination.matIndexInside  = this.matIndexInside;
            destination.matIndexOutside = this.matIndexOutside;

            if (this.barArrangement != null)
            {
                // Existing bars are updated in place; a null source clears the destination's bars.
                if (destination.barArrangement != null) destination.barArrangement.CopyValuesFrom(this.barArrangement);
                else                                    destination.barArrangement = (BarArrangement)this.barArrangement.Clone();
            }
            else
            {
                destination.barArrangement = null;
            }
        }
    }
}
