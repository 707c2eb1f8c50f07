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
	/// Casement with a circular outline fitted into the raster cell area between its two nodes.
	/// </summary>
	[Serializable]
    public class CasementCircle : Casement
	{
        /// <summary>Initializes a new instance of the CasementCircle class.</summary>
        /// <param name="parentConstruction">Parent construction.</param>
        public CasementCircle(Construction parentConstruction) : base(parentConstruction)
        {
            // Shape is set only here; the copy and deserialize paths rely on the base class to
            // supply it.
            this.shape = new ShapeCircle();
        }

        /// <summary>Initializes a new instance of the CasementCircle class.</summary>
        /// <param name="source">The source information to be copied from.</param>
        public CasementCircle(CasementCircle source) : base(source)
        {
            // base(source) has already used source by this point, so this check comes after the
            // base constructor has run.
            if (source == null) throw new BaseArgumentNullException("source");
        }

        /// <summary>
        /// Initializes a new instance of the CasementCircle class with serialized data.
        /// </summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        protected CasementCircle(SerializationInfo info,  StreamingContext context) : base(info, context)
        {
        }
       
        /// <summary>Creates a new <see cref="CasementCircle"/> that is a copy of the current instance.</summary>
        /// <returns>A new <see cref="CasementCircle"/> that is a copy of this instance.</returns>
        public override object Clone()
        {
            CasementCircle clone = new CasementCircle(this);
            clone.ReconstructReferences(this.parent);
            return clone;
        }

        /// <summary>Gets the casement type name for representation in UI.</summary>
        /// <returns>The type of this casement.</returns>
        public override string GetTypeName()
        {
            return ResourceHelper.GetString("strCasementCircle");
        }

        /// <summary>Computes the shape of this instance.</summary>
        protected internal override void ComputeShape()
        {
            // First computed in raster coordinates for the shape preview; ComputeGeometry later
            // recomputes it in real cell area coordinates.
            Vector2 lbRaster = this.parent.Raster.GetRasterPoint(this.nodeLeftBottom);
            Vector2 rtRaster = this.parent.Raster.GetRasterPoint(this.nodeRightTop);
            this.shape.Compute(lbRaster, rtRaster);
        }

        /// <summary>Computes the geometry of this instance.</summary>
        protected internal override void ComputeGeometry()
        {
            Vector2 lb = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, false);
            Vector2 rt = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, true);
            // The shape must be in real coordinates before the base geometry step builds the
            // solids.
            this.shape.Compute(lb, rt);
            base.ComputeGeometry();
        }
	}
}
