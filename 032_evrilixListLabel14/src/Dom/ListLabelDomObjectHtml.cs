/*
 * Exposes the DOM object whose type name is "LLX:LlHTMLObject". Constructors either create one in
 * an object collection, appended at Count when no index is given, or wrap an existing item. Each
 * string property reads and writes the setting of the same name as plain text. Frame builds a
 * fresh wrapper over the "Frame" child on every read.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectHtml : ListLabelDomObjectBase
	{
		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectHtml(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectHtml(ListLabelDomCollectionObjectBases objectCollection, int index) : base("LLX:LlHTMLObject", objectCollection, index) {}

		/// <summary>
		/// Binds to an existing item under the same type name instead of creating a new object.
		/// </summary>
		internal ListLabelDomObjectHtml(ListLabelDomItem item) : base("LLX:LlHTMLObject", item) {}

	
		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="ExportAsPicture"]'/>
		public string ExportAsPicture {
			// Values stay strings end to end. A caller sets a flag as text, for example "True",
			// and no parsing happens in this class.
			get { return this.GetProperty("ExportAsPicture"); }
			set { this.SetProperty("ExportAsPicture", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="Frame"]'/>
		public ListLabelDomPropertyFrame Frame {
			// Each read returns a new wrapper, so a caller holding one does not see it replaced.
			// Both wrappers refer to the child named "Frame".
			get { return new ListLabelDomPropertyFrame(this.GetObject("Frame")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="Contents"]'/>
		public string Contents {
			// Reads and writes the "Contents" setting verbatim. Whatever string is stored is
			// exactly what a later read returns from the underlying object.
			get { return this.GetProperty("Contents"); }
			set { this.SetProperty("Contents", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="ProxyServer"]'/>
		public string ProxyServer {
			// Maps to the "ProxyServer" setting with no format check in this class.
			get { return this.GetProperty("ProxyServer"); }
			set { this.SetProperty("ProxyServer", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="ContentType"]'/>
		public string ContentType {
			// Maps one to one to the "ContentType" setting.
			get { return this.GetProperty("ContentType"); }
			set { this.SetProperty("ContentType", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectHtml.xml' path='docs/class[@name="ListLabelDom_LlHTMLObject"]/member[@name="FitToObject"]'/>
		public string FitToObject {
			// Maps to "FitToObject" and is stored as a string like every other setting here.
			get { return this.GetProperty("FitToObject"); }
			set { this.SetProperty("FitToObject", value); }
		}
	}
}
