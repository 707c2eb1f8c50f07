/*
 * Builds a vertical tenon node with the same layout as the horizontal builder: a top node holds
 * the inputs, and one subtracting child removes a tenon-shaped solid from a large brick. Here the
 * fallback length uses HZ1 directly instead of dividing by a sine. The child is turned by fixed
 * -90 degree rotations before the angle is applied.
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.MortiseTenon
{
  public class ParaTenonVert : ParaBaseTenon
  {
    public double dAngle = 60; //Grad
    public int iChamfered = 1;

    public NcNode New_CNC()
    {
      try
      {
        NcNode l_xNew_CNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
        l_xNew_CNC.Name = "TenonVert";

        NcNode l_xChild = new NcNode(l_xNew_CNC);
        l_xChild.Name = "CNC_DIFF_1";
        Torvolio.CyNcStruct.Solids.SolidBrick l_xSolidBrick = new Torvolio.CyNcStruct.Solids.SolidBrick(l_xChild, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
        // With Laenge 0, HZ1 0.2 and Ab 0.01, the brick moves to x -0.19, the tenon length is
        // 0.18, and the tenon moves to x -0.09. With Laenge nonzero, both shift by half of it.
        l_xSolidBrick.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((&HZ1-&Ab)*(&Laenge==0))", "0", "0.5*&DSIZE"));
        l_xChild.Solids.Add(l_xSolidBrick);

        String l_strFlag = "6";
        // A form value of exactly 1 selects flag "0"; any other value keeps "6".
        if (dForm == 1) l_strFlag = "0";

        SolidTenon l_xSolidTenon = new SolidTenon(l_xChild, "TENON", "(&Laenge*(&Laenge!=0))+((&HZ1-2*&Ab)*(&Laenge==0))", "&Breite", "&DSize", l_strFlag);
        l_xSolidTenon.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((0.5*&HZ1-&Ab)*(&Laenge==0))", "0", "-0.5*&DSize+&Tiefe"));
        l_xSolidTenon.BooleanOperation = eBooleanOperation.DIFF;
        l_xChild.Solids.Add(l_xSolidTenon);

        l_xNew_CNC.Parameter.Add(new NcPara("RL", RL));
        l_xNew_CNC.Parameter.Add(new NcPara("B", dWidth));
        l_xNew_CNC.Parameter.Add(new NcPara("T", dDepth));
        l_xNew_CNC.Parameter.Add(new NcPara("L", dTenLength));
        l_xNew_CNC.Parameter.Add(new NcPara("Abs", dBackCut));
        l_xNew_CNC.Parameter.Add(new NcPara("Wi", dAngle));
        l_xNew_CNC.Parameter.Add(new NcPara("Eck", dForm));
        l_xNew_CNC.Parameter.Add(new NcPara("Gef", iChamfered));
        l_xNew_CNC.Typ = 501;
        l_xNew_CNC.RefPageTyp = refPage;

        l_xChild.Parameter.Add(new NcPara("HZ1", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("Laenge", 0, "&L"));
        l_xChild.Parameter.Add(new NcPara("Breite", 0, "&B"));
        l_xChild.Parameter.Add(new NcPara("Tiefe", 0, "&T"));
        l_xChild.Parameter.Add(new NcPara("Hoehe", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("eckig", 0, "&Eck"));
        l_xChild.Parameter.Add(new NcPara("Ab", 0, "&Abs"));

        l_xChild.Movements.Add(new NcMovementTranslation("&Abs*(-1)", "0", "0"));
        // The fixed turns are listed before the Wi rotation about z; swapping these entries
        // changes the resulting orientation.
        l_xChild.Movements.Add(new NcMovementRotationGRAD("0", "-90", "-90"));
        l_xChild.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Wi"));
        l_xChild.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
        l_xChild.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));

        l_xChild.BooleanOperation = eBooleanOperation.DIFF;
        l_xNew_CNC.Clients.Add(l_xChild);

        return l_xNew_CNC;
      }
      catch (Exception l_exp)
      {
        // Errors are logged and null is returned, so callers must check the result.
        Torvolio.PrilaZo.Logging.Log(this, l_exp);
        return null;
      }
    }
	}
}
