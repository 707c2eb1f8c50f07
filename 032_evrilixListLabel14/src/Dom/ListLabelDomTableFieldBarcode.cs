namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A barcode cell of a table line.
	/// </summary>
	public class ListLabelDomTableFieldBarcode : ListLabelDomTableFieldBase
	{
		public ListLabelDomTableFieldBarcode(ListLabelDomCollectionTableFieldBases fieldCollection) : base("Barcode", fieldCollection, fieldCollection.Count) {}

		/// <summary>
		/// Wraps an existing item, so no new field is inserted into the collection.
		/// </summary>
		internal ListLabelDomTableFieldBarcode(ListLabelDomItem item) : base("Barcode", item) {}
	}
}
