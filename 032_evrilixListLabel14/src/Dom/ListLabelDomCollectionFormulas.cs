using System;
using System.CodeDom;
using System.Collections;
using System.Reflection;

using evrilix.ListLabel14;

namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for formulas at I_grouping.
    /// </summary>
    public class ListLabelDomCollectionFormulas : ListLabelDomCollectionBase
    {
        internal ListLabelDomCollectionFormulas(ListLabelDomItem item)
            : base(item)
        {
        }

        #region InitializeList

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
                // Only the "Contents" text of each sub-item is stored, so the list holds plain
                // strings, not Dom wrappers.
                Insert(pos, DomItem[pos].GetProperty("Contents"));
            }
        }

        #endregion InitializeList

        /// <summary>
        /// Inserts a formula at the specified index
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="formula"> The new formula that should be inserted </param>
        internal void Insert(int index, String formula)
        {
            List.Insert(index, formula);
        }

        /// <summary>
        /// Adds a new formula on top of the formula collection. The current formulas will be moved accordingly.
        /// </summary>
        /// <param name="value"> The formula to be added </param>
        public void Add(string value)
        {
            // The new Dom sub-object is created at position 0, and the string is inserted at index
            // 0 too, so list and Dom stay in the same order.
            ListLabelDomItem newItem = domItem.CreateSubobject(0, "Grouping");
            newItem.SetProperty("Contents", value);
            // Because each Add inserts at the front, adding "A" then "B" gives the order B, A.
            List.Insert(0, value);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public String this[int index]
        {
            get
            {
                return (String)List[index];
            }
        }

        #region GenerateCode
        /// <summary>
        /// Used by the ListLabelDomGenerator to generate source code for the formula collection.
        /// This method adds all formula to the specified method.
        /// </summary>
        /// <param name="method">The method the formulas are to be added to.</param>
        /// <param name="prefix">The parent object for the lines to be added.</param>
        /// <param name="objectNames">A hashtable used to check which objects are already used. This method adds new used object names to the table.</param>
        internal override void GenerateCode(CodeMemberMethod method, String prefix, ref Hashtable objectNames)
        {
            // Each formula becomes one generated call prefix.Add(formula). Add inserts at the front,
            // so the calls are emitted from the end of the list to keep the order.
            for (int pos = Count - 1; pos >= 0; pos--)
            {
                CodeExpression[] param = { new CodePrimitiveExpression(this[pos]) };
                // The prefix is emitted as a type reference expression, so the generated call
                // reads as prefix.Add(...).
                CodeMethodInvokeExpression createMember = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(prefix), "Add", param);
                method.Statements.Add(createMember);
            }
        }
        #endregion GenerateCode

        /// <summary>
        /// Copies all formulas from the source object to the current collection.
        /// </summary>
        /// <param name="source">The source DOM object to copy from.</param>
        public override void CopyFrom(ListLabelDomCollectionBase source)
        {
            // Mismatched types throw before anything is cleared, so a failed copy leaves this
            // collection untouched.
            if (!ListLabelDomHelper.ObjectsAreOfEqualType(this, source))
            {
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
            }

            // Only the managed list is cleared here; the Dom sub-objects already present are not
            // removed by this call.
            Clear();

            ListLabelDomCollectionFormulas collection = source as ListLabelDomCollectionFormulas;
            // Copying with Add, which inserts at the front, walks the source from its end so the
            // formulas A, B, C keep the order A, B, C.
            for (int pos = collection.Count - 1; pos >= 0; pos--)
            {
                Add(collection[pos]);
            }
        }

        #region GetEnumerator

        /// <summary>
        /// Returns an enumerator that can iterate through the formulas.
        /// </summary>
        /// <returns>A ListLabelDomFormulaEnumerator for the formulas.</returns>
        public ListLabelDomFormulaEnumerator GetEnumerator()
        {
            return new ListLabelDomFormulaEnumerator(this);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the formula collection class.
        /// </summary>
        public class ListLabelDomFormulaEnumerator : System.Collections.IEnumerator
        {
            #region Declarations
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;
            #endregion

            internal ListLabelDomFormulaEnumerator(ListLabelDomCollectionFormulas mappings)
            {
                // The collection is enumerated through its non-generic IEnumerable, giving the
                // stored strings.
                this.temp = mappings;
                this.baseEnumerator = temp.GetEnumerator();
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            /// <returns>The current element in the collection.</returns>
            public String Current
            {
                get
                {
                    // The cast holds because only strings are inserted into this collection.
                    return (String)baseEnumerator.Current;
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
