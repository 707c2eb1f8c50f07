using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// An arc of the plan or of a view: the open polygon along the arc, with the line (and fill) of its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseArc : BasePoly
	{
		public BaseArc(Document doc, bool viewSpecific, Arc3 arc, Filled2DProperties properties)
			: base(doc, viewSpecific, Discretize(arc), properties)
		{
		}

		public BaseArc(BaseArc source)
			: base(source)
		{
		}

		protected BaseArc(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The first point of the arc as it lies now.
		/// </summary>
		public Vector3 StartPoint
		{
			get { return this.poly.Points[0]; }
		}

		/// <summary>
		/// The last point of the arc as it lies now.
		/// </summary>
		public Vector3 EndPoint
		{
			get { return this.poly.Points[this.poly.Points.Count - 1]; }
		}

		/// <summary>
		/// The arc as it lies now (moved, turned or resized with the object): the circle through
		/// its first, middle and last point, from the first to the last.
		/// </summary>
		public Arc3 Arc
		{
			get
			{
				Vector3 a = this.StartPoint;
				Vector3 b = this.poly.Points[this.poly.Points.Count / 2];
				Vector3 c = this.EndPoint;
				// Circumcentre of the triangle a, b, c; the arc runs counter clockwise about the
				// normal of its chords.
				Vector3 ab = b - a;
				Vector3 ac = c - a;
				Vector3 n = ab.CrossProduct(ac);
				double denominator = 2.0 * Vector3.DotProduct(n, n);
				Vector3 center = a + (Vector3.DotProduct(ac, ac) * n.CrossProduct(ab) + Vector3.DotProduct(ab, ab) * ac.CrossProduct(n)) / denominator;
				double radius = center.GetDistanceTo(a);
				Vector3 normal = (b - a).CrossProduct(c - b);
				return new Arc3(center, radius, radius, new Vector3(a), new Vector3(c), normal);
			}
		}

		private static Poly3 Discretize(Arc3 arc)
		{
			if (arc == null)
			{
				throw new BaseArgumentNullException("arc");
			}
			return arc.Discretize(false);
		}

		public override object Clone()
		{
			BaseArc obj = new BaseArc(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseArc(this);
		}
	}
}
