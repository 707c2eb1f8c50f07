namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the Dom property Frame
	/// </summary>
	public class ListLabelDomPropertyFrame : ListLabelDomItem
	{

		/// <summary>
		/// Each side getter returns a new wrapper over the named sub object.
		/// </summary>
		internal ListLabelDomPropertyFrame(ListLabelDomItem item) : base(item.Parent,item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set layout of the frame 
		/// </summary>
        public string Layout
        {
            get { return GetProperty("Layout"); }
			set { SetProperty("Layout",value); }
        }

		/// <summary>
		/// Returns the Dom Property Left
		/// </summary>
        public ListLabelDomPropertyFrameLine Left
        {
            get { return new ListLabelDomPropertyFrameLine(GetObject("Left")); }
        }

		/// <summary>
		/// Returns the Dom Property Top
		/// </summary>
		public ListLabelDomPropertyFrameLine Top
        {
            get { return new ListLabelDomPropertyFrameLine(GetObject("Top")); }
        }

		/// <summary>
		/// Returns the Dom Property Right
		/// </summary>
		public ListLabelDomPropertyFrameLine Right
        {
            get { return new ListLabelDomPropertyFrameLine(GetObject("Right")); }
        }
		
		/// <summary>
		/// Returns the Dom Property Bottom
		/// </summary>
		public ListLabelDomPropertyFrameLine Bottom
        {
            get { return new ListLabelDomPropertyFrameLine(GetObject("Bottom")); }
        }
		#endregion
	}

	/// <summary>
	/// This class represents the Dom property FrameExt
	/// </summary>
	public class ListLabelDomPropertyFrameExt : ListLabelDomPropertyFrame
	{

		/// <summary>
		/// Adds only the Default property; all sides come from the base frame.
		/// </summary>
		internal ListLabelDomPropertyFrameExt(ListLabelDomItem item) : base(item) { }
		#region Properties
		/// <summary>
		/// get/set the value of frame default property
		/// </summary>
		public string Default
		{
			get { return GetProperty("Default"); }
			set { SetProperty("Default", value); }
		}
		#endregion
	}
}
