/*
 * Exposes the DOM object of type "RTFText". Its string properties map to settings of the same
 * name, and Frame and Source wrap child objects. SourceLinkTo and SourceUnlink write the
 * "SourceLinkID" setting through a private write-only property. SourceLinkTo stores another RTF
 * object's Id there, and SourceUnlink clears it by writing 0.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectRtf : ListLabelDomObjectBase
	{
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectRtf(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectRtf(ListLabelDomCollectionObjectBases objectCollection, int index) : base("RTFText", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item rather than creating a new RTF object.
		/// </summary>
		internal ListLabelDomObjectRtf(ListLabelDomItem item) : base("RTFText", item) {}

	
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="AllowPageBreak"]'/>
		public string AllowPageBreak {
			// Maps to "AllowPageBreak" as text.
			get { return this.GetProperty("AllowPageBreak"); }
			set { this.SetProperty("AllowPageBreak", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="Direction"]'/>
		public string Direction {
			// Maps to "Direction" as text.
			get { return this.GetProperty("Direction"); }
			set { this.SetProperty("Direction", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="ExportAsPicture"]'/>
		public string ExportAsPicture {
			// Uses the same "ExportAsPicture" key as the chart and HTML objects.
			get { return this.GetProperty("ExportAsPicture"); }
			set { this.SetProperty("ExportAsPicture", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="Frame"]'/>
		public ListLabelDomPropertyFrame Frame {
			// Builds a fresh frame wrapper on each read.
			get { return new ListLabelDomPropertyFrame(this.GetObject("Frame")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="Source"]'/>
		public ListLabelDomPropertyRtfSource Source {
			// Builds a new wrapper over the "Source" child on every read.
			get { return new ListLabelDomPropertyRtfSource(this.GetObject("Source")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="SourceLinkTo"]'/>
		public void SourceLinkTo(ListLabelDomObjectRtf parentObject)    {
			// Only another RTF object can be passed, and only its Id is stored. If that object's
			// Id is 42, the setting becomes "42".
			this.SourceLinkId = parentObject.Id;
		}
		
		/// <include file='../../../doc/ListLabelDomObjectRtf.xml' path='docs/class[@name="ListLabelDom_RTFText"]/member[@name="SourceUnlink"]'/>
		public void SourceUnlink()    {
			// Writing 0 is how the link is cleared, so "SourceLinkID" becomes "0".
			this.SourceLinkId = 0;
		}
		
		/// <summary>
		/// Has a setter only, so the current link cannot be read back through this class. The key
		/// is spelled "SourceLinkID".
		/// </summary>
		private int SourceLinkId {
			// The int is stored as text through ToString().
			set { this.SetProperty("SourceLinkID", value.ToString()); }
		}		
	}
}
