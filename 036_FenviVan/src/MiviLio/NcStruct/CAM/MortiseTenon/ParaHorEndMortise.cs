/*
 * Builds a horizontal end mortise node: a top node carries the numeric inputs, and one child
 * intersects a large brick with a tenon-shaped solid. The child maps its own parameter names onto
 * the top node's. Sizes and offsets are formula strings over those parameters, so the geometry is
 * resolved from them rather than computed here.
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.MortiseTenon
{
  public class ParaHorEndMortise : ParaBaseTenon
  {
    public double dAngle = 60; //Grad

    /// <summary>
    /// Create CNC
    /// </summary>
    public NcNode New_CNC()
    {
      try
      {
        NcNode l_xNew_CNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
        l_xNew_CNC.Name = "HorEndMortise";

        NcNode l_xChild = new NcNode(l_xNew_CNC);
        l_xChild.Name = "CNC_DIFF_1";
        Torvolio.CyNcStruct.Solids.SolidBrick l_xSolidBrick = new Torvolio.CyNcStruct.Solids.SolidBrick(l_xChild, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
        // The two comparison factors pick one term. With Laenge nonzero the brick shifts by half
        // of it, e.g. Laenge 0.08 gives x -0.04. With Laenge 0 the shift uses HZ1 divided by
        // sin(Winkel), halved, minus Ab.
        l_xSolidBrick.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((0.5*(&HZ1/sin(&Winkel))-&Ab)*(&Laenge==0))", "0", "0.5*&DSIZE"));
        l_xChild.Solids.Add(l_xSolidBrick);

        String l_strFlag = "6";

        SolidTenon l_xSolidTenon = new SolidTenon(l_xChild, "TENON", "(&Laenge*(&Laenge!=0))+((&HZ1/sin(&Winkel)-2*&Ab)*(&Laenge==0))", "&Breite", "&DSize", l_strFlag);
        l_xSolidTenon.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((0.5*(&HZ1/sin(&Winkel))-&Ab)*(&Laenge==0))", "0", "0.5*&DSize-&Tiefe"));
        l_xSolidTenon.BooleanOperation = eBooleanOperation.INTERSECT;
        l_xChild.Solids.Add(l_xSolidTenon);

        l_xNew_CNC.Parameter.Add(new NcPara("RL", RL));
        l_xNew_CNC.Parameter.Add(new NcPara("Wi", dAngle));
        l_xNew_CNC.Parameter.Add(new NcPara("B", dWidth));
        l_xNew_CNC.Parameter.Add(new NcPara("T", dDepth));
        l_xNew_CNC.Parameter.Add(new NcPara("Abs", dBackCut));
        l_xNew_CNC.Parameter.Add(new NcPara("L", dTenLength));
        l_xNew_CNC.Typ = 504;
        l_xNew_CNC.RefPageTyp = refPage;

        // These names read the top node's parameters through & references; HZ1 and Hoehe both take
        // &HZ, so they always hold the same value.
        l_xChild.Parameter.Add(new NcPara("HZ1", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("Laenge", 0, "&L"));
        l_xChild.Parameter.Add(new NcPara("Breite", 0, "&B"));
        l_xChild.Parameter.Add(new NcPara("Tiefe", 0, "&T"));
        l_xChild.Parameter.Add(new NcPara("Hoehe", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("Winkel", 0, "&Wi"));
        l_xChild.Parameter.Add(new NcPara("Ab", 0, "&Abs"));

        // The child backs off by Abs along x, tilts by the negative angle, mirrors on x by RL,
        // then centers across WY; reordering these entries moves where the cut lands.
        l_xChild.Movements.Add(new NcMovementTranslation("&Abs*(-1)", "0", "0"));
        l_xChild.Movements.Add(new NcMovementRotationGRAD("0", "&Wi*(-1)", "0"));
        l_xChild.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
        l_xChild.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));

        l_xChild.BooleanOperation = eBooleanOperation.INTERSECT;
        l_xNew_CNC.Clients.Add(l_xChild);

        return l_xNew_CNC;
      }
      catch (Exception l_exp)
      {
        // Any failure is logged and null is returned, so callers must check the result.
        Torvolio.PrilaZo.Logging.Log(this, l_exp);
        return null;
      }
    }
  }
}
