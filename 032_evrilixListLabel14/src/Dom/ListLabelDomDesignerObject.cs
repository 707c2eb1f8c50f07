/*
 * Represents a designer extension object in the DOM. It prefixes the caller's object name with
 * "LLX:" before handing it to the base class, so "MyObj" becomes the type "LLX:MyObj". An instance
 * is either created at a position in an object collection or bound to an item that already exists.
 */
namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomDesignerObject.xml' path='docs/class[@name="ListLabelDom_DesignerObject"]/member[@name="cctor"]'/>
	public class ListLabelDomDesignerObject : ListLabelDomObjectBase
	{
		/// <summary>
		/// Takes the same arguments as the public two-argument constructor in swapped order. It
		/// uses objectCollection.Count as the index, so with 3 objects already present the new one
		/// goes at index 3, the end.
		/// </summary>
		internal ListLabelDomDesignerObject(ListLabelDomCollectionObjectBases objectCollection, string objectName) : this(objectName, objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomDesignerObject.xml' path='docs/class[@name="ListLabelDom_DesignerObject"]/member[@name="cctor(string, ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomDesignerObject(string objectName, ListLabelDomCollectionObjectBases objectCollection) : this(objectName, objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomDesignerObject.xml' path='docs/class[@name="ListLabelDom_DesignerObject"]/member[@name="cctor(string, ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomDesignerObject(string objectName, ListLabelDomCollectionObjectBases objectCollection, int index) : base("LLX:" + objectName, objectCollection, index) {}

		/// <summary>
		/// Wraps an existing item rather than inserting a new one, but still applies the "LLX:"
		/// prefix to the name.
		/// </summary>
		internal ListLabelDomDesignerObject(string objectName, ListLabelDomItem item) : base("LLX:" + objectName, item) {}
	}
}
