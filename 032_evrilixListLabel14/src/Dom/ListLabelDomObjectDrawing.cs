namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A drawing (picture) object of a project.
	/// </summary>
	public class ListLabelDomObjectDrawing : ListLabelDomObjectBase
	{
		public ListLabelDomObjectDrawing(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		public ListLabelDomObjectDrawing(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Drawing", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item, so no new object is inserted into the collection.
		/// </summary>
		internal ListLabelDomObjectDrawing(ListLabelDomItem item) : base("Drawing", item) {}

		public ListLabelDomPropertyFrame Frame {
			get { return new ListLabelDomPropertyFrame(this.GetObject("Frame")); }
		}
	}
}
