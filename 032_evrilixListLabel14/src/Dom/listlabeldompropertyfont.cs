namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This classs represents the dom property Font
	/// </summary>
	public class ListLabelDomPropertyFont : ListLabelDomItem
	{
		/// <summary>
		/// Shares the DOM handle, so every setter changes the project font directly.
		/// </summary>
		internal ListLabelDomPropertyFont(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
        
		/// <summary>
        /// use this method to copy a font object
		/// </summary>
		/// <param name="newFont">a .NET font object</param>
		public void SetFont(System.Drawing.Font newFont)
		{
            // Booleans are written as the literal text "True" or "False".
            Bold = (newFont.Bold) ? "True" : "False";
            Italic = (newFont.Italic) ? "True" : "False";
            Strikeout = (newFont.Strikeout) ? "True" : "False"; 
            Underline = (newFont.Underline) ? "True" : "False"; 
            GdiCharSet = newFont.GdiCharSet.ToString(); 

            // concat with " because of possible spaces
            this.FaceName = "\"" + newFont.FontFamily.Name + "\"";

            // SizeInPoints uses the point size whatever unit the Font was built with; ToString
            // follows the current culture, so the decimal separator may be a comma.
            Size = newFont.SizeInPoints.ToString(); 
		}

		#region Properties
		/// <summary>
		/// Get/set bold
		/// </summary>
		public string Bold 
		{
			get { return GetProperty("Bold"); }
			set { SetProperty("Bold", value); }
		}

		/// <summary>
		/// Get/set color of the font
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}

		/// <summary>
		/// Get/set face name of the font
		/// </summary>
		public string FaceName
		{
			get { return GetProperty("FaceName"); }
			set { SetProperty("FaceName", value); }
		}

		/// <summary>
		/// Get/set GdiCharSet
		/// </summary>
		public string GdiCharSet
		{
			get { return GetProperty("GdiCharSet"); }
			set { SetProperty("GdiCharSet", value); }
		}

		/// <summary>
		/// Get/set italic
		/// </summary>
		public string Italic
		{
			get { return GetProperty("Italic"); }
			set { SetProperty("Italic", value); }
		}

		/// <summary>
		/// Get/set size
		/// </summary>
		public string Size
		{
			get { return GetProperty("Size"); }
			set { SetProperty("Size", value); }
		}

		/// <summary>
		/// Get/set strikeout
		/// </summary>
		public string Strikeout
		{
			// The DOM name is "StrikeOut" with a capital O, unlike the wrapper name.
			get { return GetProperty("StrikeOut"); }
			set { SetProperty("StrikeOut", value); }
		}

		/// <summary>
		/// Get/set underline
		/// </summary>
		public string Underline
		{
			get { return GetProperty("Underline"); }
			set { SetProperty("Underline", value); }
		}

		/// <summary>
		/// Get/set width
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}
		#endregion


	}

	/// <summary>
	/// this class represents a DOM property return fonts
	/// </summary>
	public class ListLabelDomPropertyFontExt : ListLabelDomPropertyFont
	{
		/// <summary>
		/// Adds only Default on top of the ordinary font properties.
		/// </summary>
		internal ListLabelDomPropertyFontExt(ListLabelDomItem item) : base(item) { }

		#region Properties
		/// <summary>
		/// Get/set the value for the default font, use this property 
		/// to use the fontname/fontsize from the current printer
		/// </summary>
		public string Default
		{
			get { return GetProperty("Default"); }
			set { SetProperty("Default", value); }
		}
		#endregion


	}

}
