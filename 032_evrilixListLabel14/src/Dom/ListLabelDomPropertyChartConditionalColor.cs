namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object one entry of a chart's conditional colors.
	/// </summary>
	public class ListLabelDomPropertyChartConditionalColor : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartConditionalColor(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
