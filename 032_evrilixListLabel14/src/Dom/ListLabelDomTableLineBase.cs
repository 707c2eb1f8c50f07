using System;

namespace evrilix.ListLabel14.Dom
{
	/// <summary>
	/// A line definition of a table (data, header, footer, group lines); its fields are the
	/// cells of the line.
	/// </summary>
	public class ListLabelDomTableLineBase : ListLabelDomItem
	{
		internal ListLabelDomTableLineBase(ListLabelDomItem item) : base(item.Parent, item.Handle) {}

		public string Name
		{
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		public ListLabelDomCollectionTableFieldBases Fields
		{
			get { return new ListLabelDomCollectionTableFieldBases(GetObject("Fields")); }
		}
	}
}
