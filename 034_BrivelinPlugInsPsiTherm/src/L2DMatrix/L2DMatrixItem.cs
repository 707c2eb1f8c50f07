using System.Collections.Generic;

namespace Brivelin.PlugIns.PsiTherm.L2DMatrix
{
	/// <summary>
	/// The L2D room matrix as it is exported: a header line with the room names and one line per
	/// room with its coupling coefficients to the other rooms.
	/// </summary>
	public class L2DMatrixItem
	{
		private L2DMatrixLine l2dMatrixHeader = new L2DMatrixLine();

		private List<L2DMatrixLine> l2dMatrixLineList = new List<L2DMatrixLine>();

		public L2DMatrixLine L2dMatrixHeader
		{
			get { return l2dMatrixHeader; }
			set { l2dMatrixHeader = value; }
		}

		public List<L2DMatrixLine> L2dMatrixLineList
		{
			get { return l2dMatrixLineList; }
		}
	}
}
