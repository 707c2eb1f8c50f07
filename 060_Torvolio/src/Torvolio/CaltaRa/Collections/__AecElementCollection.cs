/*
 * Declares typed contracts for sequences of IAECElement: an enumerator with MoveNext, Current and
 * Reset, a read side with count, array copy and synchronization root, and a list that adds
 * index-based editing on top of it. Together they follow the non-generic IEnumerator, ICollection
 * and IList shapes, typed to IAECElement.
 */
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Collections
{
#region AECElementCollection
	// Enumerator
	public interface IAECElementEnumerator {
		bool MoveNext();
		IAECElement Current {
			get;
		}
		void Reset();
	}
	// Collection base interface
	public interface IAECElementCollection {
		void CopyTo(IAECElement[] array, int arrayIndex);
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		IAECElementEnumerator GetEnumerator();
	}
	// List interface
	public interface IAECElementList : IAECElementCollection
	{
		int Add(IAECElement value);
		void Clear();
		bool Contains(IAECElement value);
		int IndexOf(IAECElement value);
		void Insert(int index, IAECElement value);
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }
		IAECElement this[int index] { get; set; }

		void Remove(IAECElement value);

		void RemoveAt(int index);
	}
#endregion

}
