using System;
using Torvolio.PrilaZo.Collections;

namespace Brivelin.PlugIns.PsiTherm
{
	/// <summary>
	/// Results of a psi value calculation: the coupling coefficient L2D, the psi value and its
	/// reference parts, the convergence figures and the boundary heat flows.
	/// </summary>
	[Serializable]
	public class ResultPsiValuesClass
	{
		private double convergenzInPerCent;
		private double maxDeltaTemperature;
		private string textKindOfHeatflows = "";
		private double totalHeatFlowBase;
		private double totalHeatFlowConvergence;
		private double value_f_L2D;
		private double value_L2D;
		private double value_Psi;
		private double value_Psi_rechn_ers;
		private double value_Psi_ref_det;
		private double value_Psi_ref_Ers;
		private BaseList<BoundaryItem> boundaryListPsiValues = new BaseList<BoundaryItem>();

		/// <summary>
		/// Change of the heat flow between the last two meshes, in percent.
		/// </summary>
		public double ConvergenzInPerCent
		{
			get { return convergenzInPerCent; }
			set { convergenzInPerCent = value; }
		}

		public double MaxDeltaTemperature
		{
			get { return maxDeltaTemperature; }
			set { maxDeltaTemperature = value; }
		}

		/// <summary>
		/// Which heat flows the convergence compares (boundary sums or totals).
		/// </summary>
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

		public double Value_f_L2D
		{
			get { return value_f_L2D; }
			set { value_f_L2D = value; }
		}

		/// <summary>
		/// Thermal coupling coefficient L2D in W/(m K).
		/// </summary>
		public double Value_L2D
		{
			get { return value_L2D; }
			set { value_L2D = value; }
		}

		/// <summary>
		/// Psi value in W/(m K).
		/// </summary>
		public double Value_Psi
		{
			get { return value_Psi; }
			set { value_Psi = value; }
		}

		public double Value_Psi_rechn_ers
		{
			get { return value_Psi_rechn_ers; }
			set { value_Psi_rechn_ers = value; }
		}

		public double Value_Psi_ref_det
		{
			get { return value_Psi_ref_det; }
			set { value_Psi_ref_det = value; }
		}

		public double Value_Psi_ref_Ers
		{
			get { return value_Psi_ref_Ers; }
			set { value_Psi_ref_Ers = value; }
		}

		/// <summary>
		/// The boundaries with their heat flows, sorted by number.
		/// </summary>
		public BaseList<BoundaryItem> BoundaryListPsiValues
		{
			get { return boundaryListPsiValues; }
		}
	}
}
