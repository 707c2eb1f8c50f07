using System.Collections.Generic;
using System.Drawing;
using Brivelin.PlugIns.PsiTherm.L2DMatrix;

namespace Brivelin.PlugIns.PsiTherm.Items
{
	/// <summary>
	/// The coupling coefficients (L2D) of a calculation with several temperatures as they are
	/// exported: the room matrix, the psi calculation of each room and the picture of the rooms.
	/// </summary>
	public class L2DCalculationItem
	{
		private L2DMatrixItem l2dMatrix = new L2DMatrixItem();

		private List<L2DPsiCalcLine> l2dPsiCalcList = new List<L2DPsiCalcLine>();

		public L2DMatrixItem L2dMatrix
		{
			get { return l2dMatrix; }
			set { l2dMatrix = value; }
		}

		public List<L2DPsiCalcLine> L2dPsiCalcList
		{
			get { return l2dPsiCalcList; }
		}

		/// <summary>Picture of the detail with its rooms.</summary>
		public Bitmap PictureRoomDefiniton { get; set; }
	}
}
