using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A cell (field) of a table line; created at a position of the line's field collection or wrapping an existing one.
	/// </summary>
	public class ListLabelDomTableFieldBase : ListLabelDomItem
	{
		protected ListLabelDomTableFieldBase(string objectType, ListLabelDomCollectionTableFieldBases collection, int index) : base(collection.DomItem.Parent, 0)
		{
			ListLabelDomItem item = collection.NewItem(index, objectType);
			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			InternalObjectType = objectType;
			collection.Insert(index, this);
		}

		internal ListLabelDomTableFieldBase(string objectType, ListLabelDomItem item) : base(item.Parent, item.Handle)
		{
			InternalObjectType = objectType;
		}

		public string ObjectType
		{
			get { return GetProperty("ObjectType"); }
		}

		public string ObjectTypeLLX
		{
			get { return GetProperty("ObjectTypeLLX"); }
		}

		public string Name
		{
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}
	}
}
