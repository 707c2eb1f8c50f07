using System.Collections;
using System.Drawing;

namespace ColorLists
{
	/// <summary>
	/// Orders colors by hue, then saturation, then brightness, so that similar colors stand
	/// together; the name decides between colors of equal value.
	/// </summary>
	internal class ColorHsbComparer : IComparer
	{
		public int Compare(object x, object y)
		{
			Color a = (Color)x;
			Color b = (Color)y;
			int result = a.GetHue().CompareTo(b.GetHue());
			if (result == 0)
				result = a.GetSaturation().CompareTo(b.GetSaturation());
			if (result == 0)
				result = a.GetBrightness().CompareTo(b.GetBrightness());
			if (result == 0)
				result = string.CompareOrdinal(a.Name, b.Name);
			return result;
		}
	}
}
