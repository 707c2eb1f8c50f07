/*
 * Builds a simple drilling as one NC node. It has diameter, depth and splinter free flag as
 * parameters, and a cylinder of length DSize and radius half the diameter. Exceptions are logged
 * and give null.
 */
using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBase
using FenviVan.MiviLio.NcStruct.Solids;
using Torvolio.CyNcStruct.Lib3D;

namespace FenviVan.MiviLio.NcStruct.CAM.Drilling
{
  //-------------------------------------------------
  public class ParaSimpleDrilling : ParaBaseDrilling
  {
      public int splinterFree;       // 0: normal .. 1 without tearing off
         

    public Torvolio.CyNcStruct.NcNode New_CNC()
    {
        try
        {
            NcNode cnc = CncBase.New_CNC();
            cnc.Name = "SimpleDrilling";

            cnc.Parameter.Add(new NcPara("Boh", dDrillDia));
				                   
		    cnc.Parameter.Add(new NcPara("LT", dDepth)); // Drill depth
					
		    cnc.Parameter.Add(new NcPara("Arf", splinterFree));          // Splinter free
					
		    cnc.Typ = 400 + 00;        
            cnc.RefPageTyp = refPage;      // Platzieren des Objekts im 

            FenviVan.MiviLio.NcStruct.Solids.SolidZylinder Drilling = 
                new FenviVan.MiviLio.NcStruct.Solids.SolidZylinder(cnc, "ZYLINDER", "&DSize", "0.5*&Boh", "8");
			// With LT zero, the Z shift is zero and the cylinder stays centered. Otherwise its
			// center moves to LT minus half DSize, which puts one end at LT. For DSize 0.3 and LT
			// 0.1, the center is at -0.05.
			Drilling.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "(-0.5*&DSize+&LT)*(&LT!=0)"));
			cnc.Solids.Add(Drilling);

            return cnc;
        }
        catch (System.Exception ex) 
        {
            // Any exception is logged and null is returned, so callers must check for null.
            Torvolio.PrilaZo.Logging.Log(this, ex);
            return null; 
        }   
    }
  }
}
