/*
 * Holds the settings shared by shoulder builders: side, two depths, base angle and the splinter
 * and tenon flags. It also exposes the location's x, y and z as Length, crossY and crossZ.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Shoulders
{
	public class ParaBaseShoulder : Torvolio.CyNcStruct.CAM.CncBasePara
	{
		// Standardmäßig Gesims
		public Torvolio.CyNcStruct.eRefPageTyp refPage = Torvolio.CyNcStruct.eRefPageTyp.Front;
		public int RL = 0;
		
		// depth of cuts
		public double dDepth1 = 0.04;
		public double dDepth2 = 0.04;
		
		//base angle
		public double dAngle = 30;
		
		//splinter free
		public int splinterFree = 0;
		
		/// <summary>
		/// The girt shoulder adds a tenon solid only when this is 1.
		/// </summary>
		public int iMorTen;
		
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
		
		// ZLEG = VORNE
		// YLEG = UNTEN
		// XLEG = LÄNGE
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
		
		// ZLEG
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
	}
}
