namespace evrilix.ListLabel14
{
	/// <summary>
	/// Task the engine reports progress for. The engine passes the value through; the wrapper names no member.
	/// </summary>
	public enum LlMeterJob
	{

	}
}
