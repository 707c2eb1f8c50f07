namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A rectangle object of a project.
	/// </summary>
	public class ListLabelDomObjectRectangle : ListLabelDomObjectBase
	{
		public ListLabelDomObjectRectangle(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		public ListLabelDomObjectRectangle(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Rectangle", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item, so no new object is inserted into the collection.
		/// </summary>
		internal ListLabelDomObjectRectangle(ListLabelDomItem item) : base("Rectangle", item) {}
	}
}
