/*
 * Indexed, modifiable list of PathListItem entries on top of IPathCollection, with add, insert,
 * remove, clear and lookup by entry or position.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IPathList : IPathCollection {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        PathListItem this[int index] { get; set; }
        int Add(PathListItem value);
        void Clear();
        bool Contains(PathListItem value);
        int IndexOf(PathListItem value);
        void Insert(int index, PathListItem value);
        void Remove(PathListItem value);
        void RemoveAt(int index);
    }
}
