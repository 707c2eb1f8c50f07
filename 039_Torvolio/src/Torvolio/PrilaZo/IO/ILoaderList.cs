/*
 * Indexed, modifiable list of ILoader items on top of ILoaderCollection, with add, insert, remove,
 * clear and lookup by item or position.
 */
namespace Torvolio.PrilaZo.IO {
    public interface ILoaderList : ILoaderCollection {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        ILoader this[int index] { get; set; }
        int Add(ILoader value);
        void Clear();
        bool Contains(ILoader value);
        int IndexOf(ILoader value);
        void Insert(int index, ILoader value);
        void Remove(ILoader value);
        void RemoveAt(int index);
    }
}
