using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that shows a position text (name and number given by the quantity survey).
	/// </summary>
	public interface IAutoPositionTextProvider
	{
		/// <summary>the position name</summary>
		string PosName { get; set; }

		/// <summary>the position number</summary>
		int PosNumber { get; set; }
	}
}
