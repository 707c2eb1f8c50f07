/*
 * Builds a CNC node of type 201 for a valley rafter birdmouth with one brick solid. The steps
 * match the sloping birdmouth: size from &PfB, drop by &LOb, turn about Z by Lage, tilt by &Nei,
 * mirror by &RL, then raise to &HKl. The Z turns have the opposite signs, though. It also writes a
 * Frei parameter from reliefCut, which none of the brick formulas here read. Any exception is
 * logged and null is returned.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
   using Torvolio.CyNcStruct;
   using Torvolio.CyNcStruct.CAM;
   using Torvolio.CyNcStruct.Solids;
   public class ParaVllyRftrBrdMth : ParaBaseBirdmouth
   {
      public double dAngle = 70.0;
      public double dBevel = 30.0;
      public double dBmthDpthPlb = 180.0;
      public double dValleyHeight = 200.0;
      public int iLocation;

      public NcNode New_CNC()
      {
         try
         {
            NcNode item = CncBase.New_CNC();
            item.Name = "VllyRftrBrdMth";
            item.Parameter.Add(new NcPara("RL", (double) this.RL, (string) null));
            item.Parameter.Add(new NcPara("Lage", (double) this.iLocation, (string) null));
            item.Parameter.Add(new NcPara("Nei", this.dBevel, (string) null));
            item.Parameter.Add(new NcPara("Grw", this.dAngle, (string) null));
            item.Parameter.Add(new NcPara("HKl", this.dValleyHeight, (string) null));
            item.Parameter.Add(new NcPara("LOb", this.dBmthDpthPlb, (string) null));
            item.Parameter.Add(new NcPara("PfB", this.purlinWidth, (string) null));
            item.Parameter.Add(new NcPara("Arf", (double) this.splinterFree, (string) null));
            item.Parameter.Add(new NcPara("Frei", (double) this.reliefCut, (string) null));
            item.Typ = 201;
            item.RefPageTyp = base.refPage;
            SolidBrick solidBrick1 = new SolidBrick(item, "BRICK", "(&DSize*(&PfB==0)+&PfB)", "&DSize", "&DSIZE");
            solidBrick1.Movements.Add(new NcMovementTranslation("0.5*(&DSize*(&PfB==0)+&PfB)", "0", "-0.5*&DSize"));
            solidBrick1.Movements.Add(new NcMovementTranslation("0", "0", "-&LOb"));
            // The signs are opposite to the sloping birdmouth. With the default Grw 70, Lage 0
            // gives -90+70 = -20 degrees and Lage 1 gives 90-70 = 20 degrees.
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "0", "(90*(&Lage==1))-(90*(&Lage==0))"));
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "0", "(&Grw*(&Lage==0))-(&Grw*(&Lage==1))"));
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "-&Nei", "0"));
            // Both mirrors are driven by &RL, so they apply together when RL is 1 and neither
            // applies when RL is 0.
            solidBrick1.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
            solidBrick1.Movements.Add(new NcMovementMirrow("0", "&RL", "0"));
            // Centres the brick on the part width and lifts it to the valley height, 200 by
            // default.
            solidBrick1.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "&HKl"));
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
