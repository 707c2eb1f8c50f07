/*
 * Indexed, mutable list of BStory items that adds the non-generic IList members to the collection
 * contract, typed to BStory. Add returns an int, and the list can be changed by index or by value.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IStoryList : IStoryCollection
	{
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }

		Torvolio.CaltaRa.Model.BStory this[int index] { get; set; }

		int Add(Torvolio.CaltaRa.Model.BStory value);

		void Clear();

		bool Contains(Torvolio.CaltaRa.Model.BStory value);

		int IndexOf(Torvolio.CaltaRa.Model.BStory value);

		void Insert(int index, Torvolio.CaltaRa.Model.BStory value);

		void Remove(Torvolio.CaltaRa.Model.BStory value);

		void RemoveAt(int index);
	}
}
