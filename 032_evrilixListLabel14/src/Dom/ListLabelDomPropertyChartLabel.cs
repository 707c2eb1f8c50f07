namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "Label" of a chart axis.
	/// </summary>
	public class ListLabelDomPropertyChartLabel : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartLabel(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
