using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBasePara
using Torvolio.CyNcStruct.Lib3D;          

namespace FenviVan.MiviLio.NcStruct.CAM.Dovetail
{
    //--------------------------
    public class ParaBaseDovetail : CncBasePara
    {   
     /// <summary>
     /// Mirrors the cut about X when nonzero; ParaHorDovetail passes it straight into the mirror.
     /// </summary>
     public int RL = 0;                                      // left or right (of the beam)

     public eRefPageTyp refPage = eRefPageTyp.eYZ;
     
    // Standard for Dovetail width
     public double dWidth = 0.030;           // Width: width of the dovetail, 7.5 mm cone on both sides
     public double dCone = 10;               // set back the width of the dovetail in the direction of the tail (10 °)
     public double dDepth = 0.028;           // Depth: Depth of the dovetail, 0.5 cone
     public double dTenLength = 0.08;        // TenLength | tail length of the dovetail 80 mm

    // Position of the dovetail (cnc)
     public double Length
     { get { return locPt.x; }
       set { locPt.x = value; }
     }
     public double crossY
     { get { return locPt.y; }
       set { locPt.y = value; }
     }
     public double crossZ
     { get { return locPt.z; }
       set { locPt.z = value; }
     }

    }
}
