using System;
using System.Runtime.InteropServices;

using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath;

namespace Torvolio.CyVisu.SceneGraph
{
	/// <summary>
	/// Axis-aligned bounding box.
	/// </summary>
	[Serializable, ClassInterface(ClassInterfaceType.None)]
	public class BoundingBox : IBounds, ICloneable
	{
		#region Member variables

		// Minimum and maximum of bounding volume
		readonly Vector3 cBoxMin = new Vector3();
		/// <summary>
		/// Every method keeps min and max as these two instances and only writes their components,
		/// so the fields can stay readonly and a copy never shares them with another box.
		/// </summary>
		readonly Vector3 cBoxMax = new Vector3();

		#endregion


		#region Constructors
		#region Initialization

		/// <summary>
		/// Constructs an empty box.
		/// </summary>
		public BoundingBox()
		{
			// An empty box is min = +MaxValue and max = MinValue, so the first AddPoint sets both
			// corners to that point.
			Reset();
		}

		/// <summary>
		/// Constructs a bounding box from another bounding box.
		/// </summary>
		/// <param name="other">The other box.</param>
		public BoundingBox(BoundingBox other)
		{
			// A null source gives an empty box rather than an exception.
			if (other != null)
			{
				cBoxMin.CopyValuesFrom(other.cBoxMin);
				cBoxMax.CopyValuesFrom(other.cBoxMax);
			}
			else
			{
				Reset();
			}
		}

		/// <summary>
		/// Constructs a bounding box with the specified minimum and maximum values.
		/// </summary>
		/// <param name="vmin">Minimum corner.</param>
		/// <param name="vmax">Maximum corner.</param>
		public BoundingBox(Vector3 vmin, Vector3 vmax)
		{
			// The corners are taken as given and not ordered, so passing vmin above vmax on any
			// axis makes the box Empty.
			cBoxMin.CopyValuesFrom(vmin);
			cBoxMax.CopyValuesFrom(vmax);
		}

		/// <summary>
		/// Constructs a bounding box with the same minimum AND maximum coordinates. Can be used for initialization.
		/// </summary>
		/// <param name="p">Point to encopmass.</param>
		public BoundingBox(Vector3 p)
		{
			cBoxMin.CopyValuesFrom(p);
			cBoxMax.CopyValuesFrom(p);
		}

		#endregion
		#endregion


		#region IBounds vars


		/// <summary>
		/// Indicates whether the bounding volume is empty (i.e. there is no bounding volume).
		/// </summary>
		public bool Empty
		{
			// Emptiness is read from the corners alone, with no separate flag. A single point (min
			// == max) is not empty.
			get { return (cBoxMin.x > cBoxMax.x) || (cBoxMin.y > cBoxMax.y) || (cBoxMin.z > cBoxMax.z); }
		}

		/// <summary>
		/// Minimum of bounding volume.
		/// </summary>
		public Vector3 BoxMin
		{
			// A new vector is returned so that callers cannot change the box through the property.
			get { return new Vector3(cBoxMin); }
		}

		/// <summary>
		/// Maximum of bounding volume.
		/// </summary>
		public Vector3 BoxMax
		{
			get { return new Vector3(cBoxMax); }
		}

		/// <summary>
		/// X-extent of the bounding box.
		/// </summary>
		public double BoxWidth
		{
			// On an empty box the extents are hugely negative, because min is MaxValue and max is
			// MinValue.
			get { return (cBoxMax.x - cBoxMin.x); }
		}

		/// <summary>
		/// Y-extent of the bounding box.
		/// </summary>
		public double BoxDepth
		{
			get { return (cBoxMax.y - cBoxMin.y); }
		}

		/// <summary>
		/// Z-extent of the bounding box.
		/// </summary>
		public double BoxHeight
		{
			get { return (cBoxMax.z - cBoxMin.z); }
		}

		/// <summary>
		/// Center of bounding sphere.
		/// This is also the center of the bounding box.
		/// </summary>
		public Vector3 SphereCenter
		{
			get
			{
				// The empty check matters here: averaging MaxValue and MinValue would give 0 on
				// every axis anyway, but only by cancellation.
				if (Empty)
				{
					return new Vector3(0, 0, 0);
				}
				
				return new Vector3
				{
					x = (cBoxMin.x + cBoxMax.x) / 2,
					y = (cBoxMin.y + cBoxMax.y) / 2,
					z = (cBoxMin.z + cBoxMax.z) / 2
				};
			}
		}

