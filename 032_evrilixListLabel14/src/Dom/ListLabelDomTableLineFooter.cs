namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A footer line definition of a table.
	/// </summary>
	public class ListLabelDomTableLineFooter : ListLabelDomTableLineBase
	{
		/// <summary>
		/// Wraps an existing line of a table.
		/// </summary>
		internal ListLabelDomTableLineFooter(ListLabelDomItem item) : base(item) {}

		/// <summary>
		/// Creates a new line at the end of the collection, in the native table and in the
		/// managed list.
		/// </summary>
		public ListLabelDomTableLineFooter(ListLabelDomCollectionTableLinesFooter lineCollection) : base(lineCollection.NewItem(lineCollection.Count, ""))
		{
			lineCollection.Insert(lineCollection.Count, this);
		}
	}
}
