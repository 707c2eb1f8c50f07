/*
 * Mirrors the paragraph children of one DOM item as ListLabelDomParagraph wrappers, with typed
 * index access, a typed enumerator and creation of new paragraphs. The list is rebuilt from the
 * DOM item whenever the base class calls InitializeList, and the wrapper at each index stands for
 * the child at that same index.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionParagraphs.
	/// </summary>
	public class ListLabelDomCollectionParagraphs : ListLabelDomCollectionBase {



		#region Construtors
		internal ListLabelDomCollectionParagraphs (ListLabelDomItem item)
		:
		base (item) {
		}

		#endregion



		#region List Handling
		// Prepares the list from the DomItem
		protected override void InitializeList () {
			// This Clear goes through the base RemoveAt, so any wrappers still in the list would
			// also have their native sub-objects deleted; at construction the list is empty.
			Clear();

			int childCount = DomItem.ItemCount;

			for (int index = 0; index < childCount; index ++) {
				Insert (index, new ListLabelDomParagraph (DomItem[index]));
			}
		}

		/// <summary>
		/// Adds only to the managed list; no native sub-object is created here.
		/// </summary>
		internal void Insert(int index, ListLabelDomParagraph var) {
			List.Insert (index,var);
		}



		#endregion


		public ListLabelDomParagraph this[int index] {
			get {
				return ((ListLabelDomParagraph) (List[index]));
			}
		}

		public ListLabelDomParagraphEnumerator GetEnumerator() {
			return new ListLabelDomParagraphEnumerator(this);
		}
		/// <summary>
		/// Creates a new paragraph and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomParagraph AddNew () {
			return new ListLabelDomParagraph (this);
		}
		#region ListLabelDomParagraphEnumerator
		public class ListLabelDomParagraphEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomParagraphEnumerator(ListLabelDomCollectionParagraphs mappings) {
				temp = mappings;
				// Calls GetEnumerator through IEnumerable, which reaches CollectionBase's
				// enumerator rather than the typed GetEnumerator of this class, so the call does
				// not come back here.
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomParagraph Current {
				get {
					return ((ListLabelDomParagraph) (baseEnumerator.Current));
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
		#endregion ListLabelDomParagraphEnumerator



	}
}
