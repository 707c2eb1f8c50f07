using System;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// The dash and gap lengths of a DIN (ISO 128) line type, in multiples of the line width,
	/// beginning with a dash: e.g. the dashed line is 12 dash, 3 gap.
	/// </summary>
	[Serializable()]
	public class DINLineElement : ICloneable
	{
		private readonly float[] elements;

		public DINLineElement(float[] elements)
		{
			this.elements = (float[])elements.Clone();
		}

		public object Clone()
		{
			return new DINLineElement(elements);
		}

		/// <summary>
		/// The GDI dash pattern (in multiples of the pen width) of a line of the given length
		/// (both in millimetres): the periods are stretched or shrunk a little, so that the line
		/// begins and ends with a whole dash. For example the dashed line (12, 3) of width 0.5 on
		/// 39 mm (78 widths) takes 5 periods less the last gap (72 widths), so its pattern is
		/// scaled by 78 / 72 to 13, 3.25.
		/// </summary>
		public float[] ComputeDINLinePattern(float length, float width)
		{
			if (width <= 0.0f)
				width = 0.25f;

			float period = 0.0f;
			foreach (float e in elements)
				period += e;
			float lastGap = elements.Length > 1 ? elements[elements.Length - 1] : 0.0f;

			float[] pattern = (float[])elements.Clone();
			// periods that fit: n periods less the last gap make the line
			double lengthInWidths = length / width;
			int n = (int)Math.Round((lengthInWidths + lastGap) / period);
			if (n < 1 || lengthInWidths <= 0.0)
				return pattern;

			float factor = (float)(lengthInWidths / (n * period - lastGap));
			for (int i = 0; i < pattern.Length; i++)
				pattern[i] = Math.Max(pattern[i] * factor, 0.01f);
			return pattern;
		}
	}
}
