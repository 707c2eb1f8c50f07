using System;
using System.CodeDom;

using System.Collections.Generic;
using System.Collections;
namespace evrilix.ListLabel14.Dom
{
    /// <summary>
    /// Provides a typesafe collection class for table crosstab cells.
    /// </summary>
    public class ListLabelDomCollectionCrosstabCellBases : ListLabelDomCollectionBase
    {
        #region Declarations

        /// <summary>
        /// The type of the cell. Available types can be found in <see cref="ListLabelDomEnumCrosstabCellType"/>.
        /// </summary>
        private ListLabelDomEnumCrosstabCellType cellType;

        #endregion Declarations

        /// <summary>
        /// The cell type must be set before InitializeList runs, because the fill chooses the
        /// wrapper class from it.
        /// </summary>
        internal ListLabelDomCollectionCrosstabCellBases(ListLabelDomItem item, ListLabelDomEnumCrosstabCellType type)
            : base(item)
        {
            cellType = type;
            // The list is filled here, so the collection holds its cells as soon as it is built.
            InitializeList();
        }

        #region CopyFrom

        /// <summary>
        /// Copies all crosstab cells from the source object to the current collection.
        /// </summary>
        /// <param name="source">The source DOM object to copy from.</param>
        public override void CopyFrom(ListLabelDomCollectionBase source)
        {
            // Mismatched types throw before any cell is touched.
            if (!ListLabelDomHelper.ObjectsAreOfEqualType(this, source))
            {
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
            }

            // this collection is created automatically and you must not add new objects manualy, so copy and except all
            // necessary objects in other collections, how fields or lines, so you can not just call Clear and then AddRange!

            for (int pos = 0; pos < source.Count; pos++)
            {
                // Cells are copied in place by position; this assumes this collection has at least
                // as many cells as the source, or GetItem runs past the end.
                ListLabelDomItem dominterface = GetItem(pos);
                dominterface.CopyFrom(source.GetItem(pos));
            }
        }

        #endregion CopyFrom

        #region GenerateCode

        /// <summary>
        /// Used  by the ListLabelDomGenerator to generate source code for the item.
        /// This method is used by all classes that represents an item with one or two identifers.
        /// </summary>
        /// <param name="method">The method to be used to add the lines to.</param>
        /// <param name="prefix">The parent object.</param>
        /// <param name="objectNames">Contains the current objects and their ChainedName</param>
        internal override void GenerateCode(CodeMemberMethod method, String prefix, ref Hashtable objectNames)
        {
            // The typed enumerator returns null for an unknown cell type; the base type's Current
            // here returns the raw element instead.
            IEnumerator enumerator = this.GetEnumerator();
            int pos = 0;
            while (enumerator.MoveNext())
            {
                ListLabelDomItem listLabelDomInterface = (ListLabelDomItem)enumerator.Current;

                // The name comes from the shared name table, so each generated variable gets a
                // name not already used.
                String name = ListLabelCodeDomHelper.GetObjectName(listLabelDomInterface, ref objectNames, true);

                CodeTypeReference typeRef = new CodeTypeReference(listLabelDomInterface.GetType());
                CodeVariableDeclarationStatement typeDeclaration = new CodeVariableDeclarationStatement(typeRef, name);
                method.Statements.Add(typeDeclaration);

                //Externe Type Reference
                CodeExpression[] indexDef = { new CodeSnippetExpression(pos.ToString()) };
                CodeIndexerExpression indexer = new CodeIndexerExpression(new CodeVariableReferenceExpression(prefix), indexDef);

                // The generated read is cast to the runtime cell class, since the indexer only
                // returns the base cell type.
                CodeCastExpression cast = new CodeCastExpression(listLabelDomInterface.GetType(), indexer);

                CodeSnippetExpression snippetVar = new CodeSnippetExpression(typeDeclaration.Name);

                ListLabelCodeDomHelper.WriteValue(method, snippetVar, cast);

                // pos advances after the indexer is built, so the first cell is read with index 0.
                pos++;

                if (listLabelDomInterface != null)
                {
                    // Child code is generated under the new variable name, so nested properties
                    // are set on this cell.
                    listLabelDomInterface.GenerateCode(method, name, objectNames);
                }
            }
        }

