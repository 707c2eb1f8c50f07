/*
 * Exposes the DOM object of type "Template". ColorFade, Isotropic and ShowOnPreview map to
 * same-named string settings, and FileInfo wraps the "FileInfo" child. Like the other object
 * classes, it is either inserted into an object collection, at Count when no index is given, or
 * wrapped around an existing item.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomObectTemplate.xml' path='docs/class[@name="ListLabelDom_Template"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectTemplate : ListLabelDomObjectBase
	{
		/// <include file='../../../doc/ListLabelDomObectTemplate.xml' path='docs/class[@name="ListLabelDom_Template"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectTemplate(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomObectTemplate.xml' path='docs/class[@name="ListLabelDom_Template"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectTemplate(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Template", objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item rather than inserting a new template.
		/// </summary>
		internal ListLabelDomObjectTemplate(ListLabelDomItem item) : base("Template", item) {}

	
		/// <include file='../../../doc/ListLabelDomObectTemplate.xml' path='docs/class[@name="ListLabelDom_Template"]/member[@name="ColorFade"]'/>
		public string ColorFade {
			// Maps to "ColorFade" as a string.
			get { return this.GetProperty("ColorFade"); }
			set { this.SetProperty("ColorFade", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObectTemplate.xml' path='docs/class[@name="ListLabelDom_Template"]/member[@name="Isotropic"]'/>
		public string Isotropic {
			// Maps to "Isotropic" as a string.
			get { return this.GetProperty("Isotropic"); }
			set { this.SetProperty("Isotropic", value); }
		}
		
		/// <include file='../../../doc/ListLabelDomObectTemplate.xml' path='docs/class[@name="ListLabelDom_Template"]/member[@name="FileInfo"]'/>
		public ListLabelDomPropertyDrawingFileInfo FileInfo {
			// Builds a new file-info wrapper on every read.
			get { return new ListLabelDomPropertyDrawingFileInfo(this.GetObject("FileInfo")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObectTemplate.xml' path='docs/class[@name="ListLabelDom_Template"]/member[@name="ShowOnPreview"]'/>
		public string ShowOnPreview {
			// Maps to "ShowOnPreview" as a string.
			get { return this.GetProperty("ShowOnPreview"); }
			set { this.SetProperty("ShowOnPreview", value); }
		}
	}
}
