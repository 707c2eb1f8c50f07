using System;
using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBase
using FenviVan.MiviLio.NcStruct.Solids;
using Torvolio.CyNcStruct.Lib3D;


namespace FenviVan.MiviLio.NcStruct.CAM.Drilling
{
    //-------------------------------------
  public class ParaBeveledDrilling : ParaBaseDrilling
    {
      public double dCSDrillDia = 0.020;    // Countersink-Bohr-durchmesser
      public double dCSDepth    = 0.010;    // Depth CS
      public double dAngle      = 20;       // Angle to Sheet
      public double dBevel      = 10;       // Angle of the Axle Balkenachsebenen
      public int iCSType;
     
      //---------------------------------------------
    public Torvolio.CyNcStruct.NcNode New_CNC()
    {
        try
        {
		    NcNode cnc = CncBase.New_CNC();
            cnc.Name = "BeveledDrilling";

		    // The cut geometry lives in this child node, which has its own derived parameters and
		    // movements, and is added to cnc as a client at the end.
		    NcNode cnc_Orig = new NcNode(cnc);      // Intermediate
	        cnc_Orig.Name = "CNC_DIFF_1";

         FenviVan.MiviLio.NcStruct.Solids.SolidZylinder 
          SolidZ = new FenviVan.MiviLio.NcStruct.Solids.SolidZylinder(cnc_Orig, "ZYLINDER", "&Len+0.001", "0.5*&BohA", "8");
         SolidZ.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));
         // When LTA is 0 the shift is 0, so a through bore of DSize stays centred; otherwise the
         // cylinder is moved to start at the surface, for example Len 0.1 gives 0.0495.
         SolidZ.Movements.Add(new NcMovementTranslation("(0.5*&Len-0.0005)*(&LTA!=0)", "0", "0"));
         SolidZ.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));

         cnc_Orig.Solids.Add(SolidZ);

         // CounterSinking through Cone
         if (dCSDepth > 0.00001)
         {
         // Front countersink; its radius becomes 0 when STyp is 1, and its length becomes 0 when
         // STA is 0.
         FenviVan.MiviLio.NcStruct.Solids.SolidZylinder CSSolidZ1 = new FenviVan.MiviLio.NcStruct.Solids.SolidZylinder(cnc_Orig, "ZYLINDER", "(&STA+2)*(&STA!=0)", "0.5*&SDu*(&STyp!=1)", "8");
         CSSolidZ1.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));
         // Countersink lengths and offsets use a unit of 2 and 1 here, unlike the metre values of
         // the bore.
         CSSolidZ1.Movements.Add(new NcMovementTranslation("0.5*&STA-1", "0", "0"));
         CSSolidZ1.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));

         CSSolidZ1.BooleanOperation = eBooleanOperation.ADD; 
         cnc_Orig.Solids.Add(CSSolidZ1);
         }
         if (dCSDepth > 0.00001)
         {
             // BackCounterSinking
         FenviVan.MiviLio.NcStruct.Solids.SolidZylinder CSSolidZ2 = new FenviVan.MiviLio.NcStruct.Solids.SolidZylinder(cnc_Orig, "ZYLINDER", "(&STA+2)*(&STA!=0)", "0.5*&SDu*(&STyp!=0)", "8");
         CSSolidZ2.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));
         // LenG is the depth through the beam, measured along the tilted axis; the shift also
         // moves back by twice Qm2.
         CSSolidZ2.Movements.Add(new NcMovementTranslation("&LenG-0.5*&STA+1", "0", "0"));
         CSSolidZ2.Movements.Add(new NcMovementTranslation("-2*&Qm2", "0", "0"));
         CSSolidZ2.Movements.Add(new NcMovementRotationGRAD("0", "90", "0"));

         CSSolidZ2.BooleanOperation = eBooleanOperation.ADD; 
         cnc_Orig.Solids.Add(CSSolidZ2);
         }
      
              
            // Cut out beam geometry

         // Filling into a cylinder corresponding to the geometry of the beam
         // works good if the plane plate and the circular bore are not interrupted /
         if( iCSType == 2 ||  iCSType == 1 )                           // circular recess
         {
            // For recess types 1 and 2 the depth is set to 0, so the field itself is changed on
            // the object and later calls see 0 too.
            dDepth     = 0;                                         // Drill only the CS          
         }
         //-----------------------------------------
        cnc.Parameter.Add(new NcPara("Boh", dDrillDia));              // Bore diameter, 
		cnc.Parameter.Add(new NcPara("SDu", dCSDrillDia));            // counter hole diameter
		cnc.Parameter.Add(new NcPara("LT", dDepth));                  // Drill depth
        cnc.Parameter.Add(new NcPara("ST", dCSDepth));                // mortise
		cnc.Parameter.Add(new NcPara("STyp", iCSType));               // Recess type
		cnc.Parameter.Add(new NcPara("Wi", dAngle));                  // Bohrwinkel zur Platte

	    cnc.Parameter.Add(new NcPara("Nei", dBevel));                 // Balkenachsebenenschiefe 
        // Qm2 takes the crossZ position from the base class.
        cnc.Parameter.Add(new NcPara("Qm2", crossZ));   // distance at the end upwards, around the balken to fit around to measure

	    cnc.Typ      = 400+2;  // Beveled drilling          402
        cnc.RefPageTyp = refPage;      // Layout the object where

		// Len is DSize when LT is 0 (through bore) and LT otherwise.
		cnc_Orig.Parameter.Add(new NcPara("Len", 0,"&DSize*(&LT==0)+&LT*(&LT!=0)"));
		cnc_Orig.Parameter.Add(new NcPara("BohA",0,"&Boh"));
		cnc_Orig.Parameter.Add(new NcPara("LTA",0,"&LT"));
		cnc_Orig.Parameter.Add(new NcPara("STyp",0,"&STyp"));
		cnc_Orig.Parameter.Add(new NcPara("STA",0,"&ST"));
		cnc_Orig.Parameter.Add(new NcPara("SDu",0,"&SDu"));
	    // LenG is HZ divided by the cosines of both angles; for example Wi 20 and Nei 10 give
	    // about HZ/0.925.
	    cnc_Orig.Parameter.Add(new NcPara("LenG",0,"&HZ/(COS(&WI)*COS(&NEI))"));
        cnc_Orig.Parameter.Add(new NcPara("Qm2",0,"&Qm2"));            // moves around in the direction of the balken

        // Align object, specify drilling axis, and then turn around
		cnc_Orig.Movements.Add(new NcMovementRotationGRAD("&Nei", "0", "0"));
		cnc_Orig.Movements.Add(new NcMovementRotationGRAD("0", "&Wi","0"));
        cnc_Orig.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));

        cnc_Orig.BooleanOperation = eBooleanOperation.CUT;    // Geometrie Object

        cnc.Clients.Add(cnc_Orig);                     // The Objekts .. Node
        return cnc;
        }
                catch (System.Exception ex)
                {
                    Torvolio.PrilaZo.Logging.Log(this, ex);
                    return null; 
                }    
    }
  }


  
}
