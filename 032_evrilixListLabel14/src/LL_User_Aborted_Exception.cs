using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Thrown when the user aborted the print job or dialog.
	/// </summary>
	[Serializable]
	public class LL_User_Aborted_Exception : ListLabelException
	{
		public LL_User_Aborted_Exception(string message) : base(message) { }
	}
}
