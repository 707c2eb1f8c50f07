namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// An HTML cell of a table line.
	/// </summary>
	public class ListLabelDomTableFieldHtml : ListLabelDomTableFieldBase
	{
		public ListLabelDomTableFieldHtml(ListLabelDomCollectionTableFieldBases fieldCollection) : base("LLX:LlHTMLObject", fieldCollection, fieldCollection.Count) {}

		/// <summary>
		/// Wraps an existing item, so no new field is inserted into the collection.
		/// </summary>
		internal ListLabelDomTableFieldHtml(ListLabelDomItem item) : base("LLX:LlHTMLObject", item) {}
	}
}
