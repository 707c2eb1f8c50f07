namespace evrilix.ListLabel14
{
	/// <summary>
	/// Which chart objects LlPrintGetChartObjectCount counts. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlGetChartObjectCount
	{

	}
}
