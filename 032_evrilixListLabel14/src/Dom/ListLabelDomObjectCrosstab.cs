using System.Data;

namespace evrilix.ListLabel14.Dom
{
	/// <include file='../../../doc/ListLabelDomObjectCrosstab.xml' path='docs/class[@name="ListLabelDom_Crosstab"]/member[@name="cctor"]'/>
	public class ListLabelDomObjectCrosstab : ListLabelDomObjectBase
	{
		/// <include file='../../../doc/ListLabelDomObjectCrosstab.xml' path='docs/class[@name="ListLabelDom_Crosstab"]/member[@name="cctor(ListLabelDomCollectionObjectBases)"]'/>
		public ListLabelDomObjectCrosstab(ListLabelDomCollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count) {}

		/// <include file='../../../doc/ListLabelDomObjectCrosstab.xml' path='docs/class[@name="ListLabelDom_Crosstab"]/member[@name="cctor(ListLabelDomCollectionObjectBases, int)"]'/>
		public ListLabelDomObjectCrosstab(ListLabelDomCollectionObjectBases objectCollection, int index) : base("Crosstab", objectCollection, index) 
		{
			// With advanced data binding, a crosstab over a DataSet or DataViewManager is allowed
			// only in virtual master mode; any other mode raises an error.
			if (this.Parent.AdvancedDataBinding)
			{	//DataSet/DataSetManager and DataMode Real ist not allowed at Crosstab in AdvancedDataBinding as
				//the positions/row numbering are not deterministic
				//Please note: the engine fails already while calculation the crosstab ...
				if (this.Parent.DataSource is DataSet || this.Parent.DataSource is DataViewManager)
					if (this.Parent.AutoMasterMode != LlAutoMasterMode.None)
						LLException.CheckReturn((int)LlError.ADVDATA_MODE_REAL_FORBIDDEN);
			}
		}

		/// <summary>
		/// The binding check is skipped when only wrapping an existing item.
		/// </summary>
		internal ListLabelDomObjectCrosstab(ListLabelDomItem item) : base("Crosstab", item) {}

	
		/// <include file='../../../doc/ListLabelDomObjectCrosstab.xml' path='docs/class[@name="ListLabelDom_Crosstab"]/member[@name="Frame"]'/>
		public ListLabelDomPropertyFrame Frame {
			get { return new ListLabelDomPropertyFrame(this.GetObject("Frame")); }
		}
		
		/// <include file='../../../doc/ListLabelDomObjectCrosstab.xml' path='docs/class[@name="ListLabelDom_Crosstab"]/member[@name="Definition"]'/>
		public ListLabelDomPropertyCrosstabDefinition Definition {
			get { return new ListLabelDomPropertyCrosstabDefinition(this.GetObject("Definition")); }
		}
	}
}
