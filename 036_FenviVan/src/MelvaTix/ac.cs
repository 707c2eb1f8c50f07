/*
 * Builds catalog tables into a shared XML document. Each method creates a Table element from
 * mDocument, gives it a series code and a title looked up through ResourceHelper, adds a fixed run
 * of rows through AddRow, and only then appends the finished element under mRoot. The two methods
 * differ only in series code and title resource key. Both need mDocument and mRoot set up
 * beforehand, and every call appends a new Table, so calling a method twice yields two tables.
 */
using System.Data;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using FenviVan.MelvaTix;

namespace o
{
    internal partial class ac
    {
        /// <summary>
        /// Creates the GL table. The element must come from mDocument, the document that owns
        /// mRoot, because XmlNode.AppendChild rejects nodes created by a different document.
        /// </summary>
        private void ReadCatalogSECSS2()
        {
            XmlNode sectionTableNode = mDocument.CreateElement("Table");
            AddAttribute(sectionTableNode, "series", "GL");
            // The title is looked up by resource key, so its text follows the resource set in use
            // rather than being fixed in this code.
            AddAttribute(sectionTableNode, "title", ResourceHelper.GetString("strSectional_GL"));

            // Adds 44 rows, one per call, each with the same empty argument. Only the number of
            // calls sets the row count, so adding or removing a line changes the table size.
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");

            // The element is attached last, after its attributes and all rows are in place, so it
            // joins the tree fully built.
            mRoot.AppendChild(sectionTableNode);
        }

        /// <summary>
        /// Builds the UGL table the same way as ReadCatalogSECSS2, with its own series code and
        /// title key.
        /// </summary>
        private void ReadCatalogSECPE()
        {
            XmlNode sectionTableNode = mDocument.CreateElement("Table");
            AddAttribute(sectionTableNode, "series", "UGL");
            AddAttribute(sectionTableNode, "title", ResourceHelper.GetString("strSectional_UGL"));

            // Adds the same 44 rows as the GL table. Keep both runs the same length if the two
            // tables must match in size.
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");
            AddRow(sectionTableNode, "");

            // AppendChild adds at the end of mRoot's children, so the order of tables in the
            // document follows the order in which these methods are called.
            mRoot.AppendChild(sectionTableNode);
        }
    }
}
