using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the engine cannot create a temporary or output file.
	/// </summary>
	[Serializable]
	public class LL_CannotCreateTempFile_Exception : ListLabelException
	{
		public LL_CannotCreateTempFile_Exception(string message) : base(message) { }
	}
}
