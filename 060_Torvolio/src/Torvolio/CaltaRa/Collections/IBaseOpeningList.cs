/*
 * Indexed, mutable list of BaseOpening items that adds the non-generic IList members to the
 * collection contract, typed to BaseOpening. Add returns an int, and the list can be changed by
 * index or by value. IsFixedSize and IsReadOnly are exposed for callers.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IBaseOpeningList : IBaseOpeningCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Elements.BaseOpening this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Elements.BaseOpening value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Elements.BaseOpening value);

		int IndexOf(Torvolio.CaltaRa.Elements.BaseOpening value);

		void Insert(int index, Torvolio.CaltaRa.Elements.BaseOpening value);

		void Remove(Torvolio.CaltaRa.Elements.BaseOpening value);

		void RemoveAt(int index);
	}
}
