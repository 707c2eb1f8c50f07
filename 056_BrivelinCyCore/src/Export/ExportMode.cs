namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// How a report is put out: printed, or opened in the report designer.
	/// </summary>
	public enum ExportMode
	{
		Printer,
		Designer,
		// named by the surface editor
		QuickView,
		// named by the roof lists of 036 (RoofEdgeListExport, RoofSurfaceListExport, WoodenPartListExport)
		FITTED,
		ITEM_LIST,
		// the quantity survey's writers ask for their file under OneToOne (072 QuantitySurveyReportWriter*.cs)
		OneToOne,
		// the solar parts list writer asks for its file under ExportReport (028 PartsListWriter.cs); the plug-in's
		// export task is handed WriteAll (028 SolarPlants.cs)
		ExportReport,
		WriteAll,
		// 056 ReportWriter.cs: Write() hands Printer to Write(ExportMode); it is the only call of the writers that
		// ask for their file under these names (021 Quantities.cs, 029 RoofConstruction.cs, 077 ItemList2D.cs)
		Export = Printer,
		File = Printer,
		Silent = Printer,
		// 072 QuantitySurvey.cs and DetailsForm.cs hand these to the writers whose only file check names OneToOne
		Printformat = OneToOne,
		ShowDialog = OneToOne,
	}
}
