using System;
using System.Globalization;
using System.IO;
using DraraLio.Fem2DHeat;
using DraraLio.Fem2DHeat.Plot;

namespace A
{
	/// <summary>
	/// The 2D finite volume heat solver as the plug-in sees it: draws and writes its solved
	/// temperature field.
	/// </summary>
	internal class FvmHeat2DSolver : FvmTemperatureField, DraraLio.FVM.IFvmHeat2D
	{
		/// <summary>
		/// Each cell is fanned into triangles from its first corner.
		/// </summary>
		public PlotElementList GetSolutionToDraw(float atStepDistance, float[] fixTemperatures)
		{
			PlotList<PlotElementBase> eleList = new PlotList<PlotElementBase>();
			foreach (HeatNode[] cell in cells)
			{
				for (int i = 2; i < cell.Length; i++)
				{
					eleList.Add(new PlotElementBase(cell[0], cell[i - 1], cell[i]));
				}
			}
			PlotElementList plot = new PlotElementList(eleList);
			DraraLio.HeatConduction2D.SetPlotRange(plot);
			if (atStepDistance > 0f)
			{
				plot.CalcIsoThermes(atStepDistance, fixTemperatures);
			}
			return plot;
		}

		public bool WriteToFile(string fileName)
		{
			try
			{
				using (StreamWriter sw = new StreamWriter(fileName))
				{
					sw.WriteLine(cells.Count.ToString(CultureInfo.InvariantCulture));
					foreach (HeatNode[] cell in cells)
					{
						string line = cell.Length.ToString(CultureInfo.InvariantCulture);
						foreach (HeatNode n in cell)
						{
							line += string.Format(CultureInfo.InvariantCulture, " {0} {1}", n.X, n.Y);
						}
						if (cell.Length > 0)
						{
							line += string.Format(CultureInfo.InvariantCulture, " {0}", cell[0].temperature);
						}
						sw.WriteLine(line);
					}
				}
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}
	}
}
