/*
 * Typed enumerator over IFileTypeDescription items, with Reset to start over.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IFileTypeDescriptionEnumerator {
        IFileTypeDescription Current { get; }
        bool MoveNext();
        void Reset();
    }
}
