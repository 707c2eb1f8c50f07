using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Display names of the component's identifiers: tables, relations, sort orders and fields.
	/// The field names are built from the table names for paths like "Table.Field".
	/// </summary>
	public class ListLabelDictionary
	{
		private ListLabelTableLocalizationHelper tables;
		private ListLabelTableLocalizationHelper relations;
		private ListLabelTableLocalizationHelper sortOrders;
		private ListLabelFieldLocalizationHelper fields;

		public ListLabelDictionary(ListLabel parent)
		{
			tables = new ListLabelTableLocalizationHelper(parent);
			relations = new ListLabelTableLocalizationHelper(parent);
			sortOrders = new ListLabelTableLocalizationHelper(parent);
			fields = new ListLabelFieldLocalizationHelper(parent, tables);
		}

		public ListLabelTableLocalizationHelper Tables
		{
			get { return tables; }
		}

		public ListLabelTableLocalizationHelper Relations
		{
			get { return relations; }
		}

		public ListLabelTableLocalizationHelper SortOrders
		{
			get { return sortOrders; }
		}

		public ListLabelFieldLocalizationHelper Fields
		{
			get { return fields; }
		}
	}
}
