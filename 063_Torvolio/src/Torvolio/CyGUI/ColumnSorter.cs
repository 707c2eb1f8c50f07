using System;
using System.Collections;
using System.Windows.Forms;

namespace Torvolio.CyGUI
{
	/// <summary>
	/// Sorts the items of a list view by the text of one column. Order is the column's order
	/// before the header click that asks for the sort, so the items are sorted the other way:
	/// ascending after None or Descending, descending after Ascending.
	/// </summary>
	internal class ColumnSorter : IComparer
	{
		/// <summary>
		/// Index of the column sorted by.
		/// </summary>
		public int Col;

		/// <summary>
		/// The column's order before the click.
		/// </summary>
		public SortOrder Order = SortOrder.None;

		public int Compare(object x, object y)
		{
			string textX = GetText(x as ListViewItem);
			string textY = GetText(y as ListViewItem);
			int result = string.Compare(textX, textY, StringComparison.CurrentCultureIgnoreCase);
			return Order == SortOrder.Ascending ? -result : result;
		}

		private string GetText(ListViewItem item)
		{
			if (item == null)
				return string.Empty;
			if (Col <= 0 || Col >= item.SubItems.Count)
				return item.Text ?? string.Empty;
			return item.SubItems[Col].Text ?? string.Empty;
		}
	}
}
