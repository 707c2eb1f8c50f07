/*
 * Builds one XML "Table" element for each of five section series (HEA, HEB, HEM, 1/2 IPE and 1/2
 * IPEo) and appends it under rootNode. Each builder creates the element from the shared
 * xmlDocument and passes it to c0 twice: once with the series name and once with a localized title
 * from ResourceHelper. It then passes the element to BZ repeatedly with an empty string and
 * appends it last. Both fields must be set before any builder runs, and tables appear under
 * rootNode in the order the builders are called.
 */
using System.Xml;
using System.Windows.Forms;

using FenviVan.CyGUI;
using FenviVan.CyCore;

namespace SectionalTables
{
	internal partial class SectionalTableBuilder
	{
#region HEA
		private void BuildHeaTable()
		{
			XmlNode table;

			// The element is created by xmlDocument, so it belongs to the same document as
			// rootNode; AppendChild rejects a node owned by a different XmlDocument.
			table = xmlDocument.CreateElement("Table");
			c0(table, "series","HEA");
			c0(table, "title",FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEA"));
			// BZ is called 24 times here, each time with an empty string.
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");

			// Appending comes after every c0 and BZ call, so rootNode never holds a half-built
			// table.
			rootNode.AppendChild(table);
		}
#endregion
#region HEB
		private void BuildHebTable()
		{
			XmlNode table;

			table = xmlDocument.CreateElement("Table");
			c0(table, "series","HEB");
			c0(table, "title",FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEB"));
			// The same 24 empty-string BZ calls as HEA.
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");

			rootNode.AppendChild(table);
		}
#endregion

#region HEM
		private void BuildHemTable()
		{
			XmlNode table;

			table = xmlDocument.CreateElement("Table");
			c0(table, "series","HEM");
			c0(table, "title",FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_HEM"));
			// The same 24 BZ calls again.
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");

			rootNode.AppendChild(table);
		}
#endregion

#region 1/2 IPE
		private void BuildHalfIpeTable()
		{
			XmlNode table;

			table = xmlDocument.CreateElement("Table");
			c0(table, "series","1/2 IPE");
			c0(table, "title",FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_halfIPE"));
			// This series gets 15 BZ calls rather than 24.
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");

			rootNode.AppendChild(table);
		}
#endregion

#region 1/2 IPEo
		private void BuildHalfIpeOTable()
		{
			XmlNode table;

			table = xmlDocument.CreateElement("Table");
			c0(table, "series","1/2 IPEo");
			c0(table, "title",FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_halfIPEo"));
			// This series gets 14 BZ calls, one fewer than 1/2 IPE.
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			BZ(table,"");
			// As in every builder, the table is attached to rootNode as the final step.
			rootNode.AppendChild(table);
		}
#endregion
	}
}
