/*
 * Indexed, mutable list of BRoom items that adds the non-generic IList members to the collection
 * contract, typed to BRoom. Add returns an int, and the list can be changed by index or by value.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IRoomList : IRoomCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Model.BRoom this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Model.BRoom value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Model.BRoom value);

		int IndexOf(Torvolio.CaltaRa.Model.BRoom value);

		void Insert(int index, Torvolio.CaltaRa.Model.BRoom value);

		void Remove(Torvolio.CaltaRa.Model.BRoom value);

		void RemoveAt(int index);
	}
}
