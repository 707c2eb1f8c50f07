/*
 * Exposes the inherited locPt as a joinery position, with Length on x and crossY and crossZ on y
 * and z, and keeps the reference page type, which defaults to CrossCut.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;


namespace FenviVan.MiviLio.NcStruct.CAM.LogJoinery
{
    public class ParaBaseLogJoinery : CncBasePara
	{
	#region public fields
		// position
		public double Length
		{ get{ return locPt.x; } set{ locPt.x = value; } }
		public double crossY
		{ get{ return locPt.y; } set{ locPt.y = value; } }
		public double crossZ
		{ get{ return locPt.z; } set{ locPt.z = value; } }

		public eRefPageTyp refPage = eRefPageTyp.CrossCut;		
	#endregion
	}
}
