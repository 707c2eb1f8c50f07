/*
 * Declares typed collection, enumerator and list contracts for ICyDialogFellowObject, mirroring
 * the non-generic ICollection, IEnumerator and IList with that element type. A fellow object has a
 * settable ParentDialogObject that links it to an ICyDialogObject, which reports its fellows
 * through HasFellowObjects and FellowObjects.
 */
namespace Torvolio.CyGUI.Base
{
	public interface ICyDialogFellowObject
	{
		ICyDialogObject ParentDialogObject
		{
			get; set;
		}
	}


	public interface ICyDialogFellowObjectCollection
	{
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		void CopyTo(ICyDialogFellowObject[] array, int arrayIndex);

		ICyDialogFellowObjectEnumerator GetEnumerator();
	}


	public interface ICyDialogFellowObjectEnumerator
	{
		ICyDialogFellowObject Current
		{
			get;
		}

		bool MoveNext();
		void Reset();
	}


	public interface ICyDialogFellowObjectList : ICyDialogFellowObjectCollection
	{
		bool IsFixedSize
		{
			get;
		}
		bool IsReadOnly
		{
			get;
		}
		ICyDialogFellowObject this[int index]
		{
			get; set;
		}

		int Add(ICyDialogFellowObject value);
		void Clear();
		bool Contains(ICyDialogFellowObject value);
		int IndexOf(ICyDialogFellowObject value);
		void Insert(int index, ICyDialogFellowObject value);
		void Remove(ICyDialogFellowObject value);
		void RemoveAt(int index);
	}
}
