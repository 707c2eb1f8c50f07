namespace evrilix.ListLabel14
{
	/// <summary>
	/// Kind of report project. The base kinds lie in the low four bits (the print code masks them with 0x0f); the flags above them combine with a kind.
	/// </summary>
	[System.Flags]
	public enum LlProject
	{
		Label = 1,
		List = 2,
		Card = 3,
		NoNameInTitle = 16,
		FileAlsoNew = 32
	}
}
