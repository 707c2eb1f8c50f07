namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A table inside a report container; its lines hold the fields.
	/// </summary>
	public class ListLabelDomSubItemTable : ListLabelDomSubItemBase
	{
		public ListLabelDomSubItemTable(ListLabelDomCollectionSubItemBases itemCollection) : base("Table", itemCollection, itemCollection.Count) {}

		/// <summary>
		/// Wraps an existing item, so no new sub-item is inserted into the collection.
		/// </summary>
		internal ListLabelDomSubItemTable(ListLabelDomItem item) : base("Table", item) {}

		public ListLabelDomPropertyTableLines Lines {
			get { return new ListLabelDomPropertyTableLines(this.GetObject("Lines")); }
		}
	}
}
