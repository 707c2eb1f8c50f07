using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// Base of the drawing objects of a project (text, line, rectangle, table container...).
	/// A new object is created in the native project at the given position of its collection and
	/// put at the same position of the managed list; a wrapping constructor only adopts an
	/// existing native object.
	/// </summary>
	public class ListLabelDomObjectBase : ListLabelDomItem
	{
		protected ListLabelDomObjectBase(string objectType, ListLabelDomCollectionObjectBases objectCollection, int index) : base(objectCollection.DomItem.Parent, 0)
		{
			ListLabelDomItem item = objectCollection.NewItem(index, objectType);
			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			InternalObjectType = objectType;
			objectCollection.Insert(index, this);
		}

		internal ListLabelDomObjectBase(string objectType, ListLabelDomItem item) : base(item.Parent, item.Handle)
		{
			InternalObjectType = objectType;
		}

		/// <summary>
		/// Object type as the engine reports it ("Text", "Line", "LLX"...).
		/// </summary>
		public string ObjectType
		{
			get { return GetProperty("ObjectType"); }
		}

		/// <summary>
		/// Extension type of an "LLX" object ("LlHTMLObject"...).
		/// </summary>
		public string ObjectTypeLLX
		{
			get { return GetProperty("ObjectTypeLLX"); }
		}

		public string Name
		{
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		/// <summary>
		/// Id of the object inside its project; links refer to it.
		/// </summary>
		public int Id
		{
			get { return int.Parse(GetProperty("ID")); }
		}

		/// <summary>
		/// Id of the object this one is linked to; 0 means no link.
		/// </summary>
		public int LinkId
		{
			get { return PropertyExists("LinkID") ? int.Parse(GetProperty("LinkID")) : 0; }
			set { SetProperty("LinkID", value.ToString()); }
		}

		public int LinkMode
		{
			get { return PropertyExists("LinkMode") ? int.Parse(GetProperty("LinkMode")) : 0; }
			set { SetProperty("LinkMode", value.ToString()); }
		}
	}
}
