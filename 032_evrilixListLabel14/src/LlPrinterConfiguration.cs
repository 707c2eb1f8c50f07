namespace evrilix.ListLabel14
{
	/// <summary>
	/// Direction of copying the printer configuration. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlPrinterConfiguration
	{

	}
}
