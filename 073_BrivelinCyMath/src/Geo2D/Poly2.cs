using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Polygon class.
  /// </summary>
  [Serializable]
  public partial class Poly2 : IGeo2D, ITransformable, ICloneable, ISerializable, ICopyable<Poly2>
  {
    #region FIELDS

    /// <summary>
    /// Indexded list of points of the polygon.
    /// </summary>
    Vector2List points;

    /// <summary>
    /// Is polygon closed?
    /// </summary>
    bool closed;

    #region TAG

    object tag;

    #endregion // TAG

    #endregion // FIELDS

    #region TOLERANCE

    /// <summary>
    /// Default distance tolerance used for most equality tests on Poly2 (0.0001).
    /// </summary>
    public const double EpsilonDist = 9.999999747378752E-05;

    /// <summary>
    /// Default angular tolerance used for most equality tests on Poly2 (0.00001).
    /// </summary>
    public const double EpsilonPhi = 1E-05;

    #endregion // TOLERANCE

    #region CONSTRUCTORS

    #region Poly2

    /// <summary>
    /// Constructor with empty fields.
    /// </summary>
    public Poly2()
    {
      this.points = new Vector2List();
      this.closed = false;
    }


    /// <summary>
    /// Constructor with given points, closed = false.
    /// </summary>
    /// <param name="points">copies points info np field</param>
    public Poly2(Vector2List points)
    {
      if (points == null)
        throw new BaseArgumentNullException("points");
      this.points = points.Copy();
      this.closed = false;
    }

    /// <summary>
    /// Constructor with given points and closed state.
    /// </summary>
    public Poly2(Vector2List points, bool closed)
    {
      if (points == null)
        throw new BaseArgumentNullException("points");
      this.points = points.Copy();
      this.closed = closed;
    }

    /// <summary>
    /// Constructor with given points and closed state.
    /// </summary>
    public Poly2(Vector3List points, bool closed)
    {
      if (points == null)
        throw new BaseArgumentNullException("points");
      
      this.points = new Vector2List();
      foreach (Vector3 p in points)
        this.points.Add(new Vector2(p.x, p.y));
      
      this.closed = closed;
    }

    /// <summary>
    /// Reserve point capacity ctor.
    /// </summary>
    public Poly2(int pointCapacity, bool closed)
    {
      this.points = new Vector2List(pointCapacity);
      this.closed = closed;
    }

    /// <summary>
    /// Generates a polygon from given edges.
    /// </summary>
    public Poly2(Line2List edges)
    {
      if (edges == null)
        throw new BaseArgumentNullException("edges");

      this.points = new Vector2List();
      this.closed = false;

      // no edges
      if (edges.Count == 0)
        return;

      // add first edge
      this.points.Add(edges[0].p1);
      this.points.Add(edges[0].p2);
      // Consumed edges are removed from the caller's list. After construction that list holds only
      // the edges that could not be chained.
      edges.RemoveAt(0);

      // only one edge in the set
      if (edges.Count == 0)
        return;

      // Greedy chaining. Each pass attaches the first remaining edge whose p1 meets the current
      // end (appended) or whose p2 meets the current start (prepended). The pass restarts after
      // every attachment and ends once a full pass attaches nothing.
      bool noMoreEdgesFound = false;
      while (!noMoreEdgesFound)
      {
        noMoreEdgesFound = true;

        // try to find an edge that connects with the polygon
        for (int i = 0; i < edges.Count; i++)
        {
          // end of polygon connects with line start?
          if (edges[i].p1.NearEqual(this.points[this.points.Count - 1]))
          {
            this.points.Add(edges[i].p2);
            edges.RemoveAt(i);
            noMoreEdgesFound = false;
            break;
          }
          // or start with end
          if (edges[i].p2.NearEqual(this.points[0]))
          {
            this.points.Insert(0, edges[i].p1);
            edges.RemoveAt(i);
            noMoreEdgesFound = false;
            break;
          }
        }
      }

      // Leftover edges mean the input was not one connected chain. The polygon keeps only the
      // chained part and stays open.
      if (edges.Count > 0)
        Logging.Log(this, "Poly2.Poly2(Line2List)", LoggingType.Warning);
    }

    /// <summary>
    /// Generates a polygon from given bounding box.
    /// </summary>
    public Poly2(BBox2 boundingBox)
    {
      if (boundingBox == null)
        throw new BaseArgumentNullException("boundingBox");

      this.points = new Vector2List(4);
      this.closed = true;
      // Corners go min, (min.x,max.y), max, (max.x,min.y), which is clockwise when y points up.
      int i = points.Add(new Vector2(boundingBox.min));
      int i2 = points.Add(new Vector2(boundingBox.min.x, boundingBox.max.y));
      i = points.Add(new Vector2(boundingBox.max));
      i = points.Add(new Vector2(boundingBox.max.x, boundingBox.min.y));
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Poly2(Poly2 poly)
    {
      if (poly == null)
        throw new BaseArgumentNullException("poly");

      this.points = poly.points.Copy();
      this.closed = poly.closed;
      this.tag = poly.tag;
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Poly2(Poly3 poly)
    {
      if (poly == null)
        throw new BaseArgumentNullException("poly");

      this.points = new Vector2List(poly.PointCount);
      for (int i = 0; i < poly.PointCount; i++)
        this.points.Add(new Vector2(poly.Points[i].x, poly.Points[i].y, poly.Points[i].Tag));
      this.closed = poly.Closed;
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Poly2(Triangle3 triangle)
    {
      if (triangle == null)
        throw new BaseArgumentNullException("triangle");

      this.points = new Vector2List(3);
      int i = this.points.Add(new Vector2(triangle.p1.x, triangle.p1.y, triangle.p1.Tag));
      i = this.points.Add(new Vector2(triangle.p2.x, triangle.p2.y, triangle.p2.Tag));
      i = this.points.Add(new Vector2(triangle.p3.x, triangle.p3.y, triangle.p3.Tag));
      this.closed = true;
    }

    /// <summary>
    /// Deserialization constructor.
    /// </summary>
    protected Poly2(SerializationInfo info, StreamingContext context)
    {
      // Only points and closed are read back, matching GetObjectData. The tag does not survive
      // serialization.
      this.points = (Vector2List) info.GetValue("points", typeof(Vector2List));
      this.closed = (bool)info.GetValue("closed", typeof(bool));
    }

    #endregion // Poly2

    #endregion // CONSTRUCTORS

    #region METHODS

    #region Transform

    /// <summary>
    /// Applies a transformation matrix to all points.
    /// </summary>
    public void Transform(Matrix4 matrix)
    {
      foreach (Vector2 p in this.points)
        p.Transform(matrix); 
    }

    #endregion // Transform

    #region GetBBox

    /// <summary>
    /// Gets the bounding box of the polygon (without taking 
    /// into account the splines).
    /// </summary>
    public BBox2 GetBBox()
    {
      this.CheckIfValid();
      
      return this.points.GetBBox();
    }

    #endregion // GetBBox

    #region Translate

    /// <summary>
    /// Translates each point.
    /// </summary>
    public void Translate(double dx, double dy)
    {
      foreach (Vector2 p in this.points)
        p.Translate(dx, dy);
    }

    /// <summary>
    /// Translates each point.
    /// </summary>
    public void Translate(Vector2 translation)
    {
      this.Translate(translation.x, translation.y);
    }

    #endregion // Translate

    #region Rotate

    /// <summary>
    /// Rotates points around zero.
    /// </summary>
    public void Rotate(double angle)
    {
      this.Rotate(Vector2.zeroVector, angle);
    }

    /// <summary>
    /// Rotates points around the specified center.
    /// </summary>
    public void Rotate(Vector2 center, double angle)
    {
      double sinA = Util.Sin(angle);
      double cosA = Util.Cos(angle);

      foreach (Vector2 p in this.points)
        p.Rotate(center, sinA, cosA);
    }

    #endregion // Rotate

    #region Clone, ICopyable, ISerializable

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public virtual object Clone()
    {
      return new Poly2(this);
    }

    /// <summary>
    /// Copies current poly values to given poly destination.
    /// </summary>
    public void CopyValuesTo(Poly2 destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      if (destination == this)
        return;

      // When the counts match, the destination's existing point objects are overwritten in place,
      // so outside references to them see the new values. Otherwise the destination gets a fresh
      // copied list.
      if (destination.points.Count == this.points.Count)
      {
        for (int i = 0; i < this.points.Count; i++)
          this.points[i].CopyValuesTo(destination.points[i]);
      }
      else
        destination.points = this.points.Copy();

      // The tag is not copied here, unlike the copy constructor.
      destination.closed = this.closed;
    }

    /// <summary>
    /// Copies given poly values to current poly destination.
    /// </summary>
    public void CopyValuesFrom(Poly2 source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source");
      if (source == this)
        return;

      source.CopyValuesTo(this);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("points", this.points);
      info.AddValue("closed", this.closed);
    }

    #endregion // Clone, ICopyable, ISerializable

    #endregion // METHODS

    #region PROPERTIES

    #region Points

    /// <summary>
    /// List of polygon points.
    /// </summary>
    public Vector2List Points
    {
      // Returns the live list, not a copy. Edits through it change this polygon.
      get { return points; }
    }

    #endregion // Points

    #region PointCount

    /// <summary>
    /// Gets the amount of points in the point vector.
    /// </summary>
    public int PointCount
    {
      get { return points.Count; }
    }

    #endregion // PointCount

    #region EdgeCount

    /// <summary>
    /// Gets the amount of edges.
    /// </summary>
    public int EdgeCount
    {
      get
      {
        if (this.closed)
          return points.Count;
        // An open polygon with no points reports -1 here.
        return points.Count - 1;
      }
    }

    #endregion // EdgeCount

    #region Closed

    /// <summary>
    /// Is polygon closed.
    /// </summary>
    public bool Closed
    {
      get { return this.closed; }
      set { this.closed = value; }
    }

    #endregion // Closed

    #region Convex

    /// <summary>
    /// Determines if polygon is convex.
    /// </summary>
    public bool Convex
    {
      get
      {
        int j = 0;
        int n = PointCount;

        // Fewer than three points cannot turn both ways, so they count as convex.
        if (n < 3)
          return true;

        for (int i = 0; i < n; ++i)
        {
          int i1 = (i + 1) % n;
          int i2 = (i + 2) % n;
          // z of the cross product of edge (i→i1) and edge (i1→i2); its sign tells which way the
          // outline turns at i1, with wraparound so the closing corners are included.
          double cz = (this[i1].x - this[i].x) * (this[i2].y - this[i1].y);
          cz -= (this[i1].y - this[i].y) * (this[i2].x - this[i1].x);

          // Bit 1 marks a right turn and bit 2 a left turn. Collinear corners (cz == 0) set
          // neither. Seeing both (j == 3) proves the outline is not convex. For a CCW square every
          // cz is positive, so j stays 2.
          if (cz < 0.0)
            j |= 1;          
          else if (cz > 0.0) 
            j |= 2;
          
          if (j == 3) 
            return false;
        }
        
        return true;
      }
    }

    #endregion // Convex

    #region Concave

    /// <summary>
    /// Determines if polygon is concave.
    /// </summary>
    public bool Concave
    {
      get
      {
     
        int n = PointCount;
        
        // Fewer than three points have no corner, so they are never concave.
        if (n < 3)
          return false;
        
        for (int i = 0; i < n; i++)
        {
          int j = (i + 1) % n; 
          int k = (i + 2) % n; 
          int l = (i + 3) % n;
          double x = this[j].x - this[i].x;
          double y = this[j].y - this[i].y;
          double x2 = this[k].x - this[j].x;
          double y2 = this[k].y - this[j].y;
          double x3 = this[l].x - this[k].x;
          double y3 = this[l].y - this[k].y;
          // cz and cz2 are the turns at two consecutive corners, j and k. A sign change between
          // them means the outline bends both ways there. The 1E-08 band keeps nearly straight
          // corners from counting.
          double cz = x * y2 - y * x2;
          double cz2 = x2 * y3 - y2 * x3;
          
          if (cz < -1E-08 && cz2 > 1E-08)
            return true;
          if (cz2 < -1E-08 && cz > 1E-08)
            return true;
        }

        return false;
      }
    }

    #endregion // Concave

    #region Area

    /// <summary>
    /// Gets area of polygon.
    /// </summary>
    public double Area
    {
      get { return Util.Abs(this.SignedArea); }
    }

    #endregion // Area

    #region SignedArea

    /// <summary>
    /// Gets signed area of polygon, if polygon winding rule is clockwise then area is
    /// negative, otherwise it's positive.
    /// </summary>
    public double SignedArea
    {
      get
      {
        int pointCount = PointCount;

        if (pointCount < 3)
          return 0;

        // Shoelace sum in the form (x_i - x_{i+1})(y_i + y_{i+1}), seeded with the closing edge
        // from the last point to the first. The closed flag is not consulted, so an open polygon
        // is measured as if closed.
        double area = (points[pointCount - 1].x - points[0].x) * (points[pointCount - 1].y + points[0].y);

        for (int i = 0; i < pointCount - 1; ++i)
          area += (points[i].x - points[i + 1].x) * (points[i].y + points[i + 1].y);

        // Unit square (0,0),(1,0),(1,1),(0,1): only the (1,1)→(0,1) term is nonzero, giving
        // (1-0)(1+1) = 2, and 0.5·2 = 1. A counter-clockwise order gives a positive result.
        return 0.5 * area;
      }
    }

    #endregion // SignedArea

    #region Winding

    /// <summary>
    /// Gets or sets winding rule.
    /// </summary>
    public Util.WindingRule Winding
    {
      get
      {
        return this.getWindingRule();
      }
      set
      {
        int n = PointCount;

        // Read after n, but it throws before n is used on a polygon with too few points.
        CheckIfValid();

        // Positive and Negative name the sign of the signed area: counter-clockwise and clockwise.
        if (value == Util.WindingRule.Positive) value = Util.WindingRule.CounterClockwise;
        if (value == Util.WindingRule.Negative) value = Util.WindingRule.Clockwise;
        // A fixed winding before a sweep: the floor's caps (060 BaseFloor.cs) take Right and the opposite Left.
        if (value == Util.WindingRule.Right) value = Util.WindingRule.Clockwise;
        if (value == Util.WindingRule.Left || value == Util.WindingRule.Counterclockwise || value == Util.WindingRule.MicrosoftOpenXml)
          value = Util.WindingRule.CounterClockwise;
        // Nothing changes when the current winding already matches. A zero-area outline reports
        // None, so it is reversed for any other requested value.
        if (Winding == value)
          return;

        // Reverses the direction but keeps point 0 in place by swapping i with n-i. For n = 5, j =
        // 3 swaps (1,4) and (2,3). For n = 4, j = 2 swaps only (1,3), and point 2 stays put.
        int j = (n % 2 == 0) ? (n / 2) : ((n / 2) + 1);

        for (int i = 1; i < j; i++)
        {
          Vector2 t = points[i];
          points[i] = points[n - i];
          points[n - i] = t;
        }
      }
    }

    #endregion // Winding

    #region Length

    /// <summary>
    /// Gets polygon length.
    /// </summary>
    public double Length
    {
      get
      {
        double l = 0;
        Line2 edge = new Line2();

        for (int i = 0; i < this.EdgeCount; ++i)
        {
          this.GetEdge(i, edge);
          l += edge.Length;
        }
        
        return l;
      }
    }

    #endregion // Length

    #region IsValid

    /// <summary>
    /// Checks if the Polygon is valid or not.
    /// </summary>
    public bool IsValid
    {
      get
      {
        try
        {
          // Validity here means only enough points: at least 3 when closed and 2 when open.
          if (this.Closed)
          {
            if (this.PointCount < 3)
              return false;
          }
          if (!this.Closed)
          {
            if (this.PointCount < 2)
              return false;
          }
        }
        catch (InvalidPolygonException e)
        {
          Logging.Log(this, "Poly2.IsValid", e.Message, LoggingType.Warning);
          return false;
        }
        catch (SystemException e)
        {
          Logging.Log(this, "Poly2.IsValid", e.Message, LoggingType.Error);
          return false;
        }

        return true;
      }
    }


    #endregion // IsValid

    #region IsRectangle

    /// <summary>
    /// Check if polygon is rectangle.
    /// </summary>
    /// <remarks>
    /// Note: Bounding boxes and margins are deemed to be rectangles.
    /// Exception: If polygon is closed and intersects itself, the result
    /// can be erroneous.
    /// </remarks>
    public bool IsRectangle
    {
      get
      {
        if (!Closed)
          return false;

        if (PointCount != 4)
          return false;

        Line2List edges = GetEdges(); 

        
        if (edges.Count != 4)
          return false;

        // Rectangle test: both pairs of opposite edges are parallel and the first corner turns by
        // a right angle.
        if (edges[0].IsParallelTo(edges[2]))
          if (edges[1].IsParallelTo(edges[3]))
            if (Util.NearEqual(Math.Abs(Util.NormalizeAngle(edges[1].Angle - edges[0].Angle)), 0.5*Math.PI) ||
                Util.NearEqual(Util.NormalizeAngle(edges[1].Angle - edges[0].Angle), 1.5*Math.PI))
              return true;

        return false;
      }

    }

    #endregion // IsRectangle

    #region IsSelfIntersecting

    /// <summary>
    /// Checks if polygon is self intersecting.
    /// </summary>
    public bool IsSelfIntersecting
    {
      get
      {
        bool res = false;

        Line2List edges = GetEdges();

        foreach (Line2 l1 in edges)
        {

          foreach (Line2 l2 in edges)
          {            
            // Only skips comparing an edge with itself. Crossings within EpsilonPhi of an edge end
            // are ignored, so neighbouring edges sharing a vertex do not count.
            if (l1 != l2)
            {
              IntersectionResult ir = l1.Intersection(l2);

              if (ir.IsIntersecting)
                if (ir.LambdaA > Poly2.EpsilonPhi && ir.LambdaA < 1 - Poly2.EpsilonPhi)
                  if (ir.LambdaB > Poly2.EpsilonPhi && ir.LambdaB < 1 - Poly2.EpsilonPhi)
                  {
                    res = true;
                    break;
                  }
            }
          }
          if (res)
            break;
        }

        return res;
      }
    }

    #endregion // IsSelfIntersecting

    #region Tag

    /// <summary>
    /// Tag field for utility purposes.
    /// </summary>
    public object Tag
    {
      get
      {
        return tag;
      }
      set
      {
        tag = value;
      }
    }

    #endregion // Tag

    #endregion // PROPERTIES

    #region STATIC METHODS

    #region CreateShapeRectangular

    /// <summary>
    /// Constructor for defining a rectangle with points in all four corners
    /// starting from the bottom left (min xy) corner going counter clockwise.
    /// </summary>
    public static Poly2 CreateShapeRectangular(double width, double depth)
    {
      Poly2 pRect = new Poly2();
      int i = pRect.Points.Add(new Vector2(-0.5 * width, -0.5 * depth));
      i = pRect.Points.Add(new Vector2( 0.5 * width, -0.5 * depth));
      i = pRect.Points.Add(new Vector2( 0.5 * width,  0.5 * depth));
      i = pRect.Points.Add(new Vector2(-0.5 * width,  0.5 * depth));

      pRect.Closed = true;
      return pRect;
    }

    #endregion // CreateShapeRectangular

    #region CreateShapeRectangular

    /// <summary>
    /// Constructor for defining a rectangle with points in all four corners
    /// going counter clockwise.
    /// </summary>
    public static Poly2 CreateShapeRectangular(double minX, double minY, double maxX, double maxY)
    {
      Poly2 pRect = new Poly2();
      int i = pRect.Points.Add(new Vector2(minX, minY));
      i = pRect.Points.Add(new Vector2(maxX, minY));
      i = pRect.Points.Add(new Vector2(maxX, maxY));
      i = pRect.Points.Add(new Vector2(minX, maxY));

      pRect.Closed = true;
      return pRect;
    }

    #endregion // CreateShapeRectangular

    #region ConvexHull

    /// <summary>
    /// Get the convex hull around a set of lines.
    /// </summary>
    public static Poly2 ConvexHull(Line2List lines)
    {
      if (lines == null)
        throw new BaseArgumentNullException("lines");

      // With fewer than two lines there is no hull. The endpoints are returned as an open polygon,
      // or an empty one for no lines.
      if (lines.Count < 2)
      {
        Poly2 pRes = new Poly2();
        pRes.Closed = false;
        foreach (Line2 l in lines)
        {
          int i = pRes.points.Add(l.p1);
          i = pRes.points.Add(l.p2);
        }
        return pRes;
      }

      Vector2List vectors = new Vector2List();
      foreach (Line2 l in lines)
      {
        int i = vectors.Add(l.p1);
        i = vectors.Add(l.p2);
      }

      BBox2 bbox = vectors.GetBBox();
      // Collinear input has a flat bounding box, and that box itself is returned as a closed
      // four-point polygon.
      if (Util.NearZero(bbox.Width) || Util.NearZero(bbox.Height))
        return new Poly2(bbox);
      
      return ConvexHull(vectors);
    }

    #endregion // ConvexHull

    #endregion // STATIC METHODS

    #region METHODS

    #region Scale

    /// <summary>
    /// Scale points.
    /// </summary>
    /// <param name="sx">Scale x direction.</param>
    /// <param name="sy">Scale y direction.</param>
    public void Scale(double sx, double sy)
    {
      // Factors within tolerance of 1 are skipped, so scales very close to 1 are not applied.
      if (Util.NearEqual(sx, 1.0) && Util.NearEqual(sy, 1.0))
        return;

      foreach (Vector2 p in this.points)
        p.Scale(sx, sy);
    }

    #endregion // Scale

    #region Flip

    /// <summary>
    /// Flips the points.
    /// </summary>
    public void Flip(bool flipX, bool flipY)
    {
      for (int i = 0; i < PointCount; i++)
      {
        if (flipX)
          points[i].x *= -1;
        
        if (flipY)
          points[i].y *= -1;
      }
    }

    #endregion // Flip

    #region GetPoint

    /// <summary>
    /// Gets a copy of polygon point at specified index.
    /// </summary>
    public Vector2 GetPoint(int index)
    {
      Vector2 v = new Vector2();
      this.GetPoint(index, v);
      return v;
    }

    /// <summary>
    /// Copies the value of a polygon point at specified index to the given copy vector.
    /// </summary>
    public void GetPoint(int index, Vector2 pointCopy)
    {
      if (pointCopy == null)
        throw new BaseArgumentNullException("pointCopy");
      
      this.CheckPointVectorIndexRange(index);
      points[index].CopyValuesTo(pointCopy);
    }

    #endregion // GetPoint

    #region GetEdge

    /// <summary>
    /// Returns a copy of the polygon edge at specified index.
    /// </summary>
    public Line2 GetEdge(int index)
    {
      Line2 t = new Line2();
      this.GetEdge(index, t);
      return t;
    }

    /// <summary>
    /// Copies the polygon edge at specified index to the given edge.
    /// </summary>
    public void GetEdge(int index, Line2 edgeCopy)
    {
      if (edgeCopy == null)
        throw new BaseArgumentNullException("edgeCopy");

      this.CheckEdgeIndexRange(index);

      // The modulo makes the last edge of a closed polygon run from the last point back to point
      // 0. For open polygons CheckEdgeIndexRange keeps index+1 below the count.
      int index2 = (index + 1) % PointCount;

      this.points[index].CopyValuesTo(edgeCopy.p1);
      this.points[index2].CopyValuesTo(edgeCopy.p2);
    }

    /// <summary>
    /// Gets all polygon edges
    /// </summary>
    public Line2List GetEdges()
    {
      Line2List edges = new Line2List();
      for (int i = 0; i < this.EdgeCount; i++)
      {
        edges.Add(this.GetEdge(i));
      }
      return edges;
    }

    #endregion // GetEdge

    #region GetCenter

    /// <summary>
    /// Returns the center of bounding box.
    /// </summary>
    public Vector2 GetCenter()
    {
      BBox2 bbox = this.GetBBox();

      return new Vector2(0.5 * (bbox.min.x + bbox.max.x), 0.5 * (bbox.min.y + bbox.max.y));
    }

    #endregion // GetCenter

    #region GetCentroid

    /// <summary>
    /// Gets the center of mass.
    /// </summary>
    public Vector2 GetCentroid()
    {
      double signedDoubleArea = 0;

      this.CheckIfValid();

      Vector2 center = new Vector2(0, 0);
      int n = this.PointCount;

      for (int i = 0; i < n; ++i)
      {
        int j = (i + 1) % n;
        // Standard area-weighted centroid. Each cross term is twice the signed area of the
        // triangle (origin, i, j). The sums are divided by 3·(2A) = 6A. For the unit square the
        // result is (0.5,0.5).
        double cross = this[i].x * this[j].y - this[j].x * this[i].y;
        center.x += (this[i].x + this[j].x) * cross;
        center.y += (this[i].y + this[j].y) * cross;
        signedDoubleArea += cross;
      }

      // A zero-area outline makes the divisor zero, so the result becomes NaN or infinite rather
      // than an exception.
      center.x /= 3.0 * signedDoubleArea;
      center.y /= 3.0 * signedDoubleArea;

      return center;
    }

    #endregion // GetCentroid

    #region IsPointOfPoly

    /// <summary>
    /// Determines if the given point is a point of the polygon.
    /// </summary>
    public bool IsPointOfPoly(Vector2 p2, bool compareNearEqual)
    {
      if (compareNearEqual)
        return IsPointOfPoly(p2, Poly2.EpsilonPhi);

      return IsPointOfPoly(p2, 0);
    }

    /// <summary>
    /// Determines if the given point is a point of the polygon.
    /// </summary>
    public bool IsPointOfPoly(Vector2 p2, double nearEqualTolerance)
    {
      foreach (Vector2 p1 in points)
      {

        if (nearEqualTolerance != 0)
        {
          if (Vector2.NearEqual(p1, p2, nearEqualTolerance))
            return true;
          continue;
        }
        if (p1 == p2)
          return true;
      }

      return false;
    }

    #endregion // IsPointOfPoly

    #region IsPointInside methods

    /// <summary>
    /// Determines if the given point is inside the polygon.
    /// </summary>
    public bool IsPointInside(Vector2 point)
    {
      // The closing edge (last, first) is always tested, so open polygons are treated as closed.
      // Points exactly on the border may come out either way.
      int n = points.Count;
      int res = 0;
      int i = 0, j = n - 1;

      while (i < n)
      {
        // Even-odd ray cast towards +x. The half-open test (lower end inclusive, upper exclusive)
        // counts a vertex that touches the ray only once and skips horizontal edges, so the
        // division below never gets a zero denominator.
        if (((points[i].y <= point.y && point.y < points[j].y) ||
            (points[j].y <= point.y && point.y < points[i].y)))
        {
          // The x where edge (i,j) crosses the horizontal line through the point. Each crossing to
          // the right toggles res.
          if (point.x < (points[j].x - points[i].x) * (point.y - points[i].y)
              / (points[j].y - points[i].y) + points[i].x)
            res = res == 0 ? 1 : 0;
        }

        j = i++;
      }

      return res == 1;
    }

    /// <summary>
    /// Determines if the given point is on border of the polygon.
    /// </summary>
    public bool IsPointOnBorder(Vector2 point, double eps)
    {
      int n = points.Count;

      if (n<2)
        return false;

      for (int i = 0; i < n; i++)
      {
        // With the wraparound, the closing edge is included even for an open polygon.
        if (point.OnLineSegment(points[i], points[(i + 1) % n], true, eps))
          return true;
      }

      return false;
    }

    /// <summary>
    /// Determines if point is inside polygon or on its border.
    /// </summary>
    /// <param name="point">Point to check.</param>
    /// <param name="polyPointsAreInside">Take poly points into account.</param>
    /// <param name="pointsOnLineSegmentsAreInside">Take points on line segments into account.</param>
    /// <returns>true if inside or on the border, false for outside.</returns>
    public bool IsPointInside(Vector2 point, bool polyPointsAreInside, bool pointsOnLineSegmentsAreInside)
    {
      // Vertex hits are settled first, at EpsilonPhi tolerance, so the flag alone decides a point
      // that sits on a corner.
      if (!polyPointsAreInside)
      {
        if (this.IsPointOfPoly(point, true))
          return false;
      }
      if (polyPointsAreInside)
      {
        if (this.IsPointOfPoly(point, true))
          return true;
      }

      bool res = this.IsPointInside(point);
      // Edge hits are only looked for when the ray cast said outside. That makes border points
      // count as inside when the flag is set.
      if (pointsOnLineSegmentsAreInside && !res)
      {
        for (int i = 0; i < this.points.Count; i++)
        {
          if (i == this.points.Count - 1)
          {
            if (point.OnLineSegment(this.points[i], this.points[0]))
              return true;
            else
              continue;
          }
          if (point.OnLineSegment(this.points[i], this.points[i + 1]))
            return true;
        }
      }
      return res;
    }

    #endregion // IsPointInside methods

    #region IsAnyPointInside

    /// <summary>
    /// Checks if any of the points of the given polygon is inside of this.
    /// </summary>
    public bool IsAnyPointInside(Poly2 poly)
    {
      if (poly == null)
        return false;

      foreach (Vector2 point in poly.points)
        if (this.IsPointInside(point))
          return true;

      return false;
    }

    /// <summary>
    /// Checks if any of the points of the given polygon is inside of this; the flags tell whether
    /// a point on a vertex or on an edge of this counts as inside (see IsPointInside).
    /// </summary>
    public bool IsAnyPointInside(Poly2 poly, bool polyPointsAreInside, bool pointsOnLineSegmentsAreInside)
    {
      if (poly == null)
        return false;

      foreach (Vector2 point in poly.points)
        if (this.IsPointInside(point, polyPointsAreInside, pointsOnLineSegmentsAreInside))
          return true;

      return false;
    }

    /// <summary>
    /// Checks if this polygon is inside the given polygon,
    /// </summary>
    public bool IsInside(Poly2 poly)
    {
      if (poly == null)
        return false;

      bool isInside = true;
      // Every vertex must be inside the given polygon. Edges crossing its outline between vertices
      // are not detected.
      foreach (Vector2 point in this.points)
      {
        if (!poly.IsPointInside(point))
          isInside = false;
      }
      return isInside;
    }

    #endregion // IsAnyPointInside

    #region AllPointsEqual methods

    public bool AllPointsEqual(Poly2 poly, bool compareNearEqual)
    {
      if (this.PointCount != poly.PointCount)
        return false;

      double areaSigned = this.SignedArea;
      double areaSigned2 = poly.SignedArea;

      // A quick reject: equal shapes must have the same point count and the same unsigned area.
      if (!Util.NearEqual(Util.Abs(areaSigned), Util.Abs(areaSigned2)))
        return false;

      bool areaSignedEqual = getWindingRule(areaSigned) == getWindingRule(areaSigned2);

      // With opposite windings only set membership of the vertices is checked, not their order.
      if (!areaSignedEqual)
      {
        // If windings are different and both points have same area, then it means
        // that orientation has changed, but shape is the same.
        foreach (Vector2 v in this.points)
          if (!poly.IsPointOfPoly(v, compareNearEqual))
            return false;

        return true;
      }

      // If windings are same I need to check at which point the shapes match.
      // Check each coordinate and turn different direction until they match.

      int pStart = -1;
      int p2Start = -1;

      // With equal windings, the first pair of matching vertices is used as the common starting
      // point for a cyclic walk over both lists.
      for (int pp = 0; pp < this.PointCount; pp++)
      {
        for (int p2p = 0; p2p < poly.PointCount; p2p++)
        {
          bool areEqual;
          if (compareNearEqual)
            areEqual = this.points[pp].NearEqual(poly.Points[p2p]);
          else
            areEqual = this.points[pp] == poly.Points[p2p];

          if (areEqual)
          {
            pStart = pp;
            p2Start = p2p;
            break;
          }
        }

        if (pStart >= 0 && p2Start >= 0)
          break;
      }

      if (pStart < 0 || p2Start < 0)
        return false;

      for (int cp = 0; cp < this.PointCount; cp++)
      {
        for (int cp2 = 0; cp2 < poly.PointCount; cp2++)
        {
          bool areEqual;
          if (compareNearEqual)
            areEqual = this.points[pStart].NearEqual(poly.Points[p2Start]);
          else
            areEqual = this.points[pStart] == poly.Points[p2Start];

          if (!areEqual)
            return false;
        }

        pStart++;
        if (pStart >= this.PointCount)
          pStart = 0;

        p2Start++;
        if (p2Start >= poly.PointCount)
          p2Start = 0;
      }
      return true;
    }     

    #endregion // AllPointsEqual methods

    #region IsInside (BBox2)

    /// <summary>
    /// Checks if polygon is entirely inside the bounding box. There may be cases where all
    /// points are contained but where polygon is outside (concave shapes), therefore if
    /// you're using concave shapes this method is no use.
    /// Can be used for convex shapes or when 100% accuracy is not desired, but lighter process.
    /// </summary>
    public bool IsInside(BBox2 box)
    {
      if (box == null)
        return false;

      bool isInside = true;
      foreach (Vector2 point in this.points)
      {
        if (!box.ContainsPoint(point))
          isInside = false;
      }
      return isInside;
    }

    #endregion // IsInside (BBox2)

    #region MoveEdgeParallel

    /// <summary>
    /// Moves one edge n units away from its position and also transforms polygon accordingly.
    /// A polygon that has only two points has its single edge moved.
    /// </summary>
    /// <param name="index">Index of an edge.</param>
    /// <param name="xy">Distance to move the edge.</param>
    public bool MoveEdgeParallel(int index, double xy)
    {
      this.CheckIfValid();
      this.CheckEdgeIndexRange(index);

      int numberofpoints = this.PointCount;

      // Offsets below EpsilonPhi are treated as a no-op and still report success.
      if (Util.Abs(xy) < Poly2.EpsilonPhi)
        return true;

      if (numberofpoints == 2)
      {
        Line2 p = this.GetEdge(0).CreateParallel(xy);

        this.points[0].x = p.p1.x;
        this.points[0].y = p.p1.y;
        this.points[1].x = p.p2.x;
        this.points[1].y = p.p2.y;
      }
      else
      {
        // The neighbouring edges are found with wraparound over EdgeCount for a closed polygon;
        // the first and last edge of an open polyline have no neighbour at their free end. The
        // ends of the shifted edge are moved to where the shifted edge meets the unmoved
        // neighbours, so the neighbours keep their directions; a free end keeps its offset point.
        Line2 eP = (this.closed || index > 0) ? this.GetEdge(Util.NormalizeIndex(index - 1, this.EdgeCount)) : null;
        Line2 eC = this.GetEdge(index);
        Line2 eA = (this.closed || index < this.EdgeCount - 1) ? this.GetEdge(Util.NormalizeIndex(index + 1, this.EdgeCount)) : null;

        Line2 eBig = eC.CreateParallel(xy);

        // The fallback is the plain offset endpoint, used when a neighbour gives no intersection.
        Vector2 v = (Vector2)eBig.p1.Clone();
        if (eP != null)
          eP.IntersectLine(eBig, v);

        Vector2 v2 = (Vector2)eBig.p2.Clone();
        if (eA != null)
          eA.IntersectLine(eBig, v2);

        this.points[index].x = v.x;
        this.points[index].y = v.y;
        int i = (index + 1) % numberofpoints;
        this.points[i].x = v2.x;
        this.points[i].y = v2.y;
      }

      return true;
    }

    #endregion // MoveEdgeParallel

    #region Inflate

    /// <summary>
    /// Wrapper which moves all edges parallel and then fixes illegal points.
    /// </summary>
    public bool Inflate(double xy)
    {
      return this.Inflate(xy, true, true);
    }

    /// <summary>
    /// Wrapper which moves all edges parallel and then fixes illegal points.
    /// Optionally can fix bad input also.
    /// </summary>
    public bool Inflate(double xy, bool checkInput, bool checkResult)
    {
      if (Util.Abs(xy) < Poly2.EpsilonPhi)
        return true;

      // fix input
      if (checkInput)
        this.RemoveDuplicates();

      // if poly is clockwise, make distance to move parallel to it also clockwise
      if (Winding == Util.WindingRule.Clockwise)
        xy = -xy;

      // inflate/deflate the polygon
      bool success = this.MoveEdgesParallel(xy);

      // fix the result
      if (checkResult && success)
      {
        List<EdgeIntersection> edges = new List<EdgeIntersection>(2);
        Line2List ls = this.GetEdges();

        // check all edges of line list. Note that edges do not check for
        // intersections to points that it is attached to.
        for (int i = 0; i < ls.Count; i++)
        {

          // Each edge is tested against the next three edges only (j = i+1 .. i+3, wrapping). This
          // catches the small loops an offset leaves near short edges. Hits within EpsilonPhi of
          // either end are skipped so shared corners do not count.
          for (int j = i + 1; j < i + 4; j++)
          {
            IntersectionResult lr = ls[i].Intersection(ls[(j >= ls.Count) ? j - ls.Count : j]);

            if (!lr.IsIntersecting)
              continue;

            if (lr.Intersection2 == null)
              continue;
            
            if (lr.LambdaA <= Poly2.EpsilonPhi)
              continue;
            if (lr.LambdaA >= 1 - Poly2.EpsilonPhi)
              continue;

            if (lr.LambdaB <= Poly2.EpsilonPhi)
              continue;

            if (lr.LambdaB >= 1 - Poly2.EpsilonPhi)
              continue;

            EdgeIntersection le = new EdgeIntersection();
            le.EdgeStart.CopyValuesFrom(ls[i].p1);
            le.IntersectionPoint.CopyValuesFrom(lr.Intersection2);
            // EdgeOffset is how many points lie between the two crossing edges. For an offset of
            // 2, the two points after EdgeStart are replaced by the single crossing point.
            le.EdgeOffset = j - i;
            edges.Add(le);
            break;
          }
        }

        // fix the result
        foreach (EdgeIntersection le in edges)
        {
          // Records hold point values, not indices, because earlier fixes shift indices. Each
          // start point is found again by near-equal value.
          Vector2 pointToRemove = this.getPoint(le.EdgeStart);
          int pointIndex = (pointToRemove != null) ? this.points.IndexOf(pointToRemove) : -1;

          if (pointIndex < 0)
            continue;

          pointIndex++;

          // The run to delete passes the end of the list. It is removed in two pieces, the tail
          // and then the head, and the crossing point becomes the new point 0.
          if (pointIndex + le.EdgeOffset > this.points.Count)
          {
            int firstCount = this.points.Count - pointIndex;
            int secondCount = le.EdgeOffset - firstCount;

            // Must run before RemoveRange, while the points to delete still exist to be compared.
            le.ResetIntersectionList(this, edges, pointIndex, firstCount);
            le.ResetIntersectionList(this, edges, 0, secondCount);

            this.points.RemoveRange(pointIndex, firstCount);
            this.points.RemoveRange(0, secondCount);

            this.points.Insert(0, le.IntersectionPoint);
          }
          else
          {
            le.ResetIntersectionList(this, edges, pointIndex, le.EdgeOffset);

            this.points.RemoveRange(pointIndex, le.EdgeOffset);
            this.points.Insert(pointIndex, le.IntersectionPoint);
          }
        }
      }

      return success;
    }

    class EdgeIntersection
    {
      public readonly Vector2 IntersectionPoint = new Vector2();
      public readonly Vector2 EdgeStart = new Vector2();
      public int EdgeOffset = 0;

      public EdgeIntersection() { }

      /// <summary>
      /// Later records whose EdgeStart is one of the points about to be deleted are retargeted to
      /// this record's intersection point, so their lookup still finds a vertex after the removal.
      /// Only records after this one in the list are touched.
      /// </summary>
      public void ResetIntersectionList(Poly2 parent, List<EdgeIntersection> list, int iStart, int count)
      {
        Vector2List vlist = new Vector2List(count);

        // Convert points of the polygon into a vlist
        for (int i = 0; i < count; i++)
          vlist.Add(parent.points[iStart + i]);
        
        bool passedForward = false;

        foreach (EdgeIntersection le in list)
        {
          if (!passedForward)
          {
            if (le == this)
              passedForward = true;
            continue;
          }

          foreach (Vector2 v in vlist)
            if (le.EdgeStart.NearEqual(v))
            {
              le.EdgeStart.CopyValuesFrom(this.IntersectionPoint);
            }
        }
      }
    }

    #endregion // Inflate

    #region MoveEdgesParallel

    /// <summary>
    /// Moves all edges to a specified direction.  Useful for offset operations.
    /// </summary>
    public bool MoveEdgesParallel(double xy)
    {
      if (Util.Abs(xy) < Poly2.EpsilonPhi)
        return true;

      int n = this.EdgeCount;

      if (n < 1)
        return false;

      double[] distances = new double[n];
      for (int i = 0; i < n; i++)
        distances[i] = xy;

      return MoveEdgesParallelEx(distances);
    }

    /// <summary>
    /// Moves all edges to a specified direction.  Useful for offset operations.
    /// With the new edge distances method, another array of double values are evaluated
    /// to offset values.
    /// </summary>
    public bool MoveEdgesParallelEx(double[] distances)
    {
      int pointCount = this.PointCount;
      this.CheckIfValid();

      // One distance per edge: n for closed, n-1 for open.
      if (distances.Length != this.EdgeCount)
        throw new BaseArgumentException("Array of distance values length is not equal to edge count.", "distances");

      if (pointCount == 2)
      {
        Line2 p = this.GetEdge(0).CreateParallel(distances[0]);

        this.points[0].x = p.p1.x;
        this.points[0].y = p.p1.y;
        this.points[1].x = p.p2.x;
        this.points[1].y = p.p2.y;
      }
      else
      {
        // Offsets are computed from an untouched copy because this.points is cleared and rebuilt
        // below.
        Poly2 pCopy = new Poly2(this);

        pointCount = pCopy.PointCount;

        Line2 tmp = new Line2();

        Line2 l1 = new Line2();
        Line2 l2 = new Line2();

        Vector2 intersection = new Vector2();

        int i;
        this.points.Clear();

        if (pCopy.Closed)
        {
          for (i = 0; i < pointCount; ++i)
          {
            pCopy.GetEdge(i, tmp);
            tmp.CreateParallel(distances[i], l1);

            // The first point starts as the start of offset edge 0. On the last iteration of a
            // closed outline it is overwritten with the corner between the last edge and edge 0.
            if (i == 0)
              this.points.Add(new Vector2(l1.p1));

            // On the last iteration l2 comes from this polygon's first edge, which at this point
            // already begins at the new point 0.
            if (i == pointCount - 1)
              this.GetEdge(0, l2);
            else
            {
              pCopy.GetEdge(i + 1, tmp);
              tmp.CreateParallel(distances[i + 1], l2);
            }

            IntersectionResult ir = l1.Intersection(l2);
            if (ir.Intersection2 != null)
              intersection.CopyValuesFrom(ir.Intersection2);

            // When the offset edges give no intersection and their ends do not touch, that corner
            // is skipped. The result can then have fewer points than the original.
            if (!ir.IsIntersecting)
            {
              if (Vector2.NearEqual(l1.p2, l2.p1))
                l1.p2.CopyValuesTo(intersection);
              else
                continue;
            }

            if (i == pointCount - 1)
              intersection.CopyValuesTo(this.points[0]);
            else
              this.points.Add(new Vector2(intersection));
          }
        }
        else
        {
          // Open outline: pointCount-2 inner corners. The first point is the start of offset edge
          // 0 and the last is the end of the final offset edge (added when i == pointCount-3).
          // With 3 points this is one pass producing start, corner, end.
          for (i = 0; i < pointCount - 2; ++i)
          {
            pCopy.GetEdge(i, tmp);
            tmp.CreateParallel(distances[i], l1);

            if (i == 0)
              this.points.Add(new Vector2(l1.p1));

            pCopy.GetEdge(i + 1, tmp);
            tmp.CreateParallel(distances[i + 1], l2);

            IntersectionResult ir = l1.Intersection(l2);
            if (ir.Intersection2 != null)
              intersection.CopyValuesFrom(ir.Intersection2);

            if (!ir.IsIntersecting)
            {
              if (Vector2.NearEqual(l1.p2, l2.p1))
                l1.p2.CopyValuesTo(intersection);
              else
              {
                if (i == pointCount - 3)
                  this.points.Add(new Vector2(l2.p2));
                continue;
              }
            }

            this.points.Add(new Vector2(intersection));

            if (i == pointCount - 3)
              this.points.Add(new Vector2(l2.p2));
          }
        }
      }
      return true;
    }

    #endregion // MoveEdgesParallel

    #region Raise

    /// <summary>
    /// Raises polygon to a plane that is defined by the given plane parameter.
    /// </summary>
    /// <param name="axis">Used to determine witch way to project points to the plane.</param>
    public Poly3 Raise(Util.AxisType axis, Plane plane)
    {
      this.CheckIfValid();

      Poly3 p = new Poly3();
      p.Closed = this.closed;

      if (axis == Util.AxisType.XAxis)
      {
        foreach (Vector2 v in this.points)
        {
          // Solves normal·p = D for the missing coordinate. With the X axis the 2D (x,y) become
          // the 3D (y,z). A zero normal component on the chosen axis gives infinite or NaN
          // coordinates.
          double x = (plane.Normal.y * v.x + plane.Normal.z * v.y - plane.D) / -plane.Normal.x;
          int pLocal = p.Points.Add(new Vector3(x, v.x, v.y));
        }
      }
      else if (axis == Util.AxisType.YAxis)
      {
        foreach (Vector2 v in this.points)
        {
          double y = (plane.Normal.x * v.x + plane.Normal.z * v.y - plane.D) / -plane.Normal.y;
          int pLocal = p.Points.Add(new Vector3(v.x, y, v.y));
        }
      }
      else
      {
        foreach (Vector2 v in this.points)
        {
          double z = (plane.Normal.x * v.x + plane.Normal.y * v.y - plane.D) / -plane.Normal.z;
          p.Points.Add(new Vector3(v.x, v.y, z));
        }
      }
      return p;
    }

    #endregion // Raise

    #region RemoveDuplicates

    /// <summary>
    /// Removes duplicate points.
    /// </summary>
    public void RemoveDuplicates()
    {
      this.CheckIfValid();
      this.points.RemoveDuplicates(true);
    }

    /// <summary>
    /// Removes points that are on the same line.
    /// </summary>
    public void RemoveUnnecessaryPoints(double tolerance)
    {
      this.RemoveDuplicates();
      this.points.RemoveColinearPoints(this.closed, tolerance);
    }

    /// <summary>
    /// Removes points that are on the same line.
    /// </summary>
    public void RemoveUnnecessaryPoints()
    {
      this.RemoveDuplicates();
      this.points.RemoveColinearPoints(this.closed);
    }

    /// <summary>
    /// Removes sequential points that are closer to each other than the given tolerance.
    /// </summary>
    public void RemoveDuplicates(double tol)
    {
      if (this.points.Count < 2)
        return;

      List<Vector2> remList = new List<Vector2>();

      Vector2 currVect = this.points[0];
      // Runs two steps past the end so the wraparound also compares the last kept point with point
      // 0, as for a closed outline. Points closer than tol to the last kept point are collected
      // and removed afterwards, so indices stay stable during the scan.
      for (int i = 0; i <= this.points.Count + 1; i++)
      {
        int j = (i + 1) % this.points.Count;

        if (Vector2.TestDistanceLower(currVect, this.points[j], tol))
        {
          if (!remList.Contains(this.points[j]))
          {
            remList.Add(this.points[j]);
          }
        }
        else
        {
          currVect = this.points[j];
        }
      }
      foreach (Vector2 r in remList)
        this.points.Remove(r);
    }

    #endregion // RemoveDuplicates

    #region Split helpers

    /// <summary>
    /// Fixes a number into range, if number is out of range, resets it back into range 
    /// in the same way a modular counter would function.
    /// </summary>
    /// <param name="value">Orginal number value, can be both negative or positive.</param>
    /// <param name="modulus">Modulus.</param>
    int WrapIndex(int value, int modulus)
    {
      // Example: 7 with modulus 5 gives 2, and -1 gives 4.
      if (value >= modulus)
        return value % modulus;

      if (value < 0)
        return modulus + value % modulus;

      return value;
    }

    /// <summary>
    /// Returns the next point of a given point.
    /// </summary>
    Vector2 GetNextPoint(int index)
    {
      return this.points[this.WrapIndex(index + 1, this.points.Count)];
    }

    /// <summary>
    /// Returns the point at the given index or null if the index is out of range.
    /// </summary>
    Vector2 GetPointOrNull(int index)
    {
      if (index >= this.points.Count)
        return null;

      return this.points[index];
    }

    /// <summary>
    /// Calculates the distance between a given point and the next point.
    /// </summary>
    double GetDistanceToNextPoint(Vector2 point)
    {
      Vector2 lSPP = this.GetNextPoint(this.points.IndexOf(point));
      return point.GetDistanceTo(lSPP);
    }

    /// <summary>
    /// Checks if two separate lines intersect or collide each other,
    /// returns 0 if lines are outside each other, 5 if they meet in a single
    /// end point and 1 if they intersect; the intersection point is recorded to
    /// the given intersection vector.
    /// </summary>
    int IntersectEdges(Vector2 a1, Vector2 a2, Vector2 b1, Vector2 b2, double tol, Vector2 intersection)
    {
      // Cheap bounding-box rejection, widened by tol on every side.
      if (Math.Max(a1.x, a2.x) < Math.Min(b1.x, b2.x) - tol)
        return 0;

      if (Math.Max(a1.y, a2.y) < Math.Min(b1.y, b2.y) - tol)
        return 0;

      if (Math.Min(a1.x, a2.x) > Math.Max(b1.x, b2.x) + tol)
        return 0;

      if (Math.Min(a1.y, a2.y) > Math.Max(b1.y, b2.y) + tol)
        return 0;

      if (Math.Abs(a1.x - b2.x) < tol)
        if (Math.Abs(a1.y - b2.y) < tol)
          if (Math.Abs(a2.x - b1.x) < tol)
            if (Math.Abs(a2.y - b1.y) < tol)
              return 2;

      if (Math.Abs(a1.x - b2.x) < tol)
        if (Math.Abs(a1.y - b2.y) < tol)
          if (Math.Abs(a2.x - b1.x) < tol)
            if (Math.Abs(a2.y - b1.y) < tol)
              return 3;

      double lSL = this.GetDistanceToNextPoint(a1);
      double lSU = this.GetDistanceToNextPoint(b1);

      // A segment shorter than EpsilonPhi to its next point cannot be split on, so it reports no
      // contact.
      if (lSL < Poly2.EpsilonPhi)
        return 0;

      if (lSU < Poly2.EpsilonPhi)
        return 0;

      if (Math.Abs(a2.x - b2.x) < tol)
      {
        if (Math.Abs(a2.y - b2.y) < tol)
        {
          // With very short segments the shared-end test is tightened to half of the shorter
          // length, so nearby but distinct ends are not merged.
          double d = Math.Min(lSL, lSU);
          if (d < tol)
          {
            double e = 0.5 * d;
            if (Math.Abs(a2.x - b2.x) < e)
              if (Math.Abs(a2.y - b2.y) < e)
              {
                intersection.Set(a2.x, a2.y);
                return 5;
              }
          }
          else
          {
            intersection.Set(a2.x, a2.y);
            return 5;
          }
        }
      }

      // Segments that only touch at a joined or shared start vertex do not count as a crossing.
      if (Math.Abs(a2.x - b1.x) < tol)
        if (Math.Abs(a2.y - b1.y) < tol)
          return 0;

      if (Math.Abs(a1.x - b1.x) < tol)
        if (Math.Abs(a1.y - b1.y) < tol)
          return 0;

      if (Math.Abs(a1.x - b2.x) < tol)
        if (Math.Abs(a1.y - b2.y) < tol)
          return 0;

      Vector2 iS = Vector2.InterSectionTwoRays(a1, a2, b1, b2);

      if (iS == null)
      {
        return 4;
      }

      intersection.CopyValuesFrom(iS);

      // The ray hit must lie within both segments' boxes and within tol of both lines before it
      // counts as a crossing.
      if (intersection.x < Math.Min(a1.x, a2.x) - tol || intersection.y < Math.Min(a1.y, a2.y) - tol)
        return 0;

      if (intersection.x > Math.Max(a1.x, a2.x) + tol || intersection.y > Math.Max(a1.y, a2.y) + tol)
        return 0;

      if (intersection.x < Math.Min(b1.x, b2.x) - tol || intersection.y < Math.Min(b1.y, b2.y) - tol)
        return 0;

      if (intersection.x > Math.Max(b1.x, b2.x) + tol || intersection.y > Math.Max(b1.y, b2.y) + tol)
        return 0;

      if (Vector2.DistancePointLine(intersection, a1, a2) > tol)
        return 0;

      if (Vector2.DistancePointLine(intersection, b1, b2) > tol)
        return 0;

      return 1;
    }

    /// <summary>
    /// Splits a polygon with point A and point B, where A and B are any point that
    /// belongs to any edges.  Function is designed for Split method only.
    /// </summary>
    /// <param name="result">List to build polygons.</param>
    /// <param name="tolerance">Distance tolerance used for intersections and cleanup of too close points.</param>
    /// <param name="clearResult">Clears the result list before splitting.</param>
    bool SplitInto(List<Poly2> result, double tolerance, bool clearResult)
    {
      // A tolerance below 1E-10 is refused because it is also used for point cleanup and endpoint
      // matching.
      if (tolerance < 1E-10)
        return false;

      if (clearResult)
        result.Clear();

      int rValue = 0;
      int k = 0;

      int A1 = -1;
      int A2 = -1;

      Vector2 dP = new Vector2();

      // Check for intersections from the first line of poly
      for (int i = 0; i < this.points.Count && A1 < 0; ++i)
      {
        /// Definition of two points that make a line
        Vector2 lP1 = this.GetPointOrNull(i);
        Vector2 lP2 = this.GetNextPoint(i);

        for (int j = 0; j < this.points.Count && A1 < 0; j++)
        {
          /// The same point on line
          if (i == j)
            continue;

          /// Definition of two points that make a second line
          Vector2 lP3 = this.GetPointOrNull(j);
          Vector2 lP4 = this.GetNextPoint(j);

          rValue = this.IntersectEdges(lP1, lP2, lP3, lP4, tolerance, dP);
          
          if (rValue == 0)
            continue;

          if (rValue == 5)
          {
            if (i == j)
            {
              rValue = 0;
              continue;
            }

            A1 = i;
            A2 = j;
          }

          if (rValue == 1)
          {
            A1 = i;
            A2 = j;
          }
          else if (rValue == 4 && Vector2.IsPointOnLine(lP2, lP1, lP4, tolerance))
          {
            A1 = i;
            A2 = j;
            // For collinear overlap, the far end of the other edge serves as the cut point.
            dP.CopyValuesFrom(lP4);
          }
        }
      }

      /// No intersections found, return false
      if (A1 < 0)
        return false;

      /// 1. Make sure edge can be used
      if (A1 >= this.points.Count - 1)
        return false;

      if (A1 == 0)
        if (A2 >= this.points.Count - 1)
          return false;

      /// 2. Make sure edge points can be used
      if (A1 > A2)
        return false;

      /// Create right hand polygon
      Poly2 pRH = new Poly2();
      pRH.Closed = true;

      for (k = 0; k <= A1; ++k)
        pRH.points.Add(new Vector2(this.points[k]));

      // With code 5 the cut point is already an existing vertex, so it is not inserted again.
      if (rValue != 5)
        pRH.points.Add(new Vector2(dP));

      for (k = A2 + 1; k < this.points.Count; ++k)
        pRH.points.Add(new Vector2(this.points[k]));

      pRH.RemoveDuplicates(tolerance);

      // Each piece is split again recursively. Only pieces that no longer split are added, and
      // pieces with two or fewer points are dropped.
      if (pRH.points.Count > 2)
        if (!pRH.SplitInto(result, tolerance, false))
          result.Add(pRH);

      /// Create left hand polygon
      Poly2 pLH = new Poly2();
      pLH.Closed = true;

      if (rValue != 5)
        pLH.points.Add(new Vector2(dP));

      for (k = A1 + 1; k <= A2; ++k)
        pLH.points.Add(new Vector2(this.points[k]));

      pLH.RemoveDuplicates(tolerance);

      if (pLH.points.Count > 2)
        if (!pLH.SplitInto(result, tolerance, false))
          result.Add(pLH);

      return result.Count > 0;
    }

    #endregion // Split helpers

    #region SplitList

    /// <summary>
    /// Splits a polygon with point A and point B, where A and B are any point that
    /// belong to any edges.
    /// </summary>
    public static List<Poly2> Split(Poly2 poly, double dTol)
    {
      List<Poly2> list = new List<Poly2>();
      // When no split happens, the list holds just the original polygon object, not a copy.
      if (!poly.SplitInto(list, dTol, false))
      {
        list.Clear();
        list.Add(poly);
      }
      return list;
    }

    /// <summary>
    /// Splits a polygon list into two with point A and point B, where A and B are any
    /// point that belong to any edges.
    /// </summary>
    public static void SplitList(Poly2List polyList, double dTol)
    {
      if (polyList == null)
        return;

      /// This has to be performed in a 'local' temp list because splits would cause polygons
      /// to move around in the list.
      int i;
      // The count is taken first so pieces appended below are not split again in this call.
      int polyCount = polyList.Count;
      for (i = 0; i < polyCount; ++i)
      {
        List<Poly2> localSplit = Poly2.Split(polyList[i], dTol);

        if (localSplit.Count > 0)
        {
          Poly2 firstPoly = localSplit[0];

          /// Replace polygon vertices with new ones from the localsplit list
          polyList[i].points = firstPoly.points;

          // Insert the odd ones at the end of the list.
          for (int j = 1; j < localSplit.Count; j++)
          {
            polyList.Add(localSplit[j]);
          }
        }
      }
    }

    #endregion // SplitList

    #region CheckClosedState

    /// <summary>
    /// This should be called every time polygon becomes closed to make sure that the polygon
    /// is correctly closed. Basically either adds or removes last point if poly was
    /// closed implicitly or explicitly.
    /// </summary>
    public bool CheckClosedState(bool closedExplicitly)
    {
      if (this.closed == false)
        return false;

      this.CheckIfValid();
      // Explicit closing repeats point 0 at the end. Implicit closing drops a trailing copy of
      // point 0. Open polygons are left as they are.
      if (closedExplicitly)
        if (Vector2.NearEqual(points[0], points[PointCount - 1]) == false)
          points.Add(new Vector2(points[0]));
      if (closedExplicitly == false)
        if (Vector2.NearEqual(points[0], points[PointCount - 1]))
          points.RemoveAt(PointCount - 1);
      
      return true;
    }

    #endregion // CheckClosedState

    #region ClipLine

    /// <summary>
    /// Clips the given line.
    /// </summary>
    public bool ClipLine(Line2 srcLine)
    {
      Line2List lines = this.CreateClippedLines(srcLine, true);
      if (lines != null)
      {
        if (lines.Count == 1)
        {
          srcLine.CopyValuesFrom(lines[0]);
          return true;
        }
      }
      return false;
    }

    #endregion // ClipLine

    #region CreateClippedLines

    /// <summary>
    /// Creates clipped lines.
    /// </summary>
    public Line2List CreateClippedLines(Line2 srcLine, bool clipWhatsOutside)
    {
      Line2List srcLines = new Line2List(1);
      int i = srcLines.Add(srcLine);

      return this.CreateClippedLines(srcLines, clipWhatsOutside);
    }

    /// <summary>
    /// Creates clipped lines.
    /// </summary>
    public Line2List CreateClippedLines(Line2List srcLines, bool clipWhatsOutside)
    {
      Line2List resLines = new Line2List();

      int edgeCount = this.EdgeCount;
      int lineCount = srcLines.Count;

      Line2 line = new Line2();
      Line2 src = new Line2();

      Vector2List intersectionsCopy = new Vector2List();
      
      for (int lineIndex = 0; lineIndex < lineCount; lineIndex++)
      {
        intersectionsCopy.Clear();
        src.CopyValuesFrom(srcLines[lineIndex]);

        for (int ei = 0; ei < edgeCount; ei++)
        {
          this.GetEdge(ei, line);

          IntersectionResult ir = line.Intersection(src);
          if (ir.IsIntersecting)
          {
            // Only hits within both segments (lambda in [0,1]) count.
            if (ir.LambdaA < 0 || ir.LambdaA > 1)
              continue;

            if (ir.LambdaB < 0 || ir.LambdaB > 1)
              continue;

            int i = intersectionsCopy.Add(ir.Intersection2);
          }
        }
        // Duplicate hits, for example where the line passes through a vertex shared by two edges,
        // are removed before sorting. Pieces are formed from consecutive pairs ordered by distance
        // from p1, so the pairing assumes the hits alternate between entering and leaving.
        intersectionsCopy.RemoveDuplicates(false);

        VectorDistanceComparer comp = new VectorDistanceComparer(src.p1);
        intersectionsCopy.Sort(comp);

        int interCount = intersectionsCopy.Count;

        if (interCount > 0)
        {
          if (clipWhatsOutside)
          {
            // clipWhatsOutside keeps the pieces inside the polygon (border included). The other
            // branch keeps the pieces outside it.
            int iStart = 0;

            if (this.IsPointInside(src.p1, true, true))
            {
              // Cutter path starts inside/before edge of the poly
              if (!src.p1.NearEqual(intersectionsCopy[0]))
              {
                resLines.Add(new Line2(src.p1, intersectionsCopy[0]));
                iStart = 1;
              }
            }
            for (; iStart < interCount - 1; iStart += 2)
            {
              resLines.Add(new Line2(intersectionsCopy[iStart], intersectionsCopy[iStart + 1]));
            }
            if (this.IsPointInside(src.p2, true, true))
            {
              // Cutter path ends inside/after edge of the poly
              if (!src.p2.NearEqual(intersectionsCopy[interCount - 1]))
                resLines.Add(new Line2(src.p2, intersectionsCopy[interCount - 1]));
            }
            continue;
          }

          int k = 0;

          if (!this.IsPointInside(src.p1))
          {
            if (!src.p1.NearEqual(intersectionsCopy[0]))
            {
              resLines.Add(new Line2(src.p1, intersectionsCopy[0]));
              k = 1;
            }
          }

          for (; k < interCount - 1; k += 2)
          {
            resLines.Add(new Line2(intersectionsCopy[k], intersectionsCopy[k + 1]));
          }

          if (!this.IsPointInside(src.p2))
          {
            if (!src.p2.NearEqual(intersectionsCopy[interCount - 1]))
              resLines.Add(new Line2(src.p2, intersectionsCopy[interCount - 1]));
          }
          continue;
        }
        // No hits: the whole line lies on one side, decided by its start point.
        if (clipWhatsOutside)
        {
          if (this.IsPointInside(src.p1, true, true))
            resLines.Add(new Line2(src));
          continue;
        }
        if (!this.IsPointInside(src.p1))
          resLines.Add(new Line2(src));
      }

      return resLines;
    }

    #endregion // CreateClippedLines

    #region Revert

    /// <summary>
    /// Reverts all points.
    /// </summary>
    public void Revert()
    {
      this.points.Reverse();
    }

    #endregion // Revert

    #region CreateBoundingPolygon

    /// <summary>
    /// Creates a bounding polygon with given distance.
    /// </summary>
    public Poly2 CreateBoundingPolygon(double distance)
    {
      // A closed polygon is returned as a plain copy, and distance is ignored.
      if (this.closed)
        return new Poly2(this);

      if (this.PointCount == 0)
        this.CheckIfValid();

      // A single point, or a zero-length segment, becomes an axis-aligned square of side
      // 2·distance around point 0.
      if (this.PointCount == 1 ||
        (this.PointCount == 2 && Util.NearZero(this.Length)))
      {
        Poly2 pRes = new Poly2();
        pRes.points.Add(new Vector2(points[0].x - distance, points[0].y - distance));
        int i = pRes.points.Add(new Vector2(points[0].x - distance, points[0].y + distance));
        i = pRes.points.Add(new Vector2(points[0].x + distance, points[0].y + distance));
        i = pRes.points.Add(new Vector2(points[0].x + distance, points[0].y - distance));
        pRes.closed = true;
        return pRes;
      }
      else
      {
        Poly2 pPos = new Poly2(this);
        Poly2 pNeg = new Poly2(this);

        // The outline is offset to both sides. The second offset is reversed and appended, and the
        // result is closed, so it runs out along one side and back along the other.
        bool moved = pPos.MoveEdgesParallel(distance);
        pNeg.MoveEdgesParallel(-distance);

        pNeg.Revert();

        pPos.points.AddRange(pNeg.points);
        pPos.closed = true;

        return pPos;
      }
    }

    #endregion // CreateBoundingPolygon

    #region IntersectLine

    /// <summary>
    /// Returns points that line intersects.
    /// </summary>
    public Vector2List IntersectLine(Line2 line, bool insideBoth)
    {
      Vector2List vList = new Vector2List();

      for (int j = 0; j < this.points.Count; j++)
      {
        int k = j + 1;
        if (k >= this.points.Count)
          k = 0;

        Line2 l = new Line2(this.points[j], this.points[k]);

        Intersection2.LineIntersectionResult ilr = Intersection2.IntersectionTwoLines(line, l);

        if (ilr.Hit)
        {
          if (ilr.Type == Intersection2.LineIntersectionType.InsideBoth)
          {
            int i = vList.Add(ilr.IntersectionPoint);
          }
          else if (insideBoth == false && ilr.Type == Intersection2.LineIntersectionType.InsideLine2)
          {
            int i = vList.Add(ilr.IntersectionPoint);
          }
        }
      }

      return vList;
    }

    #endregion // IntersectLine

    #region Extend

    /// <summary>
    /// Simple implementation which extends the polygon by changing only the first and last edge.
    /// </summary>
    public void Extend(double atStart, double atEnd)
    {
      // Only open polygons are extended. The first edge grows before point 0 and the last edge
      // grows past the final point. Inner points do not move.
      if (this.closed)
        return;

      Line2 l = this.GetEdge(0);
      Line2 l2 = this.GetEdge(this.EdgeCount - 1);

      l.Extend(atStart, 0);
      l2.Extend(0, atEnd);

      points[0].CopyValuesFrom(l.p1);
      points[points.Count - 1].CopyValuesFrom(l2.p2);
    }

    #endregion // Extend

    #region GetPointMin

    /// <summary>
    /// Gets the polygon point with minimal value on the specified axis.
    /// </summary>
    public Vector2 GetPointMin(Util.AxisType axis)
    {
      int index = -1;
      double val = double.MaxValue;

      for (int i = 0; i < this.PointCount; i++)
      {
        Vector2 v = points[i];
        // Z reads the second axis as Y does (the solar plant's grid asks for Z where its twin asks
        // for Y); other axes match nothing, so the result is null, as it is for an empty polygon. A
        // found point is returned as a copy.
        switch (axis)
        {
          case Util.AxisType.XAxis:
            if (v.x < val)
            {
              val = v.x;
              index = i;
            }
            break;
          case Util.AxisType.YAxis:
          case Util.AxisType.ZAxis:
            if (v.y < val)
            {
              val = v.y;
              index = i;
            }
            break;
        }
      }
      if (index >= 0)
        return this.GetPoint(index);

      return null;
    }

    #endregion // GetPointMin

    #region GetPointMax

    /// <summary>
    /// Gets the polygon point with maximal value on the specified axis.
    /// </summary>
    public Vector2 GetPointMax(Util.AxisType axis)
    {
      int index = -1;
      double val = double.MinValue;

      for (int i = 0; i < this.PointCount; i++)
      {
        Vector2 v = points[i];
        if (axis == Util.AxisType.XAxis)
        {
          if (v.x > val)
          {
            val = v.x;
            index = i;
          }
        }
        else if (axis == Util.AxisType.YAxis || axis == Util.AxisType.ZAxis)
        {
          if (v.y > val)
          {
            val = v.y;
            index = i;
          }
        }
      }
      if (index >= 0)
        return this.GetPoint(index);

      return null;
    }

    #endregion // GetPointMax

    #region GetLongestEdge

    /// <summary>
    /// Gets the longest edge of the polygon.
    /// </summary>
    public Line2 GetLongestEdge()
    {
      Line2List edges = this.GetEdges();
      Line2 longest = null;
      double longestLength = 0;

      foreach (Line2 l in edges)
      {
        double length = l.Length;
        if (length > longestLength)
        {
          longest = l;
          longestLength = length;
        }
      }

      return longest;
    }

    #endregion // GetLongestEdge

    #region Reorder

    /// <summary>
    /// Reorders the polygon so that a new first point v is selected where v belongs to the bounding box min value.
    /// </summary>
    public bool Reorder()
    {
      BBox2 bbox = this.GetBBox();
      
      // Reordering only happens when the bounding-box minimum is itself a vertex (within
      // EpsilonPhi). The list is then rotated to start there, keeping the cyclic order.
      if (!IsPointOfPoly(bbox.min, true))
        return false;

      Vector2 v = points.GetNearestPoint(bbox.min);
      int index = points.IndexOf(v);
      Vector2List vectors = new Vector2List(points);

      points.Clear();

      for (int i = 0; i < vectors.Count; i++)
      {
        if (index >= vectors.Count)
          index = 0;
        
        int j = points.Add(vectors[index]);
        index++;
      }

      return true;
    }

    #endregion // Reorder

    #region AddPoint

    /// <summary>
    /// Adds a vector to the polygon. Closed state is not affected by this method.
    /// </summary>
    public bool AddPoint(Vector2 point)
    {
      return this.AddPoint(point, 0);
    }

    /// <summary>
    /// Adds a vector to the polygon. checkDuplicateTolerance has the meaning of
    /// to check for dublicates, if its given anything above 0 value, which is
    /// used to activate check.
    /// </summary>
    public bool AddPoint(Vector2 point, double checkDuplicateTolerance)
    {
      if (point == null)
        throw new BaseArgumentNullException("point");

      // Any nonzero tolerance enables the duplicate check. Rejected points return false.
      if (checkDuplicateTolerance != 0)
        if (this.IsPointOfPoly(point, checkDuplicateTolerance))
          return false;
      
      // The given object is stored, not copied, so later changes to it move this polygon's point.
      return this.points.Add(point) >= 0;
    }
      
    #endregion // AddPoint

    #region NearEqual

    /// <summary>
    /// Checks if this poly is near equal to given poly.
    /// </summary>
    public bool NearEqual(Poly2 poly, double tolerance)
    {
      if (this.closed != poly.closed)
        return false;

      return this.points.NearEqual(poly.points, tolerance);
    }

    /// <summary>
    /// Checks if this poly is near equal to given poly using default nearequal tolerance.
    /// </summary>
    public bool NearEqual(Poly2 poly)
    {
      return this.NearEqual(poly, Poly2.EpsilonPhi);
    }

    #endregion // NearEqual

    #region operator[]

    /// <summary>
    /// Indexer.
    /// </summary>
    public Vector2 this[int index]
    {
      get
      {
        CheckPointVectorIndexRange(index);
        return this.points[index];
      }
      set
      {
        CheckPointVectorIndexRange(index);
        this.points[index] = value;
      }
    }

    #endregion // Operator[]

    #region CheckIfValid

    /// <summary>
    /// CheckIfValid.
    /// </summary>
    private void CheckIfValid()
    {
      if (Closed)
      {
        if (this.PointCount < 3)
          throw new InvalidPolygonException("Closed polygon misses some of its required starting points, 3 points min.");
      }
      if (!Closed)
      {
        if (this.PointCount < 2)
          throw new InvalidPolygonException("Opened polygon misses some of its required starting points, 2 points min.");
      }
    }

    #endregion // CheckIfValid

    #region CheckRange methods

    /// <summary>
    /// CheckPointVectorIndexRange.
    /// </summary>
    private void CheckPointVectorIndexRange(int index)
    {
      if (index < 0)
      {
        throw new BaseArgumentOutOfRangeException("index", index, "Index must be non-negative.");
      }
      if (index >= PointCount)
      {
        throw new BaseArgumentOutOfRangeException("index", index, "Index must be less that point count.");

      }
    }

    /// <summary>
    /// CheckEdgeIndexRange.
    /// </summary>
    private void CheckEdgeIndexRange(int index)
    {
      if (index < 0)
      {
        throw new BaseArgumentOutOfRangeException("index", index, "Index must be non-negative.");
      }

      if (index >= EdgeCount)
      {
        throw new BaseArgumentOutOfRangeException("index", index, "Index must be less that edge count.");
      }
    }

    #endregion // CheckRange methods

    #region getPoint

    /// <summary>
    /// Gets the polygon point that is near equal to the given point.
    /// </summary>
    private Vector2 getPoint(Vector2 point)
    {
      foreach (Vector2 p in this.points)
        if (Vector2.NearEqual(p, point))
          return p;

      return null;
    }

    #endregion // getPoint

    #region WindingRule

    /// <summary>
    /// Determines polygon winding rule (control point orientation).
    /// </summary>
    private Util.WindingRule getWindingRule()
    {
      return getWindingRule(this.SignedArea);
    }

    /// <summary>
    /// Strictly calculates winding rule from a given surface area value.
    /// </summary>
    private static Util.WindingRule getWindingRule(double surfaceArea)
    {
      // Near-zero area, such as collinear or fewer than three points, has no orientation and gives
      // None.
      if (Util.NearZero(surfaceArea))
        return Util.WindingRule.None;

      if (surfaceArea > 0)
        return Util.WindingRule.CounterClockwise;

      return Util.WindingRule.Clockwise;
    }

    #endregion // WindingRule

    #region ToString

    /// <summary>
    /// ToString method.
    /// </summary>
    public override string ToString()
    {
      StringBuilder s = new StringBuilder();
      if (closed == false)
        s.Append("OPENED ");
      else
        s.Append("CLOSED ");

      s.Append(string.Format("POLY with {0} POINTS:", this.PointCount));
      s.Append(Environment.NewLine);

      foreach (Vector2 v in points)
      {
        s.Append(v.ToString());
        s.Append(Environment.NewLine);
      }
      return s.ToString();
    }

    #endregion // ToString

    #endregion // METHODS
  }
}
