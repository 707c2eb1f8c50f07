using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the dom property for fixedbaroptions
	/// </summary>
	public class ListLabelDomPropertyFixedBarOptions : ListLabelDomItem
	{
		/// <summary>
		/// Width and Alignment are text; Alignment takes the codes listed below.
		/// </summary>
		internal ListLabelDomPropertyFixedBarOptions(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the width of the barcode when using FixedBarOptions
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}

		/// <summary>
		/// Get/set the alignment of the barcode when using FixedBarOptions
		/// 
		///	0		left aligned
		///	1		centered
		///	2		right aligned
		/// 
		/// </summary>
		public string Alignment
		{
			get { return GetProperty("Alignment"); }
			set { SetProperty("Alignment", value); }
		}
		#endregion
	}

	/// <summary>
	/// This class represents the Dom property BarcodeSource
	/// </summary>
	public class ListLabelDomPropertyBarcodeSource : ListLabelDomItem
	{
		/// <summary>
		/// Mode selects which of Formula, Variable or Text applies.
		/// </summary>
		internal ListLabelDomPropertyBarcodeSource(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the formula for the barcode source
		/// </summary>
		public string Formula
		{
			get { return GetProperty("Formula"); }
			set { SetProperty("Formula", value); }
		}
		/// <summary>
		/// Get/set the value indicating the way the barcode/text is set by the designer
		/// 
		///	0			it's a formula
		///	1			it's a variable
		///	2			it's plain text
		/// 
		/// </summary>
		public string Mode
		{
			get { return GetProperty("Mode"); }
			set { SetProperty("Mode", value); }
		}

		/// <summary>
		/// Get/set the plain text when barcode source is set as plain text
		/// use this property too when changing the value of mode to "plain text"
		/// </summary>
		public string Text
		{
			get { return GetProperty("Text"); }
			set { SetProperty("Text", value); }
		}

		/// <summary>
		/// Get/set the barcode symbology type, use this property with the LlBarcodeType
		/// enumeration
		/// </summary>
		public LlBarcodeType BarcodeType
		{
			get
			{
				// The DOM stores the type without the 0x40000000 offset that LlBarcodeType values
				// carry, so it is added back on read; a stored "1" becomes 1073741825. Enum.Parse
				// accepts the numeric text even when no member matches.
				return (LlBarcodeType)Enum.Parse(typeof(LlBarcodeType), String.Format("{0}", Int32.Parse(this.GetProperty("BarcodeType")) + 0x40000000));
			}
			set {
				// The offset is removed before storing, the reverse of the getter, so getter and
				// setter must change together.
				this.SetProperty("BarcodeType", String.Format("{0}", (int)value - 0x40000000));
			}
		}

		/// <summary>
		/// Get/set the name of the barcode variable, when Mode is set to "variable".
		/// </summary>
		public string Variable
		{
			get
			{
				return GetProperty("Variable");
			}
			set
			{
				SetProperty("Variable", value);
			}
		}
		#endregion
	}

}
