namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the Dom property FrameLine
	/// </summary>
	public class ListLabelDomPropertyFrameLine : ListLabelDomItem
	{

		/// <summary>
		/// Space is a property of the frame line itself, while the line's look comes from the Line
		/// sub object.
		/// </summary>
		internal ListLabelDomPropertyFrameLine(ListLabelDomItem item) : base(item.Parent,item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the space of the frame line
		/// </summary>
		public string Space
		{
			get { return GetProperty("Space"); }
			set { SetProperty("Space", value); }
		}

		/// <summary>
		/// Returns the property Line
		/// </summary>
		public ListLabelDomPropertyLine Line
		{
			get { return new ListLabelDomPropertyLine(GetObject("Line")); }
		}
		
		#endregion
	}

}
