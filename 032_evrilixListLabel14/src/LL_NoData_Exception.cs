using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the bound data source holds no data.
	/// </summary>
	[Serializable]
	public class LL_NoData_Exception : ListLabelException
	{
		public LL_NoData_Exception(string message) : base(message) { }
	}
}
