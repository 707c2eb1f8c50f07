/*
 * Indexed, mutable list of BBuilding items that adds the non-generic IList members to the
 * collection contract, typed to BBuilding. Add returns an int, and the list can be changed by
 * index or by value.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBuildingList : IBuildingCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Model.BBuilding this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Model.BBuilding value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Model.BBuilding value);

		int IndexOf(Torvolio.CaltaRa.Model.BBuilding value);

		void Insert(int index, Torvolio.CaltaRa.Model.BBuilding value);

		void Remove(Torvolio.CaltaRa.Model.BBuilding value);

		void RemoveAt(int index);
	}
}
