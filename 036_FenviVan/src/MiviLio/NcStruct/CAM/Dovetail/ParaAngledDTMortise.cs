/*
 * Builds an angled dovetail mortise as an NC node tree. The top node holds the user's values as
 * named parameters. A child node derives radii, angle, depth and length from those parameters by
 * formula strings and holds two dovetail solids. The child is rotated, shifted, optionally turned
 * by 180, marked as a cut and attached as a client of the top node. New_CNC returns the top node,
 * or null after logging any exception.
 */
using System;
using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBase
using Torvolio.PrilaZo;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.Dovetail
{
    public class ParaAngledDTMortise : ParaBaseDovetail
    {
        /// <summary>
        /// The child rotation uses 90 minus this value, so the default 60 gives a turn of 30.
        /// </summary>
        public double dAngle = 60;
        public double dXMeas = 11;
        public bool bXin = true;                 // if true .. we are in X direction, otherwise at x=0
        /// <summary>
        /// Extra depth, passed as Ver and used as the child's Z shift; zero by default.
        /// </summary>
        public double dAddDepth;
        //--------------------------------------------
        public Torvolio.CyNcStruct.NcNode New_CNC()
        {
            try
            {
            NcNode cnc = CncBase.New_CNC();
                cnc.Name = "AnglesDTMortise";
            NcNode cnc_Orig = new NcNode(cnc);
            cnc_Orig.Name = "CNC_DIFF_1";
             
            SolidDovetail dovetailSolid1 = null;
            SolidDovetail dovetailSolid2 = null;
        
                // The (Laenge==0) factor adds DSize only when Laenge is zero, so the length falls
                // back to DSize. DT_1 keeps Radius1 at both ends over thickness DSize and also
                // takes LT and the radius difference.
                dovetailSolid1 = new SolidDovetail(cnc_Orig, "DT_1", "&Laenge+&DSize*(&Laenge==0)",
                    "&Radius1", "&Radius1", "&Alpha", "&DSize","6", "&LT", "&Radius2-&Radius1");
                // Centers the solid along its length by moving back half of that same length, and
                // lowers it by half DSize.
                dovetailSolid1.Movements.Add(new NcMovementTranslation("-0.5*(&Laenge+&DSize*(&Laenge==0))", "0", "-0.5*&DSize"));  
            
            cnc_Orig.Solids.Add(dovetailSolid1);

           
                // DT_2 widens from Radius1 to Radius2 over thickness Dicke. It is raised by half
                // Dicke and combined with ADD, so the two solids form one shape that the child
                // cuts.
                dovetailSolid2 = new SolidDovetail(cnc_Orig, "DT_2", "&Laenge+&DSize*(&Laenge==0)",
                    "&Radius1", "&Radius2", "&Alpha", "&Dicke", "6" , "&LT");
                dovetailSolid2.Movements.Add(new NcMovementTranslation("-0.5*(&Laenge+&DSize*(&Laenge==0))", "0", "0.5*&Dicke"));
           
                dovetailSolid2.BooleanOperation = eBooleanOperation.ADD;
           
            cnc_Orig.Solids.Add(dovetailSolid2);
            //------------------------------------------
            if (dDepth == 0) { dDepth = 28 * 0.001; }
            // bXin true gives Lage 0 and false gives 1. The last rotation is Lage*180, so false
            // turns the mortise by 180.
            int lage = 1;
            if (bXin) lage = 0;
            
            cnc.Parameter.Add(new NcPara("Lage", lage));
            cnc.Parameter.Add(new NcPara("QM", dXMeas));          // Measure: plane to Mortised center
            cnc.Parameter.Add(new NcPara("B", dWidth));
            cnc.Parameter.Add(new NcPara("Kon", dCone));
            cnc.Parameter.Add(new NcPara("L", dTenLength));
            cnc.Parameter.Add(new NcPara("Wi", dAngle));
            cnc.Parameter.Add(new NcPara("Ver", dAddDepth));
            cnc.Parameter.Add(new NcPara("Tie", dDepth));

            cnc.Typ = 1700+2;
            cnc.RefPageTyp = refPage;      // Layout the object where

            // These child formulas read B, Kon, Tie and L from the parent's parameters. With the
            // default width 0.030, Radius1 is 0.015 and Radius2 is 0.0225.
            cnc_Orig.Parameter.Add(new NcPara("Radius1", 0, "0.5*&B"));
            cnc_Orig.Parameter.Add(new NcPara("Radius2", 0, "0.5*&B+0.0075"));
            cnc_Orig.Parameter.Add(new NcPara("Alpha", 0, "0.5*&Kon"));
            cnc_Orig.Parameter.Add(new NcPara("Dicke", 0, "&Tie+0.028*(&Tie==0)"));
            cnc_Orig.Parameter.Add(new NcPara("Laenge", 0, "&L"));
            // When Kon is zero, 5 is added to the sine argument so the divisor is not the sine of
            // zero. Otherwise the argument is half the cone.
            cnc_Orig.Parameter.Add(new NcPara("LT", 0, "0.0075/SIN((0.5*&Kon)+5*(&Kon==0))"));
            // move to 10 mm around the transition of the male to its connection surface,
            cnc_Orig.Movements.Add(new NcMovementRotationGRAD("0", "0", "90-&Wi"));
            // Shifts across by QM minus half WY and in Z by Ver. It sits between the angle
            // rotation and the optional half turn.
            cnc_Orig.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY+&QM", "&Ver"));
            cnc_Orig.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Lage*180"));        
            cnc_Orig.BooleanOperation = eBooleanOperation.CUT;    // Geometrie Object
            cnc.Clients.Add(cnc_Orig);                     // The Objekts .. Node

                        return cnc;
            }
            catch ( Exception ex)
            {
                // Any exception is logged against this instance and null is returned, so callers
                // must check for null.
                Logging.Log(this, ex);
               return null; 
            }
           
        }
    }
}
