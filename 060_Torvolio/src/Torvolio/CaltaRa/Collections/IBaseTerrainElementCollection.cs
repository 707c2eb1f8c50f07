/*
 * Typed collection contract for BaseTerrainElement items, shaped like the non-generic ICollection:
 * count, sync root, array copy and typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseTerrainElementCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement[] array, int arrayIndex);

		IBaseTerrainElementEnumerator GetEnumerator();
	}
}
