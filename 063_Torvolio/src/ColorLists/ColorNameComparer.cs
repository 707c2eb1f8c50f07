using System.Collections;
using System.Drawing;

namespace ColorLists
{
	/// <summary>
	/// Orders colors alphabetically by their name (case-insensitive).
	/// </summary>
	internal class ColorNameComparer : IComparer
	{
		public int Compare(object x, object y)
		{
			return string.Compare(((Color)x).Name, ((Color)y).Name, System.StringComparison.OrdinalIgnoreCase);
		}
	}
}
