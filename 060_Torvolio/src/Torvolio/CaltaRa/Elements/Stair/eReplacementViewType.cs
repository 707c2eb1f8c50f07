namespace Torvolio.CaltaRa.Elements.Stair
{
	/// <summary>
	/// Values are implicit 0..3; persisted or compared numbers shift if members are reordered.
	/// </summary>
	public enum eReplacementViewType
	{
		viewDefault,
		viewHalfHalf,
		viewOnlyHalf,
		viewWithPartingLines,
		// named by the ACP loader
		Bumber,
		NoVisualReplacement,
		Symbol,
		SymbolAndBumper,
	}
}
