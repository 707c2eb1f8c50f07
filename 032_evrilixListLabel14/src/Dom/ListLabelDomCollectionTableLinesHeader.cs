/*
 * Mirrors the header lines of a table DOM item as ListLabelDomTableLineHeader wrappers, offering
 * lookup by index or name, a typed enumerator and creation of new header lines. It differs from
 * the data-line collection only in the wrapper type; InitializeList wraps DOM child i and stores
 * it at list index i, so a table with three header children gives indices 0, 1 and 2.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionTableLinesHeader.
	/// </summary>
	public class ListLabelDomCollectionTableLinesHeader : ListLabelDomCollectionTableLinesBase {

		#region Construtors
		internal ListLabelDomCollectionTableLinesHeader (ListLabelDomItem item)
		: base (item) {
		}


		#endregion

		#region List Handling
		// Prepares the list from the DomItem
		protected override void InitializeList () {
			// The base Clear removes each listed wrapper through RemoveAt, which also deletes its
			// native line; when called from the constructor the list is still empty.
			Clear();

			int childCount = DomItem.ItemCount;

			for (int index = 0; index < childCount; index ++) {
				ListLabelDomTableLineHeader obj = new ListLabelDomTableLineHeader (DomItem[index]);
				Insert (index, obj);
			}
		}


		#endregion
		#region Index and Name Handling
		/// <summary>
		/// Linear search; returns the first header line whose Name equals itemName exactly, or null
		/// when none does.
		/// </summary>
		private ListLabelDomTableLineHeader GetItem (string itemName) {
			foreach(ListLabelDomTableLineHeader item in this) {
				if (item.Name == itemName) {
					 return item;
				}
			}
			return null;
		}

		public ListLabelDomTableLineHeader this [int index] {
			get {
				// An index outside 0 to Count - 1 makes the inner list throw.
				return ((ListLabelDomTableLineHeader) (List[index]));
			}
		}
		public ListLabelDomTableLineHeader this [string itemName] {
			get {
				return GetItem (itemName);
			}
		}
		#endregion

		public ListLabelDomTableLineHeaderEnumerator GetEnumerator() {
			return new ListLabelDomTableLineHeaderEnumerator(this);
		}
		/// <summary>
		/// Creates a new ListLabelDomTableLineHeader and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomTableLineHeader AddNew () {
			return new ListLabelDomTableLineHeader (this);
		}

		#region ListLabelDomTableLineHeaderEnumerator
		public class ListLabelDomTableLineHeaderEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomTableLineHeaderEnumerator(ListLabelDomCollectionTableLinesHeader mappings) {
				// Calling through IEnumerable binds to CollectionBase's enumerator, so the typed
				// GetEnumerator of this class is not re-entered.
				temp = mappings;
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomTableLineHeader Current {
				get {
					return ((ListLabelDomTableLineHeader) (baseEnumerator.Current));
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
		#endregion ListLabelDomTableLineHeaderEnumerator
	}
}
