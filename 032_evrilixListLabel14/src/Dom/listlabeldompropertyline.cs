namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the Dom property Line
	/// </summary>
	public class ListLabelDomPropertyLine : ListLabelDomItem
	{

		/// <summary>
		/// All values are passed as text; LineType expects one of the numbered codes listed below.
		/// </summary>
		internal ListLabelDomPropertyLine(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set if the line is visible or not
		/// </summary>
		public string Visible
		{
			get { return GetProperty("Visible"); }
			set { SetProperty("Visible", value); }
		}

		/// <summary>
		/// Get/set color of the line
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}

		/// <summary>
		/// Get/set the pattern of the line
		/// 
		/// 0		solid line
		/// 1		dotted line "....."
		/// 2		dotted line "-.-.-"
		/// 3		dotted line "-- -- "
		/// 4		dotted line "..- ..- "
		/// 5		dotted line "- ..- ..- "
		/// 
		/// </summary>
		public string LineType
		{
			get { return GetProperty("LineType"); }
			set { SetProperty("LineType", value); }
		}

		/// <summary>
		/// Get/set the width of the line
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}
		
		#endregion
	}
}
