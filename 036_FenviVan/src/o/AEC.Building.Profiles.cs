/*
 * Builds one table element in the XML document held in mDocument. The element gets a series
 * attribute and a title looked up through ResourceHelper, is filled by 95 AddRow calls, and only
 * then is attached under mRoot. Both mDocument and mRoot must already be set before AddTableWHR
 * runs, because it creates the node from the first and appends it to the second.
 */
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
        private void AddTableWHR()
        {
            // CreateElement gives a node owned by mDocument but still detached, so it can be
            // filled before it joins the tree; a node created by a different XmlDocument could not
            // be appended to mRoot.
            System.Xml.XmlNode a = this.mDocument.CreateElement("Table");
            this.AddAttribute(a, "series", "wHR");
            // The title is looked up by resource key, while series stays a fixed literal.
            this.AddAttribute(a, "title", ResourceHelper.GetString("strSectional_wHR"));
            // Rows are added strictly in call order. The five groups hold 19, 20, 20, 20 and 16
            // calls, which makes 95 in all, and each call passes the same argument.
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");

            // This group starts at row 20, after the first 19 rows.
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");

            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");

            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");

            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");
            this.AddRow(a, "");

            // The finished table goes after any children mRoot already has, so the order in which
            // such table methods are called sets the order of tables under mRoot.
            this.mRoot.AppendChild(a);
        }
    }

}
