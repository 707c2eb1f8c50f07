using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// An ellipse of the plan or of a view: the outline of the ellipse as a polygon, with the line and fill of its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseEllipse : BasePoly
	{
		public BaseEllipse(Document doc, bool viewSpecific, Ellipse3 ellipse, Filled2DProperties properties)
			: base(doc, viewSpecific, Discretize(ellipse, properties), properties)
		{
		}

		public BaseEllipse(BaseEllipse source)
			: base(source)
		{
		}

		protected BaseEllipse(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		private static Poly3 Discretize(Ellipse3 ellipse, Filled2DProperties properties)
		{
			if (ellipse == null)
			{
				throw new BaseArgumentNullException("ellipse");
			}
			int segments = properties != null && properties.NumSegments >= 3 ? properties.NumSegments : Ellipse3.DefaultSegments;
			return ellipse.Discretize(segments, true);
		}

		/// <summary>
		/// The x radius as the ellipse lies now: the distance of the first outline point (the end
		/// of the x axis) from the centre.
		/// </summary>
		public double RadiusX
		{
			get { return BaseCircle.PolygonCenter(this.poly).GetDistanceTo(this.poly.Points[0]); }
		}

		/// <summary>
		/// The y radius as the ellipse lies now: the farthest distance of an outline point from
		/// the x axis.
		/// </summary>
		public double RadiusY
		{
			get
			{
				Vector3 center = BaseCircle.PolygonCenter(this.poly);
				Vector3 xAxis = this.poly.Points[0] - center;
				double length = xAxis.Length;
				double radiusY = 0.0;
				foreach (Vector3 point in this.poly.Points)
				{
					Vector3 offset = point - center;
					double distance = length > 0.0 ? xAxis.CrossProduct(offset).Length / length : offset.Length;
					radiusY = Math.Max(radiusY, distance);
				}
				return radiusY;
			}
		}

		/// <summary>
		/// The ellipse as it lies now (moved, turned or resized with the object).
		/// </summary>
		public Ellipse3 Ellipse
		{
			get
			{
				Vector3 center = BaseCircle.PolygonCenter(this.poly);
				Vector3 normal = this.poly.GetPolygonPlane().Normal;
				double radiusX = this.RadiusX;
				Ellipse3 ellipse = new Ellipse3(center, radiusX, this.RadiusY, normal);
				// The turn of the x axis: the angle of the first outline point on the unturned
				// circle of the x radius (turned the other way if that does not hit it).
				double angle = new Ellipse3(center, radiusX, radiusX, normal).GetParameter(this.poly.Points[0]);
				ellipse.Angle = angle;
				if (!ellipse.GetPoint(0.0).NearEqual(this.poly.Points[0]))
				{
					ellipse.Angle = -angle;
				}
				return ellipse;
			}
		}

		public override object Clone()
		{
			BaseEllipse obj = new BaseEllipse(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseEllipse(this);
		}
	}
}
