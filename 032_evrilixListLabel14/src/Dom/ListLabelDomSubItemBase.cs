using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// An element of a report container (table, crosstab, chart); created at a position of the container's collection or wrapping an existing one.
	/// </summary>
	public class ListLabelDomSubItemBase : ListLabelDomItem
	{
		protected ListLabelDomSubItemBase(string objectType, ListLabelDomCollectionSubItemBases collection, int index) : base(collection.DomItem.Parent, 0)
		{
			ListLabelDomItem item = collection.NewItem(index, objectType);
			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			InternalObjectType = objectType;
			collection.Insert(index, this);
		}

		internal ListLabelDomSubItemBase(string objectType, ListLabelDomItem item) : base(item.Parent, item.Handle)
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
