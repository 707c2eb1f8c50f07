using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the engine refuses a parameter.
	/// </summary>
	[Serializable]
	public class LL_Parameter_Exception : ListLabelException
	{
		public LL_Parameter_Exception(string message) : base(message) { }
	}
}
