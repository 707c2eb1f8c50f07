namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A crosstab cell that shows a sum label (a row or column total heading).
	/// </summary>
	public class ListLabelDomCrosstabCellSumLabel : ListLabelDomCrosstabCellBase
	{
		internal ListLabelDomCrosstabCellSumLabel(ListLabelDomItem item) : base(item) {}
	}
}
