namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom property file info
	/// </summary>
	public class ListLabelDomPropertyDrawingFileInfo : ListLabelDomItem
	{
		/// <summary>
		/// Filename and FilenameIsRelative are separate properties; setting one does not change the
		/// other.
		/// </summary>
		internal ListLabelDomPropertyDrawingFileInfo(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the filename of the image
		/// </summary>
		public string Filename
		{
			get { return this.GetProperty("Filename"); }
			set { this.SetProperty("Filename", value); }
		}

		/// <summary>
		/// Define if the image is stored relative or absolute
		/// </summary>
		public string FilenameIsRelative
		{
			get { return this.GetProperty("FilenameIsRelative"); }
			set { this.SetProperty("FilenameIsRelative", value); }
		}
		#endregion
	}

	/// <summary>
	/// This class represents the DOM property DrawingContents
	/// </summary>
	public class ListLabelDomPropertyDrawingContents : ListLabelDomItem
	{
		/// <summary>
		/// Which of Formula, Variable or FileInfo applies depends on Mode; the others are stored
		/// but not enforced here.
		/// </summary>
		internal ListLabelDomPropertyDrawingContents(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the image location mode
		/// 
		/// 0  Fixed file
		/// 1  File by formula
		/// 2  File by variable
		/// 3  Integrated picture
		/// 6  Charting Library
		/// 
		/// </summary>
		public string Mode
		{
			get { return GetProperty("Mode"); }
			set { SetProperty("Mode", value); }
		}

		/// <summary>
		/// Get/set the formula for the image, if Mode ist set to formula
		/// </summary>
		public string Formula
		{
			get { return GetProperty("Formula"); }
			set { SetProperty("Formula", value); }
		}

		/// <summary>
		/// Get/set the variable name of the drawing instance, will be used if Mode is 
		/// set to variable
		/// </summary>
		public string Variable
		{
			get { return GetProperty("Variable"); }
			set { SetProperty("Variable", value); }
		}

		/// <summary>
		/// Dom property FileInfo
		/// </summary>
		public ListLabelDomPropertyDrawingFileInfo FileInfo { get { return new ListLabelDomPropertyDrawingFileInfo(this.GetObject("FileInfo")); } }

		/// <summary>
		/// Dom property Display
		/// </summary>
		public ListLabelDomPropertyDisplay Display { get { return new ListLabelDomPropertyDisplay(this.GetObject("Display")); } }
		#endregion
	}

	/// <summary>
	/// This class represents the dom property RTFSource
	/// </summary>
	public class ListLabelDomPropertyRtfSource : ListLabelDomItem
	{
		/// <summary>
		/// IsVariable decides whether Text is literal text or a variable name; the two are set
		/// independently.
		/// </summary>
		internal ListLabelDomPropertyRtfSource(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set if the text is a variable
		/// 
		/// 0  text is handled like static text
		/// 1  text is handled as variable
		/// 
		/// </summary>
		public string IsVariable
		{
			get { return GetProperty("IsVariable"); }
			set { SetProperty("IsVariable", value); }
		}

		/// <summary>
		/// Get/set the text – or a variable with text.
		/// </summary>
		public string Text
		{
			get { return GetProperty("Text"); }
			set { SetProperty("Text", value); }
		}
		#endregion
	}
}
