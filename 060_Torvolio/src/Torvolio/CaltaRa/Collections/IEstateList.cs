/*
 * Indexed, mutable list of BEstate items that adds the non-generic IList members to the collection
 * contract, typed to BEstate. Add returns an int, and the list can be changed by index or by
 * value. IsFixedSize and IsReadOnly are exposed for callers.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IEstateList : IEstateCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.Terrain.BEstate this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.Terrain.BEstate value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.Terrain.BEstate value);

		int IndexOf(Torvolio.CaltaRa.Elements.Terrain.BEstate value);

		void Insert(int index, Torvolio.CaltaRa.Elements.Terrain.BEstate value);

		void Remove(Torvolio.CaltaRa.Elements.Terrain.BEstate value);

		void RemoveAt(int index);
	}
}
