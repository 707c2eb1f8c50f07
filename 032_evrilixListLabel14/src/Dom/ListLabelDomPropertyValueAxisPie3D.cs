namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object the value axis of a 3D pie chart.
	/// </summary>
	public class ListLabelDomPropertyValueAxisPie3D : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyValueAxisPie3D(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
