/*
 * Collection contract for PathListItem entries: count, sync root, array copy and a typed
 * enumerator.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IPathCollection {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo(PathListItem[] array, int arrayIndex);
        IPathEnumerator GetEnumerator();
    }
}
