/*
 * Builds steel section tables into the XML document held by mDocument. Each method creates a Table
 * element from mDocument, gives it a series code and a title looked up by resource key, calls
 * AddRow on it a fixed number of times, and only then appends it under mRoot. The methods share
 * mDocument, mRoot and the AddAttribute and AddRow helpers with the rest of the partial class ac,
 * so mDocument and mRoot must be set before any of them runs. Nothing here checks for an existing
 * table, so calling a method twice appends a second Table element with the same series.
 */
using System.Xml;

namespace o {
    internal partial class ac {
        /// <summary>
        /// HEA table with twenty-four AddRow calls, the same count as the HEB and HEM tables.
        /// </summary>
        private void AddTableHEA() {
            // The element is created from mDocument rather than from another document, because
            // XmlNode.AppendChild only accepts nodes owned by the same document.
            XmlNode xmlNode = mDocument.CreateElement("Table");
            AddAttribute(xmlNode, "series", "HEA");
            // The series value is a fixed code, while the title comes from the resource key
            // through ResourceHelper.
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
            // Appending last means mRoot receives the table with its attributes and rows already
            // in place.
            mRoot.AppendChild(xmlNode);
        }

        /// <summary>
        /// Same layout as the HEA table; only the series code and the title key differ.
        /// </summary>
        private void AddTableHEB() {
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

        /// <summary>
        /// HEM follows the HEA layout with its own series code and title key.
        /// </summary>
        private void AddTableHEM() {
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

        /// <summary>
        /// Half IPE table with fifteen AddRow calls, one more than the 1/2 IPEo table below.
        /// </summary>
        private void AddTableHalfIPE() {
            XmlNode xmlNode = mDocument.CreateElement("Table");
            // The series value holds a slash and a space and is passed to AddAttribute as written,
            // so anything that matches on series must use exactly this text.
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

        /// <summary>
        /// Fourteen AddRow calls; apart from that count, the series code and the title key, it
        /// mirrors AddTableHalfIPE.
        /// </summary>
        private void AddTableHalfIPEo() {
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
