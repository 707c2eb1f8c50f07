/*
 * Builds two XML "Table" elements, one with series "GL" and one with series "UGL", and attaches
 * each to the builder's root node. Each method creates the element from the shared xmlDocument and
 * sets a series attribute and a title read through ResourceHelper. It then adds 44 rows with
 * identical AddRow calls and appends the finished table to rootNode last. Both methods need
 * xmlDocument and rootNode to be set before they run, and tables appear under rootNode in the
 * order the methods are called.
 */
using System.Text;
using System.Windows.Forms;
using System.Resources;

using FenviVan.MelvaTix;
using CyCore;

namespace SectionalTables
{
	internal partial class SectionalTableBuilder
	{
        private void BuildGlTable() 
        {
            // The element is created by xmlDocument, the same document that owns rootNode, because
            // XmlNode.AppendChild throws ArgumentException for a node created by a different
            // document.
            System.Xml.XmlNode nodoTabla = xmlDocument.CreateElement("Table");
            AddAttribute(nodoTabla,"series","GL");
            // The title comes from the resource key "strSectional_GL", so it depends on the
            // current resources rather than a literal string.
            AddAttribute(nodoTabla,"title", ResourceHelper.GetString("strSectional_GL"));

            // The table gets exactly 44 rows, one for each of these identical calls, so changing
            // the row count means adding or removing calls here.
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            
            // Appending happens only after every row is added, so rootNode never holds a
            // half-built table. Nothing here checks for an existing GL table, so a second call
            // adds a second one.
            this.rootNode.AppendChild(nodoTabla);
        }

        /// <summary>
        /// Follows the same steps as BuildGlTable but uses series "UGL" and the title key
        /// "strSectional_UGL".
        /// </summary>
        private void BuildUglTable() 
        {
            System.Xml.XmlNode nodoTabla = xmlDocument.CreateElement("Table");
            AddAttribute(nodoTabla,"series","UGL");
            AddAttribute(nodoTabla,"title", ResourceHelper.GetString("strSectional_UGL"));
            
            // This table also gets 44 rows from identical calls.
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");
            AddRow(nodoTabla, "");

            // As with the GL table, this attaches the complete UGL table as the newest child of
            // rootNode.
            this.rootNode.AppendChild(nodoTabla);
        }

    }
}
