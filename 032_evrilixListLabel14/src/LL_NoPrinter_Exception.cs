using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when no printer is available for the job.
	/// </summary>
	[Serializable]
	public class LL_NoPrinter_Exception : ListLabelException
	{
		public LL_NoPrinter_Exception(string message) : base(message) { }
	}
}
