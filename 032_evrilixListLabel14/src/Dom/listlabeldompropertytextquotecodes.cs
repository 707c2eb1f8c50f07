namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom property TextQuotecodes
	/// </summary>
	public class ListLabelDomPropertyTextQuoteCodes : ListLabelDomItem
	{
		/// <summary>
		/// Shares the handle of the item; Start and End map to DOM properties of the same names.
		/// </summary>
		internal ListLabelDomPropertyTextQuoteCodes(ListLabelDomItem item) : base(item.Parent, item.Handle) { }


		#region Properties
		/// <summary>
		/// Get/set the codes for end text quoting. Text between whitespaces can be recognized as text without 
		/// using quotecodes.
		/// </summary>
		public string End
		{
			get { return this.GetProperty("End"); }
			set { this.SetProperty("End", value); }
		}

		/// <summary>
		/// Get/set the codes for begin text quoting. Text between whitespaces can be recognized as text without
		/// using quotecodes
		/// </summary>
		public string Start
		{
			get { return this.GetProperty("Start"); }
			set { this.SetProperty("Start", value); }
		}
		#endregion
	}
}
