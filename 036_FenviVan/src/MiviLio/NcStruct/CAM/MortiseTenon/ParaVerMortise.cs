/*
 * Builds a CNC node for a vertical mortise that holds one tenon solid, and returns null after
 * logging if building throws. The root carries length, depth, width, angle and bevel parameters.
 * The tenon is first turned about z by 90 minus the angle, so the default of 60 gives 30 degrees.
 */
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using FenviVan.MiviLio.NcStruct.Solids;


namespace FenviVan.MiviLio.NcStruct.CAM.MortiseTenon
{
    public class ParaVerMortise : ParaBaseTenon
	{
	#region public fields
		public double dAngle = 60;		// angle
		public double dBevel;			// bevel (in some cases needed)
	#endregion

	#region public methods
		public NcNode New_CNC()
		{
			try
			{
				NcNode NcNode_0 = CncBase.New_CNC();
					NcNode_0.Name		= "VerMortise";
					NcNode_0.Parameter.Add(new NcPara("L",    dTenLength));		// tenon leangth
					NcNode_0.Parameter.Add(new NcPara("T",	  dDepth));			// tenon depth
					NcNode_0.Parameter.Add(new NcPara("B",	  dWidth));			// tenon width
					NcNode_0.Parameter.Add(new NcPara("Wi",   dAngle));			// angle
					NcNode_0.Parameter.Add(new NcPara("Nei",  dBevel));			// bevel
					NcNode_0.Typ   = (int)Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.eMORTISE_VERT;
					NcNode_0.RefPageTyp = refPage;
				string	 para1 = "6";

				SolidTenon SolidTenon_0 = new SolidTenon(NcNode_0, "TENON", "&L", "&B", "&DSize", para1);
					SolidTenon_0.Movements.Add(new NcMovementRotationGRAD("0", "0", "90-&Wi"));	
					
				// Depths up to 0.00001 count as zero and skip the two z shifts. Otherwise the
				// tenon drops by half of &DSIZE and rises by &T, and then both branches apply the
				// bevel turn about x and the shift of half &WY in y.
				if(dDepth > 0.00001)
				{
					SolidTenon_0.Movements.Add(new NcMovementTranslation("0", "0", "-0.5*&DSIZE"));
					SolidTenon_0.Movements.Add(new NcMovementTranslation("0", "0", "&T"));
					SolidTenon_0.Movements.Add(new NcMovementRotationGRAD("&Nei", "0", "0"));	
					SolidTenon_0.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
				}
				else
				{
					SolidTenon_0.Movements.Add(new NcMovementRotationGRAD("&Nei", "0", "0"));	
					SolidTenon_0.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
				}

				NcNode_0.Solids.Add(SolidTenon_0);

				return NcNode_0;
			}
			catch(System.Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(this, ex);
			}

			return null;
		}
	#endregion
    }
}
