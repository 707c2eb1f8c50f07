using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Generic;

namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for the table fields.
    /// </summary>
    public class ListLabelDomCollectionTableFieldBases : ListLabelDomCollectionBase
    {
        internal ListLabelDomCollectionTableFieldBases(ListLabelDomItem item)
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
                // A plain base wrapper is built first only to read ObjectType; the switch then
                // replaces it with the typed wrapper.
                ListLabelDomTableFieldBase item = new ListLabelDomTableFieldBase(string.Empty, DomItem[pos]);

                // The match is on exact, case-sensitive strings; any unlisted type falls back to
                // the base wrapper, so every sub-item still gets one entry.
                switch (item.ObjectType)
                {
                    #region AddField
                    // Create a new typed field depending on the Objecttype
                    case "Text":
                        item = new ListLabelDomTableFieldText(DomItem[pos]);
                        break;
                    case "RTFText":
                        item = new ListLabelDomTableFieldRtf(DomItem[pos]);
                        break;
                    case "Drawing":
                        item = new ListLabelDomTableFieldDrawing(DomItem[pos]);
                        break;
                    case "Barcode":
                        item = new ListLabelDomTableFieldBarcode(DomItem[pos]);
                        break;
                    case "LLX":
                        // "LLX" objects are told apart by a second type string; only the HTML
                        // object gets its own class.
                        switch (item.ObjectTypeLLX)
                        {
                            case "LlHTMLObject":
                                item = new ListLabelDomTableFieldHtml(DomItem[pos]);
                                break;
                            default:
                                // Unknown LLX objects keep a base wrapper, so their position in
                                // the list is still kept.
                                item = new ListLabelDomTableFieldBase(String.Empty, DomItem[pos]);
                                break;
                        }
                        break;
                    case "Chart":
                        item = new ListLabelDomTableFieldChart(DomItem[pos]);
                        break;
                    default:
                        item = new ListLabelDomTableFieldBase(String.Empty, DomItem[pos]);
                        break;
                    #endregion AddField
                }
                // The insert uses the loop position, so the list index matches the Dom index even
                // for fallback entries.
                Insert(pos, item);
            }
        }


        /// <summary>
        /// Inserts a table field at the specified index.
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="tableField"> A new Dom table field item. </param>
        internal void Insert(int index, ListLabelDomTableFieldBase tableField)
        {
            List.Insert(index, tableField);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomTableFieldBase this[int index]
        {
            get
            {
                // Entries may be any subclass; callers needing a typed field must test or cast the
                // result.
                return ((ListLabelDomTableFieldBase)List[index]);
            }
        }

        /// <summary>
        /// Returns an enumerator that can iterate through the ListLabelDomTableFieldBase.
        /// </summary>
        /// <returns>A ListLabelDomTableFieldBaseEnumerator for the ListLabelDomTableFieldBases.</returns>
        public ListLabelDomTableFieldBaseEnumerator GetEnumerator()
        {
            return new ListLabelDomTableFieldBaseEnumerator(this);
        }

        /// <summary>
        /// Creates a new barcode table field.
        /// </summary>
        /// <returns>A ListLabelDomTableFieldBarcode object representing the new table field.</returns>
        public ListLabelDomTableFieldBarcode AddNewBarcode()
        {
            // Each AddNew method hands this collection to the new field as its parent; the list
            // itself is not changed here.
            return new ListLabelDomTableFieldBarcode(this);
        }

        /// <summary>
        /// Creates a new chart field.
        /// </summary>
        /// <param name="type">The type of the new chart field.</param>
        /// <returns>A ListLabelDomTableFieldChart object representing the new table field.</returns>
        public ListLabelDomTableFieldChart AddNewChart(LlChartType type)
        {
            // The chart type is passed on to the new field at creation.
            return new ListLabelDomTableFieldChart(type, this);
        }

        /// <summary>
        /// Creates a new designer object table field.
        /// </summary>
        /// <param name="name">The name designer object.</param>
        /// <returns>A ListLabelDomTableFieldDesignerObject object representing the new table field.</returns>
        public ListLabelDomTableFieldDesignerObject AddNewDesignerObject(string name)
        {
            // The name identifies the designer object for the new field.
            return new ListLabelDomTableFieldDesignerObject(name, this);
        }

        /// <summary>
        /// Creates a new drawing table field.
        /// </summary>
        /// <returns>A ListLabelDomTableFieldDrawing object representing the new table field.</returns>
        public ListLabelDomTableFieldDrawing AddNewDrawing()
        {
            return new ListLabelDomTableFieldDrawing(this);
        }

        /// <summary>
        /// Creates a new HTML table field.
        /// </summary>
        /// <returns>A ListLabelDomTableFieldHtml object representing the new table field.</returns>
        public ListLabelDomTableFieldHtml AddNewHtml()
        {
            return new ListLabelDomTableFieldHtml(this);
        }

        /// <summary>
        /// Creates a new RTF table field.
        /// </summary>
        /// <returns>A ListLabelDomTableFieldRtf object representing the new table field.</returns>
        public ListLabelDomTableFieldRtf AddNewRtf()
        {
            return new ListLabelDomTableFieldRtf(this);
        }

        /// <summary>
        /// Creates a new text table field.
        /// </summary>
        /// <returns>A ListLabelDomTableFieldText object representing the new table field.</returns>
        public ListLabelDomTableFieldText AddNewText()
        {
            return new ListLabelDomTableFieldText(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the ListLabelDomTableFieldBases collection class.
        /// </summary>
        public class ListLabelDomTableFieldBaseEnumerator : IEnumerator
        {
            #region Declarations
            private IEnumerator baseEnumerator;
            private IEnumerable temp;
            #endregion

            internal ListLabelDomTableFieldBaseEnumerator(ListLabelDomCollectionTableFieldBases mappings)
            {
                // The cast picks the non-generic enumerator of the base list; Current casts each
                // element to the base field type.
                this.temp = (IEnumerable)(mappings);
                this.baseEnumerator = temp.GetEnumerator();
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            /// <returns>The current element in the collection.</returns>
            public ListLabelDomTableFieldBase Current
            {
                get
                {
                    return (ListLabelDomTableFieldBase)baseEnumerator.Current;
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
