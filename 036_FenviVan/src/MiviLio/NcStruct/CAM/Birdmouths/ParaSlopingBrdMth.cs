/*
 * Builds a CNC node of type 202 for a sloping birdmouth and attaches one brick solid placed by
 * formulas over its parameters. The brick is sized from &PfB, or from &DSize when that is 0, and
 * is dropped by &LOb. It is then turned about Z by a net angle chosen by &Lage and tilted by &Nei.
 * It is mirrored in x and y by &RL and raised to the hip height &HGl. Any exception is logged and
 * null is returned.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
   using Torvolio.CyNcStruct;
   using Torvolio.CyNcStruct.CAM;
   using Torvolio.CyNcStruct.Solids;
   public class ParaSlopingBrdMth : ParaBaseBirdmouth
   {
      public double dAngle = 70.0;
      public double dBevel = 30.0;
      public double dBmthDpthPlb = 180.0;
      public double dHipHeight = 200.0;
      public int iLocation;

      public NcNode New_CNC()
      {
         try
         {
            NcNode item = CncBase.New_CNC();
            item.Name = "SlopingBrdMth";
            item.Parameter.Add(new NcPara("RL", (double) this.RL, (string) null));
            item.Parameter.Add(new NcPara("Lage", (double) this.iLocation, (string) null));
            item.Parameter.Add(new NcPara("Nei", this.dBevel, (string) null));
            item.Parameter.Add(new NcPara("GWi", this.dAngle, (string) null));
            item.Parameter.Add(new NcPara("HGl", this.dHipHeight, (string) null));
            item.Parameter.Add(new NcPara("LOb", this.dBmthDpthPlb, (string) null));
            item.Parameter.Add(new NcPara("PfB", this.purlinWidth, (string) null));
            item.Parameter.Add(new NcPara("Arf", (double) this.splinterFree, (string) null));
            item.Typ = 202;
            item.RefPageTyp = base.refPage;
            // The width follows the same rule as the other birdmouths: &PfB when it is nonzero,
            // otherwise &DSize.
            SolidBrick solidBrick1 = new SolidBrick(item, "BRICK", "(&DSize*(&PfB==0)+&PfB)", "&DSize", "&DSIZE");
            solidBrick1.Movements.Add(new NcMovementTranslation("0.5*(&DSize*(&PfB==0)+&PfB)", "0", "-0.5*&DSize"));
            solidBrick1.Movements.Add(new NcMovementTranslation("0", "0", "-&LOb"));
            // These two Z rotations combine according to Lage. With the default GWi 70, Lage 0
            // gives 90-70 = 20 degrees and Lage 1 gives -90+70 = -20 degrees. A Lage other than 0
            // or 1 gives no rotation.
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "0", "90*(&Lage==0)-90*(&Lage==1)"));
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "0", "-&GWi*(&Lage==0)+&GWi*(&Lage==1)"));
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "-&Nei", "0"));
            // Both mirrors are driven by &RL, so with RL 1 the brick is mirrored in x and in y,
            // and with RL 0 neither mirror applies.
            solidBrick1.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
            solidBrick1.Movements.Add(new NcMovementMirrow("0", "&RL", "0"));
            solidBrick1.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "&HGl"));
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
