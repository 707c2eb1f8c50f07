using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the designer is not available.
	/// </summary>
	[Serializable]
	public class LL_NoDesigner_Exception : ListLabelException
	{
		public LL_NoDesigner_Exception(string message) : base(message) { }
	}
}
