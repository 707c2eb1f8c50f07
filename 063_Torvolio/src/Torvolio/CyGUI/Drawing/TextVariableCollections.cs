/*
 * Declares typed collection, enumerator and list contracts for TextVariable, in the shape of the
 * non-generic ICollection, IEnumerator and IList. ITextVariableList extends the collection
 * contract with fixed-size and read-only flags, an indexer, and add, insert and remove members.
 */
using System.ComponentModel.Design;

namespace Torvolio.CyGUI.Drawing
{
	public interface ITextVariableCollection
	{
		int Count { get; }
		bool IsSynchronized { get; }
		object SyncRoot { get; }

		void CopyTo(TextVariable[] array, int arrayIndex);
		
		ITextVariableEnumerator GetEnumerator();
	}


	public interface ITextVariableEnumerator
	{
		TextVariable Current
		{
			get;
		}

		bool MoveNext();
		void Reset();
	}


	public interface ITextVariableList : ITextVariableCollection
	{
		bool IsFixedSize
		{
			get;
		}
		bool IsReadOnly
		{
			get;
		}
		TextVariable this[int index]
		{
			get; set;
		}

		int Add(TextVariable value);
		void Clear();
		bool Contains(TextVariable value);
		int IndexOf(TextVariable value);
		void Insert(int index, TextVariable value);
		void Remove(TextVariable value);
		void RemoveAt(int index);
	}


}
