namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A crosstab cell that shows a group label (a row or column heading).
	/// </summary>
	public class ListLabelDomCrosstabCellGroupLabel : ListLabelDomCrosstabCellBase
	{
		internal ListLabelDomCrosstabCellGroupLabel(ListLabelDomItem item) : base(item) {}
	}
}
