namespace evrilix.ListLabel14
{
	/// <summary>
	/// Which objects a chart row declaration applies to.
	/// </summary>
	public enum LlDeclareChartRow
	{
		ForObjects
	}
}
