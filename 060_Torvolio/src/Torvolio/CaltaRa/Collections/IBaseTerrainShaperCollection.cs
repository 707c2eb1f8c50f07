/*
 * Typed collection contract for BaseTerrainShaper items, shaped like the non-generic ICollection:
 * count, sync root, array copy and typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseTerrainShaperCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper[] array, int arrayIndex);

		IBaseTerrainShaperEnumerator GetEnumerator();
	}
}
