namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// An ellipse object of a project.
	/// </summary>
	public class ListLabelDomObjectEllipse : ListLabelDomObjectBase
	{
		public ListLabelDomObjectEllipse(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		public ListLabelDomObjectEllipse(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Ellipse", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item, so no new object is inserted into the collection.
		/// </summary>
		internal ListLabelDomObjectEllipse(ListLabelDomItem item) : base("Ellipse", item) {}
	}
}
