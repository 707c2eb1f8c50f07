/*
 * Keeps FileChunks in order in a List and offers it through both the typed chunk-list members and
 * the non-generic IList. IndexOfChunk, ContainsChunk and RemoveChunk find chunks by id and pass
 * over null entries, while the list itself takes nulls and duplicates. Copy and Clone give a list
 * of cloned chunks, whereas AddRange and the indexer store the same chunk objects. Enumeration
 * uses a nested enumerator that reads the live list by position.
 */
namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    /// <summary>
    /// An ordered list of <see cref="FileChunk"/>s, as read from or written to a chunked file.
    /// </summary>
    [Serializable]
    public class FileChunkList : IFileChunkList, IList, ICloneable
    {
        /// <summary>
        /// Reads the list by position at each step and makes no check for changes: removing a chunk
        /// ahead shortens the walk, and inserting one before the current position makes the current
        /// chunk come again. Current before the first MoveNext or after the end throws
        /// ArgumentOutOfRangeException from the list.
        /// </summary>
        [Serializable]
        private sealed class Enumerator : IFileChunkEnumerator, IEnumerator
        {
            private readonly FileChunkList list;
            /// <summary>
            /// -1 stands before the first chunk; MoveNext steps first and then compares. With two
            /// chunks the calls give index 0 true, 1 true, 2 false.
            /// </summary>
            private int index = -1;

            internal Enumerator(FileChunkList list)
            {
                this.list = list;
            }

            public FileChunk Current
            {
                get { return this.list.items[this.index]; }
            }

            object IEnumerator.Current
            {
                get { return Current; }
            }

            public bool MoveNext()
            {
                return ++this.index < this.list.items.Count;
            }

            public void Reset()
            {
                this.index = -1;
            }
        }

        public FileChunkList()
        {
        }

        public FileChunkList(int capacity)
        {
            // Replaces the empty list of the field initializer; a negative capacity throws
            // ArgumentOutOfRangeException.
            this.items = new List<FileChunk>(capacity);
        }

        public int Count
        {
            get { return this.items.Count; }
        }

        public bool IsFixedSize
        {
            get { return false; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        public bool IsSynchronized
        {
            get { return false; }
        }

        public object SyncRoot
        {
            // The list itself is the lock object; it does no locking of its own, as IsSynchronized
            // says.
            get { return this; }
        }

        public FileChunk this[int index]
        {
            get { return this.items[index]; }
            set { this.items[index] = value; }
        }

        object IList.this[int index]
        {
            get { return this.items[index]; }
            // A value of another type throws InvalidCastException; null is stored.
            set { this.items[index] = (FileChunk)value; }
        }

        public int Add(FileChunk value)
        {
            this.items.Add(value);
            return this.items.Count - 1;
        }

        public void AddRange(IFileChunkCollection collection)
        {
            // The same chunk objects are stored, not copies, so changing a chunk shows in both
            // collections.
            foreach (FileChunk chunk in collection)
            {
                this.items.Add(chunk);
            }
        }

        public void Clear()
        {
            this.items.Clear();
        }

        public bool Contains(FileChunk value)
        {
            // FileChunk keeps object equality, so this finds the same object, not a chunk with
            // equal id and data.
            return this.items.Contains(value);
        }

        /// <summary>Tells whether a chunk with the id passed is in the list.</summary>
        public bool ContainsChunk(FourCC chunkID)
        {
            return this.IndexOfChunk(chunkID) >= 0;
        }

        public int IndexOf(FileChunk value)
        {
            return this.items.IndexOf(value);
        }

        /// <summary>Returns the index of the first chunk with the id passed, or -1.</summary>
        public int IndexOfChunk(FourCC chunkID)
        {
            // The first match in list order wins; -1 when none has the id.
            return this.items.FindIndex(chunk => (chunk != null) && (chunk.ChunkID == chunkID));
        }

        public void Insert(int index, FileChunk value)
        {
            // An index equal to Count appends.
            this.items.Insert(index, value);
        }

        public void Remove(FileChunk value)
        {
            // Only the first occurrence goes; nothing happens when the chunk is absent.
            this.items.Remove(value);
        }

        public void RemoveAt(int index)
        {
            this.items.RemoveAt(index);
        }

        /// <summary>Removes every chunk with the id passed.</summary>
        public void RemoveChunk(FourCC chunkID)
        {
            // Null entries are kept.
            this.items.RemoveAll(chunk => (chunk != null) && (chunk.ChunkID == chunkID));
        }

        public void CopyTo(FileChunk[] array, int arrayIndex)
        {
            this.items.CopyTo(array, arrayIndex);
        }

        public IFileChunkEnumerator GetEnumerator()
        {
            return new Enumerator(this);
        }

        /// <summary>Returns a list holding copies of the chunks.</summary>
        public FileChunkList Copy()
        {
            FileChunkList clone = new FileChunkList(this.items.Count);

            foreach (FileChunk chunk in this.items)
            {
                // FileChunk.Clone gives each copy its own data array, so writing to a copy leaves
                // the original chunk unchanged; null entries stay null.
                clone.items.Add(chunk == null ? null : (FileChunk)chunk.Clone());
            }

            return clone;
        }

        public object Clone()
        {
            return this.Copy();
        }

        int IList.Add(object value)
        {
            return this.Add((FileChunk)value);
        }

        bool IList.Contains(object value)
        {
            // `as` turns a value of another type into null, so the search then looks for a null
            // entry; IndexOf and Remove below work the same way, while Add and Insert cast and
            // throw.
            return this.Contains(value as FileChunk);
        }

        int IList.IndexOf(object value)
        {
            return this.IndexOf(value as FileChunk);
        }

        void IList.Insert(int index, object value)
        {
            this.Insert(index, (FileChunk)value);
        }

        void IList.Remove(object value)
        {
            this.Remove(value as FileChunk);
        }

        /// <summary>
        /// Works on a FileChunk or object array; an array of an unrelated element type makes the
        /// list throw.
        /// </summary>
        void ICollection.CopyTo(Array array, int index)
        {
            ((ICollection)this.items).CopyTo(array, index);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return new Enumerator(this);
        }

        /// <summary>
        /// Not readonly because the capacity constructor replaces it.
        /// </summary>
        private List<FileChunk> items = new List<FileChunk>();
    }
}
