/*
 * Builds a horizontal dovetail as an NC node tree. The top node holds the user's values as named
 * parameters. A child node holds a brick and a dovetail solid sized by formulas over those values.
 * Inside the child, the dovetail is cut from the brick. The child is then rotated, shifted by half
 * depth, tail length and backcut, tilted by bevel and angle, moved by half WY, mirrored by RL and
 * attached as a cut. Exceptions are logged and give null.
 */
using System;
using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBase
using Torvolio.CyNcStruct.Solids;
using Torvolio.PrilaZo;

namespace FenviVan.MiviLio.NcStruct.CAM.Dovetail
{
    public class ParaHorDovetail : ParaBaseDovetail
    {
       public double dAngle = 60;       // Dovetail Angle at the end of the main line
       public double dBevel = 10;       // Balken (Beam) Axis Planes Skew
       public double dBackCut = 0.01;         // Backcut I measures; standard 10 mm -> 0.010 ;
      //---------------------------------------------
    public Torvolio.CyNcStruct.NcNode New_CNC()
    {
        try
        {
            NcNode cnc = CncBase.New_CNC();
            cnc.Name = "HorDovetail";

            NcNode cnc_Orig = new NcNode(cnc);      // Intermediate
            cnc_Orig.Name = "CNC_DIFF_1";

            Torvolio.CyNcStruct.Solids.SolidBrick brickSolid = new Torvolio.CyNcStruct.Solids.SolidBrick(cnc_Orig, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
            // The brick is a DSize cube centered at half of DSize minus Dicke, which puts its
            // lower face at minus half Dicke.
            brickSolid.Movements.Add(new NcMovementTranslation("0", "0", "0.5*(&DSize-&Dicke)"));
            cnc_Orig.Solids.Add(brickSolid);

            // The length falls back to half DSize when Laenge is zero. The cone runs from Radius1
            // to Radius2 over thickness Dicke.
            FenviVan.MiviLio.NcStruct.Solids.SolidDovetail dovetailSolid = new FenviVan.MiviLio.NcStruct.Solids.SolidDovetail(cnc_Orig, "DOVETAIL",
                    "&Laenge+0.5*&DSize*(&Laenge==0)", "&Radius1", "&Radius2", "&Alpha", "&Dicke", "6");
                // CUT inside the child removes the dovetail from the brick.
                dovetailSolid.BooleanOperation = eBooleanOperation.CUT;
            
            cnc_Orig.Solids.Add(dovetailSolid);
            //------------------------------------------
            if (dDepth == 0) { dDepth = 28*0.001; } 
                          
            // RL is stored here and read again by the mirror movement at the end.
            cnc.Parameter.Add(new NcPara("RL", RL));
            cnc.Parameter.Add(new NcPara("Wi", dAngle));
            cnc.Parameter.Add(new NcPara("Abs", dBackCut));
            cnc.Parameter.Add(new NcPara("B", dWidth));
            cnc.Parameter.Add(new NcPara("Kon", dCone));
            cnc.Parameter.Add(new NcPara("ZL", dTenLength));
            cnc.Parameter.Add(new NcPara("Nei", dBevel));
            cnc.Parameter.Add(new NcPara("Tie", dDepth));

            cnc.Typ = 1700 + 0;
            cnc.RefPageTyp = refPage;      // where the object will be laid out

            cnc_Orig.Parameter.Add(new NcPara("Radius1", 0, "0.5*&B"));
            // Radius2 is 0.0075 wider than Radius1, so the default width 0.030 gives 0.015 and
            // 0.0225.
            cnc_Orig.Parameter.Add(new NcPara("Radius2", 0, "0.5*&B+0.0075"));
            cnc_Orig.Parameter.Add(new NcPara("Alpha", 0, "0.5*&Kon"));
            cnc_Orig.Parameter.Add(new NcPara("Laenge", 0, "&ZL"));
            cnc_Orig.Parameter.Add(new NcPara("Dicke", 0, "&Tie+0.028*(&Tie==0)"));

            cnc_Orig.Movements.Add(new NcMovementRotationGRAD("0", "-90", "0"));
            // A quarter DSize replaces half the tail length when ZL is zero. With defaults Tie
            // 0.028, ZL 0.08 and Abs 0.01, the shifts are 0.014 and 0.05.
            cnc_Orig.Movements.Add(new NcMovementTranslation("(0.5*&Tie)", "0", "(0.5*&ZL)+0.25*&DSize*(&ZL==0)+&Abs"));
            cnc_Orig.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Nei"));
            // The tilt is 90 minus Wi, so the default 60 gives 30. It comes after the bevel Nei
            // (default 10).
            cnc_Orig.Movements.Add(new NcMovementRotationGRAD("0", "90-&Wi", "0"));
            cnc_Orig.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
            // The mirror takes RL, the left or right flag, as its first argument.
            cnc_Orig.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));

                        
            cnc_Orig.BooleanOperation = eBooleanOperation.CUT;    // Geometrie Object
            cnc.Clients.Add(cnc_Orig);                     // The Objekts .. Node
            return cnc;
        }
        catch (Exception ex)
        {
            // Any exception is logged and null is returned, so callers must check for null.
            Logging.Log(this, ex);
            return null;
        }    
    }
  }
}
