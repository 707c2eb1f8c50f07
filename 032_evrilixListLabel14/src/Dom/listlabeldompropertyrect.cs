using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// this class represents a rectangle object in the lldom
	/// </summary>
	public class ListLabelDomPropertyRect:ListLabelDomItem
	{

		#region Constructor
		/// <summary>
		/// Wraps the same DOM handle as the given item, so reads and writes go straight to that
		/// object.
		/// </summary>
		internal ListLabelDomPropertyRect(ListLabelDomItem item) : base(item.Parent,item.Handle) {	}
		#endregion 

		#region Public methods
		
		#region Set
		/// <summary>
		/// This method sets the values of the rectangle. the input parameter is a .Net rectangle object 
		/// </summary>
		/// <param name="rect">a .Net rectangle object</param>
		public void Set(System.Drawing.Rectangle rect)
		{
			// Values are stored as strings because the DOM properties are text; an int formats as
			// plain digits.
			Left = rect.Left.ToString();
			Top = rect.Top.ToString();
			Width = rect.Width.ToString();
			Height = rect.Height.ToString();
		}

		/// <summary>
		/// This method sets the values of the rectangle by defining the single parameters, 
		/// and not by using a .NET rectangle object
		/// </summary>
		/// <param name="left">x value, beginning at the left edge of the paper. </param>
		/// <param name="top">y value, beginning at the top of the paper.</param>
		/// <param name="width">width of the rectangle in logical units.</param>
		/// <param name="height">height of the rectangle in logical units.</param>
		public void Set(int left, int top, int width, int height)
		{
			Left = left.ToString();
			Top = top.ToString();
			Width = width.ToString();
			Height = height.ToString();
		}
		#endregion
		
		#region Get
		/// <summary>
		/// This method returns the current values as a .NET rectangle object
		/// </summary>
		/// <returns>Rectangle</returns>
		/// <exception cref="InvalidCastException">Thrown if casting of return value failed</exception>
		public System.Drawing.Rectangle Get()
		{
			try
			{
				return new System.Drawing.Rectangle(
					System.Convert.ToInt32(Left),
					System.Convert.ToInt32(Top),
					System.Convert.ToInt32(Width),
					System.Convert.ToInt32(Height)
					);
			}
			catch (System.InvalidCastException)
			{
				// The catch only rethrows, so callers see the original exception unchanged.
				throw;
			}
		}
		#endregion
		#endregion

		#region Public properties
		/// <summary>
		/// Get/set the left value of the rectangle
		/// </summary>
		public string Left
		{
			get { return this.GetProperty("Left"); }
			set { this.SetProperty("Left", value); }
		}

		/// <summary>
		/// Get/set the top value of the rectangle
		/// </summary>
		public string Top
		{
			get { return this.GetProperty("Top"); }
			set { this.SetProperty("Top", value); }
		}

		/// <summary>
		/// Get/set the width of the rectangle
		/// </summary>
		public string Width
		{
			get { return this.GetProperty("Width"); }
			set { this.SetProperty("Width", value); }
		}

		/// <summary>
		/// Get/set the height of the rectangle
		/// </summary>
		public string Height
		{
			get { return this.GetProperty("Height"); }
			set { this.SetProperty("Height", value); }
		}
		#endregion

	}

	/// <summary>
	/// this class represents a size object in the lldom
	/// </summary>
	public class ListLabelDomPropertySize:ListLabelDomItem
	{
		#region Constructor
		/// <summary>
		/// Shares the DOM handle of the given item; Horizontal maps to Width and Vertical to
		/// Height.
		/// </summary>
		internal ListLabelDomPropertySize(ListLabelDomItem item) : base(item.Parent, item.Handle) {}
		#endregion

		#region Public methods
		
		#region Set

		/// <summary>
		/// This method sets the size from a .Net size object
		/// </summary>
		/// <param name="size">a .Net size object</param>
		public void Set(System.Drawing.Size size)
		{
			Horizontal = size.Width.ToString();
			Vertical = size.Height.ToString();
		}

		/// <summary>
		/// This method will set the size from an width and an height value
		/// instead of using a .Net object
		/// </summary>
		/// <param name="width">width in logical units</param>
		/// <param name="height">height in logical units</param>
		public void Set(int width, int height)
		{
			Horizontal = width.ToString();
			Vertical = height.ToString();
		}
		#endregion

		#region Get
		/// <summary>
		/// Returns a .Net size object of the class size object, this method throws exceptions!
		/// </summary>
		/// <returns>size</returns>
		/// <exception cref="InvalidCastException">Thrown if cast of return value failed</exception>
		public System.Drawing.Size Get()
		{
			try
			{
				System.Drawing.Size sz = new System.Drawing.Size(
							System.Convert.ToInt32(Horizontal),
							System.Convert.ToInt32(Vertical)
							);
				return sz;
			}
			catch (System.InvalidCastException)
			{
				throw;
			}
		}

		#endregion
		#endregion

		#region Public properties
		/// <summary>
		/// Get/set the horizontal value of the size object
		/// e.g. the width
		/// </summary>
		public string Horizontal
		{
			get { return this.GetProperty("Horizontal"); }
			set { this.SetProperty("Horizontal", value); }
		}

		/// <summary>
		/// Get/set the vertical value of the size object
		/// e.g. the height
		/// </summary>
		public string Vertical
		{
			get { return this.GetProperty("Vertical"); }
			set { this.SetProperty("Vertical", value); }
		}
		#endregion

	}

	/// <summary>
	/// this class represents a read only size object in the lldom
	/// </summary>
	public class ListLabelDomPropertyReadOnlySize : ListLabelDomItem
	{
		#region Constructor
		/// <summary>
		/// Exposes only getters, so this wrapper cannot change the underlying size object.
		/// </summary>
		internal ListLabelDomPropertyReadOnlySize(ListLabelDomItem item) : base(item.Parent, item.Handle) { }
		#endregion

		#region Public methods

		#region Get
		/// <summary>
		/// Returns a .Net size object of the class size object, this method throws exceptions!
		/// </summary>
		/// <returns>size</returns>
		/// <exception cref="InvalidCastException">Thrown if cast of return value failed</exception>
		public System.Drawing.Size Get()
		{
			try
			{
				System.Drawing.Size sz = new System.Drawing.Size(
							System.Convert.ToInt32(Horizontal),
							System.Convert.ToInt32(Vertical)
							);
				return sz;
			}
			catch (System.InvalidCastException)
			{
				throw;
			}
		}

		#endregion
		#endregion

		#region Public properties
		/// <summary>
		/// Gets the horizontal value of the size object
		/// e.g. the width
		/// </summary>
		public string Horizontal
		{
			get { return this.GetProperty("Horizontal"); }
		}

		/// <summary>
		/// Gets the vertical value of the size object
		/// e.g. the height
		/// </summary>
		public string Vertical
		{
			get { return this.GetProperty("Vertical"); }
		}
		#endregion

	}

}
