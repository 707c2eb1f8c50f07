using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Rectangle with an arched top edge of rise ArchRiseTop (the arch's apex on the top of the
  /// box) and, with ArchRiseBottom, an arched bottom edge sagging to the bottom of the box. The
  /// arch can span further than the box: DistanceLeft and DistanceRight widen the span on either
  /// side, and the outline takes the part of the arch over the box (a casement under a common
  /// arch).
  /// </summary>
  [Serializable]
  public class ShapeArch : Shape2
  {
    #region FIELDS

    /// <summary>
    /// Points of an arched edge over the whole span.
    /// </summary>
    const int ArchSegments = 32;

    ArchType type;
    double archRiseTop;
    double archRiseBottom;
    double distanceLeft;
    double distanceRight;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public ShapeArch()
    {
      this.type = ArchType.Semi;
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public ShapeArch(ShapeArch source)
      : base(source)
    {
      CopyParameters(source);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public ArchType Type
    {
      get { return type; }
      set { type = value; }
    }

    /// <summary>
    /// Height of the top arch over its springing line; Compute keeps it within the box.
    /// </summary>
    public double ArchRiseTop
    {
      get { return archRiseTop; }
      set { archRiseTop = value; }
    }

    /// <summary>
    /// Depth of the bottom arch under its springing line; Compute keeps it within the box.
    /// </summary>
    public double ArchRiseBottom
    {
      get { return archRiseBottom; }
      set { archRiseBottom = value; }
    }

    /// <summary>
    /// How far the arch's span reaches beyond the left side of the box.
    /// </summary>
    public double DistanceLeft
    {
      get { return distanceLeft; }
      set { distanceLeft = value; }
    }

    /// <summary>
    /// How far the arch's span reaches beyond the right side of the box.
    /// </summary>
    public double DistanceRight
    {
      get { return distanceRight; }
      set { distanceRight = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public override object Clone()
    {
      return new ShapeArch(this);
    }

    public override void CopyValuesFrom(Shape2 source)
    {
      base.CopyValuesFrom(source);
      ShapeArch arch = source as ShapeArch;
      if (arch != null && !ReferenceEquals(arch, this))
        CopyParameters(arch);
    }

    /// <summary>
    /// Builds the outline, counter clockwise from the left bottom: the bottom edge (arched when
    /// ArchRiseBottom is above zero), the right side, the top edge (arched when ArchRiseTop is
    /// above zero). The rises are first limited to the box height, the bottom one first.
    /// </summary>
    public override void Compute(Vector2 leftBottom, Vector2 rightTop)
    {
      double height = rightTop.y - leftBottom.y;
      archRiseBottom = Math.Max(0.0, Math.Min(archRiseBottom, height));
      archRiseTop = Math.Max(0.0, Math.Min(archRiseTop, height - archRiseBottom));

      double spanStart, spanEnd;
      GetSpan(leftBottom.x, rightTop.x, out spanStart, out spanEnd);

      contour.Points.Clear();
      contour.Closed = true;

      // bottom edge, left to right, sagging by the arch under its springing line
      AddEdge(leftBottom.x, rightTop.x, spanStart, spanEnd, leftBottom.y + archRiseBottom, -1.0, archRiseBottom);
      // top edge, right to left
      AddEdge(rightTop.x, leftBottom.x, spanStart, spanEnd, rightTop.y - archRiseTop, 1.0, archRiseTop);
    }

    /// <summary>
    /// The span of the arch over the box from left to right.
    /// </summary>
    protected virtual void GetSpan(double left, double right, out double spanStart, out double spanEnd)
    {
      spanStart = left - distanceLeft;
      spanEnd = right + distanceRight;
    }

    /// <summary>
    /// Adds the edge from x = from to x = to at the springing line, raised (sign 1) or lowered
    /// (sign -1) by the arch of the given rise over the span.
    /// </summary>
    void AddEdge(double from, double to, double spanStart, double spanEnd, double springing, double sign, double rise)
    {
      if (type == ArchType.Rectangular || rise <= Util.Epsilon || spanEnd - spanStart <= Util.Epsilon)
      {
        contour.Points.Add(new Vector2(from, springing));
        contour.Points.Add(new Vector2(to, springing));
        return;
      }

      int count = Math.Max(1, (int)Math.Ceiling(ArchSegments * Math.Abs(to - from) / (spanEnd - spanStart)));
      for (int i = 0; i <= count; i++)
      {
        double x = from + (to - from) * i / count;
        contour.Points.Add(new Vector2(x, springing + sign * ArchHeight(x, spanStart, spanEnd, rise)));
      }
    }

    /// <summary>
    /// Height of the arch over its springing line at x, for the span and the rise.
    /// </summary>
    double ArchHeight(double x, double spanStart, double spanEnd, double rise)
    {
      double half = 0.5 * (spanEnd - spanStart);
      double mid = spanStart + half;
      double u = Math.Max(-1.0, Math.Min(1.0, (x - mid) / half));
      switch (type)
      {
        case ArchType.Segmental:
          {
            // circle through both springing points and the apex
            double radius = (half * half + rise * rise) / (2.0 * rise);
            double dx = x - mid;
            return Math.Max(0.0, Math.Sqrt(Math.Max(0.0, radius * radius - dx * dx)) - (radius - rise));
          }
        case ArchType.Pointed:
          {
            // each side is an arc centred on the springing line through its springing point
            // and the apex
            double dx = Math.Abs(x - mid);
            double center = (rise * rise - half * half) / (2.0 * half);
            double radius = half + center;
            return Math.Sqrt(Math.Max(0.0, radius * radius - (dx + center) * (dx + center)));
          }
        case ArchType.Parabolic:
          return rise * (1.0 - u * u);
        case ArchType.QuarterTurn:
          {
            double v = Math.Max(0.0, Math.Min(1.0, (spanEnd - x) / (spanEnd - spanStart)));
            return rise * Math.Sqrt(1.0 - v * v);
          }
        default:
          // Semi and ThreeCentered: the half ellipse of the span and the rise
          return rise * Math.Sqrt(1.0 - u * u);
      }
    }

    void CopyParameters(ShapeArch source)
    {
      this.type = source.type;
      this.archRiseTop = source.archRiseTop;
      this.archRiseBottom = source.archRiseBottom;
      this.distanceLeft = source.distanceLeft;
      this.distanceRight = source.distanceRight;
    }

    #endregion // METHODS
  }
}
