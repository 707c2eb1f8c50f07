// Stand-in for the Infragistics keyed sub-object collections: a list whose items are also found by key.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Infragistics.Shared
{
    public class KeyedList<T> : IEnumerable<T>, ICollection where T : KeyedSubObjectBase
    {
        protected readonly List<T> List = new List<T>();

        public int Count { get { return List.Count; } }
        bool ICollection.IsSynchronized { get { return false; } }
        object ICollection.SyncRoot { get { return List; } }

        public T this[int index] { get { return List[index]; } }

        /// <summary>The item with <paramref name="key"/>, or null: the program's callers test the result for null.</summary>
        public T this[string key]
        {
            get { return Find(key); }
        }

        /// <summary>The item with <paramref name="key"/> (case-insensitive), or null.</summary>
        public T Find(string key)
        {
            if (key == null) return null;
            foreach (T item in List)
                if (string.Equals(item.Key, key, StringComparison.OrdinalIgnoreCase)) return item;
            return null;
        }

        public bool Exists(string key) { return Find(key) != null; }

        public int IndexOf(string key)
        {
            for (int i = 0; i < List.Count; i++)
                if (string.Equals(List[i].Key, key, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        public int IndexOf(T item) { return List.IndexOf(item); }
        public bool Contains(T item) { return List.Contains(item); }
        public T GetItem(int index) { return List[index]; }

        /// <summary>
        /// An item whose key is already in the list is added beside it, and Find then returns the
        /// first one, whereas the Infragistics collections throw for a duplicate key that is not
        /// empty.
        /// </summary>
        public virtual int Add(T item) { List.Add(item); OnAdded(item); OnChanged(); return List.Count - 1; }

        public virtual void AddRange(T[] items)
        {
            foreach (T item in items) { List.Add(item); OnAdded(item); }
            OnChanged();
        }

        public virtual void Insert(int index, T item) { List.Insert(index, item); OnAdded(item); OnChanged(); }

        public virtual void Remove(T item) { if (List.Remove(item)) { OnRemoved(item); OnChanged(); } }

        public void Remove(string key) { T item = Find(key); if (item != null) Remove(item); }

        public virtual void RemoveAt(int index) { T item = List[index]; List.RemoveAt(index); OnRemoved(item); OnChanged(); }

        public virtual void Clear()
        {
            T[] old = List.ToArray();
            List.Clear();
            foreach (T item in old) OnRemoved(item);
            OnChanged();
        }

        public T[] All { get { return List.ToArray(); } }

        protected virtual void OnAdded(T item) { }
        protected virtual void OnRemoved(T item) { }
        protected virtual void OnChanged() { }

        public IEnumerator<T> GetEnumerator() { return List.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return List.GetEnumerator(); }
        void ICollection.CopyTo(Array array, int index) { ((ICollection)List).CopyTo(array, index); }
    }
}
