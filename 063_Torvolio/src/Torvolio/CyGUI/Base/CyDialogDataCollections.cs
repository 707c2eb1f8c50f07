/*
 * Declares typed collection, enumerator and list contracts for CyDialogData, shaped like the
 * non-generic ICollection, IEnumerator and IList but fixed to that element type. ICyDialogDataList
 * adds the indexer and the editing members to the collection contract.
 */
namespace Torvolio.CyGUI.Base
{
	public interface ICyDialogDataCollection
	{
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		void CopyTo(CyDialogData[] array, int arrayIndex);

		ICyDialogDataEnumerator GetEnumerator();
	}


	public interface ICyDialogDataEnumerator
	{
		CyDialogData Current
		{
			get;
		}

		bool MoveNext();
		void Reset();
	}


	public interface ICyDialogDataList : ICyDialogDataCollection
	{
		bool IsFixedSize
		{
			get;
		}
		bool IsReadOnly
		{
			get;
		}
		CyDialogData this[int index]
		{
			get; set;
		}

		int Add(CyDialogData value);
		void Clear();
		bool Contains(CyDialogData value);
		int IndexOf(CyDialogData value);
		void Insert(int index, CyDialogData value);
		void Remove(CyDialogData value);
		void RemoveAt(int index);
	}
}
