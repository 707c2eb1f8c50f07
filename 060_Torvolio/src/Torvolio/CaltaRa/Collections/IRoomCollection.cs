/*
 * Typed collection contract for BRoom items: a count, synchronization flags, array copy and a
 * typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IRoomCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Model.BRoom[] array, int arrayIndex);

		IRoomEnumerator GetEnumerator();
	}
}
