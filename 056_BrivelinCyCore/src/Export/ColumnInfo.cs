using System.Collections.Generic;
using System.Windows.Forms;

namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// One column of a list grid: the bound property of the row objects, its header text and
	/// whether the cells may be edited.
	/// </summary>
	public class ColumnInfo
	{
		public ColumnInfo(string propertyName, string headerText, bool readOnly)
		{
			this.PropertyName = propertyName;
			this.HeaderText = headerText;
			this.ReadOnly = readOnly;
		}

		public string PropertyName { get; }

		public string HeaderText { get; }

		public bool ReadOnly { get; }

		/// <summary>
		/// Gives the grid exactly the listed columns, in their order (bound properties that are not
		/// listed are not shown).
		/// </summary>
		public static void InitDataGrid(List<ColumnInfo> columns, DataGridView grid)
		{
			grid.AutoGenerateColumns = false;
			grid.Columns.Clear();
			foreach (ColumnInfo info in columns)
			{
				DataGridViewTextBoxColumn column = new DataGridViewTextBoxColumn();
				column.Name = info.PropertyName;
				column.DataPropertyName = info.PropertyName;
				column.HeaderText = info.HeaderText;
				column.ReadOnly = info.ReadOnly;
				grid.Columns.Add(column);
			}
		}
	}
}
