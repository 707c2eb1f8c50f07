using System.Xml;

namespace o {
    internal partial class ac {
        private void dr() {
            XmlNode xmlNode = de.CreateElement("Table");
            dj(xmlNode, "series", "HEA");
            dj(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEA"));
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            df.AppendChild(xmlNode);
        }

        private void ds() {
            XmlNode xmlNode = de.CreateElement("Table");
            dj(xmlNode, "series", "HEB");
            dj(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEB"));
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            df.AppendChild(xmlNode);
        }

        private void dt() {
            XmlNode xmlNode = de.CreateElement("Table");
            dj(xmlNode, "series", "HEM");
            dj(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEM"));
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            df.AppendChild(xmlNode);
        }

        private void du() {
            XmlNode xmlNode = de.CreateElement("Table");
            dj(xmlNode, "series", "1/2 IPE");
            dj(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_halfIPE"));
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            df.AppendChild(xmlNode);
        }

        private void dv() {
            XmlNode xmlNode = de.CreateElement("Table");
            dj(xmlNode, "series", "1/2 IPEo");
            dj(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_halfIPEo"));
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            FV(xmlNode, "");
            df.AppendChild(xmlNode);
        }
    }
}
