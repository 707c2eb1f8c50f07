namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "SecondaryValueAxis" of a chart engine.
	/// </summary>
	public class ListLabelDomPropertyChartSecondaryValueAxis : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyChartSecondaryValueAxis(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
