/*
 * Builds a horizontal tenon node. The top node stores width, depth, length, back cut, angle,
 * bevel, rotation, form and chamfer flag. One child subtracts a tenon-shaped solid from a large
 * brick and is itself combined by subtraction. The child's parameters point at the top node's
 * through & references, and all sizes and offsets are formula strings over them.
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.PrilaZo;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.MortiseTenon
{
  public class ParaTenonHoriz : ParaBaseTenon
  {
    public double dAngle = 60; //Grad
    public int iChamfered = 1;
    public double dBevel = 0; //Neigung in Grad
    public double dRotation = 0; //drehung in Grad

    public NcNode New_CNC()
    {
      try
      {
        NcNode l_xNew_CNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
        l_xNew_CNC.Name = "TenonHoriz";

        NcNode l_xChild = new NcNode(l_xNew_CNC);
        l_xChild.Name = "CNC_DIFF_1";
        SolidBrick l_xSolidBrick = new SolidBrick(l_xChild, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
        l_xSolidBrick.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((0.5*(&HZ1/sin(&Winkel))-&Ab)*(&Laenge==0))", "0", "0.5*&DSIZE"));
        l_xChild.Solids.Add(l_xSolidBrick);

        String l_strFlag = "6";
        // A form value of exactly 1 selects flag "0"; any other value keeps "6".
        if (dForm == 1) l_strFlag = "0";

        // Tenon length is Laenge when nonzero; with Laenge 0 it becomes HZ1/sin(Winkel) minus
        // twice Ab, so the back cut is trimmed from both ends.
        SolidTenon l_xSolidTenon = new SolidTenon(l_xChild, "TENON", "(&Laenge*(&Laenge!=0))+((&HZ1/sin(&Winkel)-2*&Ab)*(&Laenge==0))", "&Breite", "&DSize", l_strFlag);
        // Its x offset repeats the brick's, so both stay aligned whichever branch Laenge selects.
        l_xSolidTenon.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((0.5*(&HZ1/sin(&Winkel))-&Ab)*(&Laenge==0))", "0", "-0.5*&DSize+&Tiefe"));
        l_xSolidTenon.BooleanOperation = eBooleanOperation.DIFF;
        l_xChild.Solids.Add(l_xSolidTenon);

        l_xNew_CNC.Parameter.Add(new NcPara("RL", RL));
        l_xNew_CNC.Parameter.Add(new NcPara("B", dWidth));
        l_xNew_CNC.Parameter.Add(new NcPara("T", dDepth));
        l_xNew_CNC.Parameter.Add(new NcPara("L", dTenLength));
        l_xNew_CNC.Parameter.Add(new NcPara("Abs", dBackCut));
        l_xNew_CNC.Parameter.Add(new NcPara("Wi", dAngle));
        l_xNew_CNC.Parameter.Add(new NcPara("Nei", dBevel));
        l_xNew_CNC.Parameter.Add(new NcPara("Dreh", dRotation));
        l_xNew_CNC.Parameter.Add(new NcPara("Eck", dForm));
        l_xNew_CNC.Parameter.Add(new NcPara("gef", iChamfered));

        l_xNew_CNC.Typ = 500;
        l_xNew_CNC.RefPageTyp = refPage;

        l_xChild.Parameter.Add(new NcPara("HZ1", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("Laenge", 0, "&L"));
        l_xChild.Parameter.Add(new NcPara("Breite", 0, "&B"));
        l_xChild.Parameter.Add(new NcPara("Tiefe", 0, "&T"));
        l_xChild.Parameter.Add(new NcPara("Hoehe", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("eckig", 0, "&Eck"));
        l_xChild.Parameter.Add(new NcPara("Winkel", 0, "&Wi"));
        l_xChild.Parameter.Add(new NcPara("Ab", 0, "&Abs"));

        // The transforms rotate by Dreh, back off by Abs, tilt by -Nei about x and by -Wi about y,
        // mirror by RL, then center across WY; reordering them moves the cut.
        l_xChild.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Dreh"));
        l_xChild.Movements.Add(new NcMovementTranslation("&Abs*(-1)", "0", "0"));
        l_xChild.Movements.Add(new NcMovementRotationGRAD("&Nei*(-1)", "0", "0"));
        l_xChild.Movements.Add(new NcMovementRotationGRAD("0", "&Wi*(-1)", "0"));
        l_xChild.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
        l_xChild.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));

        l_xChild.BooleanOperation = eBooleanOperation.DIFF;
        l_xNew_CNC.Clients.Add(l_xChild);

        return l_xNew_CNC;
      }
      catch (Exception l_exp)
      {
        // On any exception the error is logged and null is returned.
        Torvolio.PrilaZo.Logging.Log(this, l_exp);
        return null;
      }
    }
	}
}
