namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the Dom property Settings
	/// </summary>
	public class ListLabelDomPropertySettings : ListLabelDomItem
	{
		/// <summary>
		/// Several properties here are get-only, matching values the project file itself owns.
		/// </summary>
		internal ListLabelDomPropertySettings(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties

		/// <summary>
		/// This property will return the creation date of the current project.
		/// </summary>
		public string Created { get { return this.GetProperty("Created"); } }

		/// <summary>
		/// Get/set the decimals behind comma
		/// </summary>
		public string Decimals
		{
			get { return GetProperty("Decimals"); }
			set { SetProperty("Decimals",value); }
		}

		/// <summary>
		/// Get/set the value for the default output destination
		/// </summary>
		public string DefaultDestination
		{
			get { return GetProperty("DefaultDestination"); }
			set { SetProperty("DefaultDestination",value); }
		}

		/// <summary>
		/// This property will return the version of the current project file
		/// </summary>
		public string FileVersion { get { return GetProperty("FileVersion"); } }

		/// <summary>
		/// Returns the current locale id
		/// </summary>
		public string LocaleID {  get { return GetProperty("LCID"); } }

		/// <summary>
		/// Get/set the value for the max PDF Outline depth.
		/// </summary>
		public string MaxPdfOutlineDepth
		{
			// The DOM name uses upper case "PDF", which differs from the wrapper name.
			get { return GetProperty("MaxPDFOutlineDepth"); }
			set { SetProperty("MaxPDFOutlineDepth", value); }
		}

		/// <summary>
		/// This property will return the current measurement system (cm/inch)
		/// </summary>
		public string Metrics { get { return GetProperty("Metrics"); } }

		/// <summary>
		/// Get/set the default font for the project
		/// </summary>
		public ListLabelDomPropertyFont DefaultFont { get { return new ListLabelDomPropertyFont(this.GetObject("DefaultFont")); } }

		/// <summary>
		/// Get/set the default default font for the project, this is a special value, which can be set at 
		/// design time
		/// </summary>
		public ListLabelDomPropertyFont DefaultDefaultFont { get { return new ListLabelDomPropertyFont(this.GetObject("DefaultDefaultFont")); } }

		/// <summary>
		/// Get/set the special character representation codes
		/// </summary>
		public ListLabelDomPropertyRepresentationCodes RepresentationCodes { get { return new ListLabelDomPropertyRepresentationCodes(this.GetObject("RepresentationCodes")); } }

		/// <summary>
		/// Get/set the special codes for quotation text
		/// </summary>
		public ListLabelDomPropertyTextQuoteCodes TextQuoteCodes { get { return new ListLabelDomPropertyTextQuoteCodes(this.GetObject("TextQuoteCodes")); } }
		#endregion
	}
}
