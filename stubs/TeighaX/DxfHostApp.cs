// Stand-in for the DWG/DXF COM server: the host object (ProgId TeighaX.OdaHostApp) that gives the application.
using System.Runtime.InteropServices;
using TeighaX;

namespace TeighaXServer
{
    [ProgId("TeighaX.OdaHostApp")]
    public class DxfHostApp : OdaHostApp
    {
        private readonly DxfApplication application = new DxfApplication();

        public AcadApplication Application { get { return application; } }
    }
}
