namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "Layout" of a region.
	/// </summary>
	public class ListLabelDomPropertyLayout : ListLabelDomPropertyLayoutBase
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyLayout(ListLabelDomItem item) : base(item) {}
	}
}
