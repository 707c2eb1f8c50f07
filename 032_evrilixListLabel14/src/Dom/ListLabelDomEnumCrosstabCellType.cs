/*
 * Crosstab cell kinds: Unknown is 0, GroupLabel 1, SumLabel 2, None 3.
 */
using evrilix.ListLabel14;
using evrilix.ListLabel14.Dom;

namespace evrilix.ListLabel14.Dom
{
	internal enum ListLabelDomEnumCrosstabCellType
	{
		Unknown = 0,
		GroupLabel,
		SumLabel,
		None
	}
}
