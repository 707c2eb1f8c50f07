/*
 * Typed collection contract for BStory items: a count, synchronization flags, array copy and a
 * typed enumerator.
 */
using System.Runtime.CompilerServices;

namespace Torvolio.CaltaRa.Collections
{
	public interface IStoryCollection
	{
		int Count { get; }

		bool IsSynchronized { get; }

		object SyncRoot { get; }

		void CopyTo(Torvolio.CaltaRa.Model.BStory[] array, int arrayIndex);

		IStoryEnumerator GetEnumerator();
	}
}
