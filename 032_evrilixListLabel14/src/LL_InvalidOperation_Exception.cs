using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when an operation does not fit the object it is used on.
	/// </summary>
	[Serializable]
	public class LL_InvalidOperation_Exception : ListLabelException
	{
		public LL_InvalidOperation_Exception(string message) : base(message) { }
	}
}
