using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the UserVariables.Item</span>
	/// </summary>
	public class ListLabelDomUserVariable : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomUserVariable"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		internal ListLabelDomUserVariable(ListLabelDomItem item) : base (item.Parent, item.Handle) { }
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionUserVariables"/> Collection and the index.
		/// </summary>
		/// <param name="userVariableCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionUserVariables"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		protected void Initialize(ListLabelDomCollectionUserVariables userVariableCollection, int index)
		{
			// The new DOM item gets an empty name; set Name afterwards to identify the variable.
			ListLabelDomItem item = userVariableCollection.NewItem(index, "");

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// Inserting at the same index as NewItem keeps the managed and DOM order identical.
			userVariableCollection.Insert(index, this);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomUserVariable"/>. Creates a new Item at the end of the <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionUserVariables"/> Collection.
		/// </summary>
		/// <param name="userVariableCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionUserVariables"/> where this Item should be placed</param>
		public ListLabelDomUserVariable(ListLabelDomCollectionUserVariables userVariableCollection) : base(userVariableCollection.DomItem.Parent, 0)
		{
			// Passing Count adds the variable after all existing ones.
			Initialize(userVariableCollection, userVariableCollection.Count);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomUserVariable"/>. Creates a new Item with the given Index at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionUserVariables"/> Collection.
		/// </summary>
		/// <param name="userVariableCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionUserVariables"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		public ListLabelDomUserVariable(ListLabelDomCollectionUserVariables userVariableCollection, int index) : base(userVariableCollection.DomItem.Parent, 0)
		{
			Initialize(userVariableCollection, index);
		}

		#region pContents

		/// <summary>
		/// <span class="keyword">Property for the Contents.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Contents
		{
			get { return GetProperty("Contents"); }
			set { SetProperty("Contents", value); }
		}

		#endregion

		#region pName

		/// <summary>
		/// <span class="keyword">Property for the Name.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Name
		{
			// Name is passed through unchecked, so duplicate or empty names are left for the DOM
			// to handle.
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		#endregion

	}
}
