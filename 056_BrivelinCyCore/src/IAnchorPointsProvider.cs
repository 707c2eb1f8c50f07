using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object with points a measure can be anchored to (it follows them when they move).
	/// </summary>
	public interface IAnchorPointsProvider
	{
		Vector3List AnchorPoints { get; }
	}
}
