using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Base of every error the component reports; LLException.CheckReturn turns the engine's
	/// negative return codes into it or into one of its specific subclasses.
	/// </summary>
	[Serializable]
	public class ListLabelException : Exception
	{
		public ListLabelException(string message) : base(message) { }
	}
}
