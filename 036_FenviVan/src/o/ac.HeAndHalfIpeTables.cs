using System.Xml;

namespace o {
    internal partial class ac {
        private void dr() {
            XmlNode xmlNode = mDocument.CreateElement("Table");
            AddAttribute(xmlNode, "series", "HEA");
            AddAttribute(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEA"));
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            mRoot.AppendChild(xmlNode);
        }

        private void ds() {
            XmlNode xmlNode = mDocument.CreateElement("Table");
            AddAttribute(xmlNode, "series", "HEB");
            AddAttribute(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEB"));
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            mRoot.AppendChild(xmlNode);
        }

        private void dt() {
            XmlNode xmlNode = mDocument.CreateElement("Table");
            AddAttribute(xmlNode, "series", "HEM");
            AddAttribute(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEM"));
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            mRoot.AppendChild(xmlNode);
        }

        private void du() {
            XmlNode xmlNode = mDocument.CreateElement("Table");
            AddAttribute(xmlNode, "series", "1/2 IPE");
            AddAttribute(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_halfIPE"));
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            mRoot.AppendChild(xmlNode);
        }

        private void dv() {
            XmlNode xmlNode = mDocument.CreateElement("Table");
            AddAttribute(xmlNode, "series", "1/2 IPEo");
            AddAttribute(xmlNode, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_halfIPEo"));
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            AddRow(xmlNode, "");
            mRoot.AppendChild(xmlNode);
        }
    }
}
