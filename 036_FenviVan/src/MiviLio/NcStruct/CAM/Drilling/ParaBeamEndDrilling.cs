/*
 * Builds a beam end drilling as one NC node. Its parameters carry side, diameter, depth and angle,
 * and a cylinder on that same node is sized and placed by formulas over them. Exceptions are
 * logged and give null.
 */
using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBase
using FenviVan.MiviLio.NcStruct.Solids;
using Torvolio.CyNcStruct.Solids;


namespace FenviVan.MiviLio.NcStruct.CAM.Drilling
{
  public class ParaBeamEndDrilling : ParaBaseDrilling
  {
      
    public double dAngle = 90; 
    /// <summary>
    /// The mirror formula tests RL==0, so zero and any nonzero value lead to opposite mirror
    /// arguments.
    /// </summary>
    public int RL;  
    //---------------------------------------------
    public Torvolio.CyNcStruct.NcNode New_CNC()
    {
        try
        {
            NcNode cnc = CncBase.New_CNC();
            cnc.Name  = "BeamEndDrilling";
            cnc.Parameter.Add(new NcPara("RL", RL));
            cnc.Parameter.Add(new NcPara("Boh", dDrillDia));
            cnc.Parameter.Add(new NcPara("LT", dDepth));
            cnc.Parameter.Add(new NcPara("Wi", dAngle));
            cnc.Typ = 400+1;  //  401
            cnc.RefPageTyp = refPage;      // where the object will be laid out
            // The cylinder is twice the depth long, 0.2 with the default 0.1, with radius half the
            // diameter.
            FenviVan.MiviLio.NcStruct.Solids.SolidZylinder SolidZ = new FenviVan.MiviLio.NcStruct.Solids.SolidZylinder(cnc, "ZYLINDER", "&LT*2", "0.5*&Boh", "8");
            SolidZ.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));
            // The turn is 90 minus Wi, so the default angle of 90 adds no turn.
            SolidZ.Movements.Add(new NcMovementRotationGRAD("0", "0", "90-&Wi"));
                                                            // on the left or right side
            SolidZ.Movements.Add(new NcMovementMirrow("(&RL==0)", "0", "0"));                  
            // The shift by minus half WY comes after the mirror.
            SolidZ.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
            cnc.Solids.Add(SolidZ);
            return cnc;
        }
        catch (System.Exception ex)
        {
            // Any exception is logged and null returned.
            Torvolio.PrilaZo.Logging.Log(this, ex);
            return null; 
        }    
    }
  }
}