		/// <summary>
		/// Radius of the bounding sphere (i.e. half of the diameter).
		/// </summary>
		public double SphereRadius
		{
			get
			{
				if (Empty)
				{
					// -1 marks the empty case, because a real radius is never negative.
					return -1;
				}

				// Half of the space diagonal. For example, min (0,0,0) and max (2,2,2) give a
				// center of (1,1,1) and a radius of sqrt(3) ≈ 1.732.
				return SphereCenter.GetDistanceTo(cBoxMin);
			}
		}


		#endregion


		#region IBounds methods


		/// <summary>
		/// Copies the bounding volume values from another object.
		/// </summary>
		/// <param name="bounds">Other bounding volume object.</param>
		public void CopyValuesFrom(IBounds bounds)
		{
			if (bounds == null)
			{
				throw new BaseArgumentNullException("bounds");
			}
			// An empty source resets this box rather than copying its sentinel values.
			if (bounds.Empty)
			{
				Reset();
				return;
			}

			cBoxMin.CopyValuesFrom(bounds.BoxMin);
			cBoxMax.CopyValuesFrom(bounds.BoxMax);
		}

		/// <summary>
		/// Copies the bounding volume values to another object.
		/// </summary>
		/// <param name="bounds">Other bounding volume object.</param>
		public void CopyValuesTo(IBounds bounds)
		{
			if (bounds == null)
			{
				throw new BaseArgumentNullException("bounds");
			}

			// The copy is delegated to the target so that its own empty handling applies.
			bounds.CopyValuesFrom(this);
		}

		/// <summary>
		/// Makes the bounding volume empty (i.e. no bounding volume).
		/// </summary>
		public void Reset()
		{
			// These are the sentinel values that Empty tests for.
			cBoxMin.SetValues(double.MaxValue, double.MaxValue, double.MaxValue);
			cBoxMax.SetValues(double.MinValue, double.MinValue, double.MinValue);
		}

		/// <summary>
		/// Creates a deep copy of the bounding volume object.
		/// </summary>
		/// <returns>The cloned bounding volume object.</returns>
		public object Clone()
		{
			return new BoundingBox(this);
		}

		/// <summary>
		/// Adds a new point to the bounding volume.
		/// </summary>
		/// <param name="x">X-coordinate of the point.</param>
		/// <param name="y">Y-coordinate of the point.</param>
		/// <param name="z">Z-coordinate of the point.</param>
		public void AddPoint(double x, double y, double z)
		{
			// X
			if (x < cBoxMin.x)
			{
				// On an empty box the min and max checks both fire for the first point, because of
				// the sentinel values.
				cBoxMin.x = x;
			}
			if (x > cBoxMax.x)
			{
				cBoxMax.x = x;
			}

			// Y
			if (y < cBoxMin.y)
			{
				cBoxMin.y = y;
			}
			if (y > cBoxMax.y)
			{
				cBoxMax.y = y;
			}

			// Z
			if (z < cBoxMin.z)
			{
				cBoxMin.z = z;
			}
			if (z > cBoxMax.z)
			{
				cBoxMax.z = z;
			}
		}

		/// <summary>
		/// Adds a new axis-aligned box to the bounding volume.
		/// </summary>
		/// <param name="minX">Minimum X-coordinate of the box.</param>
		/// <param name="minY">Minimum Y-coordinate of the box.</param>
		/// <param name="minZ">Minimum Z-coordinate of the box.</param>
		/// <param name="maxX">Maximum X-coordinate of the box.</param>
		/// <param name="maxY">Maximum Y-coordinate of the box.</param>
		/// <param name="maxZ">Maximum Z-coordinate of the box.</param>
		public void AddBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ)
		{
			// Only the two corners are added. The result is the same as adding all eight corners,
			// since AddPoint grows each axis on its own.
			AddPoint(minX, minY, minZ);
			AddPoint(maxX, maxY, maxZ);
		}

		public void AddSphere(double centerX, double centerY, double centerZ, double radius)
		{
			// A negative radius is ignored, so the box stays unchanged.
			if (radius < 0)
			{
				return;
			}

			// The sphere is bounded by its axis-aligned cube. A center of (0,0,0) with radius 1
			// adds the points (-1,-1,-1) and (1,1,1).
			double minX = (centerX - radius);
			double minY = (centerY - radius);
			double minZ = (centerZ - radius);

			double maxX = (centerX + radius);
			double maxY = (centerY + radius);
			double maxZ = (centerZ + radius);

			AddPoint(minX, minY, minZ);
			AddPoint(maxX, maxY, maxZ);
		}

