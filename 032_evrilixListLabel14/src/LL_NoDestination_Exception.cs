using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when no output destination is set.
	/// </summary>
	[Serializable]
	public class LL_NoDestination_Exception : ListLabelException
	{
		public LL_NoDestination_Exception(string message) : base(message) { }
	}
}
