using System;
using System.CodeDom;

using System.Collections.Generic;
using System.Collections;
namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for regions.
    /// </summary>
    public class ListLabelDomCollectionRegions : ListLabelDomCollectionBase
    {
        internal ListLabelDomCollectionRegions(ListLabelDomItem item)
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
                // Each region wraps the sub-item at the same position, so list order follows Dom
                // order.
                Insert(pos, new ListLabelDomRegion(DomItem[pos]));
            }
        }
        #endregion protected override void InitializeList()

        /// <summary>
        /// Copies all custom regions from the source object to the current collection.
        /// </summary>
        /// <param name="source">The source DOM object to copy from.</param>
        /// <remarks>The template regions are not copied, as they are automatically added or updated.</remarks>
        public override void CopyFrom(ListLabelDomCollectionBase source)
        {
            // Mismatched types throw before anything is cleared.
            if (!ListLabelDomHelper.ObjectsAreOfEqualType(this, source))
            {
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
            }

            // The type check above makes this cast non-null.
            ListLabelDomCollectionRegions collection = source as ListLabelDomCollectionRegions;
            // For regions copy first all elements to this collection..
            if (this.Count > 0)
            {
                this.Clear();
            }
            int j = 0;

            for (int i = 0; i < source.Count; i++)
            {
                // FromTemplate is compared with the exact string "True"; any other value,
                // including "true", counts as a custom region.
                if (collection[i].GetProperty("FromTemplate") != "True")
                {
                    // only copy custom regions, the template regions are added automatically
                    NewItem(j, source.GetItem(i).InternalObjectType);
                    j++;
                }
            }

            // .. then initialize the collection to get some new Dom objects
            InitializeList();

            j = 0;
            // .. and afterwards copy all the properties
            for (int i = 0; i < source.Count; i++)
            {
                // only copy custom regions, the template regions are added automatically
                if (collection[i].GetProperty("FromTemplate") != "True")
                {
                    // With source regions T, C1, T, C2 (T from a template), C1 goes to index 0 and
                    // C2 to index 1.
                    ListLabelDomItem dominterface = GetItem(j);
                    dominterface.CopyFrom(source.GetItem(i));
                    j++;
                }
            }
        }

        #region Indexer

        /// <summary>
        /// Inserts a region at the specified index.
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="region"> A new Dom region item. </param>
        internal void Insert(int index, ListLabelDomRegion region)
        {
            List.Insert(index, region);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomRegion this[int index]
        {
            get
            {
                return (ListLabelDomRegion)List[index];
            }
        }
        #endregion Indexer

        #region Indexer("RegionName")
        /// <summary>
        /// Searches for a region by its name in the collection.
        /// </summary>
        protected ListLabelDomRegion GetRegion(String regionName)
        {
            // Linear search returning the first match, or null when no region has the name.
            foreach (ListLabelDomRegion lets in this)
            {
                if (lets.Name == regionName)
                {
                    return lets;
                }
            }

            return null;
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional name.
        /// </summary>
        public ListLabelDomRegion this[String regionName]
        {
            get
            {
                return GetRegion(regionName);
            }
        }
        #endregion Indexer("RegionName")

        #region GetEnumerator

        /// <summary>
        /// Returns an enumerator that can iterate through the Regions.
        /// </summary>
        /// <returns>A RegionsEnumerator for the Regions.</returns>
        public ListLabelDomRegionEnumerator GetEnumerator()
        {
            return new ListLabelDomRegionEnumerator(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the Region collection class.
        /// </summary>
        public class ListLabelDomRegionEnumerator : System.Collections.IEnumerator
        {
            #region Declarations
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;
            #endregion

            internal ListLabelDomRegionEnumerator(ListLabelDomCollectionRegions mappings)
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
            public ListLabelDomRegion Current
            {
                get
                {
                    return (ListLabelDomRegion)baseEnumerator.Current;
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
