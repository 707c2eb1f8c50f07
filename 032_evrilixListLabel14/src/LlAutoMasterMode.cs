namespace evrilix.ListLabel14
{
	/// <summary>
	/// How the master table of a bound data source is passed to the project.
	/// </summary>
	public enum LlAutoMasterMode
	{
		AsVariables,
		ParentRecordset,
		AsFields,
		None
	}
}
