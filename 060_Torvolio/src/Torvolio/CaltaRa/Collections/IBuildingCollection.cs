/*
 * Typed collection contract for BBuilding items: a count, synchronization flags, array copy and a
 * typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBuildingCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Model.BBuilding[] array, int arrayIndex);

		IBuildingEnumerator GetEnumerator();
	}
}
