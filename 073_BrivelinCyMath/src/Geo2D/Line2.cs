using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// 2D line segment from p1 to p2. Parameters (lambda) run from 0 at p1 to 1 at p2.
  /// </summary>
  [Serializable]
  public class Line2 : IGeo2D, ITransformable, ICloneable, ISerializable, ICopyable<Line2>
  {
    #region ENUMS

    /// <summary>
    /// Result of IntersectLine: the infinite lines meet (Completed; LinesIntersect from the
    /// overload with a tolerance), the point lies on both segments (SegmentsIntersect, only from
    /// the overload with a tolerance) or they are parallel (Failed).
    /// </summary>
    public enum IntersectLineResult
    {
      // 0: 036 ProjectionEdge.cs:360, 370 test IntersectLine(line, point) == default(Line2.IntersectLineResult).
      Failed = 0,
      Completed = 1,
      SegmentsIntersect = 2,
      LinesIntersect = 3,
      // IntersectLine(line, point) answers parallel lines to every caller with one value, which each caller
      // tests under its own name (Failed: 060 BMeasureMulti.cs:337; None: StairCurve.cs:1274; NoIntersection:
      // ab/UsefulFormulas.cs:136; No_Intersection: 036 EavesCap.cs:395; eReturnNone: TiePiece.cs:456; ilr_Null:
      // 029 RafterPage.cs:651; eNotFound: 036 Section.cs:275; eLinesParallel: Crease.cs:1156), and the overload
      // with a tolerance the same to 056 ToolIntersectionPoint.cs:103 (NoIntersection) and StairCurve.cs:130 (None).
      // Also ILR_PARALELL: 013 CursorStair.cs:138; Parallel: 060 BaseWall.ConstructorsAndProperties.cs:230; Undefined: Stair/StairMath/
      // Line2Dl.cs:104; Outside: StaircaseBase.cs:606; NoIntersect: ab/ArcCurveEle.cs:369, ab/LineCurveEle.cs:145;
      // Coincident (overload with a tolerance): 056 ViewMap2D.cs:1512. Each of these callers goes on to use the
      // point for any other answer, so none can take a value the routine never gives.
      None = Failed,
      NoIntersection = Failed,
      No_Intersection = Failed,
      eReturnNone = Failed,
      ilr_Null = Failed,
      eNotFound = Failed,
      eLinesParallel = Failed,
      // IntersectLine(line, point) answers meeting lines with one value, tested as Completed by 060
      // BMeasureMulti.cs:341 and as Intersecting by BaseWall.MeasureButtonsAndRepresentation.cs:394 and ad/B.cs:1284.
      // Also as Intersection by 060 BaseWall.ConstructorsAndProperties.cs:229, 297 (IntersectLineOnBothSegments) and as IntersectAtPoint by
      // Roof/AECRoofElement.cs:1976, which take the point only for this answer.
      Intersecting = Completed,
      Intersection = Completed,
      IntersectAtPoint = Completed,
      ILR_PARALELL = Failed,
      Parallel = Failed,
      Undefined = Failed,
      Outside = Failed,
      NoIntersect = Failed,
      Coincident = Failed,
      // The hit at the start or end of this line (036 IxreTia/Section.cs:289); IntersectLine gives no such answer.
      eStart = 4,
      eEnd = 5,
      // The snap's cases for a crossing that lies on neither segment, or on one of them only (056 ViewMap2D.cs:1516, 1523,
      // 1529), which it handles beside LinesIntersect; IntersectLine gives no such answers.
      LinesParallel = 6,
      LinesWork1AndWork2Intersect = 7,
      LinesLine1AndLine2Intersect = 8,
    }

    #endregion // ENUMS

    #region FIELDS

    public Vector2 p1;
    public Vector2 p2;

    [NonSerialized]
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Line2()
    {
      this.p1 = new Vector2();
      this.p2 = new Vector2();
    }

    /// <summary>
    /// Line between copies of the given points.
    /// </summary>
    public Line2(Vector2 p1, Vector2 p2)
    {
      this.p1 = new Vector2(p1);
      this.p2 = new Vector2(p2);
    }

    public Line2(double x1, double y1, double x2, double y2)
    {
      this.p1 = new Vector2(x1, y1);
      this.p2 = new Vector2(x2, y2);
    }

    public Line2(Line2 line)
    {
      if (line == null)
        throw new BaseArgumentNullException("line");
      this.p1 = new Vector2(line.p1);
      this.p2 = new Vector2(line.p2);
    }

    /// <summary>
    /// The xy projection of a 3D line.
    /// </summary>
    public Line2(Torvolio.CyMath.Geo3D.Line3 line)
    {
      if (line == null)
        throw new BaseArgumentNullException("line");
      this.p1 = new Vector2(line.p1);
      this.p2 = new Vector2(line.p2);
    }

    protected Line2(SerializationInfo info, StreamingContext context)
    {
      this.p1 = (Vector2)info.GetValue("p1", typeof(Vector2));
      this.p2 = (Vector2)info.GetValue("p2", typeof(Vector2));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public double Length
    {
      get { return p1.GetDistanceTo(p2); }
    }

    /// <summary>
    /// Angle of p1-&gt;p2 to the x axis (-PI..PI].
    /// </summary>
    public double Angle
    {
      get { return Math.Atan2(p2.y - p1.y, p2.x - p1.x); }
    }

    /// <summary>
    /// Unit direction p1-&gt;p2.
    /// </summary>
    public Vector2 Direction
    {
      get { return GetDirection(true); }
    }

    /// <summary>
    /// dy/dx (infinite for a vertical line).
    /// </summary>
    public double Slope
    {
      get { return (p2.y - p1.y) / (p2.x - p1.x); }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    public Vector2 MidPoint
    {
      get { return Vector2.MidPoint(p1, p2); }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Line2(this);
    }

    public void CopyValuesTo(Line2 destination)
    {
      p1.CopyValuesTo(destination.p1);
      p2.CopyValuesTo(destination.p2);
    }

    public void CopyValuesFrom(Line2 source)
    {
      source.CopyValuesTo(this);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("p1", p1);
      info.AddValue("p2", p2);
    }

    public BBox2 GetBBox()
    {
      BBox2 box = new BBox2();
      box.AddPoint(p1);
      box.AddPoint(p2);
      return box;
    }

    public void Transform(Matrix4 matrix)
    {
      p1.Transform(matrix);
      p2.Transform(matrix);
    }

    public void Translate(double dx, double dy)
    {
      p1.Translate(dx, dy);
      p2.Translate(dx, dy);
    }

    public void Translate(Vector2 translation)
    {
      p1.Translate(translation);
      p2.Translate(translation);
    }

    /// <summary>
    /// Rotates both ends around zero.
    /// </summary>
    public void Rotate(double angle)
    {
      p1.Rotate(angle);
      p2.Rotate(angle);
    }

    public void Rotate(Vector2 center, double angle)
    {
      p1.Rotate(center, angle);
      p2.Rotate(center, angle);
    }

    /// <summary>
    /// Scales both end points by sx in x and sy in y (around zero).
    /// </summary>
    public void Scale(double sx, double sy)
    {
      p1.Scale(sx, sy);
      p2.Scale(sx, sy);
    }

    /// <summary>
    /// Turns the line around (p1 and p2 exchanged).
    /// </summary>
    public void SwapPoints()
    {
      Vector2 t = p1;
      p1 = p2;
      p2 = t;
    }

    public void Reverse()
    {
      this.SwapPoints();
    }

    /// <summary>
    /// Direction p1-&gt;p2, of unit length when normalize.
    /// </summary>
    public Vector2 GetDirection(bool normalize)
    {
      Vector2 d = p2 - p1;
      if (normalize)
        d.Normalize();
      return d;
    }

    public Vector2 GetDirection()
    {
      return p2 - p1;
    }

    /// <summary>
    /// Lengthens the line by atStart before p1 and by atEnd after p2 (negative values shorten it).
    /// </summary>
    public void Extend(double atStart, double atEnd)
    {
      Vector2 d = GetDirection(true);
      Vector2 a = p1 - d * atStart;
      Vector2 b = p2 + d * atEnd;
      p1.CopyValuesFrom(a);
      p2.CopyValuesFrom(b);
    }

    /// <summary>
    /// Point at the given distance from p1 in direction of p2.
    /// </summary>
    public Vector2 CreateCollinearPoint(double distance)
    {
      Vector2 d = GetDirection(true);
      return new Vector2(p1.x + d.x * distance, p1.y + d.y * distance);
    }

    /// <summary>
    /// Point at the given distance from p1 in direction of p2, moved off the line by offset at a
    /// right angle (positive: to the left of p1-&gt;p2).
    /// </summary>
    public Vector2 CreatePerpendicularPointInDistance(double distance, double offset)
    {
      Vector2 d = GetDirection(true);
      return new Vector2(p1.x + d.x * distance - d.y * offset, p1.y + d.y * distance + d.x * offset);
    }

    /// <summary>
    /// Point at parameter lambda (0 = p1, 1 = p2).
    /// </summary>
    public Vector2 CreateCollinearPointEx(double lambda)
    {
      return new Vector2(p1.x + (p2.x - p1.x) * lambda, p1.y + (p2.y - p1.y) * lambda);
    }

    /// <summary>
    /// Parameter of the plumb foot of the point (0 = p1, 1 = p2).
    /// </summary>
    public double GetLambdaPlumb(Vector2 point)
    {
      return Vector2.CalcLambdaPlumb(point, p1, p2);
    }

    /// <summary>
    /// Plumb foot of the point on the infinite line.
    /// </summary>
    public Vector2 PerpendicularPoint(Vector2 point)
    {
      return CreateCollinearPointEx(GetLambdaPlumb(point));
    }

    /// <summary>
    /// Signed distance of the point to the infinite line, positive on the left of p1-&gt;p2
    /// (for a line of zero length: the distance to p1).
    /// </summary>
    public double GetDistanceTo(Vector2 point)
    {
      return GetSignedDistance(point);
    }

    double GetSignedDistance(Vector2 point)
    {
      double len = Length;
      if (len <= 0.0)
        return point.GetDistanceTo(p1);
      return ((p2.x - p1.x) * (point.y - p1.y) - (p2.y - p1.y) * (point.x - p1.x)) / len;
    }

    /// <summary>
    /// True when the point lies left of the direction p1-&gt;p2 (not on the line).
    /// </summary>
    public bool OnLeftSide(Vector2 point)
    {
      double c = (p2.x - p1.x) * (point.y - p1.y) - (p2.y - p1.y) * (point.x - p1.x);
      return c > Util.Epsilon;
    }

    /// <summary>
    /// True when the point lies on the segment (ends included).
    /// </summary>
    public bool OnLineSegment(Vector2 point)
    {
      return point.OnLineSegment(p1, p2);
    }

    public bool OnLineSegment(Vector2 point, double tolerance)
    {
      return point.OnLineSegment(p1, p2, true, tolerance);
    }

    /// <summary>
    /// True when the point lies on the segment, its ends excluded.
    /// </summary>
    public bool OnLineSegmentEx(Vector2 point)
    {
      return point.OnLineSegment(p1, p2, false, Util.Epsilon);
    }

    /// <summary>
    /// True when the point lies on the segment (ends included).
    /// </summary>
    public bool Contains(Vector2 point)
    {
      return this.OnLineSegment(point);
    }

    /// <summary>
    /// Side of the infinite line the point lies on (None within the default tolerance).
    /// </summary>
    public Util.VectorSide GetLocation(Vector2 point)
    {
      Util.VectorSide side = this.GetLocation(point, Util.Epsilon);
      return side == Util.VectorSide.On ? Util.VectorSide.None : side;
    }

    /// <summary>
    /// Side of the infinite line the point lies on (On within tolerance).
    /// </summary>
    public Util.VectorSide GetLocation(Vector2 point, double tolerance)
    {
      double dist = this.GetSignedDistance(point);
      if (Math.Abs(dist) <= tolerance)
        return Util.VectorSide.On;
      return dist > 0.0 ? Util.VectorSide.Left : Util.VectorSide.Right;
    }

    /// <summary>
    /// Lengthens this line along its own direction so that it covers the other line's ends too.
    /// With checkCollinear, a line that does not lie on this one is left out.
    /// </summary>
    public void Merge(Line2 line, bool checkCollinear)
    {
      if (checkCollinear && (GetLocation(line.p1, Poly2.EpsilonDist) != Util.VectorSide.On
                             || GetLocation(line.p2, Poly2.EpsilonDist) != Util.VectorSide.On))
        return;

      double l1 = GetLambdaPlumb(line.p1);
      double l2 = GetLambdaPlumb(line.p2);
      double lMin = Math.Min(0.0, Math.Min(l1, l2));
      double lMax = Math.Max(1.0, Math.Max(l1, l2));
      Vector2 a = CreateCollinearPointEx(lMin);
      Vector2 b = CreateCollinearPointEx(lMax);
      p1.CopyValuesFrom(a);
      p2.CopyValuesFrom(b);
    }

    /// <summary>
    /// Merges every line of the list into this one (see Merge(Line2, bool)).
    /// </summary>
    public void Merge(Collections.Line2List lines, bool checkCollinear)
    {
      foreach (Line2 l in lines)
        if (l != this)
          this.Merge(l, checkCollinear);
    }

    /// <summary>
    /// True when the point lies within tolerance of the segment; its ends count when
    /// includeEnds.
    /// </summary>
    public bool OnLineSegmentEx(Vector2 point, bool includeEnds, double tolerance)
    {
      return point.OnLineSegment(p1, p2, includeEnds, tolerance);
    }

    /// <summary>
    /// True when the point lies within tolerance of the segment (ends included); lambda gets
    /// the parameter of its plumb foot.
    /// </summary>
    public bool OnLineSegment(Vector2 point, double tolerance, ref double lambda)
    {
      lambda = GetLambdaPlumb(point);
      return point.OnLineSegment(p1, p2, true, tolerance);
    }

    public bool IsParallelTo(Line2 line)
    {
      Vector2 a = GetDirection(true);
      Vector2 b = line.GetDirection(true);
      return Util.NearZero(a.CrossProduct(b), Poly2.EpsilonPhi);
    }

    public bool NearEqual(Line2 line)
    {
      return p1.NearEqual(line.p1) && p2.NearEqual(line.p2);
    }

    public bool NearEqual(Line2 line, double tolerance)
    {
      return p1.NearEqual(line.p1, tolerance) && p2.NearEqual(line.p2, tolerance);
    }

    /// <summary>
    /// With ignoreDirection also true for the same line running the other way (p1 on line.p2).
    /// </summary>
    public bool NearEqual(Line2 line, bool ignoreDirection)
    {
      return NearEqual(line) || (ignoreDirection && p1.NearEqual(line.p2) && p2.NearEqual(line.p1));
    }

    /// <summary>
    /// Angle from this line's direction to the other's, counter clockwise positive.
    /// </summary>
    public double GetAngleTo(Line2 line)
    {
      return GetDirection().GetAngleTo(line.GetDirection());
    }

    /// <summary>
    /// Copy moved by distance to the right of p1-&gt;p2 (negative: to the left).
    /// </summary>
    public Line2 CreateParallel(double distance)
    {
      Line2 l = new Line2();
      this.CreateParallel(distance, l);
      return l;
    }

    /// <summary>
    /// Writes the copy moved by distance to the right of p1-&gt;p2 into result.
    /// </summary>
    public void CreateParallel(double distance, Line2 result)
    {
      Vector2 d = GetDirection(true);
      double nx = d.y * distance;
      double ny = -d.x * distance;
      double x1 = p1.x + nx, y1 = p1.y + ny, x2 = p2.x + nx, y2 = p2.y + ny;
      result.p1.Set(x1, y1);
      result.p2.Set(x2, y2);
    }

    /// <summary>
    /// Intersection of the infinite lines. IsIntersecting is false for parallel lines; the
    /// lambdas tell where the point lies on each segment.
    /// </summary>
    public IntersectionResult Intersection(Line2 line)
    {
      double dax = p2.x - p1.x, day = p2.y - p1.y;
      double dbx = line.p2.x - line.p1.x, dby = line.p2.y - line.p1.y;
      double den = dax * dby - day * dbx;
      double la = Math.Sqrt(dax * dax + day * day);
      double lb = Math.Sqrt(dbx * dbx + dby * dby);
      if (la <= 0.0 || lb <= 0.0 || Math.Abs(den) <= Util.Epsilon8 * la * lb)
        return new IntersectionResult();

      double ex = line.p1.x - p1.x, ey = line.p1.y - p1.y;
      double lambdaA = (ex * dby - ey * dbx) / den;
      double lambdaB = (ex * day - ey * dax) / den;
      return new IntersectionResult(new Vector2(p1.x + lambdaA * dax, p1.y + lambdaA * day), lambdaA, lambdaB);
    }

    /// <summary>
    /// Intersection of the infinite lines, written into result when they meet.
    /// </summary>
    public IntersectLineResult IntersectLine(Line2 line, Vector2 result)
    {
      IntersectionResult ir = this.Intersection(line);
      if (!ir.IsIntersecting)
        return IntersectLineResult.Failed;
      result.CopyValuesFrom(ir.Intersection2);
      return IntersectLineResult.Completed;
    }

    /// <summary>
    /// Intersection of the infinite lines, written into result when they meet. Tells
    /// SegmentsIntersect when the point lies on both segments (ends within tolerance).
    /// </summary>
    public IntersectLineResult IntersectLine(Line2 line, double tolerance, Vector2 result)
    {
      IntersectionResult ir = this.Intersection(line);
      if (!ir.IsIntersecting)
        return IntersectLineResult.Failed;
      result.CopyValuesFrom(ir.Intersection2);
      double la = this.Length, lb = line.Length;
      if (ir.LambdaA * la >= -tolerance && ir.LambdaA * la <= la + tolerance
          && ir.LambdaB * lb >= -tolerance && ir.LambdaB * lb <= lb + tolerance)
        return IntersectLineResult.SegmentsIntersect;
      return IntersectLineResult.LinesIntersect;
    }

    /// <summary>
    /// Intersection point of the two segments, written into result: Completed when the lines
    /// meet at a point of both segments (ends included), else Failed and result unchanged.
    /// </summary>
    public IntersectLineResult IntersectLineOnBothSegments(Line2 line, Vector2 result)
    {
      IntersectionResult ir = this.Intersection(line);
      if (!ir.IsIntersecting)
        return IntersectLineResult.Failed;
      double ta = Util.Epsilon / Math.Max(this.Length, Util.Epsilon), tb = Util.Epsilon / Math.Max(line.Length, Util.Epsilon);
      if (ir.LambdaA < -ta || ir.LambdaA > 1.0 + ta || ir.LambdaB < -tb || ir.LambdaB > 1.0 + tb)
        return IntersectLineResult.Failed;
      result.CopyValuesFrom(ir.Intersection2);
      return IntersectLineResult.Completed;
    }

    public override string ToString()
    {
      return "Line2 " + p1 + " - " + p2;
    }

    #endregion // METHODS
  }
}
