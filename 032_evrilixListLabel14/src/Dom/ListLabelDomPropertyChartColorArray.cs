namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "Colors" of a chart definition.
	/// </summary>
	public class ListLabelDomPropertyChartColorArray : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartColorArray(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
