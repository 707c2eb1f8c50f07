namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represent the dom property for ruler guides
	/// </summary>
	public class ListLabelDomPropertyRulerGuides : ListLabelDomItem
	{
		/// <summary>
		/// Each access builds a new collection wrapper over the Horizontal or Vertical sub object.
		/// </summary>
		internal ListLabelDomPropertyRulerGuides(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		/// <summary>
		/// Returns the object which represents the horizintal guides
		/// </summary>
		public ListLabelDomCollectionRulerGuides Horizontal { get { return new ListLabelDomCollectionRulerGuides(this.GetObject("Horizontal")); } }
		/// <summary>
		/// Returns the object which represents the vertical guides
		/// </summary>
		public ListLabelDomCollectionRulerGuides Vertical { get { return new ListLabelDomCollectionRulerGuides(this.GetObject("Vertical")); } }
	}
}
