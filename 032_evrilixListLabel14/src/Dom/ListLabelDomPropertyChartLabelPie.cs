namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "CoordinateLabelPie" of a pie chart axis.
	/// </summary>
	public class ListLabelDomPropertyChartLabelPie : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartLabelPie(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
