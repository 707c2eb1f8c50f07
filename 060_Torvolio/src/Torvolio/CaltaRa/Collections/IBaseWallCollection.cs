/*
 * Typed collection contract for BaseWall items: a count, synchronization flags, array copy and a
 * typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseWallCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.BaseWall[] array, int arrayIndex);

		IBaseWallEnumerator GetEnumerator();
	}
}
