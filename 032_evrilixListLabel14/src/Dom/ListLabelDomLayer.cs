using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the Layers.Item</span>
	/// </summary>
	public class ListLabelDomLayer : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomLayer"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		internal ListLabelDomLayer(ListLabelDomItem item) : base (item.Parent, item.Handle) { }
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionLayers"/> Collection and the index.
		/// </summary>
		/// <param name="layerCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionLayers"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		protected void Initialize(ListLabelDomCollectionLayers layerCollection, int index)
		{
			// The DOM layer is created with an empty name; the wrapper then adopts its handle and
			// parent.
			ListLabelDomItem item = layerCollection.NewItem(index, "");

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// Insert uses the same index so managed and DOM lists match.
			layerCollection.Insert(index, this);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomLayer"/>. Creates a new Item at the end of the <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionLayers"/> Collection.
		/// </summary>
		/// <param name="layerCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionLayers"/> where this Item should be placed</param>
		public ListLabelDomLayer(ListLabelDomCollectionLayers layerCollection) : base(layerCollection.DomItem.Parent, 0)
		{
			// Count as index appends the layer at the end.
			Initialize(layerCollection, layerCollection.Count);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomLayer"/>. Creates a new Item with the given Index at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionLayers"/> Collection.
		/// </summary>
		/// <param name="layerCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionLayers"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		public ListLabelDomLayer(ListLabelDomCollectionLayers layerCollection, int index) : base(layerCollection.DomItem.Parent, 0)
		{
			Initialize(layerCollection, index);
		}

		#region pCondition

		/// <summary>
		/// <span class="keyword">Property for the Condition.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Condition
		{
			get { return GetProperty("Condition"); }
			set { SetProperty("Condition", value); }
		}

		#endregion

		#region pColor

		/// <summary>
		/// <span class="keyword">Property for the Color.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}

		#endregion

		#region pFromTemplate

		/// <summary>
		/// <span class="keyword">Property for the FromTemplate.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string FromTemplate
		{
			// Read only; it reports whether the layer came from a template and cannot be set here.
			get { return GetProperty("FromTemplate"); }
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

		#region pVisible

		/// <summary>
		/// <span class="keyword">Property for the Visible.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Visible
		{
			get { return GetProperty("Visible"); }
			set { SetProperty("Visible", value); }
		}

		#endregion

		#region pLayerId

		/// <summary>
		/// <span class="keyword">Property for the LayerID.Property into the List &amp; Label DOM. (Read only)</span>
		/// </summary>
		public string LayerId
		{
			// The ID is assigned by the DOM, so no setter is offered.
			get { return GetProperty("LayerID"); }
		}

		#endregion

	}
}
