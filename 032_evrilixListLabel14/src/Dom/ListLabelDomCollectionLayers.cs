using System;
using System.CodeDom;

using System.Collections.Generic;
using System.Collections;
namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for layers.
    /// </summary>
    public class ListLabelDomCollectionLayers : ListLabelDomCollectionBase
    {
        internal ListLabelDomCollectionLayers(ListLabelDomItem item)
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
                // Each layer wraps the sub-item at the same position, so list order follows Dom
                // order.
                Insert(pos, new ListLabelDomLayer(DomItem[pos]));
            }
        }
        #endregion protected override void InitializeList()

        /// <summary>
        /// Copies all custom layers from the source object to the current collection.
        /// </summary>
        /// <param name="source">The source DOM object to copy from.</param>
        /// <remarks>The template layers are not copied, as they are automatically added or updated.</remarks>
        public override void CopyFrom(ListLabelDomCollectionBase source)
        {
            // Mismatched types throw before anything is cleared.
            if (!ListLabelDomHelper.ObjectsAreOfEqualType(this, source))
            {
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
            }

            // The type check above makes this cast non-null.
            ListLabelDomCollectionLayers collection = source as ListLabelDomCollectionLayers;
            // For layers copy first all elements to this collection..
            if (this.Count > 0)
            {
                this.Clear();
            }
            int j = 0;

            for (int i = 0; i < source.Count; i++)
            {
                // FromTemplate is compared with the exact string "True"; any other value,
                // including "true", counts as a custom layer.
                if (collection[i].FromTemplate != "True")
                {
                    // only copy custom layers, the template layers are added automatically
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
                // only copy custom layers, the template layers are added automatically
                if (collection[i].FromTemplate != "True")
                {
                    // With source layers T, C1, T, C2 (T from a template), C1 goes to index 0 and
                    // C2 to index 1.
                    ListLabelDomItem dominterface = GetItem(j);
                    dominterface.CopyFrom(source.GetItem(i));
                    j++;
                }
            }
        }

        #region Indexer

        /// <summary>
        /// Inserts a layer at the specified index.
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="layer"> A new Dom layer item. </param>
        internal void Insert(int index, ListLabelDomLayer layer)
        {
            List.Insert(index, layer);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomLayer this[int index]
        {
            get
            {
                return (ListLabelDomLayer)List[index];
            }
        }
        #endregion Indexer

        #region Indexer("LayerName")
        /// <summary>
        /// Searches for a layer by its name in the collection.
        /// </summary>
        protected ListLabelDomLayer GetLayer(String layerName)
        {
            // Linear search returning the first match, or null when no layer has the name.
            foreach (ListLabelDomLayer lets in this)
            {
                if (lets.Name == layerName)
                {
                    return lets;
                }
            }

            return null;
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional name.
        /// </summary>
        public ListLabelDomLayer this[String layerName]
        {
            get
            {
                return GetLayer(layerName);
            }
        }
        #endregion Indexer("LayerName")

        #region GetEnumerator

        /// <summary>
        /// Returns an enumerator that can iterate through the Layers.
        /// </summary>
        /// <returns>A LayersEnumerator for the Layers.</returns>
        public ListLabelDomLayerEnumerator GetEnumerator()
        {
            return new ListLabelDomLayerEnumerator(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the Layer collection class.
        /// </summary>
        public class ListLabelDomLayerEnumerator : System.Collections.IEnumerator
        {
            #region Declarations
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;
            #endregion

            internal ListLabelDomLayerEnumerator(ListLabelDomCollectionLayers mappings)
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
            public ListLabelDomLayer Current
            {
                get
                {
                    return (ListLabelDomLayer)baseEnumerator.Current;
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
