/*
 * Builds a CNC node of type 210 for a blind birdmouth and attaches one brick solid whose size and
 * placement are formulas over the node's parameters. New_CNC copies the fields into named
 * parameters. The brick's movements are added in order: centre it, tilt it by &Nei, sink it by
 * &Tie, shift it sideways by location, then mirror it by &RL. Any exception is logged and null is
 * returned, so callers must check for null.
 */
namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
   using Torvolio.CyNcStruct;
   using Torvolio.CyNcStruct.CAM;
   using Torvolio.CyNcStruct.Solids;
   public class ParaBlindBrdMth : ParaBaseBirdmouth
   {
      public double dAngle = 38.0;
      public double dBmthDpthX;
      public double dDepth = 0.03;
      public double dReturn = 0.03;
      public int iLocation;

      public NcNode New_CNC()
      {
         try
         {
            NcNode item = CncBase.New_CNC();
            item.Name = "BlindBirdmouth";
            item.Parameter.Add(new NcPara("RL", (double) this.RL, (string) null));
            item.Parameter.Add(new NcPara("Nei", this.dAngle, (string) null));
            item.Parameter.Add(new NcPara("Tie", this.dDepth, (string) null));
            item.Parameter.Add(new NcPara("ObH", this.dBmthDpthX, (string) null));
            item.Parameter.Add(new NcPara("PfB", this.purlinWidth, (string) null));
            item.Parameter.Add(new NcPara("Boh", (double) this.withDill, (string) null));
            item.Parameter.Add(new NcPara("Rue", this.dReturn, (string) null));
            item.Parameter.Add(new NcPara("Lage", (double) this.iLocation, (string) null));
            item.Parameter.Add(new NcPara("Arf", (double) this.splinterFree, (string) null));
            item.Typ = 210;
            item.RefPageTyp = base.refPage;
            // The brick width is &PfB, or &DSIZE when &PfB is 0: e.g. PfB 0.1 gives DSIZE*0+0.1 =
            // 0.1, while PfB 0 gives DSIZE*1+0 = DSIZE.
            SolidBrick solidBrick1 = new SolidBrick(item, "BRICK", "&DSIZE*(&PfB==0)+&PfB", "&DSIZE", "&DSIZE");
            solidBrick1.Movements.Add(new NcMovementTranslation("0.5*(&DSIZE*(&PfB==0)+&PfB)", "0", "-0.5*&DSIZE"));
            solidBrick1.Movements.Add(new NcMovementRotationGRAD("0", "-&Nei", "0"));
            solidBrick1.Movements.Add(new NcMovementTranslation("0", "0", "&Tie"));
            // A depth below 0.00001 counts as zero. The brick is then also moved by &HZ-&ObH, and
            // this is the only formula that reads ObH (dBmthDpthX).
            if (this.dDepth < 0.00001)
            {
               solidBrick1.Movements.Add(new NcMovementTranslation("0", "0", "&HZ-&ObH"));
            }
            // (&Lage==0) and (&Lage==1) act as 0/1 factors, so at most one of each pair of shifts
            // is nonzero. RL swaps which location gets the positive offset. With RL 0 and Lage 0,
            // y moves by +(0.5*DSIZE-0.5*WY+Rue); with Lage 1 it moves by the negative of that.
            if (this.RL == 0)
            {
               solidBrick1.Movements.Add(new NcMovementTranslation("0", "(0.5*&DSIZE-0.5*&WY+&Rue)*(&Lage==0)", "0"));
               solidBrick1.Movements.Add(new NcMovementTranslation("0", "(-0.5*&DSIZE+0.5*&WY-&Rue)*(&Lage==1)", "0"));
            }
            else
            {
               solidBrick1.Movements.Add(new NcMovementTranslation("0", "(0.5*&DSIZE-0.5*&WY+&Rue)*(&Lage==1)", "0"));
               solidBrick1.Movements.Add(new NcMovementTranslation("0", "(-0.5*&DSIZE+0.5*&WY-&Rue)*(&Lage==0)", "0"));
            }
            solidBrick1.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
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
