namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A crosstab inside a report container.
	/// </summary>
	public class ListLabelDomSubItemCrosstab : ListLabelDomSubItemBase
	{
		public ListLabelDomSubItemCrosstab(ListLabelDomCollectionSubItemBases itemCollection) : base("Crosstab", itemCollection, itemCollection.Count) {}

		/// <summary>
		/// Wraps an existing item, so no new sub-item is inserted into the collection.
		/// </summary>
		internal ListLabelDomSubItemCrosstab(ListLabelDomItem item) : base("Crosstab", item) {}

		public ListLabelDomPropertyCrosstabDefinition Definition {
			get { return new ListLabelDomPropertyCrosstabDefinition(this.GetObject("Definition")); }
		}
	}
}
