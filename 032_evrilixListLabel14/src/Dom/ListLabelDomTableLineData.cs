namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A data line definition of a table.
	/// </summary>
	public class ListLabelDomTableLineData : ListLabelDomTableLineBase
	{
		/// <summary>
		/// Wraps an existing line of a table.
		/// </summary>
		internal ListLabelDomTableLineData(ListLabelDomItem item) : base(item) {}

		/// <summary>
		/// Creates a new line at the end of the collection, in the native table and in the
		/// managed list.
		/// </summary>
		public ListLabelDomTableLineData(ListLabelDomCollectionTableLinesData lineCollection) : base(lineCollection.NewItem(lineCollection.Count, ""))
		{
			lineCollection.Insert(lineCollection.Count, this);
		}
	}
}
