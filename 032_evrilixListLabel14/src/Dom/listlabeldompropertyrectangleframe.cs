namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the Dom property RectangleFrame
	/// </summary>
	public class ListLabelDomPropertyRectangleFrame : ListLabelDomItem
	{

		/// <summary>
		/// Plain pass-through properties; unlike the filling, unknown names here throw to the
		/// caller.
		/// </summary>
		internal ListLabelDomPropertyRectangleFrame(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the style for the line surrounding the rectangle
		/// </summary>
		public string Style
		{
			get { return GetProperty("Style"); }
			set { SetProperty("Style", value); }
		}

		/// <summary>
		/// Get/set the color for the line surrounding the rectangle
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}

		/// <summary>
		/// Get/set the width for the line surrounding the rectangle
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}
		#endregion
	}

	/// <summary>
	/// This class represents the Dom property Shadow
	/// </summary>
	public class ListLabelDomPropertyShadow : ListLabelDomItem
	{

		/// <summary>
		/// Style and Pattern take the numbered codes listed on each; no range check is made here.
		/// </summary>
		internal ListLabelDomPropertyShadow(ListLabelDomItem item) : base(item.Parent,item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the style for the shadow
		/// 
		/// 0   no shadow
		/// 1   round shadow
		/// 2	square shadow
		/// 3	free shadow
		/// 
		/// </summary>
		public string Style
		{
			get { return GetProperty("Style"); }
			set { SetProperty("Style", value); }
		}

		/// <summary>
		/// Get/set the pattern for the shadow
		/// 
		/// 0   no filling
		/// 1   filled with a pattern
		/// 2	filled with a color gradient
		/// 
		/// </summary>
		public string Pattern
		{
			get { return GetProperty("Pattern"); }
			set { SetProperty("Pattern", value); }
		}

		/// <summary>
		/// Get/set the color of the shadow
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}

		/// <summary>
		/// Get/set the width of the shadow
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}
		#endregion
	}



}
