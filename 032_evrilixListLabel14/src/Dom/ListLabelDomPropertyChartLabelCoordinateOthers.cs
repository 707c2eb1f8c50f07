namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "CoordinateLabelOthers" of a pie chart axis.
	/// </summary>
	public class ListLabelDomPropertyChartLabelCoordinateOthers : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartLabelCoordinateOthers(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
