using System;
using System.Drawing;
using Torvolio.CyCore.Measurement;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Text;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A measure shown in a front (elevation) view: the distance from <see cref="Start"/> to
	/// <see cref="End"/> (front plane coordinates), its line drawn <see cref="Offset"/> to the left
	/// of the way from start to end.
	/// </summary>
	public class MeasureDisplayItem
	{
		/// <summary>
		/// The length of the extension lines beyond the measure line (front plane units).
		/// </summary>
		private const double Overhang = 0.05;

		/// <summary>
		/// The height of the measure text (front plane units).
		/// </summary>
		private const double TextHeight = 0.1;

		private readonly Vector2 start;
		private readonly Vector2 end;
		private readonly double offset;

		public MeasureDisplayItem(Vector2 start, Vector2 end, double offset)
		{
			this.start = new Vector2(start);
			this.end = new Vector2(end);
			this.offset = offset;
		}

		public Vector2 Start
		{
			get { return this.start; }
		}

		public Vector2 End
		{
			get { return this.end; }
		}

		public double Offset
		{
			get { return this.offset; }
		}

		/// <summary>
		/// The drawing of the measure: the measure line, the extension lines from the measured
		/// points and the length above the middle of the line (written as the single measures
		/// write it). Empty when start and end fall together.
		/// </summary>
		public V2DObjectList CreateV2DObjects()
		{
			V2DObjectList objects = new V2DObjectList();
			Vector2 way = this.end - this.start;
			double length = way.Length;
			if (Util.NearZero(length))
			{
				return objects;
			}
			Vector2 left = new Vector2(-way.y / length, way.x / length);
			Vector2 lineStart = this.start + this.offset * left;
			Vector2 lineEnd = this.end + this.offset * left;
			double side = this.offset < 0.0 ? -1.0 : 1.0;
			LineProperties lineProps = new LineProperties();
			V2DObjectBehaviorFlags flags = V2DObjectBehaviorFlags.Visible;

			objects.Add(new V2DLine(new Line2(lineStart, lineEnd), lineProps, flags));
			objects.Add(new V2DLine(new Line2(this.start, lineStart + side * Overhang * left), lineProps, flags));
			objects.Add(new V2DLine(new Line2(this.end, lineEnd + side * Overhang * left), lineProps, flags));

			MeasureProperties props = Application.BaseProps.FindBaseProperties(typeof(BMeasure), (int)MeasureType.Single) as MeasureProperties;
			string text = props != null ? props.GetFormatedText(length) : Util.Round(length, 3).ToString();
			objects.Add(new V2DText((lineStart + lineEnd) * 0.5, text, SystemFonts.DefaultFont, TextHeight, 0.0, false,
				Math.Atan2(way.y, way.x), Color.Black, 1, HAlignment.Center, VAlignment.Bottom, flags, 10));
			return objects;
		}
	}
}
