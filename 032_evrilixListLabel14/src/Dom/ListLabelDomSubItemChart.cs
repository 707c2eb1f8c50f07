namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A chart inside a report container.
	/// </summary>
	public class ListLabelDomSubItemChart : ListLabelDomSubItemBase
	{
		public ListLabelDomSubItemChart(LlChartType chartType, ListLabelDomCollectionSubItemBases itemCollection) : base("Chart", itemCollection, itemCollection.Count)
		{
			ListLabelDomHelper.AdjustChartDefinitionSettings(chartType, this.Definition);
		}

		/// <summary>
		/// Wraps an existing item, so no new sub-item is inserted into the collection.
		/// </summary>
		internal ListLabelDomSubItemChart(ListLabelDomItem item) : base("Chart", item) {}

		public ListLabelDomPropertyChartDefinition Definition {
			get { return new ListLabelDomPropertyChartDefinition(this.GetObject("Definition")); }
		}
	}
}
