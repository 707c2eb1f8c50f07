namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// This class represents the Dom property Filling
	/// </summary>
	public class ListLabelDomPropertyFilling : ListLabelDomItem
	{
		/// <summary>
		/// Only Style tolerates a missing DOM property; Color lets LL_UnknownProperty_Exception
		/// reach the caller.
		/// </summary>
		internal ListLabelDomPropertyFilling(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#region Properties
		/// <summary>
		/// Get/set the value for the filling style
		/// 
		/// 0   no filling
		/// 1   filled with a pattern
		/// 2	filled with a color gradient
		/// 
		/// </summary>
		public string Style
		{
			// An object without this property reads as an empty string instead of failing.
			get {
				try
				{
					return GetProperty("Style");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
				}
			// Writing to an object without this property is silently ignored, so the call gives no
			// sign that nothing was stored.
			set {
				try
				{
					SetProperty("Style", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
				}
		}

		/// <summary>
		/// Get/set the color used for filling
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}
		#endregion
	}

	/// <summary>
	/// This class represents the Dom property FillingExt
	/// </summary>
	public class ListLabelDomPropertyFillingExt : ListLabelDomPropertyFilling
	{
		/// <summary>
		/// Every property here swallows LL_UnknownProperty_Exception, reading empty and ignoring
		/// writes where the object lacks it.
		/// </summary>
		internal ListLabelDomPropertyFillingExt(ListLabelDomItem item) : base(item) { }
		#region Properties
		/// <summary>
		/// Get/set the value for pattern used when Filling.Style property is set to 1 
		/// 
		/// 0   no filling
		/// 1   filled with a pattern
		/// 2	filled with a color gradient
		/// 
		/// </summary>
		public string Pattern
		{
			get
			{
				try
				{
					return GetProperty("Pattern");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Pattern", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Get/set the value for the secondary color, when type color gradient or pattern is used
		/// </summary>
		public string Color2
		{
			get
			{
				try
				{
					return GetProperty("Color2");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Color2", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Just a reservation, this value has no effect on the drawing of an object at the moment
		/// This property doesn't apply to any filling style values.
		/// </summary>
		public string Color3
		{
			get
			{
				try
				{
					return GetProperty("Color3");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Color3", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Just a reservation, this value has no effect at the moment
		/// this property doesn't apply to any filling style values.
		/// </summary>
		public string Alpha
		{
			get
			{
				try
				{
					return GetProperty("Alpha");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Alpha", value);
				}
				catch (LL_UnknownProperty_Exception) { }
			}
		}

		#endregion
	}

	/// <summary>
	/// This class represents the Dom property FillingChart
	/// </summary>
	public class ListLabelDomPropertyFillingChart : ListLabelDomPropertyFilling
	{
		/// <summary>
		/// Same tolerant pattern as the extended filling, plus a Bitmap sub object.
		/// </summary>
		internal ListLabelDomPropertyFillingChart(ListLabelDomItem item) : base(item) { }
		public ListLabelDomPropertyDrawingContents Bitmap
		{
			// Returns null where the object has no Bitmap, so callers must check before use.
			get
			{
				try
				{
					return new ListLabelDomPropertyDrawingContents(GetObject("Bitmap"));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
		#region Properties
		/// <summary>
		/// Get/set the value for pattern used when Filling.Style property is set to 1 
		/// 
		/// 0   no filling
		/// 1   filled with a pattern
		/// 2	filled with a color gradient
		/// 
		/// </summary>
		public string Pattern
		{
			get
			{
				try
				{
					return GetProperty("Pattern");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Pattern", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Get/set the value for the secondary color, when type color gradient or pattern is used
		/// </summary>
		public string Color2
		{
			get
			{
				try
				{
					return GetProperty("Color2");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Color2", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Just a reservation, this value has no effect on the drawing of an object at the moment
		/// This property doesn't apply to any filling style values.
		/// </summary>
		public string Color3
		{
			get
			{
				try
				{
					return GetProperty("Color3");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Color3", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Just a reservation, this value has no effect at the moment
		/// this property doesn't apply to any filling style values.
		/// </summary>
		public string Alpha
		{
			get
			{
				try
				{
					return GetProperty("Alpha");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Alpha", value);
				}
				catch (LL_UnknownProperty_Exception) { }
			}
		}
		#endregion
	}


}
