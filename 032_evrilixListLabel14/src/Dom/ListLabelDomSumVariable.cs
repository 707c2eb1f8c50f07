using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the SumVariables.Item</span>
	/// </summary>
	public class ListLabelDomSumVariable : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomSumVariable"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		internal ListLabelDomSumVariable(ListLabelDomItem item) : base (item.Parent, item.Handle) { }
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionSumVariables"/> Collection and the index.
		/// </summary>
		/// <param name="sumVariableCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionSumVariables"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		protected void Initialize(ListLabelDomCollectionSumVariables sumVariableCollection, int index)
		{
			// The DOM item is created before this wrapper takes over its handle; until then the
			// object holds handle 0.
			ListLabelDomItem item = sumVariableCollection.NewItem(index, "");

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// Insert must use the same index as NewItem, or wrapper positions drift from the DOM
			// order.
			sumVariableCollection.Insert(index, this);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomSumVariable"/>. Creates a new Item at the end of the <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionSumVariables"/> Collection.
		/// </summary>
		/// <param name="sumVariableCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionSumVariables"/> where this Item should be placed</param>
		public ListLabelDomSumVariable(ListLabelDomCollectionSumVariables sumVariableCollection) : base(sumVariableCollection.DomItem.Parent, 0)
		{
			// Count as index appends the sum variable at the end of the collection.
			Initialize(sumVariableCollection, sumVariableCollection.Count);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomSumVariable"/>. Creates a new Item with the given Index at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionSumVariables"/> Collection.
		/// </summary>
		/// <param name="sumVariableCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionSumVariables"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		public ListLabelDomSumVariable(ListLabelDomCollectionSumVariables sumVariableCollection, int index) : base(sumVariableCollection.DomItem.Parent, 0)
		{
			Initialize(sumVariableCollection, index);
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
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		#endregion

		#region pIsPageSum

		/// <summary>
		/// <span class="keyword">Property for the IsPageSum.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string IsPageSum
		{
			// Kept as raw DOM text rather than a bool, so callers must supply the text form the
			// DOM expects.
			get { return GetProperty("IsPageSum"); }
			set { SetProperty("IsPageSum", value); }
		}

		#endregion

	}
}
