/*
 * Mirrors the sub-items of one DOM item, choosing a wrapper class for each child by its object
 * type, and lets callers look items up by index or name and add tables, charts and crosstabs. Each
 * child is first wrapped generically to read its ObjectType, then wrapped again as a table,
 * crosstab or chart, while any other type gets a plain ListLabelDomSubItemBase. The base class's
 * GenerateCode depends on these concrete types, because it picks the chart declaration from the
 * item's ToString text.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionSubItemBases.
	/// </summary>
	public class ListLabelDomCollectionSubItemBases : ListLabelDomCollectionBase {



		#region Construtors
		internal ListLabelDomCollectionSubItemBases (ListLabelDomItem item)
		:
		base (item) {
		}

		#endregion


		#region List Handling
		// Prepares the list from the DomItem
		protected override void InitializeList () {
			Clear();

			int childCount = DomItem.ItemCount;

			for (int index = 0; index < childCount; index ++) {
				// This first wrapper exists only to read ObjectType; every branch of the switch
				// below replaces it, including default.
				ListLabelDomSubItemBase obj = new ListLabelDomSubItemBase (string.Empty, DomItem[index]);
				switch (obj.ObjectType) {
					case "Table":
						obj = new ListLabelDomSubItemTable (DomItem[index]);
						break;
					case "Crosstab":
						obj = new ListLabelDomSubItemCrosstab (DomItem[index]);
						break;
					case "Chart":
						obj = new ListLabelDomSubItemChart (DomItem[index]);
						break;
					default:
						// clipped or empty table cells
						obj =new ListLabelDomSubItemBase (string.Empty, DomItem [index]);
						break;
				}
				Insert (index, obj);
			}
		}

		internal void Insert(int index, ListLabelDomSubItemBase obj) {
			List.Insert (index,obj);
		}
		#endregion

		#region Index and Name Handling
		/// <summary>
		/// Linear search returning the first item whose Name equals itemName exactly, or null when
		/// none matches; with duplicate names, later items cannot be reached by name.
		/// </summary>
		ListLabelDomSubItemBase GetItem (string itemName) {
			foreach(ListLabelDomSubItemBase item in this) {
				if (item.Name == itemName) {
					 return item;
				}
			}
			return null;
		}

		public ListLabelDomSubItemBase this [int index] {
			get {
				return ((ListLabelDomSubItemBase) (List[index]));
			}
		}
		public ListLabelDomSubItemBase this [string itemName] {
			get {
				return GetItem (itemName);
			}
		}
		#endregion

		/// <summary>
		/// Creates a new ListLabelDomSubItemTable and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomSubItemTable AddNewTable () {
			return new ListLabelDomSubItemTable (this);
		}

		/// <summary>
		/// Creates a new ListLabelDomSubItemChart and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomSubItemChart AddNewChart (LlChartType type) {
			return new ListLabelDomSubItemChart (type, this);
		}


		/// <summary>
		/// Creates a new ListLabelDomSubItemCrosstab and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomSubItemCrosstab AddNewCrosstab () {
			return new ListLabelDomSubItemCrosstab (this);
		}

		/// <summary>
		/// Hides the inherited GetEnumerator, so a foreach over this collection, including the one
		/// in GetItem, yields typed ListLabelDomSubItemBase values.
		/// </summary>
		public ListLabelDomTableItemBaseEnumerator GetEnumerator() {
			return new ListLabelDomTableItemBaseEnumerator(this);
		}
		#region ListLabelDomTableItemBaseEnumerator
		public class ListLabelDomTableItemBaseEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomTableItemBaseEnumerator(ListLabelDomCollectionSubItemBases mappings) {
				// Going through IEnumerable binds to CollectionBase's enumerator, which keeps this
				// constructor from calling the typed GetEnumerator again.
				temp = mappings;
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomSubItemBase Current {
				get {
					return ((ListLabelDomSubItemBase) (baseEnumerator.Current));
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
		#endregion ListLabelDomTableItemBaseEnumerator
	}
}
