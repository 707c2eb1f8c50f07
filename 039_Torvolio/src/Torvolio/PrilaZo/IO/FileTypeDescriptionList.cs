/*
 * Holds the file types a loader or writer reports, in order, in a List offered through the typed
 * list members and the non-generic IList. IncludesExtension asks each entry in turn and passes
 * over nulls, so the list has an extension when any of its types has it. Clone gives a new list
 * that refers to the same description objects. Enumeration uses a nested enumerator that reads the
 * live list by position.
 */
namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    /// <summary>
    /// The file types a loader or writer supports.
    /// </summary>
    [Serializable]
    public class FileTypeDescriptionList : IFileTypeDescriptionList, IList, ICloneable
    {
        /// <summary>
        /// Reads the list by position at each step and makes no check for changes, so adding or
        /// removing during a walk shifts what comes next; Current outside the range throws
        /// ArgumentOutOfRangeException from the list.
        /// </summary>
        [Serializable]
        private sealed class Enumerator : IFileTypeDescriptionEnumerator, IEnumerator
        {
            private readonly FileTypeDescriptionList list;
            /// <summary>
            /// -1 stands before the first entry; with one entry MoveNext gives true once, then
            /// false.
            /// </summary>
            private int index = -1;

            internal Enumerator(FileTypeDescriptionList list)
            {
                this.list = list;
            }

            public IFileTypeDescription Current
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

        public FileTypeDescriptionList()
        {
        }

        public FileTypeDescriptionList(int capacity)
        {
            // Replaces the empty list of the field initializer; a negative capacity throws
            // ArgumentOutOfRangeException.
            this.items = new List<IFileTypeDescription>(capacity);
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
            // The list itself is the lock object; it does no locking of its own.
            get { return this; }
        }

        public IFileTypeDescription this[int index]
        {
            get { return this.items[index]; }
            set { this.items[index] = value; }
        }

        object IList.this[int index]
        {
            get { return this.items[index]; }
            // A value of another type throws InvalidCastException; null is stored.
            set { this.items[index] = (IFileTypeDescription)value; }
        }

        public int Add(IFileTypeDescription value)
        {
            this.items.Add(value);
            return this.items.Count - 1;
        }

        public void AddRange(IFileTypeDescriptionCollection collection)
        {
            // The same description objects are stored, not copies.
            foreach (IFileTypeDescription chunk in collection)
            {
                this.items.Add(chunk);
            }
        }

        public void Clear()
        {
            this.items.Clear();
        }

        public bool Contains(IFileTypeDescription value)
        {
            return this.items.Contains(value);
        }

        /// <summary>Tells whether any file type of the list has the extension passed.</summary>
        public bool IncludesExtension(string extension)
        {
            // For FileTypeDescription entries the test ignores case and needs the dot: ".PDF"
            // finds ".pdf", "pdf" does not. An empty list gives false.
            return this.items.Exists(item => (item != null) && item.IncludesExtension(extension));
        }

        public int IndexOf(IFileTypeDescription value)
        {
            return this.items.IndexOf(value);
        }

        public void Insert(int index, IFileTypeDescription value)
        {
            // An index equal to Count appends.
            this.items.Insert(index, value);
        }

        public void Remove(IFileTypeDescription value)
        {
            // Only the first occurrence goes.
            this.items.Remove(value);
        }

        public void RemoveAt(int index)
        {
            this.items.RemoveAt(index);
        }

        public void CopyTo(IFileTypeDescription[] array, int arrayIndex)
        {
            this.items.CopyTo(array, arrayIndex);
        }

        public IFileTypeDescriptionEnumerator GetEnumerator()
        {
            return new Enumerator(this);
        }

        /// <summary>Returns a list holding the same file types.</summary>
        public object Clone()
        {
            FileTypeDescriptionList clone = new FileTypeDescriptionList(this.items.Count);
            // The entries are shared: changing a description object shows in both lists, while
            // adding or removing entries touches only one.
            clone.items.AddRange(this.items);
            return clone;
        }

        int IList.Add(object value)
        {
            return this.Add((IFileTypeDescription)value);
        }

        bool IList.Contains(object value)
        {
            // `as` turns a value of another type into null, so the search then looks for a null
            // entry; IndexOf and Remove below work the same way.
            return this.Contains(value as IFileTypeDescription);
        }

        int IList.IndexOf(object value)
        {
            return this.IndexOf(value as IFileTypeDescription);
        }

        void IList.Insert(int index, object value)
        {
            this.Insert(index, (IFileTypeDescription)value);
        }

        void IList.Remove(object value)
        {
            this.Remove(value as IFileTypeDescription);
        }

        /// <summary>
        /// An array of an unrelated element type makes the list throw.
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
        private List<IFileTypeDescription> items = new List<IFileTypeDescription>();
    }
}
