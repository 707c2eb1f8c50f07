using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Measurement;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A dimension line drawn as lines: the line from p1 to p2 running dimLineExtend past both
	/// ends, a mark of marginLength at each end (tick, circle or arrow after the margin style)
	/// and, unless suppressed, an extension line at each end reaching extLineExtend across the
	/// dimension line to the side of pos (where the text stands). Filled marks are drawn as
	/// their outline.
	/// </summary>
	[Serializable]
	public class V2DDimLine : V2DMultiLines
	{
		public V2DDimLine(Vector2 p1, Vector2 p2, Vector2 pos, MarginStyle marginStyle, bool marginFilled,
			double marginLength, double dimLineExtend, double extLineExtend, double extLineOffset,
			LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, bool extLineSuppressed)
			: base(CreateLines(p1, p2, pos, marginStyle, marginLength, dimLineExtend, extLineExtend, extLineSuppressed),
				lineProperties, behaviorFlags)
		{
		}

		public V2DDimLine(V2DDimLine source)
			: base(source)
		{
		}

		protected V2DDimLine(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			return new V2DDimLine(this);
		}

		public override void ClipBounds(double minVal, double maxVal)
		{
			foreach (Line2 line in this.lines)
			{
				line.p1.Clamp(minVal, maxVal);
				line.p2.Clamp(minVal, maxVal);
			}
			this.boundingBox = new V2DBoundingBox(this.lines.GetBBox());
		}

		private static Line2List CreateLines(Vector2 p1, Vector2 p2, Vector2 pos, MarginStyle marginStyle,
			double marginLength, double dimLineExtend, double extLineExtend, bool extLineSuppressed)
		{
			Line2List lines = new Line2List();
			if (p1.NearEqual(p2))
			{
				lines.Add(new Line2(new Vector2(p1), new Vector2(p2)));
				return lines;
			}
			Vector2 direction = p2.SubtractNormalized(p1);
			Vector2 side = direction.Perpendiculared();
			if ((pos - p1) * side < 0.0)
			{
				side = side.Inverted();
			}

			lines.Add(new Line2(p1.AddedToPoint(dimLineExtend, direction.Inverted()), p2.AddedToPoint(dimLineExtend, direction)));
			if (!extLineSuppressed)
			{
				lines.Add(new Line2(new Vector2(p1), p1.AddedToPoint(extLineExtend, side)));
				lines.Add(new Line2(new Vector2(p2), p2.AddedToPoint(extLineExtend, side)));
			}
			if (marginLength > 0.0)
			{
				AddMargin(lines, p1, direction.Inverted(), marginStyle, marginLength);
				AddMargin(lines, p2, direction, marginStyle, marginLength);
			}
			return lines;
		}

		/// <summary>
		/// The mark at one end; outward points from the line's middle to this end.
		/// </summary>
		private static void AddMargin(Line2List lines, Vector2 end, Vector2 outward, MarginStyle marginStyle, double marginLength)
		{
			double half = marginLength / 2.0;
			Vector2 left = outward.Perpendiculared();
			switch (marginStyle)
			{
				case MarginStyle.Line:
				case MarginStyle.BackSlash:
				{
					Vector2 tick = marginStyle == MarginStyle.Line ? outward + left : outward.Inverted() + left;
					tick.Normalize();
					lines.Add(new Line2(end.AddedToPoint(half, tick), end.AddedToPoint(half, tick.Inverted())));
					break;
				}
				case MarginStyle.Circle:
				case MarginStyle.Interior:
				{
					Poly2 circle = new Circle2(end, half).Discretize(16);
					for (int i = 0; i < circle.Points.Count; i++)
					{
						lines.Add(new Line2(new Vector2(circle.Points[i]), new Vector2(circle.Points[(i + 1) % circle.Points.Count])));
					}
					break;
				}
				default:
				{
					Vector2 back = end.AddedToPoint(marginLength, outward.Inverted());
					Vector2 a = back.AddedToPoint(half / 2.0, left);
					Vector2 b = back.AddedToPoint(half / 2.0, left.Inverted());
					lines.Add(new Line2(new Vector2(end), a));
					lines.Add(new Line2(new Vector2(end), b));
					if (marginStyle == MarginStyle.ArrowClosed)
					{
						lines.Add(new Line2(a, b));
					}
					break;
				}
			}
		}
	}
}
