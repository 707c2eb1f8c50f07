namespace Torvolio.CyCatalog.Addresses
{
	/// <summary>
	/// Defines the posible options for postal code searches. Multiple search
	/// options can be defined through elemntary set operations. (e.g. LowerLimit | UpperLimit).
	/// </summary>
	public enum PostalCodeSearchOption
	{
		/// <summary>
		/// A string based full text search.
		/// </summary>
		All				= 0,		
		/// <summary>
		/// A search based only on the lower postal code.
		/// </summary>
		LowerLimit		= 1,
		/// <summary>
		/// A search based only on the upper postal code.
		/// </summary>
		UpperLimit		= 2,
		/// <summary>
		/// A search based on the lower and upper postal code.
		/// </summary>
		LowerUpperLimit	= 3
	};
}
