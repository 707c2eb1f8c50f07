/*
 * Exposes the DOM object of type "ReportContainer". Font, filling and default column settings come
 * back as new wrappers on each read. The SubItems collection is built once and kept in a field, so
 * every read after the first returns the same collection instance.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomObjectReportContainer.xml' path='docs/class[@name="ListLabelDom_ReportContainer"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectReportContainer : ListLabelDomObjectBase
	{
		/// <include file='../../../doc/ListLabelDomObjectReportContainer.xml' path='docs/class[@name="ListLabelDom_ReportContainer"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectReportContainer(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomObjectReportContainer.xml' path='docs/class[@name="ListLabelDom_ReportContainer"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectReportContainer(ListLabelDomCollectionObjectBases objectCollection, int index) : base("ReportContainer", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item instead of inserting a new container.
		/// </summary>
		internal ListLabelDomObjectReportContainer(ListLabelDomItem item) : base("ReportContainer", item) {}

	
		/// <include file='../../../doc/ListLabelDomObjectReportContainer.xml' path='docs/class[@name="ListLabelDom_ReportContainer"]/member[@name="DefaultFont"]'/>
		public ListLabelDomPropertyFontExt DefaultFont {
			// Builds a new extended font wrapper over "DefaultFont" on each read.
			get { return new ListLabelDomPropertyFontExt(this.GetObject("DefaultFont")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectReportContainer.xml' path='docs/class[@name="ListLabelDom_ReportContainer"]/member[@name="Filling"]'/>
		public ListLabelDomPropertyFillingExt Filling {
			// The container uses the extended filling wrapper, where input controls use the plain
			// one.
			get { return new ListLabelDomPropertyFillingExt(this.GetObject("Filling")); }
		}
		
		/// <summary>
		/// Stays null until SubItems is first read.
		/// </summary>
		private ListLabelDomCollectionSubItemBases subItemCollection;
		/// <include file='../../../doc/ListLabelDomObjectReportContainer.xml' path='docs/class[@name="ListLabelDom_ReportContainer"]/member[@name="SubItems"]'/>
		public ListLabelDomCollectionSubItemBases SubItems {
			get {
				// Built lazily over the "SubItems" child on the first read only. The field then
				// holds that instance for the lifetime of this wrapper.
				if (this.subItemCollection == null)	this.subItemCollection = new ListLabelDomCollectionSubItemBases(GetObject("SubItems"));
				return this.subItemCollection;
			}
		}
		
		/// <include file='../../../doc/ListLabelDomObjectReportContainer.xml' path='docs/class[@name="ListLabelDom_ReportContainer"]/member[@name="DefaultColumns"]'/>
		public ListLabelDomPropertyDefaultColumns DefaultColumns {
			// Builds a fresh wrapper over "DefaultColumns" on each read.
			get { return new ListLabelDomPropertyDefaultColumns(this.GetObject("DefaultColumns")); }
		}
	}
}
