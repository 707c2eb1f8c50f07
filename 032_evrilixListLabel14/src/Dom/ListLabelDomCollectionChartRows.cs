using System.CodeDom;

using System.Collections.Generic;
using System.Collections;
namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for chart rows.
    /// </summary>
    public class ListLabelDomCollectionChartRows : ListLabelDomCollectionBase
    {
        internal ListLabelDomCollectionChartRows(ListLabelDomItem item)
            : base(item)
        {
        }

        #region protected override void InitializeList()
        /// <summary>
        /// Fills the collection with the Dom items
        /// </summary>
        protected override void InitializeList()
        {
            // Clearing first makes a repeated fill rebuild the list instead of appending
            // duplicates.
            Clear();

            int itemCount = DomItem.ItemCount;
            for (int pos = 0; pos < itemCount; pos++)
            {
                // Each row wraps the sub-item at the same position, so list order follows Dom
                // order.
                Insert(pos, new ListLabelDomChartRow(DomItem[pos]));
            }
        }


        #endregion protected override void InitializeList()

        #region Indexer

        /// <summary>
        /// Inserts a chart row at the specified index.
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="var"> A new Dom chart row item. </param>
        internal void Insert(int index, ListLabelDomChartRow var)
        {
            List.Insert(index, var);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomChartRow this[int index]
        {
            get
            {
                // The cast relies on only chart rows being inserted.
                return (ListLabelDomChartRow)List[index];
            }
        }
        #endregion Indexer

        #region GetEnumerator
        /// <summary>
        /// Returns an enumerator that can iterate through the ListLabelDomChartRows.
        /// </summary>
        /// <returns>A ListLabelDomChartRowEnumerator for the ListLabelDomCharts.</returns>
        public ListLabelDomChartRowEnumerator GetEnumerator()
        {
            return new ListLabelDomChartRowEnumerator(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the ListLabelDomChartRows collection class.
        /// </summary>
        public class ListLabelDomChartRowEnumerator : System.Collections.IEnumerator
        {
            #region Declarations
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;
            #endregion

            internal ListLabelDomChartRowEnumerator(ListLabelDomCollectionChartRows mappings)
            {
                // The collection is enumerated through its non-generic IEnumerable; Current casts
                // each element.
                this.temp = mappings;
                this.baseEnumerator = temp.GetEnumerator();
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            /// <returns>The current element in the collection.</returns>
            public ListLabelDomChartRow Current
            {
                get
                {
                    return (ListLabelDomChartRow)baseEnumerator.Current;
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
        #endregion GetEnumerator
    }
}
