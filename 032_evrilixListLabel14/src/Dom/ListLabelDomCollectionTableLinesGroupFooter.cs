using System.CodeDom;

using System.Collections.Generic;
using System.Collections;
namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for the group footer lines of a table.
    /// </summary>
    public class ListLabelDomCollectionTableLinesGroupFooter : ListLabelDomCollectionTableLinesBase
    {
        internal ListLabelDomCollectionTableLinesGroupFooter(ListLabelDomItem item)
            : base(item)
        {
        }

        /// <summary>
        /// Fills the collection with the Dom items
        /// </summary>
        protected override void InitializeList()
        {
            // Clearing first makes a repeated fill rebuild the list instead of appending
            // duplicates.
            Clear();
            // The count is read once, so only sub-items present at the start of the fill are
            // wrapped.
            int itemCount = DomItem.ItemCount;
            ListLabelDomTableLineGroupFooter item;
            for (int pos = 0; pos < itemCount; pos++)
            {
                // Each wrapper is built over the sub-item at the same position, so list order
                // follows Dom order.
                item = new ListLabelDomTableLineGroupFooter(DomItem[pos]);
                Insert(pos, item);
            }
        }

        /// <summary>
        /// Searches for a specified table line by its name in the collection.
        /// </summary>
        /// <param name="itemName">The name of the table line to be found.</param>
        /// <returns>The ListLabelDomTableLineGroupFooter object or null, if no corresponding object could be found.</returns>
        private ListLabelDomTableLineGroupFooter GetItem(string itemName)
        {
            // Linear search returning the first match; a duplicate name hides every later line of
            // that name.
            foreach (ListLabelDomTableLineGroupFooter item in this)
            {
                if (item.Name == itemName)
                {
                    return item;
                }
            }
            // An unknown name gives null rather than an exception, so the string indexer can
            // return null.
            return null;
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomTableLineGroupFooter this[int index]
        {
            get
            {
                // The cast relies on InitializeList inserting only group footer lines.
                return (ListLabelDomTableLineGroupFooter)List[index];
            }
        }


        /// <summary>
        /// Indexer property to access an object of the collection by its positional name.
        /// </summary>
        public ListLabelDomTableLineGroupFooter this[string itemName]
        {
            get
            {
                return GetItem(itemName);
            }
        }

        /// <summary>
        /// Returns an enumerator that can iterate through the ListLabelDomTableLineGroupFooter.
        /// </summary>
        /// <returns>A ListLabelDomTableLineGroupFooterEnumerator for the ListLabelDomTableLineGroupFooter.</returns>
        public ListLabelDomTableLineGroupFooterEnumerator GetEnumerator()
        {
            return new ListLabelDomTableLineGroupFooterEnumerator(this);
        }

        /// <summary>
        /// Creates a new group footer line.
        /// </summary>
        /// <returns>A new group footer table line Dom object</returns>
        public ListLabelDomTableLineGroupFooter AddNew()
        {
            // The new line receives this collection as its parent; nothing is added to the list
            // here.
            return new ListLabelDomTableLineGroupFooter(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the ListLabelDomTableLineGroupFooter collection class.
        /// </summary>
        public class ListLabelDomTableLineGroupFooterEnumerator : IEnumerator
        {
            #region Declarations
            private IEnumerator baseEnumerator;
            private IEnumerable temp;
            #endregion

            internal ListLabelDomTableLineGroupFooterEnumerator(ListLabelDomCollectionTableLinesGroupFooter mappings)
            {
                // The cast picks the non-generic enumerator of the base list, whose elements
                // Current casts one by one.
                this.temp = (IEnumerable)(mappings);
                this.baseEnumerator = temp.GetEnumerator();
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            /// <returns>The current element in the collection.</returns>
            public ListLabelDomTableLineGroupFooter Current
            {
                get
                {
                    // Throws InvalidCastException if an element of another type is in the list.
                    return (ListLabelDomTableLineGroupFooter)baseEnumerator.Current;
                }
            }

            object System.Collections.IEnumerator.Current
            {
                get
                {
                    return baseEnumerator.Current;
                }
            }

            /// <summary>
            /// Advances the enumerator to the next element of the collection.
            /// </summary>
            /// <returns><b>true</b> if the enumerator was successfully advanced to the next element; <b>false</b> if the enumerator has passed the end of the collection.</returns>
            public bool MoveNext()
            {
                return baseEnumerator.MoveNext();
            }

            bool System.Collections.IEnumerator.MoveNext()
            {
                return baseEnumerator.MoveNext();
            }

            /// <summary>
            /// Sets the enumerator to its initial position, which is before the first element in the collection. 
            /// </summary>
            public void Reset()
            {
                baseEnumerator.Reset();
            }

            void System.Collections.IEnumerator.Reset()
            {
                baseEnumerator.Reset();
            }
        }
    }
}
