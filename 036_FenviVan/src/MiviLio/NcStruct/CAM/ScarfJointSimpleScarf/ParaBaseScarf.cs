namespace FenviVan.MiviLio.NcStruct.CAM.ScarfJointSimpleScarf
{
	public class ParaBaseScarf : Torvolio.CyNcStruct.CAM.CncBasePara
	{
		// sets default reference to face
		public Torvolio.CyNcStruct.eRefPageTyp refPage = Torvolio.CyNcStruct.eRefPageTyp.Front;
		
		// left or right
		public int RL = 0;
		
		// depth of cut
		public double dDepth = 0.04;
		// length of lab
		public double dLapLength = 0.3;
		/// <summary>
		/// This value is only passed to the "Boh" parameter and is never used in the solids built
		/// here.
		/// </summary>
		public double dDrillDia = 0.010;
		
		//splinter free
		public int splinterFree = 0;
		
		/// <summary>
		/// These properties expose the locPt fields and do not copy them.
		/// </summary>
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
