/*
 * Typed collection contract for WallSegment items: a count, synchronization flags, array copy and
 * a typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IWallSegmentCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.Wall.WallSegment[] array, int arrayIndex);

		IWallSegmentEnumerator GetEnumerator();
	}
}
