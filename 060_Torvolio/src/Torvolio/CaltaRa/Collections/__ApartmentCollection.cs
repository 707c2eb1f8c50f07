/*
 * Declares typed enumerator, collection and list contracts for BApartment objects, matching the
 * member set of the non-generic IEnumerator, ICollection and IList. IApartmentList builds on
 * IApartmentCollection, so a list also exposes a count, array copy, synchronization members and a
 * typed enumerator.
 */
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Collections
{
	// Enumerator
	public interface IApartmentEnumerator {
		bool MoveNext();
		BApartment Current {
			get;
		}
		void Reset();
	}
	// Collection base interface
	public interface IApartmentCollection {
		void CopyTo(BApartment[] array, int arrayIndex);
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		IApartmentEnumerator GetEnumerator();
	}
	// List interface
	public interface IApartmentList : IApartmentCollection
	{
		int Add(BApartment value);
		void Clear();
		bool Contains(BApartment value);
		int IndexOf(BApartment value);
		void Insert(int index, BApartment value);
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }
		BApartment this[int index] { get; set; }

		void Remove(BApartment value);

		void RemoveAt(int index);
	}
}
