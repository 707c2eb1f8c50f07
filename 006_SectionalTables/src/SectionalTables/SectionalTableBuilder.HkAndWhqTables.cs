/*
 * Builds two XML "Table" elements on the shared xmlDocument, one for series "HK" and one for
 * "wHQ", and attaches each under rootNode. Each method creates a detached element and passes it to
 * c0 twice, with a series value and a localized title. It then passes it to BZ 87 times with an
 * empty string and finally appends it. Both methods need xmlDocument and rootNode to exist before
 * they run, and the order in which they are called decides the order of the tables under rootNode.
 */
using System.Text;
using System.Xml;
using System.Windows.Forms;
using Microsoft.Win32;

namespace SectionalTables
{
    partial class SectionalTableBuilder
    {
        /// <summary>
        /// Fills the HK element while it is still detached and attaches it to rootNode only after
        /// every call below has returned.
        /// </summary>
        private void BuildHkTable()
        {
            // Created through xmlDocument so it belongs to the same document as rootNode, since
            // AppendChild rejects a node owned by a different document.
            XmlNode a = xmlDocument.CreateElement("Table");

            c0(a, "series", "HK");
            // The title is looked up by resource key rather than written as a literal, so its text
            // depends on the resources available at runtime.
            c0(a, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HK"));

            // This call and the ones after it make 87 identical BZ calls. BuildWhqTable makes the
            // same number, so a change to the count here leaves the two tables different unless it
            // is repeated there.
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");

            // AppendChild places this table after any children rootNode already has, so a table
            // built later lands after it.
            rootNode.AppendChild(a);
        }


        /// <summary>
        /// Follows the same steps as BuildHkTable and differs only in the series value and the
        /// resource key used for the title.
        /// </summary>
        private void BuildWhqTable()
        {
            XmlNode a = xmlDocument.CreateElement("Table");

            // The series value "wHQ" starts with a lowercase letter, unlike "HK", and is passed
            // exactly as written.
            c0(a, "series", "wHQ");
            c0(a, "title", FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_wHQ"));

            // The same 87 BZ calls with an empty string as in BuildHkTable.
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");
            BZ(a, "");

            // Attached only after all the calls above have returned on the detached element.
            rootNode.AppendChild(a);
        }
    }
}
