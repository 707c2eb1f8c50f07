/*
 * Declares a three-level typed contract for BaseLayer items. IBaseLayerEnumerator walks them;
 * IBaseLayerCollection counts them, copies them into an array from arrayIndex and hands out that
 * enumerator; IBaseLayerList adds indexing, insertion and removal.
 */
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Collections
{
	// Enumerator
	public interface IBaseLayerEnumerator {
		bool MoveNext();
		BaseLayer Current {
			get;
		}
		void Reset();
	}
	// Collection base interface
	public interface IBaseLayerCollection {
		void CopyTo(BaseLayer[] array, int arrayIndex);
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		IBaseLayerEnumerator GetEnumerator();
	}
	// List interface
	public interface IBaseLayerList : IBaseLayerCollection
	{
		int Add(BaseLayer value);
		void Clear();
		bool Contains(BaseLayer value);
		int IndexOf(BaseLayer value);
		void Insert(int index, BaseLayer value);
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }
		BaseLayer this[int index] { get; set; }

		void Remove(BaseLayer value);

		void RemoveAt(int index);
	}

}
