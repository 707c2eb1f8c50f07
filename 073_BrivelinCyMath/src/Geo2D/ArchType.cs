namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Form of the arched top (and bottom) edge of a <see cref="ShapeArch"/>.
  /// </summary>
  public enum ArchType
  {
    /// <summary>No arch: a straight edge.</summary>
    Rectangular = 0,
    /// <summary>Half ellipse over the span with the rise as its height (half circle for a rise of half the span).</summary>
    Semi,
    /// <summary>Circular arc through both springing points and the apex.</summary>
    Segmental,
    /// <summary>Two circular arcs centred on the springing line that meet in a point at the apex.</summary>
    Pointed,
    /// <summary>Parabola through both springing points and the apex.</summary>
    Parabolic,
    /// <summary>Basket arch of three circular arcs, drawn as the half ellipse they stand for.</summary>
    ThreeCentered,
    /// <summary>Quarter ellipse rising over the whole span from the left springing point to the apex at the right end.</summary>
    QuarterTurn,
    /// <summary>Named by the casement parameters; drawn as the half ellipse like Semi.</summary>
    SemiCircular,
    /// <summary>Named by the half arch casement (its type name); its own value.</summary>
    ArchTypePointed,
  }
}
