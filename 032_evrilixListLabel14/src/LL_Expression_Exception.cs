using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when an expression is invalid.
	/// </summary>
	[Serializable]
	public class LL_Expression_Exception : ListLabelException
	{
		public LL_Expression_Exception(string message) : base(message) { }
	}
}
