/*
 * Collection contract for ILoader items: count, sync root, array copy and a typed enumerator.
 */
namespace Torvolio.PrilaZo.IO {
    public interface ILoaderCollection {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo(ILoader[] array, int arrayIndex);
        ILoaderEnumerator GetEnumerator();
    }
}
