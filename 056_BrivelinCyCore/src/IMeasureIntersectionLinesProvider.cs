using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object whose lines an automatic measure chain measures (wall sides, beam edges).
	/// </summary>
	public interface IMeasureIntersectionLinesProvider
	{
		Line3List MeasureIntersectionLines { get; }

		/// <summary>
		/// Whether the object holds other objects (a wall with its openings): a measure line that
		/// crosses none of its lines still runs through it.
		/// </summary>
		bool IsObjectContainer { get; }
	}
}
