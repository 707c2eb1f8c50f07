/*
 * Typed collection contract for BEstate items: a count, synchronization flags, array copy and a
 * typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IEstateCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.Terrain.BEstate[] array, int arrayIndex);

		IEstateEnumerator GetEnumerator();
	}
}
