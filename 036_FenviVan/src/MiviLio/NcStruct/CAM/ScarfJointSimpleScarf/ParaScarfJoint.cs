/*
 * Builds a scarf joint as one root node that holds its parameters and a single scarf-joint solid,
 * with no child node. Side, lap length, depth, drill diameter and splinter flag come from the
 * shared scarf base and are written under short names. The solid reads L and T back through '&'
 * references, together with DSize and HZ, which this class does not set.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.ScarfJointSimpleScarf
{
    public class ParaScarfJoint : ParaBaseScarf
    {
    	/// <summary>
    	/// Builds the scarf joint node, which has no child node. Every exception is logged and
    	/// null is returned.
    	/// </summary>
    	public Torvolio.CyNcStruct.NcNode New_CNC()
    	{
    		// *******************************************************
    		// ********************* SCARF JOINT *********************
    		// *******************************************************    		
    		try
    		{
    			// ********
				// NODE *** CNC-DEF
				// ********
    			Torvolio.CyNcStruct.NcNode csNode0 = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
				csNode0.Name = "ScarfJoint";

				// ********
				// NODE *** PARAMETER
				// ********
				
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("RL", (double)RL ));
				// dLapLength becomes L and dDepth becomes T, the solid's length and depth
				// arguments.
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("L",  dLapLength ));
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("T",  dDepth ));
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Boh",  dDrillDia ));
				csNode0.Parameter.Add(new Torvolio.CyNcStruct.NcPara("Arf",  (double)splinterFree));
				
    			csNode0.Typ = 1300;
				csNode0.RefPageTyp = refPage;
    			
				// ******
				// SOLID * SIMPLESCARF
				// ******
				FenviVan.MiviLio.NcStruct.Solids.SolidScarfJoint solidScarf = new FenviVan.MiviLio.NcStruct.Solids.SolidScarfJoint(csNode0, "SCARFJOINT", "&DSize", "&L", "&HZ", "&T");
				// The solid is turned -90 about the third axis and then mirrored according to RL,
				// in that order.
				solidScarf.Movements.Add(new Torvolio.CyNcStruct.NcMovementRotationGRAD("0", "0", "-90"));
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
