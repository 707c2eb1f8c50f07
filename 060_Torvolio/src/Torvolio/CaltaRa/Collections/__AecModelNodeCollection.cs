/*
 * Defines the enumerator, collection and list interfaces typed to IAECModelNode, mirroring the
 * members of the non-generic IEnumerator, ICollection and IList. Implementers of IAECModelNodeList
 * must also satisfy IAECModelNodeCollection, whose GetEnumerator returns the typed
 * IAECModelNodeEnumerator rather than IEnumerator.
 */
using System.Collections.Generic;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Collections
{
	// Enumerator
	public interface IAECModelNodeEnumerator {
		bool MoveNext();
		IAECModelNode Current {
			get;
		}
		void Reset();
	}
	// Collection base interface
	public interface IAECModelNodeCollection {
		void CopyTo(IAECModelNode[] array, int arrayIndex);
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		IAECModelNodeEnumerator GetEnumerator();
	}
	// List interface
	public interface IAECModelNodeList : IAECModelNodeCollection
	{
		int Add(IAECModelNode value);
		void Clear();
		bool Contains(IAECModelNode value);
		int IndexOf(IAECModelNode value);
		void Insert(int index, IAECModelNode value);
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }
		IAECModelNode this[int index] { get; set; }

		void Remove(IAECModelNode value);

		void RemoveAt(int index);
	}
}
