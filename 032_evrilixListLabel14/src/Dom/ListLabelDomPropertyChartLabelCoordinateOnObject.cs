namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "CoordinateLabelOnObject" of a chart engine.
	/// </summary>
	public class ListLabelDomPropertyChartLabelCoordinateOnObject : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartLabelCoordinateOnObject(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
