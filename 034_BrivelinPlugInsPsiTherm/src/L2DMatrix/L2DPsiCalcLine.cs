using System.Collections.Generic;

namespace Brivelin.PlugIns.PsiTherm.L2DMatrix
{
	/// <summary>
	/// The psi value of one room of an L2D calculation: the coupling terms to the other rooms and
	/// the U-value terms subtracted from them.
	/// </summary>
	public class L2DPsiCalcLine
	{
		private List<L2DRoomToRoomLine> l2dRoomToRoomList = new List<L2DRoomToRoomLine>();

		private List<L2DUValueLine> l2dUValueList = new List<L2DUValueLine>();

		public string Name { get; set; }

		public int Number { get; set; }

		public double PsiValue { get; set; }

		public double Suml2D { get; set; }

		public double SumQ { get; set; }

		public double SumUValue { get; set; }

		public List<L2DRoomToRoomLine> L2dRoomToRoomList
		{
			get { return l2dRoomToRoomList; }
		}

		public List<L2DUValueLine> L2dUValueList
		{
			get { return l2dUValueList; }
		}
	}
}
