using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// One place the cursor can snap to: its kind, its distance from the cursor, the snapped point
	/// in view and world coordinates and what was hit (2D object, line, plane, 3D node and face).
	/// </summary>
	public class SnapData : IComparable
	{
		public enum SnapType
		{
			Point,
			Line,
			Intersection,
			DynamicReferenceLine,
			Plane,
			Object,
			// named by the tools that read snaps; each has its own value
			EDGE,
			Edge,
			Curve,
			TargetLine,
			End,
			Angle
		}

		private readonly double distance;
		private Vector2 snapPoint;
		private SnapType type;

		public SnapData(double distance, Vector2 snapPoint, SnapType type)
		{
			this.distance = distance;
			this.snapPoint = snapPoint;
			this.type = type;
		}

		/// <summary>
		/// The distance between the cursor and the snapped point (used to pick the nearest).
		/// </summary>
		public double Distance
		{
			get { return this.distance; }
		}

		public SnapType Type
		{
			get { return this.type; }
			set { this.type = value; }
		}

		/// <summary>
		/// The snapped point in view (view manager or device) coordinates.
		/// </summary>
		public Vector2 SnapPoint
		{
			get { return this.snapPoint; }
			set { this.snapPoint = value; }
		}

		public Vector3 SnapPointWC { get; set; }

		public Line2 SnapLine { get; set; }

		public Line3 SnapLineWC { get; set; }

		public Plane SnapPlane { get; set; }

		/// <summary>
		/// The 2D object snapped on, null in 3D views.
		/// </summary>
		public V2DObject SnapObject { get; set; }

		/// <summary>
		/// The scene node snapped on, null in 2D views.
		/// </summary>
		public ISceneNode SnapObject3D { get; set; }

		/// <summary>
		/// The index of the face of <see cref="SnapObject3D"/> that was hit.
		/// </summary>
		public int SnapObject3DTriangleID { get; set; }

		/// <summary>
		/// The triangles, in world coordinates, of the face snapped on: the hit triangle of
		/// <see cref="SnapObject3D"/> and, with a <see cref="SnapPlane"/>, all its other triangles
		/// that lie in that plane. Null without a scene node or a hit triangle.
		/// </summary>
		public Triangle3List GetSnapTriangles3D()
		{
			IDisplayList displayList = this.SnapObject3D != null ? this.SnapObject3D.DisplayList : null;
			if (displayList == null || this.SnapObject3DTriangleID < 0 || this.SnapObject3DTriangleID >= displayList.FaceCount)
			{
				return null;
			}

			Matrix4 toWorld = this.SnapObject3D.WorldTransform != null ? this.SnapObject3D.WorldTransform.Matrix : null;
			Triangle3List triangles = new Triangle3List();
			for (int face = 0; face < displayList.FaceCount; face++)
			{
				if (face != this.SnapObject3DTriangleID && this.SnapPlane == null)
				{
					continue;
				}

				int v0 = 0, v1 = 0, v2 = 0;
				displayList.GetFace(face, ref v0, ref v1, ref v2);
				Vector3 p0 = new Vector3(), p1 = new Vector3(), p2 = new Vector3();
				displayList.GetVertex(v0, p0);
				displayList.GetVertex(v1, p1);
				displayList.GetVertex(v2, p2);
				if (toWorld != null)
				{
					p0.Transform(toWorld);
					p1.Transform(toWorld);
					p2.Transform(toWorld);
				}

				if (face != this.SnapObject3DTriangleID &&
					!(Util.NearZero(this.SnapPlane.GetDistance(p0)) && Util.NearZero(this.SnapPlane.GetDistance(p1)) && Util.NearZero(this.SnapPlane.GetDistance(p2))))
				{
					continue;
				}

				triangles.Add(new Triangle3(p0, p1, p2));
			}

			return triangles;
		}

		/// <summary>
		/// Orders snap places by their distance from the cursor (nearest first).
		/// </summary>
		public int CompareTo(object obj)
		{
			SnapData other = obj as SnapData;
			return other == null ? -1 : this.distance.CompareTo(other.distance);
		}
	}
}
