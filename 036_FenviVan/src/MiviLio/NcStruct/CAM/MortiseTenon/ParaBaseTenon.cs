/*
 * Holds the shared inputs for the mortise and tenon builders: the side flag RL, a form value,
 * default width, depth, tenon length and back cut, and three properties that read and write the
 * inherited location point's x, y and z.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyMath;

namespace FenviVan.MiviLio.NcStruct.CAM.MortiseTenon
{
	public class ParaBaseTenon : Torvolio.CyNcStruct.CAM.CncBasePara
	{
		public int RL;
		public double dForm;

		public double Length
		{
			get
			{
				return this.locPt.x;
			}
			set
			{
				this.locPt.x = value;
			}
		}

		public double crossY
		{
			get
			{
				return this.locPt.y;
			}
			set
			{
				this.locPt.y = value;
			}
		}

		public double crossZ
		{
			get
			{
				return this.locPt.z;
			}
			set
			{
				this.locPt.z = value;
			}
		}

		public eRefPageTyp refPage = eRefPageTyp.RIGHT;
		public double dWidth = 0.03; //Eigentlich MortiseWidth und TenonWidth die gleich sein sollen
		public double dDepth = 0.04; //Mortise
		public double dTenLength = 0.08; //Tenonlength
		public double dBackCut = 0.01;
	}
}
