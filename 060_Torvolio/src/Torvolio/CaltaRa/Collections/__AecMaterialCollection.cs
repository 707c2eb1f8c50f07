/*
 * Declares typed iteration and list contracts for IAECMaterial. The enumerator returns
 * IAECMaterial from Current, and the collection adds Count, CopyTo, synchronization members and
 * GetEnumerator. IAECMaterialList extends the collection with Add, Insert, Remove, an indexer and
 * fixed-size and read-only flags.
 */
namespace Torvolio.CaltaRa.Collections
{
using Torvolio.CaltaRa.Materials;

	// Enumerator
	public interface IAECMaterialEnumerator
	{
		bool MoveNext();
		IAECMaterial Current
		{
			get;
		}	
		void Reset();
	}
	// Collection base interface
	public interface IAECMaterialCollection {
		void CopyTo(IAECMaterial[] array, int arrayIndex);
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		IAECMaterialEnumerator GetEnumerator();
	}
	// List interface
	public interface IAECMaterialList : IAECMaterialCollection
	{
		int Add(IAECMaterial value);
		void Clear();
		bool Contains(IAECMaterial value);
		int IndexOf(IAECMaterial value);
		void Insert(int index, IAECMaterial value);
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }
		IAECMaterial this[int index] { get; set; }

		void Remove(IAECMaterial value);

		void RemoveAt(int index);
	}

}
