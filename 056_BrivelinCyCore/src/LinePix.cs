using System;
using System.Drawing;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A line between two pixels of a view (cursor lines are collected as these so that a line
	/// drawn twice in XOR mode does not erase itself).
	/// </summary>
	public class LinePix
	{
		public Point p1;
		public Point p2;

		public LinePix(Point p1, Point p2)
		{
			this.p1 = p1;
			this.p2 = p2;
		}

		public LinePix(int x1, int y1, int x2, int y2)
			: this(new Point(x1, y1), new Point(x2, y2))
		{
		}

		/// <summary>
		/// The length in whole pixels.
		/// </summary>
		public int Length
		{
			get
			{
				int dx = this.p2.X - this.p1.X;
				int dy = this.p2.Y - this.p1.Y;
				return (int)Math.Round(Math.Sqrt((double)dx * dx + (double)dy * dy));
			}
		}

		/// <summary>
		/// Whether the pixel lies on the (endless) line through p1 and p2, within half a pixel.
		/// </summary>
		public bool Contains(Point point)
		{
			double dx = this.p2.X - this.p1.X;
			double dy = this.p2.Y - this.p1.Y;
			double length = Math.Sqrt(dx * dx + dy * dy);
			if (length == 0.0)
			{
				return point == this.p1;
			}

			double distance = Math.Abs(dy * (point.X - this.p1.X) - dx * (point.Y - this.p1.Y)) / length;
			return distance <= 0.5;
		}

		/// <summary>
		/// The position of the pixel's foot along the line: 0 at p1, 1 at p2, below 0 before p1 and
		/// above 1 beyond p2.
		/// </summary>
		public double SectionIndicator(Point point)
		{
			double dx = this.p2.X - this.p1.X;
			double dy = this.p2.Y - this.p1.Y;
			double square = dx * dx + dy * dy;
			if (square == 0.0)
			{
				return 0.0;
			}

			return ((point.X - this.p1.X) * dx + (point.Y - this.p1.Y) * dy) / square;
		}

		/// <summary>
		/// Two pixel lines are equal when they join the same two pixels (in either direction).
		/// </summary>
		public override bool Equals(object obj)
		{
			LinePix other = obj as LinePix;
			if (other == null)
			{
				return false;
			}

			return (this.p1 == other.p1 && this.p2 == other.p2) || (this.p1 == other.p2 && this.p2 == other.p1);
		}

		public override int GetHashCode()
		{
			return this.p1.GetHashCode() ^ this.p2.GetHashCode();
		}
	}
}
