using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the RulerGuide.Item</span>
	/// </summary>
	public class ListLabelDomRulerGuide : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomRulerGuide"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		internal ListLabelDomRulerGuide(ListLabelDomItem item) : base (item.Parent, item.Handle) { }
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRulerGuides"/> Collection and the index.
		/// </summary>
		/// <param name="rulerGuideCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRulerGuides"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		protected void Initialize(ListLabelDomCollectionRulerGuides rulerGuideCollection, int index)
		{
			// Creates the DOM entry first; its handle and parent replace the placeholder handle 0
			// passed to the base constructor.
			ListLabelDomItem item = rulerGuideCollection.NewItem(index, "");

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// The wrapper is added to the managed collection at the same index as the DOM item so
			// both lists stay aligned.
			rulerGuideCollection.Insert(index, this);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomRulerGuide"/>. Creates a new Item at the end of the <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRulerGuides"/> Collection.
		/// </summary>
		/// <param name="rulerGuideCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRulerGuides"/> where this Item should be placed</param>
		public ListLabelDomRulerGuide(ListLabelDomCollectionRulerGuides rulerGuideCollection) : base(rulerGuideCollection.DomItem.Parent, 0)
		{
			// Using Count as the index appends the new guide at the end.
			Initialize(rulerGuideCollection, rulerGuideCollection.Count);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomRulerGuide"/>. Creates a new Item with the given Index at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRulerGuides"/> Collection.
		/// </summary>
		/// <param name="rulerGuideCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionRulerGuides"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		public ListLabelDomRulerGuide(ListLabelDomCollectionRulerGuides rulerGuideCollection, int index) : base(rulerGuideCollection.DomItem.Parent, 0)
		{
			Initialize(rulerGuideCollection, index);
		}

		#region pCatchRangePixels

		/// <summary>
		/// <span class="keyword">Property for the CatchRangePixels.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public int CatchRangePixels
		{
			// Convert.ToInt32 throws if the DOM returns text that is not a whole number.
			get { return System.Convert.ToInt32(GetProperty("CatchRangePixels")); }
			set { SetProperty("CatchRangePixels", value.ToString()); }
		}

		#endregion

		#region pLocked

		/// <summary>
		/// <span class="keyword">Property for the Locked.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public bool Locked
		{
			// Only the exact text "True" counts as locked; any other value, including "true",
			// reads as false.
			get { return GetProperty("Locked") == "True"; }
			set { SetProperty("Locked", value ? "True" : "False"); }
		}

		#endregion

		#region pPosition

		/// <summary>
		/// <span class="keyword">Property for the Position.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public int Position
		{
			get { return System.Convert.ToInt32(GetProperty("Position")); }
			set { SetProperty("Position", value.ToString()); }
		}

		#endregion

	}
}
