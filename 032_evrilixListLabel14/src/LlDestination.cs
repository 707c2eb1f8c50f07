namespace evrilix.ListLabel14
{
	/// <summary>
	/// Destination the user picked in the print options dialog.
	/// </summary>
	public enum LlDestination
	{
		Preview
	}
}
