/*
 * Collection contract for IWriter items: count, sync root, array copy and a typed enumerator.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IWriterCollection {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo(IWriter[] array, int arrayIndex);
        IWriterEnumerator GetEnumerator();
    }
}
