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
		None,
		/// <summary>
		/// No master table: every table of the bound source is a list of its own, its rows passed
		/// as fields (a generic list bound without a data member).
		/// </summary>
		MultipleLists
	}
}
