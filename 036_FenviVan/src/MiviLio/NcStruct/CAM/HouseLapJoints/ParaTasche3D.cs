/*
 * Builds a 3D pocket as one NC node. Its parameters hold length, width, angle and two bevels. A
 * brick solid of width B, length L and depth DSize is turned and placed by formulas over them.
 * Exceptions are logged and give null.
 */
using System;
using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBase
using Torvolio.PrilaZo;
namespace FenviVan.MiviLio.NcStruct.CAM.HouseLapJoints
{
    //--------------------------------------------
    public class ParaTasche3D : ParaBaseHouseLapJoints
    {
        public double   dAngle  = 30;
        public double   dBevel1 = 0;                // skewing of the Bevel
        public double   dBevel2 = 0;
        //----------------------------------
        public Torvolio.CyNcStruct.NcNode New_CNC()
        {
           try
           {
               NcNode cnc = CncBase.New_CNC();
                cnc.Name = "Tasche3D";
                cnc.Parameter.Add(new NcPara("L", dHouseLength));
                cnc.Parameter.Add(new NcPara("B", dWidth));
                cnc.Parameter.Add(new NcPara("Wi", dAngle));
                cnc.Parameter.Add(new NcPara("Nei", dBevel1));
                cnc.Parameter.Add(new NcPara("DWi", dBevel2));
                cnc.Typ = 307+1;                   
                cnc.RefPageTyp = refPage;      // where the object will be laid out
                Torvolio.CyNcStruct.Solids.SolidBrick brick = new Torvolio.CyNcStruct.Solids.SolidBrick(cnc, "BRICK", "&B", "&L", "&DSIZE");
                // Lowered by half DSize so its top face lies at zero.
                brick.Movements.Add(new NcMovementTranslation("0", "0", "-0.5*&DSize"));
                // Rotations apply in this order: DWi negated on the third axis, Nei negated on the
                // second, then Wi on the third. With both bevels at their default zero, only the
                // angle turn of 30 remains.
                brick.Movements.Add(new NcMovementRotationGRAD("0", "0", "-&DWi"));
                brick.Movements.Add(new NcMovementRotationGRAD("0", "-&Nei", "0"));
                brick.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Wi"));
                // Moved by minus half WY, the same Y placement the drilling and dovetail nodes
                // use.
                brick.Movements.Add(new NcMovementTranslation("0", "-&Wy*0.5", "0"));
                cnc.Solids.Add(brick);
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
