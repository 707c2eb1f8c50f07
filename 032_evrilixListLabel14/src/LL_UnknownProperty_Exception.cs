using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the DOM object has no property or sub-object of that name.
	/// </summary>
	[Serializable]
	public class LL_UnknownProperty_Exception : ListLabelException
	{
		public LL_UnknownProperty_Exception(string message) : base(message) { }
	}
}
