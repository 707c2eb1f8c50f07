using System.CodeDom;
using System.Collections;
using System.Collections.Generic;

namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for the footer lines of a table.
    /// </summary>
    public class ListLabelDomCollectionTableLinesFooter : ListLabelDomCollectionTableLinesBase
    {
        internal ListLabelDomCollectionTableLinesFooter(ListLabelDomItem item)
            : base(item)
        {
        }

        /// <summary>
        /// Fills the collection with the Dom items
        /// </summary>
        protected override void InitializeList()
        {
            // Any entries from an earlier fill are dropped first, so calling this again rebuilds
            // the list rather than appending duplicates.
            Clear();
            // The count is read once, so the loop walks exactly the sub-items present when the
            // fill starts.
            int itemCount = DomItem.ItemCount;
            ListLabelDomTableLineFooter item;
            for (int pos = 0; pos < itemCount; pos++)
            {
                // Each wrapper is built over the sub-item at the same position, keeping collection
                // order equal to Dom order.
                item = new ListLabelDomTableLineFooter(DomItem[pos]);
                Insert(pos, item);
            }
        }

        /// <summary>
        /// Searches for a specified table line by its name in the collection.
        /// </summary>
        /// <param name="itemName">The name of the table line to be found.</param>
        /// <returns>The ListLabelDomTableLineFooter object or null, if no corresponding object could be found.</returns>
        private ListLabelDomTableLineFooter GetItem(string itemName)
        {
            // The search is linear and returns the first match, so if two lines share a name only
            // the earlier one can be reached by name.
            foreach (ListLabelDomTableLineFooter item in this)
            {
                if (item.Name == itemName)
                {
                    return item;
                }
            }
            // A missing name yields null rather than an exception, so callers of the string
            // indexer must check the result.
            return null;
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomTableLineFooter this[int index]
        {
            get
            {
                // The cast assumes only footer lines were inserted, which InitializeList
                // guarantees for this collection.
                return (ListLabelDomTableLineFooter)List[index];
            }
        }


        /// <summary>
        /// Indexer property to access an object of the collection by its positional name.
        /// </summary>
        public ListLabelDomTableLineFooter this[string itemName]
        {
            get
            {
                return GetItem(itemName);
            }
        }

        /// <summary>
        /// Returns an enumerator that can iterate through the ListLabelDomTableLineFooter.
        /// </summary>
        /// <returns>A ListLabelDomTableLineFooterEnumerator for the ListLabelDomTableLineFooter.</returns>
        public ListLabelDomTableLineFooterEnumerator GetEnumerator()
        {
            return new ListLabelDomTableLineFooterEnumerator(this);
        }

        /// <summary>
        /// Creates a new footer line.
        /// </summary>
        /// <returns>A new footer table line Dom object</returns>
        public ListLabelDomTableLineFooter AddNew()
        {
            // The new line is handed this collection as its parent; the method itself adds nothing
            // to the list.
            return new ListLabelDomTableLineFooter(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the ListLabelDomTableLineFooter collection class.
        /// </summary>
        public class ListLabelDomTableLineFooterEnumerator : IEnumerator
        {
            #region Declarations
            private IEnumerator baseEnumerator;
            private IEnumerable temp;
            #endregion

            internal ListLabelDomTableLineFooterEnumerator(ListLabelDomCollectionTableLinesFooter mappings)
            {
                // The cast selects the non-generic enumerator of the base list, which the typed
                // Current below then casts per element.
                this.temp = (IEnumerable)(mappings);
                this.baseEnumerator = temp.GetEnumerator();
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            /// <returns>The current element in the collection.</returns>
            public ListLabelDomTableLineFooter Current
            {
                get
                {
                    // Throws InvalidCastException if an element of another type is in the list.
                    return (ListLabelDomTableLineFooter)baseEnumerator.Current;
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
