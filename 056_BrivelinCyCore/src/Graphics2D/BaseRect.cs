using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A rectangle of the plan or of a view, given by its four corners, with the line and fill of
	/// its Filled2DProperties.
	/// </summary>
	[Serializable]
	public class BaseRect : BasePoly
	{
		public BaseRect(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4, Filled2DProperties properties)
			: base(doc, viewSpecific, Corners(p1, p2, p3, p4), properties)
		{
		}

		/// <summary>
		/// A rectangle with the properties of the list: its Filled2DProperties give outline and fill;
		/// with <paramref name="roundCorners"/> and BaseRectRoundedProperties whose RoundEdges is set,
		/// each corner is replaced by an arc of its radius (held beside the outline properties).
		/// </summary>
		public BaseRect(Document doc, bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4, BasePropertiesCollList properties, bool roundCorners)
			: base(doc, viewSpecific,
				RoundedCorners(Corners(p1, p2, p3, p4), roundCorners ? properties.GetTypedObject(typeof(BaseRectRoundedProperties)) as BaseRectRoundedProperties : null),
				(Filled2DProperties)properties.GetTypedObject(typeof(Filled2DProperties)))
		{
			BaseRectRoundedProperties rounded = properties.GetTypedObject(typeof(BaseRectRoundedProperties)) as BaseRectRoundedProperties;
			if (rounded != null)
			{
				this.objectProps.Add((BaseRectRoundedProperties)rounded.Clone());
			}
		}

		/// <summary>
		/// The corners of the closed polygon, each (in order, radius ArcSize[i]) replaced by an arc
		/// of SegmentsCount segments tangent to both edges; a radius is at most half the shorter
		/// edge. The polygon itself without rounding properties or with RoundEdges off.
		/// </summary>
		internal static Poly3 RoundedCorners(Poly3 corners, BaseRectRoundedProperties rounding)
		{
			if (rounding == null || !rounding.RoundEdges)
			{
				return corners;
			}
			int n = corners.Points.Count;
			int segments = Math.Max(1, rounding.SegmentsCount);
			Poly3 poly = new Poly3();
			for (int i = 0; i < n; i++)
			{
				Vector3 corner = corners.Points[i];
				Vector3 toPrev = corners.Points[(i + n - 1) % n] - corner;
				Vector3 toNext = corners.Points[(i + 1) % n] - corner;
				double radius = Math.Min(rounding.ArcSize[i % 4], Math.Min(toPrev.Length, toNext.Length) / 2.0);
				if (radius <= 0.0 || Util.NearZero(radius))
				{
					poly.Points.Add(new Vector3(corner));
					continue;
				}
				toPrev.Normalize();
				toNext.Normalize();
				// a rectangle's corners are right angles: the arc's centre lies radius along both edges
				Vector3 start = corner + toPrev * radius;
				Vector3 center = start + toNext * radius;
				for (int s = 0; s <= segments; s++)
				{
					double a = Math.PI / 2.0 * s / segments;
					poly.Points.Add(center - toNext * (radius * Math.Cos(a)) - toPrev * (radius * Math.Sin(a)));
				}
			}
			poly.Closed = true;
			return poly;
		}

		public BaseRect(BaseRect source)
			: base(source)
		{
		}

		protected BaseRect(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The closed polygon of the four corners.
		/// </summary>
		internal static Poly3 Corners(Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4)
		{
			if (p1 == null || p2 == null || p3 == null || p4 == null)
			{
				throw new BaseArgumentNullException("p1..p4");
			}
			Poly3 poly = new Poly3();
			poly.Points.Add(new Vector3(p1));
			poly.Points.Add(new Vector3(p2));
			poly.Points.Add(new Vector3(p3));
			poly.Points.Add(new Vector3(p4));
			poly.Closed = true;
			return poly;
		}

		public override object Clone()
		{
			BaseRect obj = new BaseRect(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseRect(this);
		}
	}
}
