using System;
namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// <span class="keyword">Wrapper class for the Paragraphs.Item</span>
	/// </summary>
	public class ListLabelDomParagraph : ListLabelDomItem
	{
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomParagraph"/>. This can be used to wrap an already existing ListLabelDomItem.
		/// </summary>
		/// <param name="item">Item to be wrapped</param>
		internal ListLabelDomParagraph(ListLabelDomItem item) : base (item.Parent, item.Handle) { }
		
		/// <summary>
		/// Initialize this Item with the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionParagraphs"/> Collection and the index.
		/// </summary>
		/// <param name="paragraphCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionParagraphs"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		protected void Initialize(ListLabelDomCollectionParagraphs paragraphCollection, int index)
		{
			// Creates the DOM paragraph at the index; the wrapper then adopts its handle instead
			// of the 0 from the base call.
			ListLabelDomItem item = paragraphCollection.NewItem(index, "");

			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			// Keeps the managed wrapper list in the same order as the DOM list.
			paragraphCollection.Insert(index, this);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomParagraph"/>. Creates a new Item at the end of the <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionParagraphs"/> Collection.
		/// </summary>
		/// <param name="paragraphCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionParagraphs"/> where this Item should be placed</param>
		public ListLabelDomParagraph(ListLabelDomCollectionParagraphs paragraphCollection) : base(paragraphCollection.DomItem.Parent, 0)
		{
			// Appends because Count is one past the last valid index.
			Initialize(paragraphCollection, paragraphCollection.Count);
		}
		
		/// <summary>
		/// Initializes a new instance of the class <see cref="ListLabelDomParagraph"/>. Creates a new Item with the given Index at the specified <see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionParagraphs"/> Collection.
		/// </summary>
		/// <param name="paragraphCollection"><see cref="evrilix.ListLabel14.Dom.ListLabelDomCollectionParagraphs"/> where this Item should be placed</param>
		/// <param name="index">Index of this Item</param>
		public ListLabelDomParagraph(ListLabelDomCollectionParagraphs paragraphCollection, int index) : base(paragraphCollection.DomItem.Parent, 0)
		{
			Initialize(paragraphCollection, index);
		}

		#region pAdjusted

		/// <summary>
		/// <span class="keyword">Property for the Adjusted.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Adjusted
		{
			get { return GetProperty("Adjusted"); }
			set { SetProperty("Adjusted", value); }
		}

		#endregion

		#region pAlignment

		/// <summary>
		/// <span class="keyword">Property for the Alignment.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Alignment
		{
			get { return GetProperty("Alignment"); }
			set { SetProperty("Alignment", value); }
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

		#region pFont

		/// <summary>
		/// <span class="keyword">Property for the Font.Object into the List &amp; Label DOM.</span>
		/// </summary>
		public ListLabelDomPropertyFontExt Font
		{
			// Each read builds a new wrapper over the DOM object, so two reads give distinct
			// instances for the same font.
			get { return new ListLabelDomPropertyFontExt(GetObject("Font")); }
		}

		#endregion

		#region pLineSpacing

		/// <summary>
		/// <span class="keyword">Property for the LineSpacing.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string LineSpacing
		{
			get { return GetProperty("LineSpacing"); }
			set { SetProperty("LineSpacing", value); }
		}

		#endregion

		#region pWrapping

		/// <summary>
		/// <span class="keyword">Property for the Wrapping.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public ListLabelDomPropertyParagraphWrapping Wrapping
		{
			// A fresh wrapper is built per read; keep the result if several settings are changed.
			get { return new ListLabelDomPropertyParagraphWrapping(GetObject("Wrapping")); }
		}

		#endregion

		#region pOutputFormatter

		/// <summary>
		/// <span class="keyword">Property for the OutputFormatter.Object into the List &amp; Label DOM.</span>
		/// </summary>
		public ListLabelDomPropertyOutputFormatterBase OutputFormatter
		{
			// The generic formatter is read first so its FormatterType can pick the specific
			// subclass to return.
			get { return ListLabelDomHelper.SafeFormatterCast(new ListLabelDomPropertyOutputFormatterBase(GetObject("OutputFormatter"))); }
		}

		#endregion

		#region pOptimizeSpaces

		/// <summary>
		/// <span class="keyword">Property for the OptimizeSpaces.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string OptimizeSpaces
		{
			// All these paragraph settings stay as DOM strings; no conversion or checking is done
			// here.
			get { return GetProperty("OptimizeSpaces"); }
			set { SetProperty("OptimizeSpaces", value); }
		}

		#endregion

		#region pParagraphSpacing

		/// <summary>
		/// <span class="keyword">Property for the ParagraphSpacing.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string ParagraphSpacing
		{
			get { return GetProperty("ParagraphSpacing"); }
			set { SetProperty("ParagraphSpacing", value); }
		}

		#endregion

		#region pTabAlignment

		/// <summary>
		/// <span class="keyword">Property for the TabAlignment.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string TabAlignment
		{
			get { return GetProperty("TabAlignment"); }
			set { SetProperty("TabAlignment", value); }
		}

		#endregion

		#region pTabPosition

		/// <summary>
		/// <span class="keyword">Property for the TabPosition.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string TabPosition
		{
			get { return GetProperty("TabPosition"); }
			set { SetProperty("TabPosition", value); }
		}

		#endregion

		#region pUnerasable

		/// <summary>
		/// <span class="keyword">Property for the Unerasable.Property into the List &amp; Label DOM.</span>
		/// </summary>
		public string Unerasable
		{
			get { return GetProperty("Unerasable"); }
			set { SetProperty("Unerasable", value); }
		}

		#endregion

	}
}
