/*
 * Keeps a managed list of wrapper objects in step with the children of one native DOM item, and
 * turns that list into CodeDOM statements. Each subclass fills the list in InitializeList, which
 * the constructor calls once DomItem is set. Removal goes through RemoveAt, which deletes the
 * native sub-object before dropping the wrapper, so list index i and native child i stay matched.
 * CopyFrom and GenerateCode both rely on that match: the first creates native sub-objects by index
 * and then rebuilds the wrappers, and the second walks the wrappers in order and recurses into
 * each one.
 */
using System.CodeDom;
using System.Collections;
namespace evrilix.ListLabel14.Dom {
	public abstract class ListLabelDomCollectionBase : System.Collections.CollectionBase {


		#region Fields and Properties

		/// <summary>
		/// The DOM node whose children this collection mirrors; its Handle identifies the parent in
		/// every native delete call.
		/// </summary>
		protected ListLabelDomItem domItem;
		#endregion


		#region Construtors


		/// <summary>
		/// DomItem must be assigned before InitializeList, because every subclass reads
		/// DomItem.ItemCount and the indexed children of DomItem there.
		/// </summary>
		internal ListLabelDomCollectionBase (ListLabelDomItem item) {
			DomItem = item;
			InitializeList ();
		}

		#endregion


		#region List Handling

		internal ListLabelDomItem DomItem {
			get {
				return domItem;
			}
			set {
				domItem = value;
			}
		}




		protected abstract void InitializeList ();


		#endregion List Handling



		/// <summary>
		/// Only asks the owning DOM item to create a sub-object of the given type at index; this
		/// method does not insert anything into the list itself, which is why CopyFrom calls
		/// InitializeList after creating its items.
		/// </summary>
		internal ListLabelDomItem NewItem (int index, string objectType) {
			ListLabelDomItem item = DomItem.CreateSubobject (index, objectType);
			return item;

		}


		internal ListLabelDomItem GetItem (int index) {
			return (ListLabelDomItem) List [index];

		}

		/// <summary>
		/// Removes from the front one item at a time so that each removal also deletes its native
		/// sub-object; an empty list is left as it is.
		/// </summary>
		public void Clear () {
			while (Count > 0) {
				RemoveAt (0);
			}
		}


		/// <summary>
		/// Hides the CollectionBase method of the same name. The native delete uses the same index
		/// as the list, so both must still be aligned when it runs, and an out-of-range index is
		/// passed to the native call before the list rejects it.
		/// </summary>
		public void RemoveAt (int index) {
			// First, delete this item in the collection
			DomItem.Parent.Core.LlDomDeleteSubObject (DomItem.Handle, index);
			base.RemoveAt (index);
		}

		/// <summary>
		/// Matches by Handle rather than by reference, so a different wrapper for the same native
		/// object is also found; only the first match is removed, and if nothing matches the
		/// collection is unchanged.
		/// </summary>
		public void Remove (ListLabelDomItem item) {
			for (int index = 0; index < Count; index ++) {
				if (((ListLabelDomItem) List [index]).Handle == item.Handle) {
					RemoveAt (index);
					return;
				}
			}
		}



		public void GenerateCode (CodeMemberMethod method, string prefix) {

			// disable auto correction while generating code otherwise the position of the objects will be recalculated!
			ListLabelCodeDomHelper.AddOption (method, prefix, "LlOption.NoAutoPropertyCorrection", "1");
			// Shared across the whole recursive walk, so every generated object gets a distinct
			// name and object names can later be looked up by id.
			Hashtable objectNames = new Hashtable ();
			GenerateCode (method, prefix, ref objectNames);

			ListLabelCodeDomHelper.AddOption (method, prefix, "LlOption.NoAutoPropertyCorrection", "0");

		}

