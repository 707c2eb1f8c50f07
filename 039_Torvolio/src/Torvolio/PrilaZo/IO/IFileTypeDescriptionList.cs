/*
 * Indexed, modifiable list of file type descriptions built on the collection contract, with add,
 * insert, remove and lookup by item or position; IncludesExtension asks the list as a whole
 * whether it covers a given extension.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IFileTypeDescriptionList : IFileTypeDescriptionCollection {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        IFileTypeDescription this[int index] { get; set; }
        int Add(IFileTypeDescription value);
        void Clear();
        bool Contains(IFileTypeDescription value);
        int IndexOf(IFileTypeDescription value);
        void Insert(int index, IFileTypeDescription value);
        void Remove(IFileTypeDescription value);
        void RemoveAt(int index);
        bool IncludesExtension(string extension);
    }
}
