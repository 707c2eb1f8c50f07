/*
 * Declares the quantity kinds Length, Area and Volume, along with a typed collection, enumerator
 * and list contract for QuantitiesVisibility items. The members match those of the non-generic
 * ICollection, IEnumerator and IList, with the element type fixed. IQuantitiesVisibilityList
 * extends the collection interface.
 */
using Torvolio.CyCore;
using Torvolio.CaltaRa.Model;

namespace Torvolio.PlugIns.Quantities
{
	public enum QuantitiesType
	{
		Length = 0,
		Area = 1,
		Volume = 2,
	}

	public interface IQuantitiesVisibilityCollection
	{
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		void CopyTo(QuantitiesVisibility[] array, int arrayIndex);

		IQuantitiesVisibilityEnumerator GetEnumerator();
	}

	public interface IQuantitiesVisibilityEnumerator
	{
		QuantitiesVisibility Current { get; }

		bool MoveNext();
		void Reset();
	}

	public interface IQuantitiesVisibilityList: IQuantitiesVisibilityCollection
	{
		bool IsFixedSize { get; }
		bool IsReadOnly { get; }
		QuantitiesVisibility this[int index] { get; set; }

		int Add(QuantitiesVisibility value);
		void Clear();
		bool Contains(QuantitiesVisibility value);
		int IndexOf(QuantitiesVisibility value);
		void Insert(int index, QuantitiesVisibility value);
		void Remove(QuantitiesVisibility value);
		void RemoveAt(int index);
	}
}
