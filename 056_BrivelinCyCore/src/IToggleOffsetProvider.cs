using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that offers the points a tool can switch its reference to (corners, ends) while
	/// it is moved or copied.
	/// </summary>
	public interface IToggleOffsetProvider
	{
		/// <summary>
		/// Adds the object's reference points for the modification; false when it has none.
		/// </summary>
		bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification);
	}
}
