/*
 * Indexed, mutable list of BaseTerrainShaper items that adds the non-generic IList members to the
 * collection contract, typed to BaseTerrainShaper. Add returns an int, and the list can be changed
 * by index or by value. IsFixedSize and IsReadOnly are exposed for callers.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseTerrainShaperList : IBaseTerrainShaperCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper value);

		int IndexOf(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper value);

		void Insert(int index, Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper value);

		void Remove(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainShaper value);

		void RemoveAt(int index);
	}
}
