namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "Gradient" of a chart engine.
	/// </summary>
	public class ListLabelDomPropertyGradient : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyGradient(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
