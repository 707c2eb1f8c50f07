using System;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// An object that tells its length for the quantity survey; the options are the object's own
	/// (e.g. interior/exterior side, gross/net).
	/// </summary>
	public interface ILengthProvider
	{
		double GetLength(params object[] options);

		LengthResult GetLengthResult(params object[] options);
	}
}
