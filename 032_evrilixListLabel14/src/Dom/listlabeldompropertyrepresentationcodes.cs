namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom property RepresentationCodes
	/// </summary>
	public class ListLabelDomPropertyRepresentationCodes:ListLabelDomItem
	{
		/// <summary>
		/// Every property here reads or writes the placeholder text stored in the DOM, one property
		/// name per placeholder.
		/// </summary>
		internal ListLabelDomPropertyRepresentationCodes(ListLabelDomItem item) : base(item.Parent, item.Handle) { }


		#region Properties
		/// <summary>
		/// Returns/sets the end placeholder for the conditions. Conditional areas can be fixed, so that
		/// text holders are removed at runtime.
		/// In that case the placeholder for conditions are replaced by empty spaces.
		/// </summary>
		public string CondEnd
		{
			get { return this.GetProperty("CondEnd"); }
			set { this.SetProperty("CondEnd", value); }
		}

		/// <summary>
		///  represents the separator for the condition placeholder
		/// </summary>
		public string CondSep
		{
			get { return this.GetProperty("CondSep"); }
			set { this.SetProperty("CondSep", value); }
		}


		/// <summary>
		///  represents the start placeholder for a conditional area
		/// </summary>
		public string CondStart
		{
			get { return this.GetProperty("CondStart"); }
			set { this.SetProperty("CondStart", value); }
		}

		/// <summary>
		/// represents the placeholder for an open formula.
		/// </summary>
		public string ExprSep
		{
			get { return this.GetProperty("ExprSep"); }
			set { this.SetProperty("ExprSep", value); }
		}

		/// <summary>
		/// represents a placeholder for the next character, so that this character
		/// will be locked
		/// </summary>
		public string LockNextChar
		{
			get { return this.GetProperty("LockNextChar"); }
			set { this.SetProperty("LockNextChar", value); }
		}

		/// <summary>
		/// represents a placeholder for a soft space
		/// </summary>
		public string PhantomSpace
		{
			get { return this.GetProperty("PhantomSpace"); }
			set { this.SetProperty("PhantomSpace", value); }
		}

		/// <summary>
		/// represents a placeholder for an line break, so that this can be temporary deleted
		/// when using these settings
		/// </summary>
		public string Ret
		{
			get { return this.GetProperty("Ret"); }
			set { this.SetProperty("Ret", value); }
		}

		/// <summary>
		/// represents a placeholder for a tabulator, so that this can be temporary deleted
		/// when using these settings
		/// </summary>
		public string Tab
		{
			get { return this.GetProperty("Tab"); }
			set { this.SetProperty("Tab", value); }
		}


		#endregion

	}
}
