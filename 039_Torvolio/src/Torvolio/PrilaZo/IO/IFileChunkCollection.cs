/*
 * Collection contract for FileChunk items: count, sync root, array copy and a typed enumerator.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IFileChunkCollection {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo(FileChunk[] array, int arrayIndex);
        IFileChunkEnumerator GetEnumerator();
    }
}
