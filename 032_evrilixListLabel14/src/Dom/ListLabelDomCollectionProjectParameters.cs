using System.CodeDom;
using System.Reflection;

using System.Collections.Generic;
using System.Collections;
namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for project parameters.
    /// </summary>
    public class ListLabelDomCollectionProjectParameters : ListLabelDomCollectionBase
    {
        internal ListLabelDomCollectionProjectParameters(ListLabelDomItem item)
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
            int itemCount = DomItem.ItemCount;
            for (int pos = 0; pos < itemCount; pos++)
            {
                // The "Name" property is read when the list is built and passed to the parameter,
                // which name lookup then uses.
                Insert(pos, new ListLabelDomProjectParameter(DomItem[pos], DomItem[pos].GetProperty("Name")));
            }
        }

        /// <summary>
        /// Inserts a project parameter at the specified index.
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="line"> A new Dom parameter item. </param>
        internal void Insert(int index, ListLabelDomProjectParameter line)
        {
            // Callers supply the index; InitializeList uses the loop position so list order
            // follows Dom order.
            List.Insert(index, line);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomProjectParameter this[int index]
        {
            get
            {
                // The cast relies on only parameters being inserted.
                return (ListLabelDomProjectParameter)List[index];
            }
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional name.
        /// </summary>
        public ListLabelDomProjectParameter this[string itemName]
        {
            get
            {
                return GetItem(itemName);
            }
        }


        /// <summary>
        /// Linear search returning the first match, or null when no parameter has the name.
        /// </summary>
        private ListLabelDomProjectParameter GetItem(string itemName)
        {
            // A duplicate name hides every later parameter with that name.
            foreach (ListLabelDomProjectParameter item in this)
            {
                if (item.Name == itemName)
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns an enumerator that can iterate through the ProjectParameters.
        /// </summary>
        /// <returns>A ProjectParameterEnumerator for the ProjectParameter collection.</returns>
        public ListLabelDomProjectParameterEnumerator GetEnumerator()
        {
            return new ListLabelDomProjectParameterEnumerator(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the ProjectParameter collection class.
        /// </summary>
        public class ListLabelDomProjectParameterEnumerator : IEnumerator
        {
            #region Declarations
            private IEnumerator baseEnumerator;
            private IEnumerable temp;
            #endregion

            internal ListLabelDomProjectParameterEnumerator(ListLabelDomCollectionProjectParameters mappings)
            {
                // The cast picks the non-generic enumerator of the base list; Current casts each
                // element.
                this.temp = (IEnumerable)(mappings);
                this.baseEnumerator = temp.GetEnumerator();
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            /// <returns>The current element in the collection.</returns>
            public ListLabelDomProjectParameter Current
            {
                get
                {
                    return (ListLabelDomProjectParameter)baseEnumerator.Current;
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
