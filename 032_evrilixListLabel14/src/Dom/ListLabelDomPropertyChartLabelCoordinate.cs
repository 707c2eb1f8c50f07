namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "CoordinateLabel" of a chart axis.
	/// </summary>
	public class ListLabelDomPropertyChartLabelCoordinate : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartLabelCoordinate(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
