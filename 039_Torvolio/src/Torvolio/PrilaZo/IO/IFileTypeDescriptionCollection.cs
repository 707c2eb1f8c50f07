/*
 * Collection contract for IFileTypeDescription items offering count, sync root, array copy and a
 * typed enumerator.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IFileTypeDescriptionCollection {
        int Count { get; }
        bool IsSynchronized { get; }
        object SyncRoot { get; }
        void CopyTo(IFileTypeDescription[] array, int arrayIndex);
        IFileTypeDescriptionEnumerator GetEnumerator();
    }
}
