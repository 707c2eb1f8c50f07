namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom property FixedSize
	/// </summary>
	public class ListLabelDomPropertyFixedSize : ListLabelDomItem
	{
		/// <summary>
		/// Enabled and FillGap are separate flags passed as text.
		/// </summary>
		internal ListLabelDomPropertyFixedSize(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Returns/sets if the fixed size params should be used or not
		/// </summary>
		public string Enabled
		{
			get { return GetProperty("Enabled"); }
			set { SetProperty("Enabled", value); }
		}
		/// <summary>
		/// Returns/sets if the empty space caused by using fixed size should be filled or not. Filling
		/// follows by applying a property to the footer. If this filling is not used, the fixedsizelines
		/// will be shown as empty
		/// 
		///	0		empty
		///
		///	1		filled
		/// </summary>
		public string FillGap
		{
			get { return GetProperty("FillGap"); }
			set { SetProperty("FillGap", value); }
		}
		#endregion
	}

	/// <summary>
	/// This class represents the dom property FooterLinesOptions
	/// </summary>
	public class ListLabelDomPropertyFooterLinesOptions : ListLabelDomItem
	{
		/// <summary>
		/// KeepTogether takes "0" or "1" as text.
		/// </summary>
		internal ListLabelDomPropertyFooterLinesOptions(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Returns/sets if the group header should be seperated (0) from, or kept (1) at
		/// the group content. 
		/// 
		/// 0   no
		/// 1   yes
		/// 
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}
		#endregion
	}
	
	/// <summary>
	/// This class represents the dom property GroupFooterLinesOptions
	/// </summary>
	public class ListLabelDomPropertyGroupFooterLinesOptions : ListLabelDomItem
	{
		/// <summary>
		/// Both flags take "0" or "1" as text with no checks.
		/// </summary>
		internal ListLabelDomPropertyGroupFooterLinesOptions(ListLabelDomItem item) : base(item.Parent, item.Handle) { }		
		#region Properties
		/// <summary>
		/// Get/set if the group footer should be used when the group content is empty
		/// 
		/// 0   no
		/// 1   yes
		///
		/// </summary>
		public string AlsoOnEmptyGroup
		{
			get { return GetProperty("AlsoOnEmptyGroup"); }
			set { SetProperty("AlsoOnEmptyGroup", value); }
		}
		/// <summary>
		/// Returns/sets if the group footer should be seperated (0) from, or kept (1) at
		/// the group content.
		/// 
		/// 0   no
		/// 1   yes
		///
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}
		#endregion
	}
	
	/// <summary>
	/// This class represents the dom property GroupHeaderLinesOptions
	/// </summary>
	public class ListLabelDomPropertyGroupHeaderLinesOptions : ListLabelDomItem
	{
		/// <summary>
		/// Both flags take "0" or "1" as text with no checks.
		/// </summary>
		internal ListLabelDomPropertyGroupHeaderLinesOptions(ListLabelDomItem item) : base(item.Parent, item.Handle) { }		
		#region Properties
		/// <summary>
		/// Returns/sets if the group header should use the header of the next group header
		/// 
		/// 0   no
		/// 1   yes
		///
		/// </summary>
		public string ConcatNextDataLine
		{
			get { return GetProperty("ConcatNextDataLine"); }
			set { SetProperty("ConcatNextDataLine", value); }
		}
		/// <summary>
		/// Returns/sets if the group header should be seperated (0) from, or kept (1) at
		/// the group content.
		/// 
		/// 0   no
		/// 1   yes
		///
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}
		#endregion
	}

}
