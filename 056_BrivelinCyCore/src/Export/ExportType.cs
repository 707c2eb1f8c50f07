namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// The report engine a report is made with: List and Label, or HTML.
	/// </summary>
	public enum ExportType
	{
		LL,
		HTML,
	}
}
