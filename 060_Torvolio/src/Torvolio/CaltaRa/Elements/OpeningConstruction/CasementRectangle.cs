namespace Torvolio.CaltaRa.Elements.OpeningConstruction {
  using System;
  using System.Runtime.Serialization;

  using Torvolio.PrilaZo;
  using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

  /// <summary>
	/// A rectangular casement.
	/// </summary>
	[Serializable]
	public class CasementRectangle : Casement {

    #region constructors
    /// <summary>
		/// Initializes a new CasementRectangle instance.
		/// </summary>
		/// <param name="parentConstruction">Parent construction</param>
		public CasementRectangle(Construction parentConstruction)
			: base(parentConstruction) {
      // The base constructor leaves the shape unset, so every casement of this type gets its
      // rectangle here before it can be computed.
      this.shape = new Torvolio.CyMath.Geo2D.ShapeRect();
    }

    /// <summary>
    /// Initializes a new CasementRectangle instance.
    /// </summary>
    /// <param name="source">Source of values to initialize a new instance of the <see cref="CasementRectangle"/> class</param>
    public CasementRectangle(CasementRectangle source)
      : base(source) {
      // This check runs after the base constructor, which already rejects a null source, so it can
      // never fire.
      if (source == null) {
        throw new BaseArgumentNullException("source");
      }
    }

    /// <summary>
    /// Initializes a new CasementRectangle instance.
    /// </summary>
    /// <param name="info">Serializes an object, or computes the size of an object.</param>
    /// <param name="context">Describes the source and destination of a given serialized stream, and provides an additional caller-defined context.</param>
    protected CasementRectangle(SerializationInfo info, StreamingContext context)
      : base(info, context) {
    }
    #endregion constructors

    #region operators
    /// <summary>
    /// Clones the current object.
    /// </summary>
    /// <returns>a deep copy of itself.</returns>
    public override object Clone() {
      CasementRectangle result = new CasementRectangle(this);
      // The copy constructor shares the source's parent and profile, so references are rebuilt to
      // attach the clone's elements to the new frame.
      result.ReconstructReferences(this.parent);

      return result;
    }
    #endregion op

    #region methods
    /// <summary>
    /// Returns the name of the plugin element type.
    /// </summary>
    /// <returns>The name of the plugin element type.</returns>
    public override String GetTypeName() {
      return ResourceHelper.GetString("strCasementRectangle");
    }

    /// <summary>
    /// Computes the frame shape.
    /// </summary>
    protected internal override void ComputeShape() {
      // This uses the raw raster node positions, while ComputeGeometry uses the cell area between
      // the nodes, so the two can give different rectangles.
      Torvolio.CyMath.Vector2 pt0 = this.parent.Raster.GetRasterPoint(this.nodeLeftBottom);
      Torvolio.CyMath.Vector2 pt1 = this.parent.Raster.GetRasterPoint(this.nodeRightTop);
      this.shape.Compute(pt0, pt1);
    }

    /// <summary>
    /// Computes the frame shape from the raster area.
    /// </summary>
    protected internal override void ComputeGeometry() {
      // The false and true flags pick the lower-left and the upper-right corner of the cell area.
      Torvolio.CyMath.Vector2 pt0 = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, false);
      Torvolio.CyMath.Vector2 pt1 = this.parent.GetRasterCellAreaPoint(this.nodeLeftBottom, this.nodeRightTop, true);
      this.shape.Compute(pt0, pt1);

      // The shape is computed first so the base step and the inner elements work from the updated
      // outline.
      base.ComputeGeometry();
    }
    #endregion methods
  }
}
