using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A circle of the plan or of a view: the outline of the circle as a polygon, with the line and fill of its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseCircle : BasePoly
	{
		public BaseCircle(Document doc, bool viewSpecific, Circle3 circle, Filled2DProperties properties)
			: base(doc, viewSpecific, Discretize(circle, properties), properties)
		{
		}

		public BaseCircle(BaseCircle source)
			: base(source)
		{
		}

		protected BaseCircle(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		private static Poly3 Discretize(Circle3 circle, Filled2DProperties properties)
		{
			if (circle == null)
			{
				throw new BaseArgumentNullException("circle");
			}
			int segments = properties != null && properties.NumSegments >= 3 ? properties.NumSegments : Ellipse3.DefaultSegments;
			return circle.Discretize(segments, true);
		}

		/// <summary>
		/// The circle as it lies now (moved, turned or resized with the object): centre of its
		/// outline points, radius to the first of them.
		/// </summary>
		public Circle3 Circle
		{
			get
			{
				Vector3 center = PolygonCenter(this.poly);
				return new Circle3(center, center.GetDistanceTo(this.poly.Points[0]), this.poly.GetPolygonPlane().Normal);
			}
		}

		/// <summary>
		/// The mean of the polygon's points: the centre of a round outline discretized evenly.
		/// </summary>
		internal static Vector3 PolygonCenter(Poly3 outline)
		{
			Vector3 sum = new Vector3();
			foreach (Vector3 point in outline.Points)
			{
				sum = sum + point;
			}
			return sum / outline.Points.Count;
		}

		public override object Clone()
		{
			BaseCircle obj = new BaseCircle(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseCircle(this);
		}
	}
}
