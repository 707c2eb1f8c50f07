using System;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// An object that tells its area for the quantity survey; the options are the object's own
	/// (e.g. interior/exterior side, gross/net).
	/// </summary>
	public interface IAreaProvider
	{
		double GetArea(params object[] options);

		AreaResult GetAreaResult(params object[] options);
	}
}
