namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom grid property
	/// </summary>
	public class ListLabelDomPropertyGrid: ListLabelDomItem
	{
		/// <summary>
		/// Each Spacing read creates a new wrapper over the Spacing sub object.
		/// </summary>
		internal ListLabelDomPropertyGrid(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		/// <summary>
		/// Shows if the grid is visible or not
		/// </summary>
		public string Show
		{
			get { return this.GetProperty("Show"); }
			set { this.SetProperty("Show", value); }
		}

		/// <summary>
		/// Enables/disables snap mode
		/// </summary>
		public string Snap
		{
			get { return this.GetProperty("Snap"); }
			set { this.SetProperty("Snap", value); }
		}

		/// <summary>
		/// Returns the grid spacing, use this to resize the grid.
		/// </summary>
		public ListLabelDomPropertySize Spacing
		{
			// A fresh wrapper on every access; changes made through it still reach the same DOM
			// object.
			get { return new ListLabelDomPropertySize (this.GetObject("Spacing")); }
		}
	}


	
	
}
