namespace evrilix.ListLabel14
{
	/// <summary>
	/// State of a designer action's menu item; the value is returned to the designer as it is.
	/// </summary>
	public enum LlActionState
	{
		Enabled,
		Disabled
	}
}
