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
	}
}