		/// <summary>
		/// Adds another bounding volume to the current one.
		/// </summary>
		/// <param name="bounds">Other bounding volume.</param>
		public void AddBounds(IBounds bounds)
		{
			if (bounds == null)
			{
				throw new BaseArgumentNullException("bounds");
			}
			// An empty source is skipped, so its sentinel values never spread into this box.
			if (bounds.Empty)
			{
				return;
			}

			// For this class, use the algorithm's shortcut
			if (bounds.GetType() == GetType())
			{
				// Reading the private fields directly avoids the two vector copies that BoxMin and
				// BoxMax create.
				var otherBox = (BoundingBox)bounds;

				AddPoint(otherBox.cBoxMin.x, otherBox.cBoxMin.y, otherBox.cBoxMin.z);
				AddPoint(otherBox.cBoxMax.x, otherBox.cBoxMax.y, otherBox.cBoxMax.z);
			}

			// For other classes, use their interface
			else
			{
				Vector3 boxMin = bounds.BoxMin;
				Vector3 boxMax = bounds.BoxMax;

				AddPoint(boxMin.x, boxMin.y, boxMin.z);
				AddPoint(boxMax.x, boxMax.y, boxMax.z);
			}
		}

		/// <summary>
		/// Tests if the bounding volume encloses an axis-aligned box.
		/// </summary>
		/// <param name="minX">Minimum X-coordinate of the box.</param>
		/// <param name="minY">Minimum Y-coordinate of the box.</param>
		/// <param name="minZ">Minimum Z-coordinate of the box.</param>
		/// <param name="maxX">Maximum X-coordinate of the box.</param>
		/// <param name="maxY">Maximum Y-coordinate of the box.</param>
		/// <param name="maxZ">Maximum Z-coordinate of the box.</param>
		/// <returns>True, if the the current bounding volume contains the specified box.</returns>
		public bool EnclosesBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ)
		{
			// The comparisons are strict, so a box that touches a face is not enclosed. A box is
			// also never enclosed by an identical copy of itself.
			if ((cBoxMin.x < minX) && (cBoxMax.x > maxX) &&
				(cBoxMin.y < minY) && (cBoxMax.y > maxY) &&
				(cBoxMin.z < minZ) && (cBoxMax.z > maxZ))
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Tests if the current bounding volume encloses another bounding volume.
		/// </summary>
		/// <param name="bounds">Other bounding volume.</param>
		/// <returns>True, if the current volume completely contains the other volume.</returns>
		public bool EnclosesBounds(IBounds bounds)
		{
			if (bounds == null)
			{
				throw new BaseArgumentNullException("bounds");
			}
			// A box is never reported as enclosing itself.
			if (bounds == this)
			{
				return false;
			}
			if (bounds.Empty)
			{
				return false;
			}

			// For this class, use the algorithm's shortcut
			if (bounds.GetType() == GetType())
			{
				var otherBox = (BoundingBox)bounds;

				return EnclosesBox(otherBox.cBoxMin.x, otherBox.cBoxMin.y, otherBox.cBoxMin.z,
								   otherBox.cBoxMax.x, otherBox.cBoxMax.y, otherBox.cBoxMax.z);
			}

			// For other classes, use their interface
			else
			{
				Vector3 boxMin = bounds.BoxMin;
				Vector3 boxMax = bounds.BoxMax;

				return EnclosesBox(boxMin.x, boxMin.y, boxMin.z,
								   boxMax.x, boxMax.y, boxMax.z);
			}
		}

		/// <summary>
		/// Tests if the current bounding volume intersects a point.
		/// </summary>
		/// <param name="x">X-coordinate of the point.</param>
		/// <param name="y">Y-coordinate of the point.</param>
		/// <param name="z">Z-coordinate of the point.</param>
		/// <returns>True, if the current boundng volume intersects the specified point.</returns>
		public bool IntersectsPoint(double x, double y, double z)
		{
			// X
			if (x < cBoxMin.x)
			{
				// Every point is outside an empty box, because min is above max.
				return false;
			}
			if (x > cBoxMax.x)
			{
				return false;
			}

			// Y
			if (y < cBoxMin.y)
			{
				return false;
			}
			if (y > cBoxMax.y)
			{
				return false;
			}

			// Z
			if (z < cBoxMin.z)
			{
				return false;
			}
			if (z > cBoxMax.z)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Tests if the current bounding volume intersects an axis-aligned box.
		/// </summary>
		/// <param name="minX">Minimum X-coordinate of the box.</param>
		/// <param name="minY">Minimum Y-coordinate of the box.</param>
		/// <param name="minZ">Minimum Z-coordinate of the box.</param>
		/// <param name="maxX">Maximum X-coordinate of the box.</param>
		/// <param name="maxY">Maximum Y-coordinate of the box.</param>
		/// <param name="maxZ">Maximum Z-coordinate of the box.</param>
		/// <returns>True, if the current bounding volume intersects the specified box.</returns>
		public bool IntersectsBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ)
		{
			// X
			if (cBoxMin.x > maxX)
			{
				// Touching faces count as an intersection here, which differs from the strict test
				// in EnclosesBox.
				return false;
			}
			if (cBoxMax.x < minX)
			{
				return false;
			}

			// Y
			if (cBoxMin.y > maxY)
			{
				return false;
			}
			if (cBoxMax.y < minY)
			{
				return false;
			}

			// Z
			if (cBoxMin.z > maxZ)
			{
				return false;
			}
			if (cBoxMax.z < minZ)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Tests if the current bounding volume intersects a sphere.
		/// </summary>
		/// <param name="centerX">X-coordinate of the sphere's center.</param>
		/// <param name="centerY">Y-coordinate of the sphere's center.</param>
		/// <param name="centerZ">Z-coordinate of the sphere's center.</param>
		/// <param name="radius">Radius of the sphere.</param>
		/// <returns>True, if the current volume intersects the sphere.</returns>
		public bool IntersectsSphere(double centerX, double centerY, double centerZ, double radius)
		{
			// Find out the point inside the box that is nearest to the sphere's center
			var pt = new Vector3(centerX, centerY, centerZ);
			// Clamping each axis gives the point of the box nearest to the center. If the center
			// is inside, the distance is 0.
			if (pt.x < cBoxMin.x)
			{
				pt.x = cBoxMin.x;
			}
			else if (pt.x > cBoxMax.x)
			{
				pt.x = cBoxMax.x;
			}
			if (pt.y < cBoxMin.y)
			{
				pt.y = cBoxMin.y;
			}
			else if (pt.y > cBoxMax.y)
			{
				pt.y = cBoxMax.y;
			}
			if (pt.z < cBoxMin.z)
			{
				pt.z = cBoxMin.z;
			}
			else if (pt.z > cBoxMax.z)
			{
				pt.z = cBoxMax.z;
			}

			// If the distance between both is not larger than the radius, they intersect
			return (pt.GetDistanceTo(new Vector3(centerX, centerY, centerZ)) <= radius);
		}

		/// <summary>
		/// Tests if the current bounding volume intersects another bounding volume.
		/// </summary>
		/// <param name="bounds">Other bounding volume.</param>
		/// <returns>True, if the current volume intersects the other volume.</returns>
		public bool IntersectsBounds(IBounds bounds)
		{
			if (bounds == null)
			{
				throw new BaseArgumentNullException("bounds");
			}
			if (bounds == this)
			{
				// Comparing a box with itself returns false, not true.
				return false;
			}
			if (bounds.Empty)
			{
				return false;
			}

			// For this class, use the algorithm's shortcut
			if (bounds.GetType() == GetType())
			{
				var otherBox = (BoundingBox)bounds;

				return IntersectsBox(otherBox.cBoxMin.x, otherBox.cBoxMin.y, otherBox.cBoxMin.z,
									 otherBox.cBoxMax.x, otherBox.cBoxMax.y, otherBox.cBoxMax.z);
			}

			// For other classes, use their interface
			else
			{
				Vector3 boxMin = bounds.BoxMin;
				Vector3 boxMax = bounds.BoxMax;

				return IntersectsBox(boxMin.x, boxMin.y, boxMin.z,
									 boxMax.x, boxMax.y, boxMax.z);
			}
		}

		/// <summary>
		/// Tests if the current bounding volume intersects the specified ray.
		/// </summary>
		/// <param name="r">Ray to test with.</param>
		/// <returns>True, if the current bounding volume intersects the ray.</returns>
		public bool IntersectsRay(Ray r)
		{
			// This is a slab test. t measures distance along the direction, and the ray hits only
			// if the entry and exit intervals of all three axes overlap with a far value of at
			// least 0.
			if (Empty)
			{
				return false;
			}

			// Calculations for the first 3 pairs of planes
			double near, far, dummy;
			double tNear = double.MinValue;
			double tFar = double.MaxValue;

			// Intersection with X-planes
			if (System.Math.Abs(r.direction.x) < 1.0e-5)
			{
				// If the direction is nearly parallel to this axis, the origin must already lie
				// between the two planes, or there can be no hit.
				if ((r.origin.x < cBoxMin.x) ||
					(r.origin.x > cBoxMax.x))
				{
					// Line is parallel to planes
					return false;
				}
			}

			// When the parallel test passes, the direction component can still be tiny or zero.
			// Dividing by it then gives ±Infinity, which the Max and Min further down take in
			// their stride.
			near = (cBoxMin.x - r.origin.x) / r.direction.x;
			far = (cBoxMax.x - r.origin.x) / r.direction.x;

			// Swap rule for intention order
			if (near > far)
			{
				// Sorting the pair makes near the entry value and far the exit value when the
				// direction component is negative.
				dummy = near;
				near = far;
				far = dummy;
			}

			// Update intersection values
			tNear = near;
			// This is the first axis, so the values are assigned directly and are not yet
			// intersected with other intervals.
			tFar = far;

			// If far is behind the ray we're done already
			if (tFar < 0)
			{
				// A box lying completely behind the origin is not hit. A tNear below 0 is still
				// accepted, so an origin inside the box counts as a hit.
				return false;
			}

			// Intersection with Y-planes
			if (System.Math.Abs(r.direction.y) < 1.0e-5)
			{
				if ((r.origin.y < cBoxMin.y) ||
					(r.origin.y > cBoxMax.y))
				{
					// Line is parallel to planes
					return false;
				}
			}

			near = (cBoxMin.y - r.origin.y) / r.direction.y;
			far = (cBoxMax.y - r.origin.y) / r.direction.y;

			// Swap rule for intention order
			if (near > far)
			{
				dummy = near;
				near = far;
				far = dummy;
			}

			// Update intersection values
			tNear = System.Math.Max(near, tNear);
			// The intervals are narrowed with each axis. For example, x in [1,3] and y in [2,5]
			// leave [2,3].
			tFar = System.Math.Min(far, tFar);

			// Are we still overlapping?
			if ((tNear > tFar) || (tFar < 0))
			{
				return false;
			}

			// Intersection with Z-planes
			if (System.Math.Abs(r.direction.z) < 1.0e-5)
			{
				if ((r.origin.z < cBoxMin.z) ||
					(r.origin.z > cBoxMax.z))
				{
					// Line is parallel to planes
					return false;
				}
			}

			near = (cBoxMin.z - r.origin.z) / r.direction.z;
			far = (cBoxMax.z - r.origin.z) / r.direction.z;

			// Swap rule for intention order
			if (near > far)
			{
				dummy = near;
				near = far;
				far = dummy;
			}

			// Update intersection values
			tNear = System.Math.Max(near, tNear);
			tFar = System.Math.Min(far, tFar);

			// Are we still overlapping?
			if ((tNear > tFar) || (tFar < 0))
			{
				return false;
			}

			// If we got this far there is an intersection
			return true;
		}

		/// <summary>
		/// Performs a transformation on the bounding volume.
		/// This could be used for showing a projection.
		/// </summary>
		/// <param name="trans">Transform to use.</param>
		public void Transform(Transform3D trans)
		{
			if (trans == null)
			{
				throw new BaseArgumentNullException("trans");
			}
			if (Empty)
			{
				return;
			}

			// A snapshot of the corners is taken before Reset, because the eight corners are
			// rebuilt from the old extents.
			var clone = new BoundingBox(this);
			Reset();

			var temp = new Vector3();
			Matrix4 tmat = trans.Matrix;

			for (int i = 0; i < 8; i++)
			{
				// Bits 0, 1 and 2 of i choose min or max for x, y and z, so i = 0..7 covers each
				// corner exactly once.
				temp.x = (((i & 1) != 0) ? clone.cBoxMin.x : clone.cBoxMax.x);
				temp.y = (((i & 2) != 0) ? clone.cBoxMin.y : clone.cBoxMax.y);
				temp.z = (((i & 4) != 0) ? clone.cBoxMin.z : clone.cBoxMax.z);

				temp.Transform(tmat);
				// The result is the axis-aligned box around the transformed corners. It can be
				// larger than the rotated box itself.
				AddPoint(temp.x, temp.y, temp.z);
			}
		}

		/// <summary>
		/// Performs a transformation on the bounding volume with a matrix.
		/// This could be used for showing a projection.
		/// </summary>
		/// <param name="trans">Matrix with transform to perform.</param>
		public void Transform(Matrix4 trans)
		{
			if (trans == null)
			{
				throw new BaseArgumentNullException("trans");
			}
			if (Empty)
			{
				return;
			}

			var clone = new BoundingBox(this);
			Reset();

			var temp = new Vector3();

			for (int i = 0; i < 8; i++)
			{
				temp.x = (((i & 1) != 0) ? clone.cBoxMin.x : clone.cBoxMax.x);
				temp.y = (((i & 2) != 0) ? clone.cBoxMin.y : clone.cBoxMax.y);
				temp.z = (((i & 4) != 0) ? clone.cBoxMin.z : clone.cBoxMax.z);

				temp.Transform(trans);
				AddPoint(temp.x, temp.y, temp.z);
			}
		}

		/// <summary>
		/// Performs an inverse transformation on the bounding volume.
		/// Use this if the box is considered to be in local coordinates.
		/// </summary>
		/// <param name="trans">Transform to use.</param>
		public void InverseTransform(Transform3D trans)
		{
			if (trans == null)
			{
				throw new BaseArgumentNullException("trans");
			}
			if (Empty)
			{
				return;
			}

			var clone = new BoundingBox(this);
			Reset();

			var temp = new Vector3();
			// The transform supplies its stored inverse. The Matrix4 overload below inverts the
			// matrix itself.
			Matrix4 tmat = trans.InverseMatrix;

			for (int i = 0; i < 8; i++)
			{
				temp.x = (((i & 1) != 0) ? clone.cBoxMin.x : clone.cBoxMax.x);
				temp.y = (((i & 2) != 0) ? clone.cBoxMin.y : clone.cBoxMax.y);
				temp.z = (((i & 4) != 0) ? clone.cBoxMin.z : clone.cBoxMax.z);

				temp.Transform(tmat);
				AddPoint(temp.x, temp.y, temp.z);
			}
		}

		/// <summary>
		/// Performs an inverse transformation on the bounding volume with a matrix.
		/// Use this if the box is considered to be in local coordinates.
		/// </summary>
		/// <param name="trans">Matrix with inverse transform to perform.</param>
		public void InverseTransform(Matrix4 trans)
		{
			if (trans == null)
			{
				throw new BaseArgumentNullException("trans");
			}
			if (Empty)
			{
				return;
			}

			var clone = new BoundingBox(this);
			Reset();

			var temp = new Vector3();
			// This inverts the matrix that was passed in, so callers pass the forward matrix and
			// not an inverse they computed.
			Matrix4 tmat = trans.Inverse();

			for (int i = 0; i < 8; i++)
			{
				temp.x = (((i & 1) != 0) ? clone.cBoxMin.x : clone.cBoxMax.x);
				temp.y = (((i & 2) != 0) ? clone.cBoxMin.y : clone.cBoxMax.y);
				temp.z = (((i & 4) != 0) ? clone.cBoxMin.z : clone.cBoxMax.z);

				temp.Transform(tmat);
				AddPoint(temp.x, temp.y, temp.z);
			}
		}

		#endregion


		#region More methods


		/// <summary>
		/// Use this method to expand the bounding box, e.g. for selection bounding box to make the selections look more clear.
		/// </summary>
		/// <param name="Amount">Amount made bigger.</param>
		public void Grow(double Amount)
		{
			// A negative Amount shrinks the box and can make it Empty. Calling Grow on an empty
			// box leaves the sentinel values shifted by Amount.
			cBoxMin.x -= Amount;
			cBoxMin.y -= Amount;
			cBoxMin.z -= Amount;

			cBoxMax.x += Amount;
			cBoxMax.y += Amount;
			cBoxMax.z += Amount;
		}


		#endregion


	} // class
} // namespace
