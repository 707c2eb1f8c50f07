/*
 * Mirrors the sum-variable children of one DOM item as ListLabelDomSumVariable wrappers and offers
 * lookup by index or by name, a typed enumerator and creation of new variables. InitializeList
 * rebuilds the list with one wrapper per DOM child in index order, so position i in the list
 * corresponds to child i.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionSumVariables.
	/// </summary>
	public class ListLabelDomCollectionSumVariables : ListLabelDomCollectionBase {



		#region Construtors
		internal ListLabelDomCollectionSumVariables (ListLabelDomItem item)
		:
		base (item) {
		}

		#endregion



		#region List Handling
		// Prepares the list from the DomItem
		protected override void InitializeList () {
			// Clear uses the base RemoveAt, which deletes the native sub-object of any wrapper
			// still present; on first construction the list is empty, so nothing is deleted.
			Clear();

			int childCount = DomItem.ItemCount;

			for (int index = 0; index < childCount; index ++) {
				Insert (index, new ListLabelDomSumVariable (DomItem[index]));
			}
		}

		internal void Insert(int index, ListLabelDomSumVariable var) {
			List.Insert (index,var);
		}



		#endregion


		public ListLabelDomSumVariable this[int index] {
			get {
				return ((ListLabelDomSumVariable) (List[index]));
			}
		}

		/// <summary>
		/// Linear search that returns the first variable whose Name equals variableName exactly, or
		/// null; the string indexer passes that null on unchanged.
		/// </summary>
		protected ListLabelDomSumVariable GetVariable (string variableName) {
			foreach(ListLabelDomSumVariable variable in this) {
				if (variable.Name == variableName) {
					 return variable;
				}
			}
			return null;
		}

		public ListLabelDomSumVariable this [string variableName] {
			get {
				return GetVariable (variableName);
			}
		}

		public ListLabelDomSumVariableEnumerator GetEnumerator() {
			return new ListLabelDomSumVariableEnumerator(this);
		}
		/// <summary>
		/// Creates a new variable and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomSumVariable AddNew () {
			return new ListLabelDomSumVariable (this);
		}
		#region ListLabelDomSumVariableEnumerator
		public class ListLabelDomSumVariableEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomSumVariableEnumerator(ListLabelDomCollectionSumVariables mappings) {
				temp = mappings;
				// Uses IEnumerable.GetEnumerator, which is CollectionBase's, so the typed
				// GetEnumerator is not called again.
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomSumVariable Current {
				get {
					return ((ListLabelDomSumVariable) (baseEnumerator.Current));
				}
			}

			object System.Collections.IEnumerator.Current {
				get  {
					return (baseEnumerator.Current);
				}
			}

			public bool MoveNext() {
				return baseEnumerator.MoveNext();
			}

			bool System.Collections.IEnumerator.MoveNext() {
				return baseEnumerator.MoveNext();
			}

			public void Reset() {
				baseEnumerator.Reset();
			}

			void System.Collections.IEnumerator.Reset() {
				baseEnumerator.Reset();
			}
		}
		#endregion ListLabelDomSumVariableEnumerator



	}
}
