/*
 * Typed enumerator over WallSegment items: MoveNext advances, Current reads, Reset restarts.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IWallSegmentEnumerator
	{
		Torvolio.CaltaRa.Elements.Wall.WallSegment Current { get; }

		bool MoveNext();

		void Reset();
	}
}
