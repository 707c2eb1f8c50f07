namespace evrilix.ListLabel14
{
	/// <summary>
	/// Error codes the wrapper raises itself through LLException.CheckReturn, next to the codes
	/// the engine returns.
	/// </summary>
	public enum LlError
	{
		ADVDATA_MODE_REAL_FORBIDDEN = -48
	}
}
