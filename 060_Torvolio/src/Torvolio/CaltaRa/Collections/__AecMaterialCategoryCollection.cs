/*
 * Defines strongly typed enumerator, collection and list interfaces for AECMaterialCategory
 * objects, following the non-generic System.Collections IEnumerator, ICollection and IList
 * pattern. IAECMaterialCategoryList inherits the collection interface, so any implementation must
 * also supply Count, CopyTo, IsSynchronized, SyncRoot and GetEnumerator, the last returning
 * IAECMaterialCategoryEnumerator.
 */
using System.Collections.Generic;
using Torvolio.CaltaRa.Materials;


namespace Torvolio.CaltaRa.Collections
{

	// Enumerator
	public interface IAECMaterialCategoryEnumerator
	{
		bool MoveNext();
		AECMaterialCategory Current
		{
			get;
		}	
		void Reset();
	}
	// Collection base interface 
	public interface IAECMaterialCategoryCollection {
		void CopyTo(AECMaterialCategory[] array, int arrayIndex);
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		IAECMaterialCategoryEnumerator GetEnumerator();
	}
	// List interface
	public interface IAECMaterialCategoryList : IAECMaterialCategoryCollection
	{
		int Add(AECMaterialCategory value);
		void Clear();
		bool Contains(AECMaterialCategory value);
		int IndexOf(AECMaterialCategory value);
		void Insert(int index, AECMaterialCategory value);
		bool IsFixedSize { get; }

		bool IsReadOnly { get; }
		AECMaterialCategory this[int index] { get; set; }

		void Remove(AECMaterialCategory value);

		void RemoveAt(int index);
	}

}
