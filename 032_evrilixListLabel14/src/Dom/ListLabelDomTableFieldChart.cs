namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A chart cell of a table line.
	/// </summary>
	public class ListLabelDomTableFieldChart : ListLabelDomTableFieldBase
	{
		public ListLabelDomTableFieldChart(LlChartType chartType, ListLabelDomCollectionTableFieldBases fieldCollection) : base("Chart", fieldCollection, fieldCollection.Count)
		{
			ListLabelDomHelper.AdjustChartDefinitionSettings(chartType, this.Definition);
		}

		/// <summary>
		/// Wraps an existing item, so no new field is inserted into the collection.
		/// </summary>
		internal ListLabelDomTableFieldChart(ListLabelDomItem item) : base("Chart", item) {}

		public ListLabelDomPropertyChartDefinition Definition {
			get { return new ListLabelDomPropertyChartDefinition(this.GetObject("Definition")); }
		}
	}
}
