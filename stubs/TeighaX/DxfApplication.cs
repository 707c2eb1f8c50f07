// Stand-in for the DWG/DXF COM server: the application object with its open drawings.
using TeighaX;

namespace TeighaXServer
{
    public class DxfApplication : AcadApplication
    {
        private readonly DxfDocuments documents;

        internal DxfApplication()
        {
            documents = new DxfDocuments(this);
        }

        public AcadDocuments Documents { get { return documents; } }

        public void Quit()
        {
            documents.Close();
        }
    }
}
