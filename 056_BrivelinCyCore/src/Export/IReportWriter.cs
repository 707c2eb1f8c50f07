namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// A writer of reports: it puts out its report data on the printer or to a file, or opens the
	/// report designer on the data's template.
	/// </summary>
	public interface IReportWriter
	{
		ReportData Props { get; set; }

		ExportError Write(ExportMode exportMode);

		ExportError StartDesigner();
	}
}
