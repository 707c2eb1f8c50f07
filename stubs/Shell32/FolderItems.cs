// Stand-in for the shell's FolderItems collection: the items of a folder.
using System.Collections;
using System.Collections.Generic;

namespace Shell32
{
    public class FolderItems : IEnumerable
    {
        internal FolderItems(List<FolderItem> items)
        {
            this.items = items;
        }

        /// <summary>Gets the number of items.</summary>
        public int Count
        {
            get { return this.items.Count; }
        }

        /// <summary>Returns the item at the index passed.</summary>
        public FolderItem Item(object index)
        {
            return this.items[System.Convert.ToInt32(index)];
        }

        public IEnumerator GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        private readonly List<FolderItem> items;
    }
}
