using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the Templates.Item</span>
	/// </summary>
	public class ListLabelDomTemplate : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomTemplate"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		internal ListLabelDomTemplate(ListLabelDomItem item) : base (item.Parent, item.Handle) { }
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionTemplates"/> Collection and the index.
		/// </summary>
		/// <param name="templateCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionTemplates"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		protected void Initialize(ListLabelDomCollectionTemplates templateCollection, int index)
		{
			// Creates the DOM template first; the wrapper takes its handle in place of 0.
			ListLabelDomItem item = templateCollection.NewItem(index, "");

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// Same index as NewItem so both lists stay in step.
			templateCollection.Insert(index, this);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomTemplate"/>. Creates a new Item at the end of the <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionTemplates"/> Collection.
		/// </summary>
		/// <param name="templateCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionTemplates"/> where this Item should be placed</param>
		public ListLabelDomTemplate(ListLabelDomCollectionTemplates templateCollection) : base(templateCollection.DomItem.Parent, 0)
		{
			// Appends by using Count as the index.
			Initialize(templateCollection, templateCollection.Count);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomTemplate"/>. Creates a new Item with the given Index at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionTemplates"/> Collection.
		/// </summary>
		/// <param name="templateCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionTemplates"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		public ListLabelDomTemplate(ListLabelDomCollectionTemplates templateCollection, int index) : base(templateCollection.DomItem.Parent, 0)
		{
			Initialize(templateCollection, index);
		}

		#region pFileName

		/// <summary>
		/// <span class="keyword">Property for the FileName.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string FileName
		{
			// Stored as given; the path is not checked here.
			get { return GetProperty("FileName"); }
			set { SetProperty("FileName", value); }
		}

		#endregion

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

	}
}
