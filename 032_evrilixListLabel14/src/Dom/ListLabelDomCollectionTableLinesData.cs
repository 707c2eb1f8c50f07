/*
 * Mirrors the data lines of a table DOM item as ListLabelDomTableLineData wrappers, with lookup by
 * index or name, a typed enumerator and creation of new lines. InitializeList wraps DOM child i
 * and inserts it at list index i through the typed Insert inherited from the table-lines base, so
 * the two orders stay the same.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionTableLinesData.
	/// </summary>
	public class ListLabelDomCollectionTableLinesData : ListLabelDomCollectionTableLinesBase {

		#region Construtors
		internal ListLabelDomCollectionTableLinesData (ListLabelDomItem item)
		:
		base (item) {
		}


		#endregion

		#region List Handling
		// Prepares the list from the DomItem
		protected override void InitializeList () {
			// Goes through the base Clear, so any wrappers still listed would have their native
			// lines deleted; at construction the list is empty.
			Clear();

			int childCount = DomItem.ItemCount;

			for (int index = 0; index < childCount; index ++) {
				ListLabelDomTableLineData obj = new ListLabelDomTableLineData (DomItem[index]);
				Insert (index, obj);
			}
		}


		#endregion
		#region Index and Name Handling
		/// <summary>
		/// Returns the first line whose Name matches exactly, or null; with duplicate names only
		/// the earliest line can be reached through the string indexer.
		/// </summary>
		ListLabelDomTableLineData GetItem (string itemName) {
			foreach(ListLabelDomTableLineData item in this) {
				if (item.Name == itemName) {
					 return item;
				}
			}
			return null;
		}

		public ListLabelDomTableLineData this [int index] {
			get {
				// An index outside 0 to Count - 1 makes the inner list throw.
				return ((ListLabelDomTableLineData) (List[index]));
			}
		}
		public ListLabelDomTableLineData this [string itemName] {
			get {
				return GetItem (itemName);
			}
		}
		#endregion


		public ListLabelDomTableLineDataEnumerator GetEnumerator() {
			return new ListLabelDomTableLineDataEnumerator(this);
		}
		/// <summary>
		/// Creates a new ListLabelDomTableLineData and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomTableLineData AddNew () {
			return new ListLabelDomTableLineData (this);
		}

		#region ListLabelDomTableLineDataEnumerator
		public class ListLabelDomTableLineDataEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomTableLineDataEnumerator(ListLabelDomCollectionTableLinesData mappings) {
				// The IEnumerable cast reaches the base enumerator, which avoids a call back into
				// the typed GetEnumerator.
				temp = mappings;
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomTableLineData Current {
				get {
					return ((ListLabelDomTableLineData) (baseEnumerator.Current));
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
		#endregion ListLabelDomTableLineDataEnumerator
	}
}
