using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Half arch: the left half of an arch whose apex lies over the right side of the box, or,
  /// when Mirrored, the right half of one whose apex lies over the left side.
  /// </summary>
  [Serializable]
  public class ShapeArchHalf : ShapeArch
  {
    bool mirrored;

    public ShapeArchHalf()
    {
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public ShapeArchHalf(ShapeArchHalf source)
      : base(source)
    {
      this.mirrored = source.mirrored;
    }

    /// <summary>
    /// True when the apex lies over the left side of the box.
    /// </summary>
    public bool Mirrored
    {
      get { return mirrored; }
      set { mirrored = value; }
    }

    public override object Clone()
    {
      return new ShapeArchHalf(this);
    }

    public override void CopyValuesFrom(Shape2 source)
    {
      base.CopyValuesFrom(source);
      ShapeArchHalf half = source as ShapeArchHalf;
      if (half != null)
        this.mirrored = half.mirrored;
    }

    /// <summary>
    /// The span of the whole arch: the box (widened by the distances) doubled to the side of the
    /// apex.
    /// </summary>
    protected override void GetSpan(double left, double right, out double spanStart, out double spanEnd)
    {
      base.GetSpan(left, right, out spanStart, out spanEnd);
      double width = spanEnd - spanStart;
      if (mirrored)
        spanStart -= width;
      else
        spanEnd += width;
    }
  }
}
