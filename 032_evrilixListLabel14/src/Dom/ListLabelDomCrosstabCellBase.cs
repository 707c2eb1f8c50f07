using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A cell of a crosstab; the crosstab creates its cells itself, so a cell only wraps an
	/// existing item.
	/// </summary>
	public class ListLabelDomCrosstabCellBase : ListLabelDomItem
	{
		internal ListLabelDomCrosstabCellBase(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
	}
}
