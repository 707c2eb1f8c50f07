namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Chart kinds told apart by ListLabelDomHelper.SafeChartTypeCast from chart type, data mode and flat flag.
	/// </summary>
	public enum LlChartType
	{
		Pie2D,
		Pie3D,
		Bar2D,
		Bar3D,
		Bar3DMultiRow,
		Bar2DClustered,
		Bar3DClustered,
		Bar2DStacked,
		Bar3DStacked,
		Bar2DStackedRelative,
		Bar3DStackedRelative,
		LineSimple,
		LineMultiRow,
		LineStacked,
		LineStackedRelative
	}
}
