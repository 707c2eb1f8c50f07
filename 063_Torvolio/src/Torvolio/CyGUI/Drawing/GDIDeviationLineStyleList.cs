using System;
using System.Collections.Generic;
using System.Drawing;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// The deviation line styles, one for each pen style: the pen style of a deviation line
	/// picks its pattern. The entries are shared: callers clone the one they scale.
	/// </summary>
	public class GDIDeviationLineStyleList
	{
		private readonly Dictionary<PenStyle, GDIDeviationLineStyle> styles = new Dictionary<PenStyle, GDIDeviationLineStyle>();

		public GDIDeviationLineStyleList()
		{
			// zig-zag
			styles[PenStyle.Solid] = new GDIDeviationLineStyle();
			// wave: the template is a sampled half sine up and one down
			PointF[] wave = new PointF[17];
			for (int i = 0; i < wave.Length; i++)
			{
				double t = i / (double)(wave.Length - 1);
				wave[i] = new PointF((float)t, (float)(0.5 - 0.5 * Math.Cos(2.0 * Math.PI * t)));
			}
			styles[PenStyle.Dash] = new GDIDeviationLineStyle(wave);
			// square wave
			styles[PenStyle.Dot] = new GDIDeviationLineStyle(new PointF[] {
				new PointF(0.0f, 0.0f), new PointF(0.0f, 1.0f), new PointF(0.5f, 1.0f), new PointF(0.5f, 0.0f), new PointF(1.0f, 0.0f) });
			// saw tooth
			styles[PenStyle.DashDot] = new GDIDeviationLineStyle(new PointF[] {
				new PointF(0.0f, 0.0f), new PointF(1.0f, 1.0f), new PointF(1.0f, 0.0f) });
			// double zig-zag: two teeth a period
			styles[PenStyle.DashDotDot] = new GDIDeviationLineStyle(new PointF[] {
				new PointF(0.0f, 0.0f), new PointF(0.25f, 1.0f), new PointF(0.5f, 0.0f), new PointF(0.75f, 1.0f), new PointF(1.0f, 0.0f) });
		}

		/// <summary>
		/// The deviation style of the pen style; a pen style without one of its own gets the
		/// zig-zag.
		/// </summary>
		public GDIDeviationLineStyle GetGDIDeviationStyle(PenStyle penStyle)
		{
			GDIDeviationLineStyle style;
			if (styles.TryGetValue(penStyle, out style))
				return style;
			return styles[PenStyle.Solid];
		}
	}
}
