using System;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// An object that tells its volume for the quantity survey; the options are the object's own
	/// (e.g. interior/exterior side, gross/net).
	/// </summary>
	public interface IVolumeProvider
	{
		double GetVolume(params object[] options);

		VolumeResult GetVolumeResult(params object[] options);
	}
}
