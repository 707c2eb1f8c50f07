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
		/// The rectangle as it lies now (moved, turned or resized with the object): in the plane
		/// of its outline, the bounds of the outline along the direction of its longest side (a
		/// straight side also when the corners are rounded).
		/// </summary>
		public IGeo3D GeometricData
		{
			get
			{
				Matrix4 toLocal = this.poly.GetPolygonPlane().CreateInverseMatrix();
				Poly3 local = new Poly3(this.poly);
				local.Transform(toLocal);
				int n = local.Points.Count;
				double angle = 0.0;
				double longest = -1.0;
				for (int i = 0; i < n; i++)
				{
					Vector3 edge = local.Points[(i + 1) % n] - local.Points[i];
					double length = Math.Sqrt(edge.x * edge.x + edge.y * edge.y);
					if (length > longest)
					{
						longest = length;
						angle = Math.Atan2(edge.y, edge.x);
					}
				}
				double cos = Math.Cos(angle);
				double sin = Math.Sin(angle);
				double minU = double.MaxValue, minV = double.MaxValue, maxU = double.MinValue, maxV = double.MinValue;
				foreach (Vector3 point in local.Points)
				{
					double u = point.x * cos + point.y * sin;
					double v = -point.x * sin + point.y * cos;
					minU = Math.Min(minU, u);
					maxU = Math.Max(maxU, u);
					minV = Math.Min(minV, v);
					maxV = Math.Max(maxV, v);
				}
				Rect3 rect = new Rect3(0.0, 0.0, 0.0, maxU - minU, maxV - minV);
				rect.leftBottom = FromSideFrame(minU, minV, cos, sin);
				rect.rightBottom = FromSideFrame(maxU, minV, cos, sin);
				rect.rightTop = FromSideFrame(maxU, maxV, cos, sin);
				rect.leftTop = FromSideFrame(minU, maxV, cos, sin);
				rect.Transform(Matrix4.Invert(toLocal));
				return rect;
			}
		}

		private static Vector3 FromSideFrame(double u, double v, double cos, double sin)
		{
			return new Vector3(u * cos - v * sin, u * sin + v * cos, 0.0);
		}

		/// <summary>
		/// The outline of this rectangle with its rounded corners; null when it has no rounded
		/// corners.
		/// </summary>
		public Poly3 CreateRoundedRect()
		{
			BaseRectRoundedProperties rounding = this.objectProps.GetTypedObject(typeof(BaseRectRoundedProperties)) as BaseRectRoundedProperties;
			if (rounding == null || !rounding.RoundEdges)
			{
				return null;
			}
			return new Poly3(this.poly);
		}

		/// <summary>
		/// The polygon of the corners (in order) with each corner rounded as the rounding
		/// properties give (see RoundedCorners); the corners lie in a plane of the given normal.
		/// </summary>
		public static Poly3 CreateRoundedRect(Vector3 normal, BaseRectRoundedProperties rounding, Torvolio.CyMath.Collections.Vector3List corners, bool closed)
		{
			Poly3 outline = RoundedCorners(new Poly3(corners, closed), rounding);
			outline.Closed = closed;
			return outline;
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
