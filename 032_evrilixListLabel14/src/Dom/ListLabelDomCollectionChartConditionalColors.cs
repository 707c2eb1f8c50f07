using System.Collections.Generic;
using System.Collections;
namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for ChartConditionalColors.
    /// </summary>
    public class ListLabelDomCollectionChartConditionalColors : ListLabelDomCollectionBase
    {
        internal ListLabelDomCollectionChartConditionalColors(ListLabelDomItem item)
            : base(item)
        {
        }

        #region InitializeList

        /// <summary>
        /// Fills the collection with the Dom items.
        /// </summary>
        protected override void InitializeList()
        {
            // Clearing first makes a repeated fill rebuild the list instead of appending
            // duplicates.
            Clear();
            int itemCount = DomItem.ItemCount;

            for (int pos = 0; pos < itemCount; pos++)
            {
                // Each colour wraps the sub-item at the same position, so list order follows Dom
                // order.
                Insert(pos, new ListLabelDomPropertyChartConditionalColor(DomItem[pos]));
            }
        }

        #endregion InitializeList

        /// <summary>
        /// Inserts the ChartConditionalColors at the specified index.
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="template"> A new Dom ChartConditionalColors item. </param>
        internal void Insert(int index, ListLabelDomPropertyChartConditionalColor template)
        {
            List.Insert(index, template);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomPropertyChartConditionalColor this[int index]
        {
            get
            {
                // The cast relies on only conditional colours being inserted.
                return (ListLabelDomPropertyChartConditionalColor)List[index];
            }
        }

        #region GetEnumerator

        /// <summary>
        /// Returns an enumerator that can iterate through the ListLabelDomChartConditionalColors.
        /// </summary>
        /// <returns>A ListLabelDomChartConditionalColorsEnumerator for the ListLabelDomChartConditionalColors.</returns>
        public ListLabelDomChartConditionalColorsEnumerator GetEnumerator()
        {
            return new ListLabelDomChartConditionalColorsEnumerator(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the ListLabelDomChartConditionalColors collection class.
        /// </summary>
        public class ListLabelDomChartConditionalColorsEnumerator : System.Collections.IEnumerator
        {
            #region Declarations
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;
            #endregion

            internal ListLabelDomChartConditionalColorsEnumerator(ListLabelDomCollectionChartConditionalColors mappings)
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
            public ListLabelDomPropertyChartConditionalColor Current
            {
                get
                {
                    return (ListLabelDomPropertyChartConditionalColor)baseEnumerator.Current;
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
