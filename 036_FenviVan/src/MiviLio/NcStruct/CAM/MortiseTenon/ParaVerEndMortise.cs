/*
 * Builds a vertical end mortise node. Its child intersects a large brick with a tenon-shaped solid
 * and is itself combined by intersection. It uses the vertical builder's HZ1-based length and its
 * fixed -90 degree turns. Unlike the tenon builders, it sends no form or chamfer parameter and
 * always uses flag "6".
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.MortiseTenon
{
  public class ParaVerEndMortise : ParaBaseTenon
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
        l_xNew_CNC.Name = "VerEndMortise";

        NcNode l_xChild = new NcNode(l_xNew_CNC);
        l_xChild.Name = "CNC_DIFF_1";
        Torvolio.CyNcStruct.Solids.SolidBrick l_xSolidBrick = new Torvolio.CyNcStruct.Solids.SolidBrick(l_xChild, "BRICK", "&DSIZE", "&DSIZE", "&DSIZE");
        l_xSolidBrick.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((&HZ1-&Ab)*(&Laenge==0))", "0", "0.5*&DSIZE"));
        l_xChild.Solids.Add(l_xSolidBrick);

        String l_strFlag = "6";

        // Length is Laenge when nonzero, otherwise HZ1 minus twice Ab, e.g. HZ1 0.2 and Ab 0.01
        // give 0.18.
        SolidTenon l_xSolidTenon = new SolidTenon(l_xChild, "TENON", "(&Laenge*(&Laenge!=0))+((&HZ1-2*&Ab)*(&Laenge==0))", "&Breite", "&DSize", l_strFlag);
        // The z offset 0.5*DSize-Tiefe is the tenon builders' -0.5*DSize+Tiefe with the sign
        // flipped, paired here with intersection instead of subtraction.
        l_xSolidTenon.Movements.Add(new NcMovementTranslation("((-0.5*&Laenge)*(&Laenge!=0))-((0.5*&HZ1-&Ab)*(&Laenge==0))", "0", "0.5*&DSize-&Tiefe"));

        l_xSolidTenon.BooleanOperation = eBooleanOperation.INTERSECT;
        l_xChild.Solids.Add(l_xSolidTenon);

        l_xNew_CNC.Parameter.Add(new NcPara("RL", RL));
        l_xNew_CNC.Parameter.Add(new NcPara("Wi", dAngle));
        l_xNew_CNC.Parameter.Add(new NcPara("B", dWidth));
        l_xNew_CNC.Parameter.Add(new NcPara("T", dDepth));
        l_xNew_CNC.Parameter.Add(new NcPara("Abs", dBackCut));
        l_xNew_CNC.Parameter.Add(new NcPara("L", dTenLength));
        l_xNew_CNC.Typ = 505;
        l_xNew_CNC.RefPageTyp = refPage;

        l_xChild.Parameter.Add(new NcPara("HZ1", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("Laenge", 0, "&L"));
        l_xChild.Parameter.Add(new NcPara("Breite", 0, "&B"));
        l_xChild.Parameter.Add(new NcPara("Tiefe", 0, "&T"));
        l_xChild.Parameter.Add(new NcPara("Hoehe", 0, "&HZ"));
        l_xChild.Parameter.Add(new NcPara("Ab", 0, "&Abs"));

        // The placement list matches the vertical tenon: back off by Abs, apply the fixed turns,
        // rotate by Wi, mirror by RL, then center across WY.
        l_xChild.Movements.Add(new NcMovementTranslation("&Abs*(-1)", "0", "0"));
        l_xChild.Movements.Add(new NcMovementRotationGRAD("0", "-90", "-90"));
        l_xChild.Movements.Add(new NcMovementRotationGRAD("0", "0", "&Wi"));
        l_xChild.Movements.Add(new NcMovementMirrow("&RL", "0", "0"));
        l_xChild.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));

        l_xChild.BooleanOperation = eBooleanOperation.INTERSECT;
        l_xNew_CNC.Clients.Add(l_xChild);

        return l_xNew_CNC;
      }
      catch (Exception l_exp)
      {
        // Errors are logged and null is returned.
        Torvolio.PrilaZo.Logging.Log(this, l_exp);
        return null;
      }
    }
	}
}
