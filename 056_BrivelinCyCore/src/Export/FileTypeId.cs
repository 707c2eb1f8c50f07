namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// Extensions of the HTML export type, with the leading dot like every file type extension.
	/// ".htm" is matched to ExportType.HTML by name in ReportData.ExportFile.
	/// </summary>
	public static class FileTypeId
	{
		public const string HTML = ".html";
		public const string HTM = ".htm";
	}
}
