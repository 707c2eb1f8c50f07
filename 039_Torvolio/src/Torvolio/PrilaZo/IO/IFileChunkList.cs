/*
 * Indexed FileChunk list over IFileChunkCollection; besides add, insert and remove by object or
 * position, ContainsChunk and RemoveChunk address chunks by their FourCC ID.
 */
namespace Torvolio.PrilaZo.IO {
    public interface IFileChunkList : IFileChunkCollection {
        bool IsFixedSize { get; }
        bool IsReadOnly { get; }
        FileChunk this[int index] { get; set; }
        int Add(FileChunk value);
        void Clear();
        bool Contains(FileChunk value);
        bool ContainsChunk(FourCC chunkID);
        int IndexOf(FileChunk value);
        void Insert(int index, FileChunk value);
        void Remove(FileChunk value);
        void RemoveAt(int index);
        void RemoveChunk(FourCC chunkID);
    }
}
