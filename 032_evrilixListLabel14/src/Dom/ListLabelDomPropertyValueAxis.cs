namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object one value axis of a chart engine.
	/// </summary>
	public class ListLabelDomPropertyValueAxis : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyValueAxis(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
