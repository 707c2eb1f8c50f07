namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    using System;
    using System.Runtime.Serialization;

    using Torvolio.PrilaZo;

    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;

    using Torvolio.CySolid;
    using Torvolio.CySolid.Collections;

	[Serializable]
    public class FillingSolid : Filling
    {
        /// <summary>
        /// Initializes a new instance of the FillingSolid class.
        /// </summary>
        /// <param name="parentCasement">The parent casement.</param>
        public FillingSolid(Casement parentCasement)
            : base(parentCasement)
        {
            this.shape = new ShapePoly();
        }

        /// <summary>
        /// Initializes a new instance of the FillingSolid class.
        /// </summary>
        /// <param name="source">Source filling solid.</param>
        public FillingSolid(FillingSolid source)
            : base(source)
        {
            // base(source) has already used source, so this check comes after the base constructor
            // has run.
            if (source == null) throw new BaseArgumentNullException("source");
        }

        /// <summary>
        /// Initializes a new instance of the FillingSolid class with serialized data.
        /// </summary>
        /// <param name="info">The serializationInfo from which to retrieve the data.</param>
        /// <param name="context">The source and destination of a given serialized stream.</param>
        protected FillingSolid(SerializationInfo info,  StreamingContext context)
            : base(info, context)
        {
        }
        
        /// <summary>Creates a new <see cref="FillingSolid"/> object that is a copy of the current instance.</summary>
        /// <returns>A new <see cref="FillingSolid"/> object that is a copy of this instance.</returns>
        public override object Clone()
        {
            return new FillingSolid(this);
        }

        /// <summary>Copies the values from the source to this instance.</summary>
        /// <param name="source">The object the values be copied from.</param>
        public override void CopyValuesFrom(Filling source)
        {
            base.CopyValuesFrom(source);
            // The base copy runs before the type check, so a wrong type still receives the base
            // values before the exception.
            if (source == this) return;

            if (!(source is FillingSolid)) throw new BaseArgumentException("Parameter has not type 'FillingSolid'.", "source");
        }

        /// <summary>Implements the ISerializable interface and returns the data needed to serialize the object.</summary>
        /// <param name="info">The serializationInfo to populate with data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

		public override void CreateSolids(SolidCollList solids)
		{
            if (solids == null) throw new BaseArgumentNullException("solids");
            // An empty shape yields no solids and also skips the bars.
            if (this.shape == null || this.shape.IsEmpty) return;

            // Make the contour clockwise, because the extrusion is done in direction of the normal.
            Poly2 contour = shape.Contour;
            // The contour is shared with the shape, so this changes the stored winding too.
            contour.Winding = Util.WindingRule.Clockwise;

            // raise into xz plane
            Poly3 outer = contour.Raise(Util.AxisType.Y, Plane.planeXZ);

            // create solid
            double casementZ = parent.DepthOffset + 0.5 * parent.Profile.Depth - 0.5 * this.depth + this.DepthOffset;
            // Differing materials produce two half-depth solids stacked along Y, the inside first
            // and the outside offset by half the depth.
            if (matIndexInside != matIndexOutside)
            {
                Solid filling     = new Solid();
                Solid fillingCopy = new Solid();
                filling.Sweep    (outer, Vector3.unitY * (0.5 * this.depth), matIndexInside, matIndexInside, matIndexInside);
                fillingCopy.Sweep(outer, Vector3.unitY * (0.5 * this.depth), matIndexOutside, matIndexOutside, matIndexOutside);
                filling.Translate    (0, casementZ, 0);
                fillingCopy.Translate(0, casementZ + 0.5 * this.depth, 0);
                // The texture orientation follows the first contour edge, so the contour needs at
                // least two points.
                filling.TextureMatrixInverted =     Matrix34.FromTwoPointsInvers(outer.Points[0], outer.Points[1]);
                fillingCopy.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(outer.Points[0], outer.Points[1]);
                solids.Add(filling);
                solids.Add(fillingCopy);
            }
            else
            {
                Solid filling = new Solid();
                filling.Sweep(outer, Vector3.unitY * this.depth, matIndexOutside, matIndexOutside, matIndexOutside);
                filling.Translate(0, casementZ, 0);
                filling.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(outer.Points[0], outer.Points[1]);
                solids.Add(filling);
            }

            // Bars are added only when they already exist; the BarArrangement property would
            // create them.
            if (barArrangement != null) barArrangement.CreateSolids(solids);
		}
    }
}
