/*
 * Indexed, modifiable list of IWriter items on top of IWriterCollection, with add, insert, remove,
 * clear and lookup by item or position.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IWriterList : IWriterCollection {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        IWriter this[int index] { get; set; }
        int Add(IWriter value);
        void Clear();
        bool Contains(IWriter value);
        int IndexOf(IWriter value);
        void Insert(int index, IWriter value);
        void Remove(IWriter value);
        void RemoveAt(int index);
    }
}
