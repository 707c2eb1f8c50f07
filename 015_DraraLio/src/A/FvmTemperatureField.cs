using System.Collections.Generic;
using DraraLio.Fem2DHeat;

namespace A
{
	/// <summary>
	/// Solved temperature field of a finite volume grid: each cell as its corner polygon carrying
	/// the cell temperature; MinTemperature is the lowest temperature, TemperatureSpan the span up to the highest.
	/// </summary>
	internal class FvmTemperatureField
	{
		internal readonly List<HeatNode[]> cells = new List<HeatNode[]>();

		internal double MinTemperature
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

		internal double TemperatureSpan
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
				return cells.Count > 0 ? max - MinTemperature : 0.0;
			}
		}
	}
}
