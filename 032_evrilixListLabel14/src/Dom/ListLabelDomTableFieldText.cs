namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A text cell of a table line.
	/// </summary>
	public class ListLabelDomTableFieldText : ListLabelDomTableFieldBase
	{
		public ListLabelDomTableFieldText(ListLabelDomCollectionTableFieldBases fieldCollection) : base("Text", fieldCollection, fieldCollection.Count) {}

		/// <summary>
		/// Wraps an existing item, so no new field is inserted into the collection.
		/// </summary>
		internal ListLabelDomTableFieldText(ListLabelDomItem item) : base("Text", item) {}
	}
}
