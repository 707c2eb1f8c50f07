/*
 * Typed collection contract for BaseOpening items: a count, synchronization flags, array copy and
 * a typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseOpeningCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.BaseOpening[] array, int arrayIndex);

		IBaseOpeningEnumerator GetEnumerator();
	}
}
