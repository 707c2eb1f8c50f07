namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A line object of a project.
	/// </summary>
	public class ListLabelDomObjectLine : ListLabelDomObjectBase
	{
		public ListLabelDomObjectLine(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		public ListLabelDomObjectLine(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Line", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item, so no new object is inserted into the collection.
		/// </summary>
		internal ListLabelDomObjectLine(ListLabelDomItem item) : base("Line", item) {}
	}
}