        #endregion GenerateCode

        #region InitializeList

        /// <summary>
        /// Fills the collection with the Dom items
        /// </summary>
        protected override void InitializeList()
        {
            // With the None type the list is left as it is, not even cleared, because there is no
            // cell class to build.
            if (cellType == ListLabelDomEnumCrosstabCellType.None)
                return;
            Clear();

            int itemCount = DomItem.ItemCount;
            for (int pos = 0; pos < itemCount; pos++)
            {
                // Only group and sum label types add entries; any other type adds nothing, so the
                // list can be shorter than the Dom.
                switch (cellType)
                {
                    case ListLabelDomEnumCrosstabCellType.GroupLabel:
                        Insert(pos, new ListLabelDomCrosstabCellGroupLabel(DomItem[pos]));
                        break;
                    case ListLabelDomEnumCrosstabCellType.SumLabel:
                        Insert(pos, new ListLabelDomCrosstabCellSumLabel(DomItem[pos]));
                        break;
                }
            }
        }

        #endregion InitializeList

        /// <summary>
        /// Inserts a cell at the specified index.
        /// </summary>
        /// <param name="index"> The index where the new collection item is to be inserted. </param>
        /// <param name="cell"> A new Dom cell item. </param>
        internal void Insert(int index, ListLabelDomCrosstabCellBase cell)
        {
            List.Insert(index, cell);
        }

        /// <summary>
        /// Indexer property to access an object of the collection by its positional index.
        /// </summary>
        public ListLabelDomCrosstabCellBase this[int index]
        {
            get
            {
                // The cast follows the cell type; for any type besides the two labels the indexer
                // returns null rather than the element.
                switch (cellType)
                {
                    case ListLabelDomEnumCrosstabCellType.GroupLabel:
                        return (ListLabelDomCrosstabCellGroupLabel)List[index];
                    case ListLabelDomEnumCrosstabCellType.SumLabel:
                        return (ListLabelDomCrosstabCellSumLabel)List[index];
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// Returns an enumerator that can iterate through the ListLabelDomCrosstabCells.
        /// </summary>
        /// <returns>A ListLabelDomCrosstabCellEnumerator for the ListLabelDomCrosstabCells.</returns>
        public ListLabelDomCrosstabCellBaseEnumerator GetEnumerator()
        {
            // The cell type is passed on so the enumerator casts its elements the same way the
            // indexer does.
            return new ListLabelDomCrosstabCellBaseEnumerator(this, cellType);
        }

        /// <summary>
        /// Provides a typesafe enumerator for the ListLabelDomCrosstabCells collection class.
        /// </summary>
        public class ListLabelDomCrosstabCellBaseEnumerator : System.Collections.IEnumerator
        {
            #region Declarations
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;
            private ListLabelDomEnumCrosstabCellType cellType;
            #endregion

            internal ListLabelDomCrosstabCellBaseEnumerator(ListLabelDomCollectionCrosstabCellBases mappings, ListLabelDomEnumCrosstabCellType type)
            {
                this.temp = mappings;
                this.baseEnumerator = temp.GetEnumerator();
                this.cellType = type;
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            /// <returns>The current element in the collection.</returns>
            public ListLabelDomCrosstabCellBase Current
            {
                get
                {
                    // As in the indexer, an unknown cell type yields null for every element.
                    switch (cellType)
                    {
                        case ListLabelDomEnumCrosstabCellType.GroupLabel:
                            return (ListLabelDomCrosstabCellGroupLabel)baseEnumerator.Current;
                        case ListLabelDomEnumCrosstabCellType.SumLabel:
                            return (ListLabelDomCrosstabCellSumLabel)baseEnumerator.Current;
                        default:
                            return null;
                    }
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
