namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A header line definition of a table.
	/// </summary>
	public class ListLabelDomTableLineHeader : ListLabelDomTableLineBase
	{
		/// <summary>
		/// Wraps an existing line of a table.
		/// </summary>
		internal ListLabelDomTableLineHeader(ListLabelDomItem item) : base(item) {}

		/// <summary>
		/// Creates a new line at the end of the collection, in the native table and in the
		/// managed list.
		/// </summary>
		public ListLabelDomTableLineHeader(ListLabelDomCollectionTableLinesHeader lineCollection) : base(lineCollection.NewItem(lineCollection.Count, ""))
		{
			lineCollection.Insert(lineCollection.Count, this);
		}
	}
}
