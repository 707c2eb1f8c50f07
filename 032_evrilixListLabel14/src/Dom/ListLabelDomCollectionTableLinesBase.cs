/*
 * Shared base for the table line collections: it adds a typed Insert for ListLabelDomTableLineBase
 * and leaves InitializeList to each subclass.
 */
namespace evrilix.ListLabel14.Dom {
	/// <summary>
	/// Summary description for ListLabelDomCollectionTableLinesBase.
	/// </summary>
	public abstract class ListLabelDomCollectionTableLinesBase : ListLabelDomCollectionBase {


		#region Construtors
		internal ListLabelDomCollectionTableLinesBase (ListLabelDomItem item)
		:
		base (item) {
		}

		#endregion

		internal void Insert(int index, ListLabelDomTableLineBase obj) {
			List.Insert (index,obj);
		}
	}
}
