namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A drawing cell of a table line.
	/// </summary>
	public class ListLabelDomTableFieldDrawing : ListLabelDomTableFieldBase
	{
		public ListLabelDomTableFieldDrawing(ListLabelDomCollectionTableFieldBases fieldCollection) : base("Drawing", fieldCollection, fieldCollection.Count) {}

		/// <summary>
		/// Wraps an existing item, so no new field is inserted into the collection.
		/// </summary>
		internal ListLabelDomTableFieldDrawing(ListLabelDomItem item) : base("Drawing", item) {}
	}
}
