/*
 * Builds the NC node for a simple birdmouth. The fields are stored as named parameters, and one
 * brick solid is sized and placed by expressions that refer to those names with a leading &. The
 * expressions are strings that look values up by name, so renaming an NcPara without changing
 * every expression that mentions it breaks the shape.
 */
using Torvolio.CaltaRa;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Birdmouths
{
    public class ParaBirdmouth : ParaBaseBirdmouth
    {
        /// <summary>
        /// Stored as Nei, and used negated as the brick's rotation about y.
        /// </summary>
        public double angle = 38;
        /// <summary>
        /// Stored as Tie, the last shift along z applied to the brick.
        /// </summary>
        public double depth = 0.03;

        public Torvolio.CyNcStruct.NcNode New_CNC()
        {
            try
            {
                Torvolio.CyNcStruct.NcNode oNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
                oNC.Name = "Birdmouth";

                //PARAMETER
                oNC.Parameter.Add(new NcPara("RL", RL));
                oNC.Parameter.Add(new NcPara("Nei", angle));
                oNC.Parameter.Add(new NcPara("Tie", depth));
                oNC.Parameter.Add(new NcPara("Boh", withDill));
                oNC.Parameter.Add(new NcPara("PfB", purlinWidth));
                oNC.Parameter.Add(new NcPara("Arf", splinterFree));

                oNC.Typ = 200;
                oNC.RefPageTyp = refPage;

                // Reading a comparison as 1 or 0, the brick width is DSIZE when PfB is 0 and PfB
                // otherwise. For example, PfB 0.12 gives 0*DSIZE+0.12 = 0.12.
                SolidBrick oMill = new SolidBrick(oNC, "BRICK",
                                        "&DSIZE*(&PfB==0)+&PfB", "&DSIZE", "&DSIZE");
                // Shifts by half the chosen width in x and by half DSIZE down in z, so the
                // rotation that follows turns the brick about this shifted position.
                oMill.Movements.Add(new NcMovementTranslation("0.5*(&DSIZE*(&PfB==0)+&PfB)",
                                                              "0", "-0.5*&DSIZE"));
                // The movements are kept in list order. Moving this rotation before or after a
                // translation changes the resulting pose, because rotations and translations do
                // not commute.
                oMill.Movements.Add(new NcMovementRotationGRAD("0", "-&Nei", "0"));
                oMill.Movements.Add(new NcMovementTranslation("0", "0", "&Tie"));
                // RL is passed as the x mirror switch, so RL chooses between the shape and its
                // mirror image.
                oMill.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
                oNC.Solids.Add(oMill);

                return oNC;
            }
            catch (System.Exception ex) 
            { 
                // Any exception is logged and yields null; callers must check for null.
                Torvolio.PrilaZo.Logging.Log(this, ex);
                return null;
            }
        }

    }

}
