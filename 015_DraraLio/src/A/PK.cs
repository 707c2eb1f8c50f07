using System.Collections.Generic;
using DraraLio.Fem2DHeat;

namespace A
{
	/// <summary>
	/// Solved temperature field of a finite volume grid: each cell as its corner polygon carrying
	/// the cell temperature; L is the lowest temperature, U the span up to the highest.
	/// </summary>
	internal class PK
	{
		internal readonly List<HeatNode[]> cells = new List<HeatNode[]>();

		internal double L
		{
			get
			{
				double min = double.MaxValue;
				foreach (HeatNode[] cell in cells)
				{
					if (cell.Length > 0 && cell[0].temperature < min)
					{
						min = cell[0].temperature;
					}
				}
				return cells.Count > 0 ? min : 0.0;
			}
		}

		internal double U
		{
			get
			{
				double max = double.MinValue;
				foreach (HeatNode[] cell in cells)
				{
					if (cell.Length > 0 && cell[0].temperature > max)
					{
						max = cell[0].temperature;
					}
				}
				return cells.Count > 0 ? max - L : 0.0;
			}
		}
	}
}
