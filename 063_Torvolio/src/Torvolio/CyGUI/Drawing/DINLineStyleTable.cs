using System;
using System.Collections.Generic;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// The table of DIN (ISO 128-20) line styles of the pen styles, dash and gap lengths in
	/// multiples of the line width: dashed 12/3, dotted 0.5/3, long dash dot 24/3/0.5/3, long
	/// dash double dot 24/3/0.5/3/0.5/3. A solid pen has no DIN line style.
	/// </summary>
	[Serializable()]
	public class DINLineStyleTable : ICloneable
	{
		private Dictionary<PenStyle, GDILineStyle> styles = new Dictionary<PenStyle, GDILineStyle>();

		/// <summary>
		/// (Re)creates the line styles of all pen styles of the table.
		/// </summary>
		public void CreatePens()
		{
			styles.Clear();
			styles[PenStyle.Dash] = new GDILineStyle(PenStyle.Dash, new DINLineElement(new float[] { 12.0f, 3.0f }));
			styles[PenStyle.Dot] = new GDILineStyle(PenStyle.Dot, new DINLineElement(new float[] { 0.5f, 3.0f }));
			styles[PenStyle.DashDot] = new GDILineStyle(PenStyle.DashDot, new DINLineElement(new float[] { 24.0f, 3.0f, 0.5f, 3.0f }));
			styles[PenStyle.DashDotDot] = new GDILineStyle(PenStyle.DashDotDot, new DINLineElement(new float[] { 24.0f, 3.0f, 0.5f, 3.0f, 0.5f, 3.0f }));
		}

		/// <summary>
		/// The DIN line style of the pen style, or null (solid, or pens not created).
		/// </summary>
		public GDILineStyle GetGDILineStyle(PenStyle penStyle)
		{
			GDILineStyle style;
			styles.TryGetValue(penStyle, out style);
			return style;
		}

		public object Clone()
		{
			DINLineStyleTable table = new DINLineStyleTable();
			foreach (KeyValuePair<PenStyle, GDILineStyle> entry in styles)
				table.styles[entry.Key] = (GDILineStyle)entry.Value.Clone();
			return table;
		}
	}
}
