using System;
using Torvolio.PrilaZo.Collections;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Results of an f-value (fRsi) calculation: the temperature factor with the temperatures it
	/// comes from, the frame correction (table 1), the convergence figures and the boundary heat
	/// flows.
	/// </summary>
	[Serializable]
	public class ResultFValuesClass
	{
		private double convergenzInPerCent;
		private double criticalTemperature;
		private double minTemperatureInside;
		private double minTemperatureOutside;
		private double outsideTemperature;
		private double roomTemperature;
		private string textKindOfHeatflows = "";
		private double totalHeatFlowBase;
		private double totalHeatFlowConvergence;
		private double value_f_Rsi;
		private double value_min_f_Rsi;
		private double value_Tab1;
		private string str_Tab1Corr = "";
		private string str_Tab1Mate = "";
		private string str_Tab1Place = "";
		private BaseList<BoundaryItem> boundaryListFValues = new BaseList<BoundaryItem>();

		public double ConvergenzInPerCent
		{
			get { return convergenzInPerCent; }
			set { convergenzInPerCent = value; }
		}

		/// <summary>
		/// The surface temperature the factor is taken at (tcrit).
		/// </summary>
		public double CriticalTemperature
		{
			get { return criticalTemperature; }
			set { criticalTemperature = value; }
		}

		public double MinTemperatureInside
		{
			get { return minTemperatureInside; }
			set { minTemperatureInside = value; }
		}

		public double MinTemperatureOutside
		{
			get { return minTemperatureOutside; }
			set { minTemperatureOutside = value; }
		}

		public double OutsideTemperature
		{
			get { return outsideTemperature; }
			set { outsideTemperature = value; }
		}

		public double RoomTemperature
		{
			get { return roomTemperature; }
			set { roomTemperature = value; }
		}

		public string TextKindOfHeatflows
		{
			get { return textKindOfHeatflows; }
			set { textKindOfHeatflows = value; }
		}

		public double TotalHeatFlowBase
		{
			get { return totalHeatFlowBase; }
			set { totalHeatFlowBase = value; }
		}

		public double TotalHeatFlowConvergence
		{
			get { return totalHeatFlowConvergence; }
			set { totalHeatFlowConvergence = value; }
		}

		/// <summary>
		/// Temperature factor fRsi = (tcrit - te) / (ti - te).
		/// </summary>
		public double Value_f_Rsi
		{
			get { return value_f_Rsi; }
			set { value_f_Rsi = value; }
		}

		public double Value_min_f_Rsi
		{
			get { return value_min_f_Rsi; }
			set { value_min_f_Rsi = value; }
		}

		/// <summary>
		/// Frame correction of the inside surface temperature (table 1).
		/// </summary>
		public double Value_Tab1
		{
			get { return value_Tab1; }
			set { value_Tab1 = value; }
		}

		public string Str_Tab1Corr
		{
			get { return str_Tab1Corr; }
			set { str_Tab1Corr = value; }
		}

		public string Str_Tab1Mate
		{
			get { return str_Tab1Mate; }
			set { str_Tab1Mate = value; }
		}

		public string Str_Tab1Place
		{
			get { return str_Tab1Place; }
			set { str_Tab1Place = value; }
		}

		public BaseList<BoundaryItem> BoundaryListFValues
		{
			get { return boundaryListFValues; }
		}
	}
}
