namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom property for paragraph wrapping
	/// </summary>
	public class ListLabelDomPropertyParagraphWrapping : ListLabelDomItem
	{
		/// <summary>
		/// Each flag takes "0" or "1" as text; values are not checked.
		/// </summary>
		internal ListLabelDomPropertyParagraphWrapping(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set if line wrapping should be active or not
		/// 
		/// 0  no line wrapping
		/// 1  line wrapping
		/// 
		/// </summary>
		public string Line
		{
			get { return GetProperty("Line"); }
			set { SetProperty("Line", value); }
		}

		/// <summary>
		/// Get/set if page wrapping should be active or not
		/// 
		/// 0  no page wrapping
		/// 1  page wrapping
		/// 
		/// </summary>
		public string Page
		{
			get { return GetProperty("Page"); }
			set { SetProperty("Page", value); }
		}

		/// <summary>
		/// Get/set if page forced wrapping should be active or not
		/// 
		/// 0  no page wrapping
		/// 1  page wrapping
		/// 
		/// </summary>
		public string Force
		{
			get { return GetProperty("Force"); }
			set { SetProperty("Force", value); }
		}
		#endregion
	}

}
