using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object whose lines an automatic measure chain measures (wall sides, beam edges).
	/// </summary>
	public interface IMeasureIntersectionLinesProvider
	{
		Line3List MeasureIntersectionLines { get; }
	}
}
