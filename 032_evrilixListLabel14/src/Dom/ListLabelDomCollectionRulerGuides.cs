/*
 * Mirrors the ruler-guide children of one DOM item as ListLabelDomRulerGuide wrappers, with typed
 * index access and a typed enumerator; no method here creates new guides. InitializeList rebuilds
 * the wrappers so that, after it runs, list index i matches DOM child i.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionRulerGuides.
	/// </summary>
	public class ListLabelDomCollectionRulerGuides : ListLabelDomCollectionBase {



		#region Construtors
		internal ListLabelDomCollectionRulerGuides (ListLabelDomItem item)
		:
		base (item) {
		}

		#endregion



		#region List Handling
		// Prepares the list from the DomItem
		protected override void InitializeList () {
			// The base Clear removes through RemoveAt and so deletes native guides for any
			// wrappers still listed; on construction nothing is listed.
			Clear();

			int childCount = DomItem.ItemCount;

			// Runs from 0 to ItemCount - 1 and inserts at the same index, so a DOM item with no
			// children leaves the list empty.
			for (int index = 0; index < childCount; index ++) {
				Insert (index, new ListLabelDomRulerGuide (DomItem[index]));
			}
		}

		internal void Insert(int index, ListLabelDomRulerGuide line) {
			List.Insert (index,line);
		}



		#endregion


		public ListLabelDomRulerGuide this[int index] {
			get {
				return ((ListLabelDomRulerGuide) (List[index]));
			}
		}

		public ListLabelDomRulerGuideEnumerator GetEnumerator() {
			return new ListLabelDomRulerGuideEnumerator(this);
		}
		#region ListLabelDomRulerGuideEnumerator
		public class ListLabelDomRulerGuideEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomRulerGuideEnumerator(ListLabelDomCollectionRulerGuides mappings) {
				// The IEnumerable cast makes this reach the base enumerator over the inner list,
				// not the typed GetEnumerator above.
				temp = mappings;
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomRulerGuide Current {
				get {
					return ((ListLabelDomRulerGuide) (baseEnumerator.Current));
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
		#endregion ListLabelDomRulerGuideEnumerator



	}
}
