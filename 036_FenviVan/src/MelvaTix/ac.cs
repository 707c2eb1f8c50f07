using System.Data;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using VELVANIX.CyVisu;
using VELVANIX.Math;
using VELVANIX.Support;

namespace FenviVan.MelvaTix
{
    internal partial class ac
    {
        private void ReadCatalogSECSS2()
        {
            XmlNode sectionTableNode = de.CreateElement("Table");
            dj(sectionTableNode, "series", "GL");
            dj(sectionTableNode, "title", ResourceHelper.GetString("strSectional_GL"));

            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");

            df.AppendChild(sectionTableNode);
        }

        private void ReadCatalogSECPE()
        {
            XmlNode sectionTableNode = de.CreateElement("Table");
            dj(sectionTableNode, "series", "UGL");
            dj(sectionTableNode, "title", ResourceHelper.GetString("strSectional_UGL"));

            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");
            FV(sectionTableNode, "");

            df.AppendChild(sectionTableNode);
        }
    }
}
