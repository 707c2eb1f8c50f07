namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object the value axis of a flat pie chart.
	/// </summary>
	public class ListLabelDomPropertyValueAxisPie2D : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyValueAxisPie2D(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
