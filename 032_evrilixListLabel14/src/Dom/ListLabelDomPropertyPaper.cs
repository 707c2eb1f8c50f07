namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "Paper" of a region.
	/// </summary>
	public class ListLabelDomPropertyPaper : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyPaper(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
