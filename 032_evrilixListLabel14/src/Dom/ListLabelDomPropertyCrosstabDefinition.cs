namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Wrapper of the DOM sub-object "Definition" of a crosstab.
	/// </summary>
	public class ListLabelDomPropertyCrosstabDefinition : ListLabelDomItem
	{
		/// <summary>
		/// Shares the parent and handle of the given item.
		/// </summary>
		internal ListLabelDomPropertyCrosstabDefinition(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
