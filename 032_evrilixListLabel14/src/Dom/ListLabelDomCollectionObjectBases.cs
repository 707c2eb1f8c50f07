using System.CodeDom;
using System.Collections;
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionObjectBases.
	/// </summary>
	public class ListLabelDomCollectionObjectBases : ListLabelDomCollectionBase {



		#region Construtors
		/// <summary>
		/// Drawing objects of a page. Each native child is wrapped in the subclass that matches its
		/// object type.
		/// </summary>
		internal ListLabelDomCollectionObjectBases (ListLabelDomItem item)
		:
		base (item) {
		}

		#endregion


		#region List Handling
		// Prepares the list from the DomItem
		protected override void InitializeList () {
			// Clear also removes native children; this is harmless only when nothing is loaded
			// yet.
			Clear();

			int childCount = DomItem.ItemCount;

			for (int index = 0; index < childCount; index ++) {
				// A plain wrapper is built first only to read the object type, then replaced by
				// the specific subclass.
				ListLabelDomObjectBase obj = new ListLabelDomObjectBase (string.Empty, DomItem[index]);
				switch (obj.ObjectType) {
					case "Line":
						obj = new ListLabelDomObjectLine (DomItem[index]);
						break;
					case "Rectangle":
						obj = new ListLabelDomObjectRectangle (DomItem[index]);
						break;
					case "Ellipse":
						obj = new ListLabelDomObjectEllipse (DomItem[index]);
						break;
					case "Drawing":
						obj = new ListLabelDomObjectDrawing (DomItem[index]);
						break;
					case "Text":
						obj = new ListLabelDomObjectText (DomItem[index]);
						break;
					case "Template":
						obj = new ListLabelDomObjectTemplate (DomItem[index]);
						break;
					case "Barcode":
						obj = new ListLabelDomObjectBarcode (DomItem[index]);
						break;
					case "RTFText":
						obj = new ListLabelDomObjectRtf (DomItem[index]);
						break;
					case "Input":
						// Input objects are split by their InputObjectType property. Any other
						// value keeps the plain base wrapper built above.
						switch (obj.GetProperty ("InputObjectType")) {
							case "0":
								obj = new ListLabelDomObjectInputEdit (DomItem[index]);
								break;
							case "1":
								obj = new ListLabelDomObjectInputCheckbox (DomItem[index]);
								break;
							case "2":
								obj = new ListLabelDomObjectInputCombobox (DomItem[index]);
								break;
							case "3":
								obj = new ListLabelDomObjectInputButton (DomItem[index]);
								break;
						}
						break;
					case "LLX":
						// LLX extension objects are split by their extension type. Unknown
						// extensions fall back to the base wrapper.
						switch (obj.ObjectTypeLLX) {
							case "LlHTMLObject":
								obj = new ListLabelDomObjectHtml (DomItem[index]);
								break;
							case "OLECONT":
								// Designer objects keep the name read from the base wrapper; code
								// generation emits that name as a constructor argument.
								obj = new ListLabelDomDesignerObject (obj.Name, DomItem[index]);
								break;
							default:
								obj = new ListLabelDomObjectBase (string.Empty, DomItem[index]);
								break;
						}
						break;
					case "ReportContainer":
						obj = new ListLabelDomObjectReportContainer (DomItem[index]);
						break;
					case "Crosstab":
						obj = new ListLabelDomObjectCrosstab (DomItem[index]);
						break;
					case "Chart":
						obj = new ListLabelDomObjectChart (DomItem[index]);
						break;
					default:
						obj = new ListLabelDomObjectBase (string.Empty, DomItem[index]);
						break;
				}
				// The managed index matches the native index, which RemoveAt and GetLinkMode rely
				// on.
				Insert (index, obj);
			}
		}

		internal void Insert(int index, ListLabelDomObjectBase obj) {
			List.Insert (index,obj);
		}
		#endregion

		#region Index and Name Handling
		/// <summary>
		/// Linear, case-sensitive lookup by name; the first match wins, and null means not found.
		/// </summary>
		protected ListLabelDomObjectBase GetObject (string objectName) {
			foreach(ListLabelDomObjectBase obj in this) {
				if (obj.Name == objectName) {
					 return obj;
				}
			}
			return null;
		}

		public ListLabelDomObjectBase this [int index] {
			get {
				return ((ListLabelDomObjectBase) (List[index]));
			}
		}
		public ListLabelDomObjectBase this [string objectName] {
			get {
				return GetObject (objectName);
			}
		}
		#endregion

		/// <summary>
		/// Links are written only after all objects have been declared, so both ends of a link
		/// already have generated names.
		/// </summary>
		internal override void GenerateCode (CodeMemberMethod method, string prefix, ref Hashtable objectNames) {
			base.GenerateCode (method, prefix, ref objectNames);
			if (objectNames != null) {
				// now write the code parts for the resolved links
				foreach(ListLabelDomObjectBase obj in this) {
					// A LinkId of 0 means the object has no link.
					if (obj.LinkId != 0) {
						object objectName = ListLabelCodeDomHelper.GetObjectNameFromID (ref objectNames, obj.Id);
						object linkObjectName = ListLabelCodeDomHelper.GetObjectNameFromID (ref objectNames, obj.LinkId);
						// The mode is taken from the linked object, not from this one.
						int linkMode = this.GetLinkMode (obj.LinkId);
						// A link is skipped if either name cannot be resolved or the linked object
						// is not in this collection (mode -1).
						if (objectName != null && linkObjectName != null && linkMode >= 0) {
							ListLabelCodeDomHelper.WriteLinkToMethod (method, objectName, linkObjectName, linkMode);
						}

					}
				}
			}

		}
		/// <summary>
		/// Returns the LinkMode of the first object whose Id equals linkID, or -1 if there is none.
		/// </summary>
		internal int GetLinkMode (int linkID) {
			int result = -1;
			foreach(ListLabelDomObjectBase obj in this) {
				if (obj.Id == linkID) {
					result = obj.LinkMode;
					break;
				}
			}
			return result;
		}

		public ListLabelDomObjectBaseEnumerator GetEnumerator() {
			return new ListLabelDomObjectBaseEnumerator(this);
		}



		/// <summary>
		/// Creates a new Barcode and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectBarcode AddNewBarcode () {
			return new ListLabelDomObjectBarcode (this);
		}

		/// <summary>
		/// Creates a new DesignerObjectEllipse and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectEllipse AddNewEllipse () {
			return new ListLabelDomObjectEllipse (this);
		}

		/// <summary>
		/// Creates a new Drawing and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectDrawing AddNewDrawing () {
			return new ListLabelDomObjectDrawing (this);
		}

		/// <summary>
		/// Creates a new Html object and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectHtml AddNewHtml () {
			return new ListLabelDomObjectHtml (this);
		}

		/// <summary>
		/// Creates a new InputButton and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectInputButton AddNewInputButton () {
			return new ListLabelDomObjectInputButton (this);
		}

		/// <summary>
		/// Creates a new InputCheckbox and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectInputCheckbox AddNewInputCheckbox () {
			return new ListLabelDomObjectInputCheckbox (this);
		}

		/// <summary>
		/// Creates a new InputCombobox and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectInputCombobox AddNewInputCombobox () {
			return new ListLabelDomObjectInputCombobox (this);
		}

		/// <summary>
		/// Creates a new InputEdit and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectInputEdit AddNewInputEdit () {
			return new ListLabelDomObjectInputEdit (this);
		}

		/// <summary>
		/// Creates a new Line and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectLine AddNewLine () {
			return new ListLabelDomObjectLine (this);
		}

		/// <summary>
		/// Creates a new Rectangle and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectRectangle AddNewRectangle () {
			return new ListLabelDomObjectRectangle (this);
		}

		/// <summary>
		/// Creates a new ReportContainer and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectReportContainer AddNewReportContainer () {
			return new ListLabelDomObjectReportContainer (this);
		}

		/// <summary>
		/// Creates a new Rtf object and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectRtf AddNewRtf () {
			return new ListLabelDomObjectRtf (this);
		}

		/// <summary>
		/// Creates a new Text object and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectText AddNewText () {
			return new ListLabelDomObjectText (this);
		}

		/// <summary>
		/// Creates a new Template and adds it to the collection
		/// </summary>
		/// <returns></returns>
		public ListLabelDomObjectTemplate AddNewTemplate () {
			return new ListLabelDomObjectTemplate (this);
		}

		#region ListLabelDomObjectBaseEnumerator
		/// <summary>
		/// A typed wrapper over the base enumerator, used by the foreach loops above.
		/// </summary>
		public class ListLabelDomObjectBaseEnumerator : System.Collections.IEnumerator {
			System.Collections.IEnumerator     baseEnumerator;
			System.Collections.IEnumerable     temp;

			internal ListLabelDomObjectBaseEnumerator(ListLabelDomCollectionObjectBases mappings) {
				temp = mappings;
				baseEnumerator = temp.GetEnumerator();
			}
			public ListLabelDomObjectBase Current {
				get {
					return ((ListLabelDomObjectBase) (baseEnumerator.Current));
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
		#endregion ListLabelDomObjectBaseEnumerator
	}
}
