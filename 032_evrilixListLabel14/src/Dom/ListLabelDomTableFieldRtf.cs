namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// An RTF cell of a table line.
	/// </summary>
	public class ListLabelDomTableFieldRtf : ListLabelDomTableFieldBase
	{
		public ListLabelDomTableFieldRtf(ListLabelDomCollectionTableFieldBases fieldCollection) : base("RTFText", fieldCollection, fieldCollection.Count) {}

		/// <summary>
		/// Wraps an existing item, so no new field is inserted into the collection.
		/// </summary>
		internal ListLabelDomTableFieldRtf(ListLabelDomItem item) : base("RTFText", item) {}
	}
}
