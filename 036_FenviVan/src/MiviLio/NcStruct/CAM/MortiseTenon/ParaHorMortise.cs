/*
 * Builds a single-node horizontal mortise: the node carries RL, length, depth, width and form as
 * parameters and holds one tenon-shaped solid sized by &L and &B, with no child node or brick.
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.PrilaZo;
using FenviVan.MiviLio.NcStruct.Solids;

namespace FenviVan.MiviLio.NcStruct.CAM.MortiseTenon
{
  public class ParaHorMortise : ParaBaseTenon
  {
    /// <summary>
    /// Create CNC
    /// </summary>
    public NcNode New_CNC()
    {
      try
      {
        NcNode l_xNew_CNC = Torvolio.CyNcStruct.CAM.CncBase.New_CNC();
        l_xNew_CNC.Name = "HorMortise";
        l_xNew_CNC.Parameter.Add(new NcPara("RL", RL));
        l_xNew_CNC.Parameter.Add(new NcPara("L", dTenLength));
        l_xNew_CNC.Parameter.Add(new NcPara("T", dDepth));
        l_xNew_CNC.Parameter.Add(new NcPara("B", dWidth));
        l_xNew_CNC.Parameter.Add(new NcPara("Eck", dForm));
        l_xNew_CNC.Typ = 502;
        l_xNew_CNC.RefPageTyp = refPage;

        String l_strFlag = "6";
        // A form value of exactly 1 selects flag "0"; any other value keeps "6".
        if (dForm == 1) l_strFlag = "0";
        SolidTenon l_xSolidTenon = new SolidTenon(l_xNew_CNC, "TENON", "&L", "&B", "&DSize", l_strFlag);

        // A depth above 1e-05 sinks the solid by moving it down half of DSIZE and then up by T;
        // otherwise it stays at z 0.
        if (dDepth > 1e-05)
        {
          l_xSolidTenon.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "-0.5*&DSIZE"));
          // The x term gives +0.5*L for RL 1 and -0.5*L for RL 0, e.g. L 0.08 gives ±0.04; any
          // other RL gives 0.
          l_xSolidTenon.Movements.Add(new NcMovementTranslation("(0.5*&L)*(&RL==1)-(0.5*&L)*(&RL==0)", "0", "&T"));
        }
        else
        {
          l_xSolidTenon.Movements.Add(new NcMovementTranslation("0", "-0.5*&WY", "0"));
          l_xSolidTenon.Movements.Add(new NcMovementTranslation("(0.5*&L)*(&RL==1)-(0.5*&L)*(&RL==0)", "0", "0"));
        }

        l_xNew_CNC.Solids.Add(l_xSolidTenon);

        return l_xNew_CNC;
      }
      catch (System.Exception ex)
      {
        // Exceptions are logged, and the result is null.
        Torvolio.PrilaZo.Logging.Log(this, ex);
        return null;
      }
    }
	}
}
