namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A group header line definition of a table.
	/// </summary>
	public class ListLabelDomTableLineGroupHeader : ListLabelDomTableLineBase
	{
		/// <summary>
		/// Wraps an existing line of a table.
		/// </summary>
		internal ListLabelDomTableLineGroupHeader(ListLabelDomItem item) : base(item) {}

		/// <summary>
		/// Creates a new line at the end of the collection, in the native table and in the
		/// managed list.
		/// </summary>
		public ListLabelDomTableLineGroupHeader(ListLabelDomCollectionTableLinesGroupHeader lineCollection) : base(lineCollection.NewItem(lineCollection.Count, ""))
		{
			lineCollection.Insert(lineCollection.Count, this);
		}
	}
}
