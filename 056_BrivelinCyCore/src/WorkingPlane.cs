using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The named plane a foil draws on: a point of the plane (its height is the foil's level) and
	/// its normal (upwards by default).
	/// </summary>
	[Serializable]
	public class WorkingPlane : ICloneable
	{
		private string name;
		private Vector3 planePoint;
		private Vector3 normal;

		public WorkingPlane(string name)
			: this(name, new Vector3(), new Vector3(0.0, 0.0, 1.0))
		{
		}

		public WorkingPlane(string name, Vector3 planePoint, Vector3 normal)
		{
			this.name = name;
			this.planePoint = planePoint ?? new Vector3();
			this.normal = normal ?? new Vector3(0.0, 0.0, 1.0);
		}

		public WorkingPlane(WorkingPlane source)
			: this(source.name, new Vector3(source.planePoint), new Vector3(source.normal))
		{
		}

		public string Name
		{
			get { return this.name; }
			set { this.name = value; }
		}

		public Vector3 PlanePoint
		{
			get { return this.planePoint; }
			set { this.planePoint = value; }
		}

		public Vector3 Normal
		{
			get { return this.normal; }
			set { this.normal = value; }
		}

		/// <summary>
		/// The working plane as a geometric plane.
		/// </summary>
		public Plane Plane
		{
			get { return new Plane(this.normal, this.planePoint); }
		}

		/// <summary>
		/// Where the (endless) line pierces the working plane; false, with point null, when the
		/// line runs parallel to it.
		/// </summary>
		public bool Intersect(Torvolio.CyMath.Geo3D.Line3 line, out Vector3 point)
		{
			point = this.Plane.IntersectLine(line.p1, line.p2);
			return point != null;
		}

		public object Clone()
		{
			return new WorkingPlane(this);
		}

		public override string ToString()
		{
			return this.name;
		}
	}
}
