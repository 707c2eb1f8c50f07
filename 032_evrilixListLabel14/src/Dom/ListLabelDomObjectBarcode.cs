namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A barcode object of a project.
	/// </summary>
	public class ListLabelDomObjectBarcode : ListLabelDomObjectBase
	{
		public ListLabelDomObjectBarcode(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		public ListLabelDomObjectBarcode(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Barcode", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item, so no new object is inserted into the collection.
		/// </summary>
		internal ListLabelDomObjectBarcode(ListLabelDomItem item) : base("Barcode", item) {}

		public ListLabelDomPropertyFrame Frame {
			get { return new ListLabelDomPropertyFrame(this.GetObject("Frame")); }
		}
	}
}
