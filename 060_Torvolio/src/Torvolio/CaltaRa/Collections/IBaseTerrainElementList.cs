/*
 * Indexed, mutable list of BaseTerrainElement items that adds the non-generic IList members to the
 * collection contract, typed to BaseTerrainElement. The interface is declared partial, so other
 * files may add members to this same interface. Add returns an int, and the list can be changed by
 * index or by value.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public partial interface IBaseTerrainElementList : IBaseTerrainElementCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement value);

		int IndexOf(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement value);

		void Insert(int index, Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement value);

		void Remove(Torvolio.CaltaRa.Elements.Terrain.BaseTerrainElement value);

		void RemoveAt(int index);
	}
}
