using System;
using System.Runtime.Serialization;
using System.Text;
using System.Windows.Forms;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo3D
{
	/// <summary>
	/// 3D polygon class.
	/// If the polygon is closed, then the last point is not the same as the first point.
	/// </summary>
	[Serializable]
	public partial class Poly3
		: IGeo3D, ITransformable, ICloneable, ISerializable
	{
		[Flags]
		public enum UserValidationFlags
		{
			None              = 0x0,
			ZeroSize          = 0x1,
			Coplanar          = 0x2,
			SelfIntersecting  = 0x4,
			RemoveDuplicates  = 0x8,
			// the user may correct the polygon, or only its extents, instead of having it rejected
			AllowUserCorrection = 0x10,
			AllowUserCorrectionOnlyMinMax = 0x20,
			// named by the building's story extrusion (060 BBuilding.cs), each its own bit: the size and self-intersection
			// checks run as ZeroSize's and SelfIntersecting's do; no check reads the walking direction
			CheckSize = 0x40,
			CheckIntersectionSelf = 0x80,
			CheckWathlingsDirection = 0x100,
		}

		/// <summary>
		/// Default flags for user validation.
		/// </summary>
		public const UserValidationFlags defaultUserValidationFlags
			= UserValidationFlags.ZeroSize
			| UserValidationFlags.SelfIntersecting;

		/// <summary>
		/// All flags for user validation.
		/// </summary>
		public const UserValidationFlags allUserValidationFlags
			= defaultUserValidationFlags
			| UserValidationFlags.RemoveDuplicates;

		#region Data Members

		Vector3List points;
		bool        closed;
		Object      tag;

		#endregion // Data Members

		#region Constructors

		/// <summary>
		/// Constructs an empty Poly3 object.
		/// </summary>
		public Poly3()
		{
			points = new Vector3List();
			closed = false;
		}

		/// <summary>
		/// Constructs a Poly3 object from a list of Vector3 points.
		/// </summary>
		public Poly3(Vector3List points)
		{
			if (points == null)
			{
				throw new BaseArgumentNullException("points");
			}
			this.points = points.Copy();
			this.closed = false;
		}

		/// <summary>
		/// Constructs a Poly3 object from a list of Vector3 points.
		/// </summary>
		public Poly3(Vector3List points, bool closed)
		{
			if (points == null)
			{
				throw new BaseArgumentNullException("points");
			}
			this.points = points.Copy();
			this.closed = closed;
		}

		/// <summary>
		/// Constructs a Poly3 object from a 2D polygon. The z value of all points defaults to 0.
		/// </summary>
		public Poly3(Torvolio.CyMath.Geo2D.Poly2 poly)
			: this(poly, 0.0)
		{
		}

		/// <summary>
		/// Constructs a Poly3 object from a 2D polygon. The z value of all points is specified.
		/// </summary>
		public Poly3(Torvolio.CyMath.Geo2D.Poly2 poly, double defaultZ)
		{
			if (poly == null)
			{
				throw new BaseArgumentNullException("poly");
			}
			this.points = new Vector3List();
			this.closed = poly.Closed;
			foreach (Vector2 p2 in poly.Points)
			{
				Vector3 p3 = new Vector3(p2, defaultZ);
				Points.Add(p3);
			}
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		public Poly3(Poly3 poly)
		{
			if (poly == null)
			{
				throw new BaseArgumentNullException("poly");
			}
			// The points list is copied, but Tag is shared by reference.
			this.points = poly.points.Copy();
			this.closed = poly.closed;
			this.tag    = poly.tag;
		}

		#endregion // Constructors

		#region ISerializable constructor

		/// <summary>
		/// ISerializable constructor
		/// </summary>
		protected Poly3(SerializationInfo info, StreamingContext context)
		{
			// Tag is not serialized, so it is null after deserialization.
			this.points = (Vector3List)info.GetValue("points", typeof(Vector3List));
			this.closed = (bool)info.GetValue("closed", typeof(bool));
		}
		#endregion // ISerializable constructor

		#region ITransformable Members

		public void Transform(Matrix4 matrix)
		{
			foreach(Vector3 v in points)
			{
				// Vectors are changed in place, so any external reference to a point sees the
				// change.
				v.Transform(matrix);
			}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// GetBBox gets the axis-aligned bounding box (AABB)
		/// </summary>
		/// <returns></returns>
		public BBox3 GetBBox()
		{
			ValidateControlPoints();
			return points.GetBBox();
		}

		/// <summary>
		/// Translates the polygon.
		/// </summary>
		/// <param name="translation">translation vector</param>
		public void Translate(Vector3 translation)
		{
			foreach (Vector3 v in points)
			{
				v.Translate(translation);
			}
		}

		/// <summary>
		/// Rotates the polygon around a center point.
		/// </summary>
		/// <param name="center">rotation center point</param>
		/// <param name="axis">rotation axis</param>
		/// <param name="angle">angle in radians</param>
		public void Rotate(Vector3 center, Vector3 axis, double angle)
		{
			double sinAngle = Util.Sin(angle);
			double cosAngle = Util.Cos(angle);

			foreach (Vector3 v in points)
			{
				v.Rotate(center, axis, sinAngle, cosAngle);
			}
		}

		/// <summary>
		/// Scales all points of this polygon with the parameters given (uniform or non uniform).
		/// </summary>
		public void Scale(double sx, double sy, double sz)
		{
			// Scaling by (1,1,1) within tolerance returns early without touching the points.
			if (Util.NearEqual(sx, 1.0))
			{
				if (Util.NearEqual(sy, 1.0) && Util.NearEqual(sz, 1.0))
				{
					return;
				}
			}
			foreach (Vector3 p in points)
			{
				p.Scale(sx, sy, sz);
			}
		}

		/// <summary>
		/// Returns a copy of this one.
		/// </summary>
		public virtual object Clone()
		{
			return new Poly3(this);
		}

		#endregion // Public Methods

		#region ISerializable Members

		/// <summary>
		/// Implements ISerializable.GetObjectData.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("points", points);
			info.AddValue("closed", closed);
		}

		#endregion // ISerializable Members

		#region Public properties

		/// <summary>
		/// Points of the poly geometry.
		/// </summary>
		public Vector3List Points
		{
			get { return points; }
		}

		/// <summary>
		/// Gets the number of points.
		/// </summary>
		public int PointCount
		{
			get
			{
				return points.Count;
			}
		}

		/// <summary>
		/// Gets the number of edges.
		/// </summary>
		public int EdgeCount
		{
			get
			{
				// An open polyline has one edge fewer than it has points; a closed one also has
				// the closing edge from the last point back to the first.
				return closed ? points.Count : points.Count - 1;
			}
		}

		/// <summary>
		/// Get or sets whether the profile is open or closed.
		/// </summary>
		public bool Closed
		{
			get { return closed; }
			set { closed = value; }
		}

		/// <summary>
		/// Gets whether if the shape is convex.
		/// Windings can either be clockwise or counter-clockwise.
		/// </summary>
		public bool Convex
		{
			get
			{
				try
				{
					return Flatten(Util.PlaneType.PlaneSelf).Convex;
				}
				catch
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Gets the area of the shape, usually positive.
		/// </summary>
		public double Area
		{
			get
			{
				try
				{
					return Util.Abs(this.SignedArea);
				}
				catch
				{
					return 0.0;
				}
			}
		}

		/// <summary>
		/// Gets the signed area of the polygon, usually positive but non convex polygons can be negative.
		/// </summary>
		public double SignedArea
		{
			get
			{
				try
				{
					return Flatten(Util.PlaneType.PlaneSelf).SignedArea;
				}
				catch
				{
					return 0.0;
				}
			}
		}

		/// <summary>
		/// Determines if the polygon is clockwise, or counter-clockwise or none.
		/// Setting the property will change the winding of the polygon by reversing the points.
		/// </summary>
		public Util.WindingRule Winding
		{
			get
			{
				double area = this.SignedArea;
				if (Util.NearZero(area))
				{
					return Util.WindingRule.None;
				}
				else if (area > 0.0)
				{
					return Util.WindingRule.CounterClockwise;
				}
				return Util.WindingRule.Clockwise;
			}
			set
			{
				// The count is read before validation, but validation does not change it.
				int nPoints = this.PointCount;
				this.ValidateControlPoints();
				// Positive and Negative name the sign of the signed area: counter-clockwise and clockwise.
				if (value == Util.WindingRule.Positive) value = Util.WindingRule.CounterClockwise;
				if (value == Util.WindingRule.Negative) value = Util.WindingRule.Clockwise;
				// A fixed winding before a sweep (060 Terrain/BaseTerrain.cs).
				if (value == Util.WindingRule.FillNonZero) value = Util.WindingRule.CounterClockwise;
				// Reversing flips the sign of SignedArea. When the current winding already equals
				// the requested one nothing changes, and so does a None area.
				if (this.Winding == value)
				{
					return;
				}
				int bound;
				// Point 0 stays where it is and points 1..n-1 are reversed in place. Example: n=5
				// gives bound 3 and swaps 1<->4 and 2<->3. n=4 gives bound 2 and swaps 1<->3,
				// leaving 2 in the middle.
				if ((nPoints % 2) != 0)
				{
					bound = (nPoints / 2) + 1;
				}
				else
				{
					bound = (nPoints / 2);
				}
				// Unlike Revert, this keeps the same start point, so edge indices shift but point
				// 0 does not move.
				for (int i = 1; i < bound; ++i)
				{
					Vector3 tmp = this.points[i];
					this.points[i] = this.points[nPoints - i];
					this.points[nPoints - i] = tmp;
				}
			}
		}

		/// <summary>
		/// Gets the total length of the polygon along its edges.
		/// </summary>
		public double Length
		{
			get
			{
				double length = 0.0;
				Line3 line = new Line3();
				for (int i=0; i<EdgeCount; ++i)
				{
					GetEdge(i, line);
					length += line.Length;
				}
				return length;
			}
		}

		/// <summary>
		/// Gets the width along the xy-plane.
		/// </summary>
		public double FlatWidth
		{
			get
			{
				if (PointCount <= 1)
				{
					return 0.0;
				}
				BBox3 bbox = this.GetBBox();
				if (PointCount == 2)
				{
					// Two points: a level segment uses the bbox x extent as its width. Otherwise
					// the width is the xy diagonal of the bbox, e.g. width 3 and depth 4 give 5.
					if (Util.NearZero(points[1].z - points[0].z))
					{
						return bbox.Width;
					}
					return Util.Sqrt(bbox.Width * bbox.Width + bbox.Depth * bbox.Depth);
				}
				Plane polygonPlane = GetPolygonPlane();
				// A +z normal means the polygon already lies in xy. A -z normal does not equal 1,
				// so it falls to the slower flatten below.
				if (Util.NearEqual(polygonPlane.Normal.z, 1.0))
				{
					return bbox.Width;
				}
				else if (Util.NearEqual(polygonPlane.Normal.z, 0.0))
				{
				    return Util.Sqrt(bbox.Width * bbox.Width + bbox.Depth * bbox.Depth);
				}
				return Flatten(Util.PlaneType.PlaneSelf).GetBBox().Width;
			}
		}
		/// <summary>
		/// Gets the height (along the y-axis) along the xy-plane (when the xy-plane is the poly's self-plane).
		/// </summary>
		public double FlatHeight
		{
			get
			{
				if (PointCount <= 1)
				{
					return 0.0;
				}
				BBox3 bbox = this.GetBBox();
				if (PointCount == 2)
				{
					if (Util.NearZero(points[1].z - points[0].z))
					{
						return bbox.Depth;
					}
					return bbox.Height;
				}
				Plane polygonPlane = GetPolygonPlane();
				if (Util.NearEqual(polygonPlane.Normal.z, 1.0))
				{
					return bbox.Depth;
				}
				else if (Util.NearEqual(polygonPlane.Normal.z, 0.0))
				{
                    return bbox.Height;
				}
				return Flatten(Util.PlaneType.PlaneSelf).GetBBox().Height;
			}
		}
		/// <summary>
		/// Gets the angle along the xy-plane.
		/// </summary>
		public double FlatAngle
		{
			get
			{
				double angle = 0.0;
				if (PointCount > 1)
				{
					if (PointCount == 2)
					{
						Line3 line = new Line3(points[0], points[1]);
						angle = line.Angle;
					}
					else
					{
						Vector3 deltaPoint = points[1] - points[0];
						Util.AxisType axis = GetPolygonPlane().Normal.GetNormalAxis();
						Vector2 vector2 = new Vector2(deltaPoint, axis);
						// Quarter-turn offset from the direction of the first edge in the 2D
						// projection onto the plane's dominant axis.
						angle = vector2.Angle + Constants.PIover2;
					}
				}
				return angle;
			}
		}
		/// <summary>
		/// Gets whether if the polygon is valid. For example if the polygon is not closed, then it must at least have 2 points.
		/// </summary>
		public bool IsValid
		{
			get
			{
				try
				{
					if (this.Closed)
					{
						if (this.PointCount < 3)
						{
							return false;
						}
					}
					if (!this.Closed)
					{
						if (this.PointCount < 2)
						{
							return false;
						}
					}
				}
				catch (InvalidPolygonException exception)
				{
					Logging.Log(this, "Poly3.IsValid", exception.Message, LoggingType.Warning);
					return false;
				}
				catch (System.SystemException exception)
				{
					Logging.Log(this, "Poly3.IsValid", exception.Message, LoggingType.Error);
					return false;
				}
				return true;
			}
		}

		/// <summary>
		/// Gets whether the polygon is a rectangle
		/// </summary>
		public bool IsRectangle
		{
			get
			{
				if (!Closed || PointCount != 4)
				{
					return false;
				}
				Line3List lines = this.GetEdges();
				if (lines.Count != 4)
				{
					return false;
				}
				// Both pairs of opposite edges must be parallel and at least one corner must be a
				// right angle; together these make a rectangle.
				if (lines[0].IsParallelTo(lines[2]) && lines[1].IsParallelTo(lines[3]))
				{
					return (GetRightAngleEdge(lines) != null);
				}
				return false;
			}
		}

		/// <summary>
		/// Determines if the polygon has edges that intersect each other.
		/// </summary>
		public bool IsSelfIntersecting
		{
			get
			{
				bool isSelfIntersecting = false;
				Line3List edges = this.GetEdges();
				// Every edge is tested against every other edge, so the cost is O(n^2)
				// Intersection calls. Each pair is tested twice.
				foreach (Line3 l1 in edges)
				{
					foreach (Line3 l2 in edges)
					{
						if (!ReferenceEquals(l1, l2))
						{
							IntersectionResult result = l1.Intersection(l2);
							if (result.IsIntersecting)
							{
								// check for non-within boundaries.
								if (result.LambdaA > 0.00001 && result.LambdaA < 0.99999)
								{
									if (result.LambdaB > 0.00001 && result.LambdaB < 0.99999)
									{
										isSelfIntersecting = true;
										break;
                                    }
								}
							}
						}
					}
					if (isSelfIntersecting)
					{
						break;
					}
				}
				return isSelfIntersecting;
			}
		}

		/// <summary>
		/// Gets and sets a user object that can be used to attach user object to this object.
		/// </summary>
		public Object Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}
		
		#endregion // Public properties

		#region Public Static Methods

		/// <summary>
		/// Splits a 3d poly into multiple 3d polys.
		/// </summary>
		/// <param name="poly3ToSplit"></param>
		/// <returns>returns a list of the pieces, or an empty list if an error occurred</returns>
		public static System.Collections.Generic.List<Poly3> Split(Poly3 poly3ToSplit)
		{
			try
			{
				Plane plane = poly3ToSplit.GetPolygonPlane();
				// The plane is stored as normal and offset D, so the point normal*D lies on the
				// plane. It is used as the origin of the local frame.
				PlanePN planePN = new PlanePN(plane.Normal * plane.D, plane.Normal);
				Matrix34 matrixPNxy = null;
				// Any plane whose normal is not +z goes through the plane's inverse frame. A plane
				// already facing +z only needs a z shift, so its x and y stay unchanged.
				if (Math.Abs(planePN.Normal.z - 1.0) > 0.000001)
				{
					// Vertical polygon.
					matrixPNxy = planePN.CreateInverseMatrix();
				}
				else
				{
					// Horizontal polygon.
					matrixPNxy = Matrix34.Translation(0.0, 0.0, -planePN.Point.z);
				}

				// in the planePN's xy-plane, creates a temporary poly.
				Torvolio.CyMath.Geo2D.Poly2 poly2 = Poly3Ex.ConvertInPlane(matrixPNxy, poly3ToSplit);
				
				System.Collections.Generic.List<Poly3> pieces = new System.Collections.Generic.List<Poly3>();
				// Any exception, including one from GetPolygonPlane with fewer than 3 points,
				// turns into an empty list. The result therefore cannot tell "failed" from "no
				// pieces".
				System.Collections.Generic.List<Poly2> splits = Poly2.Split(poly2, 1e-08);
				// Pieces are mapped back with the inverse matrix at z=0 of the local frame, which
				// puts them onto the source plane. The pieces are left open.
				Matrix34 matrixP3 = Matrix34.Invert(matrixPNxy);

				foreach (Torvolio.CyMath.Geo2D.Poly2 s in splits)
				{
					Poly3 piece = new Poly3();
					foreach (Vector2 v in s.Points)
					{
						piece.Points.Add(matrixP3.MultPoint(v.x, v.y, 0.0));
					}
					pieces.Add(piece);
				}
				return pieces;
			}
			catch
			{
				return new System.Collections.Generic.List<Poly3>();
			}
		}
		/// <summary>
		/// Subtracts ope (operand) from the base polygon.
		/// </summary>
		/// <param name="basePoly"></param>
		/// <param name="ope"></param>
		/// <returns>list of differences or null if not overlapping at all, also returns an empty list of polygons if there is an error.</returns>
		public static System.Collections.Generic.List<Poly3> Difference(Poly3 basePoly, Poly3 ope)
		{
			try
			{
				Plane plane = basePoly.GetPolygonPlane();
				PlanePN planePN = new PlanePN(plane.Normal * plane.D, plane.Normal);
				Matrix34 matrixPNxy = null;
				if (Math.Abs(planePN.Normal.z - 1.0) > 0.000001)
				{
					// Vertical polygon.
					matrixPNxy = planePN.CreateInverseMatrix();
				}
				else
				{
					// Horizontal polygon.
					matrixPNxy = Matrix34.Translation(0.0, 0.0, -planePN.Point.z);
				}

				// in the planePN's xy-plane, creates a temporary poly.
				Torvolio.CyMath.Geo2D.Poly2 poly2 = Poly3Ex.ConvertInPlane(matrixPNxy, basePoly);
				// The operand is projected with the base polygon's frame, so it is only meaningful
				// when it lies in the same plane.
				Torvolio.CyMath.Geo2D.Poly2 op2 = Poly3Ex.ConvertInPlane(matrixPNxy, ope);

				Poly2List diffs = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, poly2, op2);
				// Null means the clipper returned nothing. An empty list instead means an
				// exception was caught below.
				if (diffs == null || diffs.Count < 1)
				{
					return null;
				}

				System.Collections.Generic.List<Poly3> diffL = new System.Collections.Generic.List<Poly3>();
				Matrix34 matrixP3 = Matrix34.Invert(matrixPNxy);
				foreach (Torvolio.CyMath.Geo2D.Poly2 diff in diffs)
				{
					Poly3 newPoly = new Poly3();
					foreach (Vector2 v in diff.Points)
					{
						newPoly.Points.Add(matrixP3.MultPoint(v.x, v.y, 0.0));
					}
					diffL.Add(newPoly);
				}

				return diffL;
			}
			catch
			{
				return new System.Collections.Generic.List<Poly3>();
			}
		}

		public static Poly3 CreateShapeRectangular(double width, double depth, double zPos)
		{
			Poly3 shape = new Poly3();
			shape.Points.Add(new Vector3(-0.5 * width, -0.5 * depth, zPos));
			shape.Points.Add(new Vector3(0.5 * width, -0.5 * depth, zPos));
			shape.Points.Add(new Vector3(0.5 * width, 0.5 * depth, zPos));
			shape.Points.Add(new Vector3(-0.5 * width, 0.5 * depth, zPos));
			shape.Closed = true;
			return shape;
		}
		#endregion // Public Static Methods

		#region Public Methods

		/// <summary>
		/// Sets all the properties of this object by copying the values of its source.
		/// This does not copy the tag property of the object.
		/// We also consider objects of object type Poly2 and Profile as ineligible as a source object for copying.
		/// </summary>
		public void CopyValuesFrom(Poly3 source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if (ReferenceEquals(source, this))
			{
				return;
			}
			this.closed = source.closed;
			// With an equal count the existing Vector3 objects are overwritten in place, so
			// references held elsewhere stay valid. Otherwise the list is replaced and old
			// references no longer follow this polygon. Tag is never copied.
			if (this.points.Count == source.points.Count)
			{
				// try to preserve existing references as much as possible.
				for (int index = 0; index < source.points.Count; ++index)
				{
					this.points[index].CopyValuesFrom(source.points[index]);
				}
			}
			else
			{
				this.points = source.points.Copy();
			}
		}

		/// <summary>
		/// Copies this object's properties to a destination object, of the same type as this object.
		/// This makes a magically copy that, in all respects, looks and behaves exactly like
		/// to this object.
		/// We also prevent objects of type Poly2 and Profile from being used as a destination for copying.
		/// </summary>
		public void CopyValuesTo(Poly3 destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (ReferenceEquals(destination, this))
			{
				return;
			}
			destination.CopyValuesFrom(this);
		}
		/// <summary>
		/// Translates all points in this poly along the given vector.
		/// </summary>
		/// <param name="dx"></param>
		/// <param name="dy"></param>
		/// <param name="dz"></param>
		public void Translate(double dx, double dy, double dz)
		{
			foreach(Vector3 v3 in points)
			{
				v3.Translate(dx, dy, dz);
			}
		}

		/// <summary>
		/// Creates a 2D version of this 3D polygon by using one of three axis.
		/// This means the resulting 2D polygon is a projection onto the xy-plane, or onto xz-plane, 
		/// or onto the yz-plane.
		/// Note for non-planar polygons, there is a loss of information, but we avoid throwing an exception.
		/// We also avoid the estimation of a planar equation that fits all the points of this polygon.
		/// The concept is to project any 3D polygon onto the xy-plane (by dropping the z component) no matter what.
		/// </summary>
		/// <param name="axis"></param>
		public Torvolio.CyMath.Geo2D.Poly2 Flatten(Util.AxisType axis)
		{
			this.ValidateControlPoints();
			Torvolio.CyMath.Geo2D.Poly2 poly2 = new Torvolio.CyMath.Geo2D.Poly2();
			poly2.Closed = this.Closed;
			switch (axis)
			{
			// Unknown axes are treated like XAxis and drop x.
			case Util.AxisType.XAxis: // yz-plane (drop the x component).
			case Util.AxisType.YZ:
			default:
				foreach (Vector3 v3 in points)
				{
					poly2.Points.Add(new Vector2(v3.y, v3.z));
				}
				break;
			case Util.AxisType.YAxis: // xz-plane (drop the y component).
			case Util.AxisType.XZ:
				foreach (Vector3 v3 in points)
				{
					poly2.Points.Add(new Vector2(v3.x, v3.z));
				}
				break;
			case Util.AxisType.ZAxis: // xy-plane (drop the z component).
			case Util.AxisType.XY:
				foreach (Vector3 v3 in points)
				{
					poly2.Points.Add(new Vector2(v3.x, v3.y));
				}
				break;
			}
			return poly2;
		}

		/// <summary>
		/// Creates a 2D version of this 3D polygon by using a defined plane type.
		/// If the 3D polygon's self-plane is supplied, then this method uses the function
		/// to automatically estimate a plane to best fit all points.  Otherwise the true
		/// 3D coordinates are transformed into the given plane coordinate system.  This 
		/// avoids data loss if the polygon is planar and the plane coordinate is
		/// correctly guessed.
		/// </summary>
		public Torvolio.CyMath.Geo2D.Poly2 Flatten(Util.PlaneType planeType)
		{
			try
			{
				this.ValidateControlPoints();
				Torvolio.CyMath.Geo2D.Poly2 flatPoly = null;
				// For PlaneSelf, flatPoly is created later by FlattenToPlane, so the axis-plane
				// cases must allocate it here.
				if (planeType != Util.PlaneType.PlaneSelf)
				{
					flatPoly = new Torvolio.CyMath.Geo2D.Poly2();
					flatPoly.Closed = this.Closed;
				}
				switch (planeType)
				{
				case Util.PlaneType.PlaneXY:
					foreach (Vector3 v3 in points)
					{
						flatPoly.Points.Add(new Vector2(v3.x, v3.y));
					}
					break;
				case Util.PlaneType.PlaneXZ:
					foreach (Vector3 v3 in points)
					{
						flatPoly.Points.Add(new Vector2(v3.x, v3.z));
					}
					break;
				case Util.PlaneType.PlaneYZ:
					foreach (Vector3 v3 in points)
					{
						flatPoly.Points.Add(new Vector2(v3.y, v3.z));
					}
					break;
				case Util.PlaneType.PlaneSelf:
				// Unknown plane types fall through to the self-plane projection.
				default:
					flatPoly = this.FlattenToPlane(this.GetPolygonPlane());
					break;
				}
				return flatPoly;
			}
			catch
			{
				return new Torvolio.CyMath.Geo2D.Poly2();
			}
		}

		/// <summary>
		/// Creates a 2D version of this 3D polygon by using a user-specified plane.
		/// The polygon points are transformed from its own self-plane to the given plane.
		/// </summary>
		public Torvolio.CyMath.Geo2D.Poly2 Flatten(Plane plane)
		{
			try
			{
				this.ValidateControlPoints();
				return this.FlattenToPlane(plane);
			}
			catch
			{
				return new Torvolio.CyMath.Geo2D.Poly2();
			}
		}

		/// <summary>
		/// Flips the direction of the polygon.
		/// </summary>
		public void Revert()
		{
			points.Reverse();
		}

		/// <summary>
		/// Gets a point from its 3D mathematical model (zero offset).
		/// </summary>
		/// <param name="index"></param>
		/// <returns></returns>
		public Vector3 GetPoint(int index)
		{
			Vector3 aPoint = new Vector3();
			this.GetPoint(index, aPoint);
			return aPoint;
		}

		/// <summary>
		/// Gets the point by filling, and therefore avoiding instantiation of a new object.
		/// </summary>
		public void GetPoint(int index, Vector3 pointCopy)
		{
			if (pointCopy == null)
			{
				throw new BaseArgumentNullException("pointCopy");
			}
			ValidateControlPoints(index);
			points[index].CopyValuesTo(pointCopy);
		}

		/// <summary>
		/// Gets an edge from its 3D mathematical model (zero offset).
		/// </summary>
		public Line3 GetEdge(int index)
		{
			Line3 edge = new Line3();
			this.GetEdge(index, edge);
			return edge;
		}
		/// <summary>
		/// Gets the edge by filling, and therefore avoiding instantiation of a new object.
		/// </summary>
		/// <param name="index"></param>
		/// <param name="edgeCopy"></param>
		public void GetEdge(int index, Line3 edgeCopy)
		{
			if (edgeCopy == null)
			{
				throw new BaseArgumentNullException("edgeCopy");
			}
			ValidateEdgeIndex(index);
			// For the closing edge of a closed polygon (index = PointCount-1) the end point wraps
			// to point 0.
			int tempIndex = (index+1) % PointCount;
			points[index].CopyValuesTo(edgeCopy.p1);
			points[tempIndex].CopyValuesTo(edgeCopy.p2);
		}

		/// <summary>
		/// Gets all the edges as a list of lines in the order from the first point in the profile to the last one.
		/// </summary>
		public Line3List GetEdges()
		{
			Line3List lineList = new Line3List();
			for (int i = 0; i < EdgeCount; ++i)
			{
				lineList.Add(GetEdge(i));
			}
			return lineList;
		}

		/// <summary>
		/// Gets the center of the polygon as the center of the AABB.
		/// </summary>
		public Vector3 GetCenter()
		{
			BBox3 bbox = this.GetBBox();
			return new Vector3(
				0.5 * (bbox.min.x + bbox.max.x),
				0.5 * (bbox.min.y + bbox.max.y),
				0.5 * (bbox.min.z + bbox.max.z));
		}

		/// <summary>
		/// Determines if a point is one of the points in this polygon.
		/// </summary>
		/// <param name="p2">point to compare.</param>
		public bool IsPointOfPoly(Vector3 p2, bool compareNearEqual)
		{
			foreach (Vector3 p in points)
			{
				if (compareNearEqual)
				{
					if (p.NearEqual(p2))
					{
						return true;
					}
				}
				else if (p == p2)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Determines if a point is inside the polygon (either convex or concave).
		/// Works with the x-y plane, but may work with other planes as the polygon is projected to the x-y plane
		/// before testing the point.
		/// </summary>
		/// <param name="point"></param>
		/// <returns></returns>
		public bool IsPointInside (Vector3 point)
		{
			Plane polygonPlane = this.GetPolygonPlane();
			Torvolio.CyMath.Geo2D.Poly2 localPoly = null;
			Vector2 localPoint = null;
			// Near-vertical planes would collapse when their z is dropped, so the polygon and the
			// point are moved into the plane's own frame. Otherwise the test runs on the plain xy
			// projection, ignoring z.
			if (Util.NearZero(polygonPlane.Normal.z))
			{
				localPoly = this.Flatten(polygonPlane);
				Matrix4 polygonPlaneMatrix = polygonPlane.CreateInverseMatrix();
				Vector3 localPoint3 = (Vector3)point.Clone();
				localPoint3.Transform(polygonPlaneMatrix);
				localPoint = new Vector2(localPoint3);
			}
			else
			{
				localPoint = new Vector2(point);
				localPoly = new Torvolio.CyMath.Geo2D.Poly2(this);
			}
			return localPoly.IsPointInside(localPoint);
		}

		/// <summary>
		/// Determines if a point is inside the polygon (either convex or concave).
		/// Works with the x-y plane, but may work with other planes as the polygon is projected to the x-y plane
		/// before testing the point.
		/// </summary>
		/// <param name="point">the point</param>
		/// <param name="polyPointsAreInside">tries to preserve points along the polygon's edges as inside.</param>
		/// <param name="pointsOnLineSegmentsAreInside">determines if returns true if the point is just exactly along the edge, (including the first
		/// or last point). I call this 'boundary check'.
		/// </param>
		public bool IsPointInside (Vector3 point, bool polyPointsAreInside, bool pointsOnLineSegmentsAreInside)
		{
			Plane polygonPlane = this.GetPolygonPlane();
			Torvolio.CyMath.Geo2D.Poly2 localPoly = null;
			Vector2 localPoint = null;
			if (Util.NearZero(polygonPlane.Normal.z))
			{
				localPoly = this.Flatten(polygonPlane);
				Matrix4 polygonPlaneMatrix = polygonPlane.CreateInverseMatrix();
				Vector3 localPoint3 = (Vector3)point.Clone();
				localPoint3.Transform(polygonPlaneMatrix);
				localPoint = new Vector2(localPoint3);
			}
			else
			{
				localPoint = new Vector2(point);
				localPoly = new Torvolio.CyMath.Geo2D.Poly2(this);
			}
			return localPoly.IsPointInside(localPoint, polyPointsAreInside, pointsOnLineSegmentsAreInside);
		}

		/// <summary>
		/// Moves the edge labeled by the given index parallel to itself using the given xy distance in the xy plane.
		/// This does not move the edge along the z-axis, for that please use MoveParallelZ.
		/// </summary>
		/// <param name="xy">distance to move the edge</param>
		/// <returns>true if moved, else false if failed.</returns>
		public bool MoveEdgeParallel(int index, double xy)
		{
			this.ValidateControlPoints();
			ValidateEdgeIndex(index);
			int pointCount = PointCount;
			// Offsets smaller than 1e-05 count as done without touching the points.
			if (Util.Abs(xy) < 1e-05)
			{
				return true;
			}
			Plane polyPlane = (pointCount == 2) ? new Plane(new Vector3(0.0, 0.0, 1.0), points[0].z) : GetPolygonPlane();
			if (pointCount == 2)
			{
				Line3 paraLine = GetEdge(0).CreateParallelEx(xy, polyPlane);
				// Only x and y are copied, so the moved edge keeps its original heights.
				points[0].x = paraLine.p1.x;
				points[0].y = paraLine.p1.y;
				points[1].x = paraLine.p2.x;
				points[1].y = paraLine.p2.y;
			}
			else
			{
				Line3 prevLine = null;
				// The offset edge is joined to each existing neighbouring edge, so the adjacent
				// edges keep their direction. Free ends of an open polyline use the raw end points.
				if (index > 0 || closed)
				{
					prevLine = GetEdge((index + EdgeCount - 1) % EdgeCount);
				}
				Line3 line = GetEdge(index);
				Line3 nextLine = null;
				if (index < EdgeCount - 1 || closed)
				{
					nextLine = GetEdge((index + 1) % EdgeCount);
				}
				Line3 paraLine = line.CreateParallelEx(xy, polyPlane);
				Vector3 p1 = (Vector3)paraLine.p1.Clone();
				Vector3 p2;
				int nextIndex;
				if (prevLine != null)
				{
					IntersectionResult result = prevLine.Intersection(paraLine);
					if (result.IsIntersecting)
					{
						p1.CopyValuesFrom(result.Intersection3);
					}
				}
				p2 = (Vector3)paraLine.p2.Clone();
				if (nextLine != null)
				{
					IntersectionResult result = nextLine.Intersection(paraLine);
					if (result.IsIntersecting)
					{
						p2.CopyValuesFrom(result.Intersection3);
					}
				}
				points[index].CopyValuesFrom(p1);
				// The modulo wraps the closing edge of a closed polygon back to point 0.
				nextIndex = (index + 1) % pointCount;
				points[nextIndex].CopyValuesFrom(p2);
			}
			return true;
		}

		/// <summary>
		/// Moves the edge with the given index parallel to itself by the distance, the side taken
		/// about the normal of the given plane (the plane the polygon lies in).
		/// </summary>
		public bool MoveEdgeParallel(int index, double xy, Plane plane)
		{
			return MoveEdgeParallel(index, SideOfPlane(plane) * xy);
		}

		/// <summary>
		/// Moves all edges by the distance, the side taken about the normal of the given plane
		/// (the plane the polygon lies in).
		/// </summary>
		public bool MoveEdgesParallel(double xy, Plane plane)
		{
			return MoveEdgesParallel(SideOfPlane(plane) * xy);
		}

		// 1 when the given plane faces the way of the polygon's own plane, else -1. A line of two
		// points has no plane of its own; it is moved about the z axis (see MoveEdgeParallel).
		private double SideOfPlane(Plane plane)
		{
			if (plane == null)
			{
				return 1.0;
			}
			Vector3 normal = PointCount < 3 ? new Vector3(0.0, 0.0, 1.0) : GetPolygonPlane().Normal;
			return Vector3.DotProduct(normal, plane.Normal) < 0.0 ? -1.0 : 1.0;
		}

		/// <summary>
		/// moves all the edges in the x-y plane by the given distance in the positive direction
		/// of the edge normal.
		/// </summary>
		public bool MoveEdgesParallel(double xy)
		{
			if (Util.Abs(xy) < 1e-05)
			{
				return true;
			}
			int nEdges = EdgeCount;
			if (nEdges < 1)
			{
				return false;
			}
			double[] factorList = new double[nEdges];
			for (int i = 0; i < nEdges; ++i)
			{
				factorList[i] = xy;
			}
			return MoveEdgesParallelEx(factorList);
		}

		/// <summary>
		/// Moves every edge in the x-y plane by its own distance, one distance per edge.
		/// </summary>
		public bool MoveEdgesParallelEx(double[] distances)
		{
			int pointCount = PointCount;
			this.ValidateControlPoints();
			// The call needs exactly one distance per edge: n for closed and n-1 for open.
			if (distances.Length != EdgeCount)
			{
				throw new BaseArgumentException("distances", 
					"distances.Length != EdgeCount");
			}
			// Two points have no plane of their own: their edge is offset in the xy plane, as
			// MoveEdgeParallel offsets it.
			Plane polyPlane = (pointCount == 2) ? new Plane(new Vector3(0.0, 0.0, 1.0), points[0].z) : GetPolygonPlane();
			// Two points: the single edge is offset directly, because there is no neighbouring
			// edge to intersect.
			if (pointCount == 2)
			{
				Line3 paraLine = GetEdge(0).CreateParallelEx(distances[0], polyPlane);
				points[0].CopyValuesFrom(paraLine.p1);
				points[1].CopyValuesFrom(paraLine.p2);
			}
			else
			{
				// The offset is built from a snapshot because points is cleared and rebuilt while
				// edges are still read from the original geometry.
				Poly3 inputPoly = new Poly3(this);
				pointCount = inputPoly.PointCount;
				Line3 lineIn = new Line3();
				Line3 lineOut = new Line3();
				Line3 lineNext = new Line3();
				Vector3 midPoint = new Vector3();
				// From here on, an early return false leaves points partly rebuilt, so the polygon
				// is not restored on failure.
				points.Clear();
				if (inputPoly.Closed)
				{
					// Closed case: each new vertex i+1 is the intersection of offset edge i with
					// offset edge i+1. The last intersection replaces the provisional start point,
					// which was only the start of offset edge 0.
					for (int i = 0; i < pointCount; ++i)
					{
						inputPoly.GetEdge(i, lineIn);
						lineIn.CreateParallelEx(distances[i], polyPlane, lineOut);
						if (i == 0)
						{
							points.Add(new Vector3(lineOut.p1));
						}
						if (i == pointCount - 1)
						{
							// This reads the rebuilt points, not inputPoly. At this step points
							// holds all new vertices, so edge 0 is between new points 0 and 1. New
							// point 1 is already an offset corner, so edge 0 is not offset again.
							GetEdge(0, lineNext); // wrap around to avoid copying multiple times.
						}
						else
						{
							inputPoly.GetEdge(i + 1, lineIn);
							lineIn.CreateParallelEx(distances[i+1], polyPlane, lineNext);
						}
						IntersectionResult result = lineOut.Intersection(lineNext);
						// Parallel adjacent offset edges do not intersect. They are accepted only
						// when they touch end to start; otherwise the offset fails.
						if (!result.IsIntersecting)
						{
							if (lineOut.p2.NearEqual(lineNext.p1))
							{
								lineOut.p2.CopyValuesTo(midPoint);
							}
							else
							{
								return false;
							}
						}
						else
						{
							if (result.Intersection3 != null)
							{
								result.Intersection3.CopyValuesTo(midPoint);
							}
						}
						if (i == pointCount - 1)
						{
							midPoint.CopyValuesTo(points[0]);
						}
						else
						{
							points.Add(new Vector3(midPoint));
						}
					}
				}
				else
				{
					// Open case: the two end points come from the outer ends of the first and last
					// offset edges, and only the n-2 interior corners are intersected. Example: 4
					// points give 2 iterations, and the last one appends the end point.
					for (int i = 0; i < pointCount - 2; ++i)
					{
						inputPoly.GetEdge(i, lineIn);
						lineIn.CreateParallelEx(distances[i], polyPlane, lineOut);
						if (i == 0)
						{
							points.Add(new Vector3(lineOut.p1));
						}
						inputPoly.GetEdge(i + 1, lineIn);
						lineIn.CreateParallelEx(distances[i + 1], polyPlane, lineNext);
						IntersectionResult result = lineOut.Intersection(lineNext);
						if (!result.IsIntersecting)
						{
							if (lineOut.p2.NearEqual(lineNext.p1))
							{
								lineOut.p2.CopyValuesTo(midPoint);
							}
							else
							{
								return false;
							}
						}
						else
						{
							if (result.Intersection3 != null)
							{
								result.Intersection3.CopyValuesTo(midPoint);
							}
						}
						points.Add(new Vector3(midPoint));
						if (i == pointCount - 3)
						{
							points.Add(new Vector3(lineNext.p2));
						}
					}
			
				}
			}
			return true;
		}

		/// <summary>
		/// Calculates the plane of this polygon.  
		/// </summary>
		/// <returns>A Plane object representing the polygon plane, or an empty plane if the normal is degenerate.</returns>
		public Plane GetPolygonPlane()
		{
			// Newell's method: the normal is summed over every edge including the closing one, so
			// it works on concave and slightly non-planar point sets. Fewer than 3 points throws
			// InvalidOperationException, not InvalidPolygonException, so callers that catch only
			// the latter still see it.
			if (points == null || points.Count < 3)
			{
				throw new System.InvalidOperationException("polygon has less than 3 points");
			}

			// Newell's method for finding the plane of a polygon.
			double length;
			int nCount = this.Points.Count;
			double normX = 0.0;
			double normY = 0.0;
			double normZ = 0.0;
			double centroidX = 0.0;
			double centroidY = 0.0;
			double centroidZ = 0.0;
			for (int i = 0; i < nCount; ++i)
			{
				// Wraps to index 0 so the closing edge is always summed, even when Closed is
				// false.
				int nextIndex = i + 1;
				if (nextIndex >= nCount)
				{
					nextIndex = 0;
				}
				Vector3 center = this.Points[i];
				Vector3 nextCenter = this.Points[nextIndex];
				// Each term adds twice the signed area of the edge's projection onto the yz, zx or
				// xy plane. Example: the unit square (0,0,0),(1,0,0),(1,1,0),(0,1,0) gives normZ =
				// 2, so the normal is (0,0,1).
				normX += (center.y - nextCenter.y) * (center.z + nextCenter.z);
				normY += (center.z - nextCenter.z) * (center.x + nextCenter.x);
				normZ += (center.x - nextCenter.x) * (center.y + nextCenter.y);
				centroidX += center.x;
				centroidY += center.y;
				centroidZ += center.z;
			}
			length = Util.Sqrt(normX * normX + normY * normY + normZ * normZ);
			// A near-zero Newell normal means collinear or coincident points; an empty Plane is
			// returned instead of dividing by a tiny length.
			if (length < 1e-08)
			{
				return new Plane();
			}
			Vector3 vNorm = new Vector3(normX / length, normY / length, normZ / length);
			// D is taken from the first point only, so for a non-planar polygon the other points
			// may lie off this plane.
			double d = vNorm.DotProduct(Points[0]);
			return new Plane(vNorm, d);
		}

		/// <summary>
		/// Removes duplicate points.
		/// </summary>
		public void RemoveDuplicates()
		{
			this.ValidateControlPoints();
			points.RemoveDuplicates();
		}

		/// <summary>
		/// Removes points that are duplicates or a third point that is colinear to the first and second points (the points inbetween form 
		/// a straight hypotonuese?). Resulting in a polygon that maintains its shape with the fewest points.
		/// </summary>
		public void RemoveUnnecessaryPoints()
		{
			RemoveDuplicates();
			points.RemoveColinearPoints(closed);
		}

		/// <summary>
		/// Performs a user validation on the contents of this object.
		/// </summary>
		/// <param name="flags">defines if zero size, co-planar etc... needs to be checked.</param>
		/// <returns>true if passed, otherwise false if failed</returns>
		/// <remarks>
		/// ZeroSize              - zero area of the polygon.
		/// Coplanar              - points that do not lie on the polygon plane.
		/// SelfIntersecting      - self-intersection of edges on the xy-plane
		/// RemoveDuplicates      - duplicate points, works if this flag is set to true only.
		/// </remarks>
		public bool UserValidation(UserValidationFlags flags, bool showUserMessage)
		{
			if ((flags & (UserValidationFlags.ZeroSize | UserValidationFlags.CheckSize)) != 0)
			{
				// Area reads 0 on failure, so a polygon with too few points also fails here.
				if (Util.NearZero(this.Area))
				{
					if (showUserMessage)
					{
						DialogResult result = MessageBox.Show(
							null,
							ResourceHelper.GetString("UserMessage.ZeroPolyPointsDetected"),
							ResourceHelper.GetString("UserMessage.TimeOut"), 
							MessageBoxButtons.OK,
							MessageBoxIcon.Hand);
					}
					return false;
				}
			}
			if ((flags & UserValidationFlags.Coplanar) != 0)
			{
				bool isCoplanar = true;
				Plane polygonPlane = GetPolygonPlane();
				foreach (Vector3 point in points)
				{
					// The tolerance is Util.NearZero applied to the distance from the Newell
					// plane, which passes through point 0.
					if (!Util.NearZero(Util.Abs(polygonPlane.GetDistance(point))))
					{
						isCoplanar = false;
					}
				}
				if (!isCoplanar)
				{
					if (showUserMessage)
					{
						DialogResult result = MessageBox.Show(
							null,
							ResourceHelper.GetString("UserMessage.PolygonNotCoplanar"),
							ResourceHelper.GetString("UserMessage.TimeOut"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Hand);
					}
					return false;
				}
			}
			if ((flags & (UserValidationFlags.SelfIntersecting | UserValidationFlags.CheckIntersectionSelf)) != 0)
			{
				if (IsSelfIntersecting)
				{
					if (showUserMessage)
					{
						DialogResult result = MessageBox.Show(
							null,
							ResourceHelper.GetString("UserMessage.PolygonSelfIntersecting"),
							ResourceHelper.GetString("UserMessage.TimeOut"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Hand);
					}
					return false;
				}
			}
			// Duplicates are removed only after all the checks pass, so a polygon that fails a
			// check is returned unchanged.
			if ((flags & UserValidationFlags.RemoveDuplicates) != 0)
			{
				RemoveDuplicates();
			}
			return true;
		}
		/// <summary>
		/// Extends the lines at the visible ends of the polygon.
		/// Works for open profile.
		/// </summary>
		/// <param name="atStart">distance to extend the line at the start.</param>
		/// <param name="atEnd">distance to extend the line at the end.</param>
		public void Extend(double atStart, double atEnd)
		{
			// Closed polygons have no free ends and are left unchanged.
			if (closed)
			{
				return;
			}
			Line3 edge1 = GetEdge(0);
			Line3 edge2 = GetEdge(EdgeCount - 1);
			edge1.Extend(atStart, 0.0);
			edge2.Extend(0.0, atEnd);
			points[0].CopyValuesFrom(edge1.p1);
			points[points.Count - 1].CopyValuesFrom(edge2.p2);
		}

		/// <summary>
		/// Gets the point with the minimum x, y or z axis value
		/// </summary>
		/// <param name="axis">x, y or z axis</param>
		/// <returns>point or null if not found</returns>
		public Vector3 GetPointMin(Util.AxisType axis)
		{
			int index = -1;
            // Start at MaxValue so the first point always replaces it. An empty polygon returns
            // null, but an unknown axis with points also returns null.
            double axisValue = double.MaxValue;
			for (int i = 0; i < this.PointCount; ++i)
			{
				Vector3 point = this.points[i];
				switch (axis)
				{
				case Util.AxisType.XAxis:
					if (point.x < axisValue)
					{
						axisValue = point.x;
						index = i;
					}
					break;
				case Util.AxisType.YAxis:
					if (point.y < axisValue)
					{
						axisValue = point.y;
						index = i;
					}
					break;
				case Util.AxisType.ZAxis:
					if (point.z < axisValue)
					{
						axisValue = point.z;
						index = i;
					}
					break;
				}
			}
			if (index >= 0)
			{
				// Returns a copy, so editing the result does not change the polygon.
				return this.GetPoint(index);
			}
			return null;
		}

		/// <summary>
		/// Gets the point with the maximum x, y or z axis value
		/// </summary>
		/// <param name="axis">x, y or z axis</param>
		/// <returns>point or null if not found</returns>
		public Vector3 GetPointMax(Util.AxisType axis)
		{
			int index = -1;
			double axisValue = double.MinValue;
			for (int i = 0; i < this.PointCount; ++i)
			{
				Vector3 point = this.points[i];
				switch (axis)
				{
				case Util.AxisType.XAxis:
					if (point.x > axisValue)
					{
						axisValue = point.x;
						index = i;
					}
					break;
				case Util.AxisType.YAxis:
					if (point.y > axisValue)
					{
						axisValue = point.y;
						index = i;
					}
					break;
				case Util.AxisType.ZAxis:
					if (point.z > axisValue)
					{
						axisValue = point.z;
						index = i;
					}
					break;
				}
			}
			if (index >= 0)
			{
				return this.GetPoint(index);
			}
			return null;
		}

		/// <summary>
		/// Gets the longest line of this polygon.
		/// </summary>
		public Line3 GetLongestEdge()
		{
			return GetEdges().GetLongestLine();
		}

		/// <summary>
		/// Gets the line that is perpendicular to another line.
		/// </summary>
		public Line3 GetRightAngleEdge()
		{
			return GetRightAngleEdge(this.GetEdges());
		}

		/// <summary>
		/// Determines if this polygon is equal to another by comparing all the points
		/// comparing its area, or perimeter length etc.
		/// </summary>
		/// <param name="poly"></param>
		/// <returns>true if both polygon is really the same, false otherwise</returns>
		public bool AllPointsEqual(Poly3 poly, bool compareNearEqual)
		{
			if (PointCount != poly.PointCount)
			{
				return false;
			}
			// Membership is checked in one direction only, so repeated points can make different
			// point sets compare equal. It comes before the areas, which take a projection of each
			// polygon into its plane: most polygons compared differ in their points.
			foreach (Vector3 p3 in this.points)
			{
				if (!poly.IsPointOfPoly(p3, compareNearEqual))
				{
					return false;
				}
			}
			// Areas are compared without their sign, so the same points with the opposite winding
			// still count as equal.
			double area = this.SignedArea;
			double areaOther = poly.SignedArea;
			if (!Util.NearEqual(Util.Abs(area), Util.Abs(areaOther)))
			{
				return false;
			}
			return true;
		}

		public PlanePN CalcPlane()
		{
			try
			{
				int count = this.Points.Count;
				if (count < 3)
				{
					return null;
				}
				Vector3 normalSum = new Vector3();
				double magnitude;
				for (int i = 0; i < count; ++i)
				{
					// The sum of cross products of consecutive position vectors is twice the
					// vector area. This matches Newell's normal, but it is anchored at point 0.
					normalSum += Vector3.CrossProduct(this.Points[i], this.Points[(i + 1) % count]);
				}
				magnitude = normalSum.Length;
				if (magnitude > 1e-08)
				{
					return new PlanePN(this.Points[0], normalSum * (1.0 / magnitude));
				}
				return null;
			}
			catch
			{
				return null;
			}
		}

		#endregion // Public Methods

		#region Interface

		public Vector3 this[int index]
		{
			get
			{
				// Validation only checks the index range; the setter replaces the Vector3
				// reference itself.
				this.ValidateControlPoints(index);
				return this.points[index];
			}
			set
			{
				this.ValidateControlPoints(index);
				this.points[index] = value;
			}
		}

		#endregion // Interface

		#region Private Methods

		void ValidateControlPoints()
		{
			// Closed shapes need at least 3 points and open ones at least 2. Failing this throws
			// InvalidPolygonException, which Flatten and the area properties swallow.
			if (Closed)
			{
				if (PointCount < 3)
				{
					throw new InvalidPolygonException("polygon has less than 3 points");
				}
			}
			if (!Closed)
			{
				if (PointCount < 2)
				{
					throw new InvalidPolygonException("polygon has less than 2 points");
				}
			}
		}

		void ValidateControlPoints(int index)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Parameter 'index' cannot be < 0");
			}
			if (index >= this.PointCount)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Parameter 'index' cannot be >= this.PointCount");
			}
		}

		void ValidateEdgeIndex(int index)
		{
			if (index < 0)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Parameter 'index' cannot be < 0");
			}
			if (index >= this.EdgeCount)
			{
				throw new BaseArgumentOutOfRangeException("index", index, "Parameter 'index' cannot be >= this.EdgeCount");
			}
		}

		Torvolio.CyMath.Geo2D.Poly2 FlattenToPlane(Plane polygonPlane)
		{
			Torvolio.CyMath.Geo2D.Poly2 newPoly = new Torvolio.CyMath.Geo2D.Poly2();
			newPoly.Closed = this.Closed;
			Matrix4 polygonPlaneMatrix = polygonPlane.CreateInverseMatrix();
			// The transform is applied to a clone because Transform changes the points in place.
			Poly3 localPoly = (Poly3)this.Clone();
			localPoly.Transform(polygonPlaneMatrix);
			foreach (Vector3 v3 in localPoly.points)
			{
				newPoly.Points.Add(new Vector2(v3.x, v3.y));
			}
			return newPoly;
		}

		static Line3 GetRightAngleEdge(Torvolio.CyMath.Collections.Line3List edges)
		{
			if (edges == null || edges.Count == 0)
			{
				return null;
			}
			Line3List lines = new Line3List(edges.Count);
			int count = edges.Count;
			for (int i=0; i<count; ++i)
			{
				Line3 L1 = edges[i];
				Line3 L2 = edges[(i + 1) % count];
				// Perpendicular is judged only by Angle differing by pi/2. A difference of 3pi/2
				// does not match.
				if (Util.NearEqual(Util.Abs(L2.Angle - L1.Angle), Constants.PIover2))
				{
					lines.Add(L1);
					lines.Add(L2);
				}				
			}
			if (lines.Count > 1)
			{
				return lines.GetLongestLine();
			}
			if (lines.Count == 1)
			{
				return lines[0];
			}
			return null;
		}

		#endregion // Private Methods

		#region Misc

		public override string ToString()
		{
			StringBuilder builder = new StringBuilder();
			if (closed)
			{
				builder.Append("Closed Poly: ");
			}
			else
			{
				builder.Append("Open Poly: ");
			}
			builder.Append(string.Format("Point Count = {0}", PointCount));
			builder.Append (Environment.NewLine);

			foreach (Vector3 v in points)
			{
				builder.Append(v.ToString());
				builder.Append (Environment.NewLine);
			}

			return builder.ToString();
		}

		#endregion // Misc
	}
}
