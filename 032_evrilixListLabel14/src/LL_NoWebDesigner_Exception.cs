using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the designer is asked for inside a web application.
	/// </summary>
	[Serializable]
	public class LL_NoWebDesigner_Exception : ListLabelException
	{
		public LL_NoWebDesigner_Exception(string message) : base(message) { }
	}
}
