/*
 * Holds the settings shared by the drilling classes: layout page type, drill diameter 0.01, depth
 * 0.1, and position properties that read and write the x, y and z of the inherited locPt.
 */
using Torvolio.CyNcStruct;     
using Torvolio.CyNcStruct.CAM;            // CncBasePara
using Torvolio.CyNcStruct.Lib3D;          

namespace FenviVan.MiviLio.NcStruct.CAM.Drilling
{
    public class ParaBaseDrilling : CncBasePara
    {   
     public eRefPageTyp refPage = eRefPageTyp.eYZ;
     
     public double dDrillDia = 0.01;
     public double dDepth = 0.1;

     // Position of the Dipol (cnc)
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
