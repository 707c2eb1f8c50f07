using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A filled 2D arrow: a shaft of the properties' width from the start point (straight, or bent
	/// once at the angle point) and a head of the properties' width and length whose tip is the end
	/// point. It is kept as its outline polygon (<see cref="GetArrowPoly2D"/>).
	/// </summary>
	[Serializable]
	public class BaseArrow : BasePoly
	{
		/// <summary>
		/// The outline and fill are held as the polygon's own properties; the arrow's measures and
		/// points are held beside them.
		/// </summary>
		public BaseArrow(Document doc, bool viewSpecific, Poly3 poly, BaseArrowProperties properties)
			: base(doc, viewSpecific, poly, new Filled2DProperties(properties))
		{
			this.objectProps.Add((BaseArrowProperties)properties.Clone());
		}

		public BaseArrow(BaseArrow source)
			: base(source)
		{
		}

		protected BaseArrow(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The closed outline of an arrow from <paramref name="start"/> to <paramref name="end"/>; with
		/// <paramref name="third"/> given the arrow bends at <paramref name="end"/> and its tip is
		/// <paramref name="third"/>. Null when the points give no direction (start on end).
		/// </summary>
		public static Poly2 GetArrowPoly2D(BaseArrowProperties props, Vector2 start, Vector2 end, Vector2 third)
		{
			if (props == null || start == null || end == null)
				return null;
			Vector2 bend = third != null ? end : null;
			Vector2 tip = third ?? end;
			Vector2 headFrom = bend ?? start;
			Vector2 lastDir = tip - headFrom;
			double lastLength = lastDir.Length;
			if (Util.NearZero(lastLength))
				return null;
			lastDir = lastDir / lastLength;
			Vector2 lastNormal = lastDir.Perpendiculared();

			double w = props.Width / 2.0;
			double hw = props.WidthArrowHead / 2.0;
			// A head longer than the last leg takes the whole leg.
			double headLength = Math.Min(props.HeightArrowHead, lastLength);
			Vector2 headBase = tip - lastDir * headLength;

			Vector2List left = new Vector2List();
			Vector2List right = new Vector2List();
			if (bend != null)
			{
				Vector2 firstDir = bend - start;
				if (!Util.NearZero(firstDir.Length))
				{
					firstDir = firstDir / firstDir.Length;
					Vector2 firstNormal = firstDir.Perpendiculared();
					left.Add(start + firstNormal * w);
					right.Add(start - firstNormal * w);
					// mitre joint at the bend: the offset edges of both legs meet there
					Vector2 mitre = firstNormal + lastNormal;
					double cos = mitre.Length / 2.0;
					if (Util.NearZero(cos))
						mitre = firstNormal;
					else
						mitre = mitre / mitre.Length / cos;
					left.Add(bend + mitre * w);
					right.Add(bend - mitre * w);
				}
				else
				{
					left.Add(bend + lastNormal * w);
					right.Add(bend - lastNormal * w);
				}
			}
			else
			{
				left.Add(start + lastNormal * w);
				right.Add(start - lastNormal * w);
			}

			Poly2 poly = new Poly2(left.Count * 2 + 5, true);
			foreach (Vector2 p in left)
				poly.Points.Add(p);
			poly.Points.Add(headBase + lastNormal * w);
			poly.Points.Add(headBase + lastNormal * hw);
			poly.Points.Add(new Vector2(tip));
			poly.Points.Add(headBase - lastNormal * hw);
			poly.Points.Add(headBase - lastNormal * w);
			for (int i = right.Count - 1; i >= 0; i--)
				poly.Points.Add(right[i]);
			return poly;
		}

		public override object Clone()
		{
			BaseArrow obj = new BaseArrow(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BaseArrow(this);
		}
	}
}
