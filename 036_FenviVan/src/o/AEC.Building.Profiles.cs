using System.Xml;

using FenviVan.MelvaTix;
using System.Windows.Forms;

namespace o
{
    /// <summary>
    /// structural_database
    /// </summary>
    partial class ac
    {
        // Whr structural table.
        private void eh()
        {
            System.Xml.XmlNode a = this.de.CreateElement("Table");
            this.dj(a, "series", "wHR");
            this.dj(a, "title", ResourceHelper.GetString("strSectional_wHR"));
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");

            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");

            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");

            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");

            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");
            this.FV(a, "");

            this.df.AppendChild(a);
        }
    }

}
