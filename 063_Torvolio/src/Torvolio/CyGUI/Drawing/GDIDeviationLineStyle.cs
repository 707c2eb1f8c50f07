using System;
using System.Collections.Generic;
using System.Drawing;

using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// The deviation line style of a line, e.g. the zig-zag of an insulation layer: a template of
	/// one period, x running along the line from 0 to 1 and y across it from 0 to 1, that is
	/// repeated along the line. The template is scaled by the deviation height: one period is as
	/// long as the pattern is high.
	/// </summary>
	[Serializable()]
	public class GDIDeviationLineStyle : ICloneable
	{
		#region Field variables
		private List<PointF> template = new List<PointF>();
		private double scale = 1.0;
		#endregion

		#region Constructors
		/// <summary>
		/// A zig-zag from the line to the full height and back.
		/// </summary>
		public GDIDeviationLineStyle()
			: this(new PointF[] { new PointF(0.0f, 0.0f), new PointF(0.5f, 1.0f), new PointF(1.0f, 0.0f) })
		{
		}

		/// <summary>
		/// The template points of one period, x from 0 to 1 along the line, y from 0 to 1 across.
		/// </summary>
		public GDIDeviationLineStyle(PointF[] templatePoints)
		{
			template.AddRange(templatePoints);
		}

		/// <summary>
		/// Create a copy of source.
		/// </summary>
		public GDIDeviationLineStyle(GDIDeviationLineStyle source)
		{
			CopyValuesFrom(source);
		}
		#endregion

		#region Methods
		public void CopyValuesFrom(GDIDeviationLineStyle source)
		{
			template = new List<PointF>(source.template);
			scale = source.scale;
		}

		public object Clone()
		{
			return new GDIDeviationLineStyle(this);
		}

		/// <summary>
		/// Scales the pattern to the deviation height (height and period length).
		/// </summary>
		public void CalculateScale(double deviationHeight)
		{
			scale = deviationHeight;
		}

		/// <summary>
		/// The points of the pattern along a line of the given length that starts at the origin
		/// and runs along the x axis. The last period is cut at the line's end. A pattern without
		/// height gives the straight line.
		/// </summary>
		public BaseList<PointF> CreateLinePoints(double length)
		{
			return CreatePoints(length, 0.0, scale, scale);
		}

		/// <summary>
		/// The points of the pattern between two lines, in the frame of line1 (origin at its first
		/// point, x along it): the height at each place is the distance across to line2, so the
		/// pattern fills a trapezoid.
		/// </summary>
		public BaseList<PointF> CreateLinePoints(Line2 line1, Line2 line2)
		{
			double length = line1.Length;
			if (length <= 0.0)
				return CreatePoints(0.0, 0.0, 0.0, 0.0);

			double dirX = (line1.p2.x - line1.p1.x) / length;
			double dirY = (line1.p2.y - line1.p1.y) / length;

			// line2's end points in line1's frame: u along line1, v across it (left is positive)
			double u1 = (line2.p1.x - line1.p1.x) * dirX + (line2.p1.y - line1.p1.y) * dirY;
			double v1 = -(line2.p1.x - line1.p1.x) * dirY + (line2.p1.y - line1.p1.y) * dirX;
			double u2 = (line2.p2.x - line1.p1.x) * dirX + (line2.p2.y - line1.p1.y) * dirY;
			double v2 = -(line2.p2.x - line1.p1.x) * dirY + (line2.p2.y - line1.p1.y) * dirX;

			// the height at u = 0 and at u = length, on the straight line through line2's ends
			double h0, h1;
			if (Math.Abs(u2 - u1) < 1e-12)
			{
				h0 = h1 = 0.5 * (v1 + v2);
			}
			else
			{
				double slope = (v2 - v1) / (u2 - u1);
				h0 = v1 - slope * u1;
				h1 = v1 + slope * (length - u1);
			}
			return CreatePoints(length, 0.0, h0, h1);
		}

		/// <summary>
		/// Repeats the template from x = start to x = length, the height going linearly from
		/// heightStart at x = 0 to heightEnd at x = length.
		/// </summary>
		private BaseList<PointF> CreatePoints(double length, double start, double heightStart, double heightEnd)
		{
			BaseList<PointF> points = new BaseList<PointF>();
			if (template.Count == 0 || (Math.Abs(heightStart) < 1e-12 && Math.Abs(heightEnd) < 1e-12))
			{
				points.Add(new PointF((float)start, 0.0f));
				points.Add(new PointF((float)length, 0.0f));
				return points;
			}

			// a period shorter than a thousandth of the line is drawn as the thousandth, so a
			// pattern that runs to zero height ends after a bounded number of periods
			double minPeriod = length / 1000.0;
			double x = start;
			while (x < length)
			{
				double height = HeightAt(x, length, heightStart, heightEnd);
				double period = Math.Max(Math.Abs(height), minPeriod);
				for (int i = 0; i < template.Count; i++)
				{
					// the first point of a later period is the last point of the one before
					if (i == 0 && points.Count > 0)
						continue;
					double px = x + template[i].X * period;
					if (px > length)
					{
						// cut the segment from the previous point at the line's end
						PointF prev = i > 0 ? template[i - 1] : template[i];
						double prevX = x + prev.X * period;
						// the previous point already lies on the line's end
						if (prevX >= length)
							return points;
						double t = (px - prevX) > 0.0 ? (length - prevX) / (px - prevX) : 0.0;
						double yPrev = prev.Y * HeightAt(prevX, length, heightStart, heightEnd);
						double yCur = template[i].Y * HeightAt(length, length, heightStart, heightEnd);
						points.Add(new PointF((float)length, (float)(yPrev + t * (yCur - yPrev))));
						return points;
					}
					points.Add(new PointF((float)px, (float)(template[i].Y * HeightAt(px, length, heightStart, heightEnd))));
				}
				x += period;
			}
			return points;
		}

		private static double HeightAt(double x, double length, double heightStart, double heightEnd)
		{
			if (length <= 0.0)
				return heightStart;
			return heightStart + (heightEnd - heightStart) * (x / length);
		}
		#endregion
	}
}
