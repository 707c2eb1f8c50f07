/*
 * Exposes a chart object of the DOM under the type name "Chart". It is either inserted into an
 * object collection at an index (Count, meaning the end, when none is given) or wrapped around an
 * existing item. Its Definition and Frame properties return wrappers over child objects. One
 * constructor also presets the chart definition for a chosen chart type.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectChart : ListLabelDomObjectBase
	{
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectChart(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectChart(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Chart", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing chart item and creates nothing new.
		/// </summary>
		internal ListLabelDomObjectChart(ListLabelDomItem item) : base("Chart", item) {}


		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="cctor(LlChartType, ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectChart(LlChartType chartType, ListLabelDomCollectionObjectBases itemCollection, int index) : base("Chart", itemCollection, index) {
			// Runs only after the base constructor has created the object, so Definition resolves
			// to this new chart's child. The helper then adjusts that definition for the requested
			// chart type.
			ListLabelDomHelper.AdjustChartDefinitionSettings(chartType, this.Definition);
		}


		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="Definition"]'/>
		public ListLabelDomPropertyChartDefinition Definition {
			// Builds a new wrapper over the child named "Definition" on every read, so two reads
			// give two distinct wrapper instances.
			get { return new ListLabelDomPropertyChartDefinition(this.GetObject("Definition")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="Frame"]'/>
		public ListLabelDomPropertyFrame Frame {
			get { return new ListLabelDomPropertyFrame(this.GetObject("Frame")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectChart.xml' path='docs/class[@name="ListLabelDom_Chart"]/member[@name="ExportAsPicture"]'/>
		public string ExportAsPicture {
			// The string is passed through unchanged under the key "ExportAsPicture". No
			// conversion or validation happens here.
			get { return this.GetProperty("ExportAsPicture"); }
			set { this.SetProperty("ExportAsPicture", value); }
		}	
	}
}
