/*
 * Builds part of a sectional catalog as XML. Each method creates a Table element from the shared
 * document mDocument and tags it with a fixed series code and a title looked up by resource key.
 * It then passes a fixed number of row strings to AddRow, and only then appends the finished table
 * under mRoot. mDocument and mRoot must be set before any of these methods runs, since every
 * method dereferences both. Tables appear in the catalog in the order the methods are called.
 */
using System.Xml;
using FenviVan.MelvaTix;

namespace o
{
	/// <summary>
	/// Steel sectional catalog representation
	/// </summary>
	internal partial class ac
	{
		/// <summary>
		/// Produces a table with series "1/2 HEA" and 20 AddRow calls. The element is created by
		/// mDocument because XmlDocument only accepts children created by the same document when it
		/// is later appended to mRoot.
		/// </summary>
		private void AddHalfHeaTable()	// 1/2 HEA
		{
			XmlNode node = this.mDocument.CreateElement("Table");
			AddAttribute(node, "series","1/2 HEA");
			// The title comes from ResourceHelper by key, so its text depends on the resource set
			// in use while the series attribute stays fixed.
			AddAttribute(node, "title", ResourceHelper.GetString("strSectional_halfHEA"));
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			// Appending comes last, so the table joins the root only once its attributes and rows
			// are in place. An exception from the resource lookup or AddRow leaves the root
			// unchanged.
			this.mRoot.AppendChild(node);
		}
		/// <summary>
		/// Same shape as the 1/2 HEA table, with 20 rows and series "1/2 HEB".
		/// </summary>
		private void AddHalfHebTable()	// 1/2 HEB
		{
			XmlNode node = this.mDocument.CreateElement("Table");
			AddAttribute(node, "series","1/2 HEB");
			AddAttribute(node, "title", ResourceHelper.GetString("strSectional_halfHEB"));
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			this.mRoot.AppendChild(node);
		}
		/// <summary>
		/// Also 20 rows; only the series code and resource key differ from the other half-profile
		/// tables.
		/// </summary>
		private void AddHalfHemTable()	// 1/2 HEM
		{
			XmlNode node = this.mDocument.CreateElement("Table");
			AddAttribute(node, "series","1/2 HEM");
			AddAttribute(node, "title", ResourceHelper.GetString("strSectional_halfHEM"));
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			this.mRoot.AppendChild(node);
		}
		/// <summary>
		/// The largest table here, with 24 AddRow calls under series "U".
		/// </summary>
		private void AddUTable()	// U
		{
			XmlNode node = this.mDocument.CreateElement("Table");
			AddAttribute(node, "series","U");
			AddAttribute(node, "title", ResourceHelper.GetString("strSectional_U"));
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			this.mRoot.AppendChild(node);
		}
		/// <summary>
		/// Ten rows under series "T".
		/// </summary>
		private void AddTTable()	// T
		{
			XmlNode node = this.mDocument.CreateElement("Table");
			AddAttribute(node, "series","T");
			AddAttribute(node, "title", ResourceHelper.GetString("strSectional_T"));
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			this.mRoot.AppendChild(node);
		}
		/// <summary>
		/// Nine rows under series "Z", the fewest in this part of the catalog.
		/// </summary>
		private void AddZTable()	// Z
		{
			XmlNode node = this.mDocument.CreateElement("Table");
			AddAttribute(node, "series","Z");
			AddAttribute(node, "title", ResourceHelper.GetString("strSectional_Z"));
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			AddRow(node, "");
			this.mRoot.AppendChild(node);
		}
	}
}
