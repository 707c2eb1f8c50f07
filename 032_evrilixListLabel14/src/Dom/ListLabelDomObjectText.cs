namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A text object of a project; its paragraphs hold the contents.
	/// </summary>
	public class ListLabelDomObjectText : ListLabelDomObjectBase
	{
		public ListLabelDomObjectText(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		public ListLabelDomObjectText(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Text", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item, so no new object is inserted into the collection.
		/// </summary>
		internal ListLabelDomObjectText(ListLabelDomItem item) : base("Text", item) {}

		public ListLabelDomPropertyFrame Frame {
			get { return new ListLabelDomPropertyFrame(this.GetObject("Frame")); }
		}

		public ListLabelDomCollectionParagraphs Paragraphs {
			get { return new ListLabelDomCollectionParagraphs(this.GetObject("Paragraphs")); }
		}
	}
}
