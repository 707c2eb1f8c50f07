namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A designer object cell of a table line.
	/// </summary>
	public class ListLabelDomTableFieldDesignerObject : ListLabelDomTableFieldBase
	{
		public ListLabelDomTableFieldDesignerObject(string objectName, ListLabelDomCollectionTableFieldBases fieldCollection) : base("LLX:" + objectName, fieldCollection, fieldCollection.Count) {}
	}
}
