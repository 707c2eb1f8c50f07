/*
 * Builds one XML table element for the kHQ series and attaches it to the shared document tree. The
 * element gets a series attribute and a title read from resources through ResourceHelper. It then
 * receives ninety calls to the CreateElement helper, and is appended to rootNode last. The method
 * uses the class fields xmlDocument and rootNode, so both must already be set before it is called,
 * or it fails with a NullReferenceException.
 */
using System.Xml;
using FenviVan.MelvaTix;

namespace SectionalTables
{
    partial class SectionalTableBuilder
    {
        /// <summary>
        /// Each call creates a new table node and appends it to rootNode, so calling this twice
        /// produces two kHQ tables.
        /// </summary>
        private void BuildTable2()
        {
            XmlNode xmltable;

            // XmlDocument.CreateElement makes a node owned by xmlDocument but not yet in its tree,
            // so the attributes and children below are added while it is still detached.
            xmltable = xmlDocument.CreateElement("Table");
            CreateAttribute(xmltable, "series", "kHQ");
            // The title text depends on the resource key strSectional_kHQ, so renaming that key
            // changes what this attribute gets.
            CreateAttribute(xmltable, "title", ResourceHelper.GetString("strSectional_kHQ"));

            // These thirty lines hold three identical calls each, ninety in all; changing the
            // count changes how many entries the table receives.
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");
            CreateElement(xmltable, ""); CreateElement(xmltable, ""); CreateElement(xmltable, "");

            // AppendChild throws an ArgumentException if rootNode belongs to a different
            // XmlDocument than xmlDocument, because the node was created by xmlDocument.
            rootNode.AppendChild(xmltable);
        }
    }
}
