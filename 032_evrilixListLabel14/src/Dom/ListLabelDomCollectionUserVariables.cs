/*
 * Mirrors the user-variable children of one DOM item as ListLabelDomUserVariable wrappers and
 * offers lookup by index or by name, a typed enumerator and creation of new variables.
 * InitializeList rebuilds the list with one wrapper per DOM child, inserted at the child's own
 * index, so position i in the list corresponds to child i.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionUserVariables.
	/// </summary>
	public class ListLabelDomCollectionUserVariables : ListLabelDomCollectionBase {


		#region Construtors
		internal ListLabelDomCollectionUserVariables (ListLabelDomItem item)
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
				Insert (index, new ListLabelDomUserVariable (DomItem[index]));
			}
		}

		internal void Insert(int index, ListLabelDomUserVariable var) {
			List.Insert (index,var);
		}



		#endregion


		public ListLabelDomUserVariable this[int index] {
			get {
				return ((ListLabelDomUserVariable) (List[index]));
			}
		}

		/// <summary>
		/// Linear search that returns the first variable whose Name equals variableName exactly, or
		/// null; the string indexer passes that null on unchanged.
		/// </summary>
		protected ListLabelDomUserVariable GetVariable (string variableName) {
			foreach(ListLabelDomUserVariable variable in this) {
				if (variable.Name == variableName) {
					 return variable;
				}
			}
			return null;
		}

		public ListLabelDomUserVariable this [string variableName] {
			get {
				return GetVariable (variableName);
			}
		}

		public ListLabelDomUserVariableEnumerator GetEnumerator() {
			return new ListLabelDomUserVariableEnumerator(this);
		}
		/// <summary>
		/// Creates a new variable and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomUserVariable AddNew () {
			return new ListLabelDomUserVariable (this);
		}
		#region ListLabelDomUserVariableEnumerator
		public class ListLabelDomUserVariableEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomUserVariableEnumerator(ListLabelDomCollectionUserVariables mappings) {
				temp = mappings;
				// Uses IEnumerable.GetEnumerator, which is CollectionBase's, so the typed
				// GetEnumerator is not called again.
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomUserVariable Current {
				get {
					return ((ListLabelDomUserVariable) (baseEnumerator.Current));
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
		#endregion ListLabelDomUserVariableEnumerator



	}
}
