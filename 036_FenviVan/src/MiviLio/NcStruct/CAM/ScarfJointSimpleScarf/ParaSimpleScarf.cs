/*
 * Builds a simple scarf as one root node with two cut depths and a drill count. These fields and
 * the inherited lap length, drill diameter, side and splinter flag become node parameters. A
 * single simple-scarf solid sized from L, T1, T2, DSize and HZ is attached to the node. Unlike the
 * scarf joint, this solid is also shifted by T2 between its rotation and its mirror.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.ScarfJointSimpleScarf
{
	public class ParaSimpleScarf : ParaBaseScarf
	{
        
		// number of drills
		public int iCntDrill = 2;
		
		// depth of cuts
		public double dDepth1 = 0.02;
		/// <summary>
		/// dDepth2 is used twice: as the solid's last depth argument and as the shift along the
		/// third axis after rotation.
		/// </summary>
		public double dDepth2 = 0.03;
			
		
		/// <summary>
		/// Builds the simple scarf node. Every exception is logged and null is returned.
		/// </summary>
		public Torvolio.CyNcStruct.NcNode New_CNC()
    	{
    		// *******************************************************
    		// ********************* SIMPLE SCARF ********************
    		// *******************************************************    		
    		try
    		{
    			// ********
				// NODE *** CNC-DEF
				// ********
    			Torvolio.CyNcStruct.NcNode csNode0 = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
				csNode0.Name = "SimpleScarf";

				// ********
				// NODE *** PARAMETER
				// ********
				
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("RL",  (double)RL ));
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("L",   dLapLength ));
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T1",  dDepth1 ));
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T2",  dDepth2 ));
				// Minimum 2, in 50cm-Abständen
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Anz", (double)iCntDrill ));
				// Boh and Anz are set on the node, but the solid is built only from L, T1, T2,
				// DSize and HZ.
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Boh", dDrillDia ));
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Arf",  (double)splinterFree));
				
    			csNode0.Typ = 1200;
				csNode0.RefPageTyp = refPage;
    			
				// ******
				// SOLID * SIMPLESCARF
				// ******
				FenviVan.MiviLio.NcStruct.Solids.SolidSimpleScarf solidScarf = new FenviVan.MiviLio.NcStruct.Solids.SolidSimpleScarf(csNode0, "SIMPLESCARF", "&DSize", "&L", "&HZ", "&T1", "&T2");
				// The order is rotation by -90 about the third axis, then the T2 translation, then
				// the RL mirror.
				solidScarf.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("0", "0", "-90"));
				// Differenz zum Mittel
				solidScarf.Movements.Add(new Torvolio.CyNcStruct.NcMovementTranslation("0", "0", "&T2"));
                solidScarf.Movements.Add(new Torvolio.CyNcStruct.NcMovementMirrow("&RL", "0", "0"));
				
				csNode0.Solids.Add(solidScarf);
				return csNode0;
    		}
    		catch (System.Exception ex)
    		{
    			Torvolio.PrilaZo.Logging.Log(this, ex);
    			return null;
    		}
    	}
	}
}