		internal virtual void GenerateCode (CodeMemberMethod method, string prefix, ref Hashtable objectNames) {
			string objectName = "";

			if (Count > 0) {
				// Emits a call to Clear on the prefix object, written as a field reference whose
				// name text is "Clear()"; nothing is emitted for an empty collection.
				CodeExpression expr = new CodeFieldReferenceExpression (new CodeTypeReferenceExpression (prefix), "Clear()");
				method.Statements.Add (expr);
			}

			System.Collections.IEnumerator enumerator = GetEnumerator ();
			object paramname = null;
			while (enumerator.MoveNext () == true) {
				ListLabelDomItem item = (ListLabelDomItem) enumerator.Current;
				objectName = ListLabelCodeDomHelper.GetObjectName (item, ref objectNames, true);

				CodeExpressionCollection paramCollection = null;
				// Project parameters get their Name property passed as a single literal argument;
				// for other items paramCollection stays null unless a branch below replaces it.
				if (item.ToString ().IndexOf ("ListLabelDomProjectParameter") != - 1) {
					paramname = item.GetProperty ("Name");
					paramCollection = new CodeExpressionCollection ();
					CodePrimitiveExpression paramNamePrim = new CodePrimitiveExpression ();
					paramNamePrim.Value = paramname;
					paramCollection.Add (paramNamePrim);
				}

				CodeVariableDeclarationStatement variableDeclarationStatement = null;

				// Chart items get their own two-argument list, the LlChartType member named after
				// the chart engine followed by the prefix as raw code, giving arguments such as
				// LlChartType.<engine>, prefix.
				if (item.ToString ().IndexOf ("ListLabelDomSubItemChart") > 0) {
					ListLabelDomSubItemChart citem = (ListLabelDomSubItemChart) item;
					//Add code to declare a chartitem
					CodeExpression chartTypeParam = new CodeFieldReferenceExpression (new CodeTypeReferenceExpression ("LlChartType"), ListLabelDomHelper.SafeChartTypeCast (citem.Definition.ChartEngine).ToString ());
					//options
					paramCollection = new CodeExpressionCollection ();
					paramCollection.Add (chartTypeParam);

					//prefix
					CodeSnippetExpression dp = new CodeSnippetExpression (prefix);
					paramCollection.Add (dp);
					variableDeclarationStatement = ListLabelCodeDomHelper.DeclareVariables (item.GetType ().ToString (), objectName, paramCollection);
				} else if (item.ToString ().IndexOf ("ListLabelDomTableFieldChart") > 0) {
					ListLabelDomTableFieldChart citem = (ListLabelDomTableFieldChart) item;
					//Add code to declare a chartitem
					CodeExpression chartTypeParam = new CodeFieldReferenceExpression (new CodeTypeReferenceExpression ("LlChartType"), ListLabelDomHelper.SafeChartTypeCast (citem.Definition.ChartEngine).ToString ());
					//options
					paramCollection = new CodeExpressionCollection ();
					paramCollection.Add (chartTypeParam);

					//prefix
					CodeSnippetExpression dp = new CodeSnippetExpression (prefix);
					paramCollection.Add (dp);
					variableDeclarationStatement = ListLabelCodeDomHelper.DeclareVariables (item.GetType ().ToString (), objectName, paramCollection);
				} else if (item.ToString ().IndexOf ("ListLabelDomDesignerObject") > 0) {
					string objectname = "";
					if (item.PropertyExists ("Name")) {
						objectname = item.GetProperty ("Name");
					}
					if (objectname == "") {
						objectname = "\"\"";
					}
					variableDeclarationStatement = ListLabelCodeDomHelper.DeclareVariables (item.GetType ().ToString (), objectName, objectname + "," + prefix, paramCollection);
				} else {
					variableDeclarationStatement = ListLabelCodeDomHelper.DeclareVariables (item.GetType ().ToString (), objectName, prefix, paramCollection);
				}
				// DeclareVariables may return null, in which case no declaration is emitted, but
				// the item still generates its own code below.
				if (variableDeclarationStatement != null) {

					method.Statements.Add (variableDeclarationStatement);
				}

				if (item != null) {
					item.GenerateCode (method, objectName, objectNames);
				}



			}

		}

		/// <summary>
		/// The order matters: native sub-objects are created first, InitializeList then rebuilds
		/// the wrappers from them, and only then are properties copied index by index from each
		/// source item. A source of a different type throws LL_InvalidOperation_Exception before
		/// anything is changed.
		/// </summary>
		public virtual void CopyFrom (ListLabelDomCollectionBase source) {
			if (! ListLabelDomHelper.ObjectsAreOfEqualType(this, source)) {
				throw new LL_InvalidOperation_Exception ("CopyFrom can only be used with equal types.");
			}

			if (Count != 0) {
				Clear ();
			}

			int count = source.Count;
			for (int i = 0; i < count; ++ i) {
				NewItem (i, source.GetItem (i).InternalObjectType);
			}

			InitializeList ();

			int length = source.Count;
			for (int i = 0; i < length; ++ i) {
				ListLabelDomItem item = GetItem (i);
				item.CopyFrom (source.GetItem (i));
			}
		}

	}
}
