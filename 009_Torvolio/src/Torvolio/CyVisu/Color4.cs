using System;
using System.Drawing;

namespace Torvolio.CyVisu
{
	/// <summary>
	/// A colour of four doubles from 0 to 1. The fourth value a is stored inverted (0 = opaque,
	/// 1 = fully transparent), as the materials and textures of this library keep it; converting
	/// from and to System.Drawing.Color turns it around.
	/// </summary>
	[Serializable]
	public class Color4 : ICloneable
	{
		public double r;
		public double g;
		public double b;
		public double a;

		public Color4()
		{
		}

		public Color4(double r, double g, double b)
		{
			Set(r, g, b, 0.0);
		}

		public Color4(double r, double g, double b, double a)
		{
			Set(r, g, b, a);
		}

		public Color4(Color color)
		{
			CopyValuesFrom(color);
		}

		public Color4(Color4 color)
		{
			CopyValuesFrom(color);
		}

		public void Set(double r, double g, double b, double a)
		{
			this.r = r;
			this.g = g;
			this.b = b;
			this.a = a;
		}

		/// <summary>
		/// Sets the colour and leaves a as it is.
		/// </summary>
		public void Set(double r, double g, double b)
		{
			this.r = r;
			this.g = g;
			this.b = b;
		}

		public void CopyValuesFrom(Color4 color)
		{
			Set(color.r, color.g, color.b, color.a);
		}

		public void CopyValuesFrom(Color color)
		{
			Set(color.R / 255.0, color.G / 255.0, color.B / 255.0, 1.0 - color.A / 255.0);
		}

		public void CopyValuesTo(Color4 color)
		{
			color.CopyValuesFrom(this);
		}

		public void CopyValuesTo(out Color color)
		{
			color = Color.FromArgb(ToByte(1.0 - a), ToByte(r), ToByte(g), ToByte(b));
		}

		public Color ToColor()
		{
			Color color;
			CopyValuesTo(out color);
			return color;
		}

		/// <summary>
		/// Limits every value to the range 0 to 1.
		/// </summary>
		public void Clip()
		{
			r = Math.Max(0.0, Math.Min(1.0, r));
			g = Math.Max(0.0, Math.Min(1.0, g));
			b = Math.Max(0.0, Math.Min(1.0, b));
			a = Math.Max(0.0, Math.Min(1.0, a));
		}

		/// <summary>
		/// Scales r, g and b down together so that none is above 1; the hue is kept. A colour
		/// already within range is left as it is.
		/// </summary>
		public void Normalize()
		{
			double max = Math.Max(r, Math.Max(g, b));
			if (max > 1.0)
			{
				r /= max;
				g /= max;
				b /= max;
			}
		}

		public static Color4 operator +(Color4 c1, Color4 c2)
		{
			return new Color4(c1.r + c2.r, c1.g + c2.g, c1.b + c2.b, c1.a + c2.a);
		}

		public static Color4 operator -(Color4 c1, Color4 c2)
		{
			return new Color4(c1.r - c2.r, c1.g - c2.g, c1.b - c2.b, c1.a - c2.a);
		}

		public static Color4 operator *(Color4 c, double f)
		{
			return new Color4(c.r * f, c.g * f, c.b * f, c.a * f);
		}

		public static Color4 operator /(Color4 c, double f)
		{
			return new Color4(c.r / f, c.g / f, c.b / f, c.a / f);
		}

		/// <summary>
		/// 0 when every value differs by no more than the tolerance; otherwise the sign of the first
		/// differing value (r, g, b, a in turn).
		/// </summary>
		public int CompareTo(Color4 other, double tolerance)
		{
			double[] mine = { r, g, b, a };
			double[] theirs = { other.r, other.g, other.b, other.a };
			for (int i = 0; i < 4; i++)
			{
				if (Math.Abs(mine[i] - theirs[i]) > tolerance)
					return mine[i] < theirs[i] ? -1 : 1;
			}
			return 0;
		}

		public object Clone()
		{
			return new Color4(this);
		}

		public override string ToString()
		{
			return String.Format("({0}; {1}; {2}; {3})", r, g, b, a);
		}

		private static int ToByte(double value)
		{
			return (int)Math.Round(Math.Max(0.0, Math.Min(1.0, value)) * 255.0);
		}
	}
}
