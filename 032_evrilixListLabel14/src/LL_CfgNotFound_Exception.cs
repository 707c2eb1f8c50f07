using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the project or configuration file is missing.
	/// </summary>
	[Serializable]
	public class LL_CfgNotFound_Exception : ListLabelException
	{
		public LL_CfgNotFound_Exception(string message) : base(message) { }
	}
}
