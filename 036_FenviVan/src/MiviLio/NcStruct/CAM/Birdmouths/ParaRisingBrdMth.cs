/*
 * Builds a CNC node of type 205 for a rising birdmouth, with one brick solid posed by a chain of
 * rotations and shifts written as formulas over its parameters. The brick is sized from &PfB, or
 * from &DSize when that is 0. It is turned by the part slope and the base angle, pulled back along
 * the slope by &Obh, turned 180 degrees when RL is 1, and set at &HZ. On any exception the method
 * logs and returns null.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
   using Torvolio.CyNcStruct;
   using Torvolio.CyNcStruct.CAM;
   using Torvolio.CyNcStruct.Solids;
   public class ParaRisingBrdMth : ParaBaseBirdmouth
   {
      public double dBaseAngleRight = 70.0;
      public double dBmthDpthPlb = 120.0;
      public double dPartSlopeAngle = 30.0;
      public double dSawAngle = 67.2;
      public double dSawBevel = 28.02;

      public NcNode New_CNC()
      {
         try
         {
            NcNode item = CncBase.New_CNC();
            item.Name = "RisingBrdMth";
            item.Parameter.Add(new NcPara("RL", (double) this.RL, (string) null));
            item.Parameter.Add(new NcPara("Btn", this.dPartSlopeAngle, (string) null));
            item.Parameter.Add(new NcPara("Grw", this.dBaseAngleRight, (string) null));
            item.Parameter.Add(new NcPara("Obh", this.dBmthDpthPlb, (string) null));
            item.Parameter.Add(new NcPara("PfB", this.purlinWidth, (string) null));
            item.Parameter.Add(new NcPara("Boh", (double) this.withDill, (string) null));
            item.Typ = 205;
            item.RefPageTyp = base.refPage;
            SolidBrick solidBrick1 = new SolidBrick(item, "BRICK", "&DSIZE", "(&DSize*(&PfB==0)+&PfB)", "&DSIZE");
            solidBrick1.Movements.Add(new NcMovementTranslation("0", "0.5*(&DSize*(&PfB==0)+&PfB)", "-0.5*&DSize"));
            // ATAN(TAN(Btn)*SIN(Grw)/TAN(Grw)) equals ATAN(TAN(Btn)*COS(Grw)). With the defaults
            // Btn 30 and Grw 70 this is ATAN(0.577*0.342), about 11.2 degrees.
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "ATAN((TAN(&Btn)*SIN(&Grw))/TAN(&Grw))", "0"));
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Grw"));
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "&Btn*-1", "0"));
            // Moves the brick by &Obh along the slope: Obh 120 with Btn 30 gives x = -120*0.5 =
            // -60 and z = -120*0.866, about -103.9.
            solidBrick1.Movements.Add(new NcMovementTranslation("(-&Obh*SIN(&Btn))", "0", "(-&Obh*COS(&Btn))"));
            // &RL*180 turns the brick to the other side when RL is 1 and leaves it as it is when
            // RL is 0.
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "0", "&RL*180"));
            solidBrick1.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "&HZ"));
            item.Solids.Add(solidBrick1);
            return item;
         }
         catch (System.Exception ex)
         {
            Torvolio.PrilaZo.Logging.Log(this, ex);
            return null;
         }
      }
   }
}
