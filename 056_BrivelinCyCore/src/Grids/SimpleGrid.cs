using System;
using System.Collections.Generic;

namespace Torvolio.CyCore.Grids
{
	/// <summary>
	/// A grid held as its rows and columns (e.g. the one-cell grid of a single field).
	/// </summary>
	[Serializable]
	public class SimpleGrid
	{
		private readonly List<GridRowBase> rows = new List<GridRowBase>();
		private readonly List<GridColumnBase> columns = new List<GridColumnBase>();

		public SimpleGrid()
		{
		}

		/// <summary>
		/// A copy of the source with copies of its rows and columns.
		/// </summary>
		public SimpleGrid(SimpleGrid source)
		{
			if (source == null)
			{
				return;
			}
			foreach (GridRowBase row in source.rows)
			{
				this.rows.Add((GridRowBase)row.Clone());
			}
			foreach (GridColumnBase column in source.columns)
			{
				this.columns.Add((GridColumnBase)column.Clone());
			}
		}

		public List<GridRowBase> Rows
		{
			get { return this.rows; }
		}

		public List<GridColumnBase> Columns
		{
			get { return this.columns; }
		}
	}
}
