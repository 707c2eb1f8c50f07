/*
 * Adds the kHQ section table to the XML document. A Table element is created from mDocument,
 * tagged with the kHQ series code and a title fetched by resource key, given one AddRow call per
 * section code, and appended under mRoot once complete. It relies on mDocument, mRoot,
 * AddAttribute and AddRow from the rest of the partial class ac.
 */
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinListView;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using System.Data;
using System.Security.Cryptography;
using System.Windows.Forms;
using System.Xml;

namespace o
{
	internal partial class ac
	{

        /// <summary>
        /// Each call appends a new Table element, so calling it again leaves two kHQ tables under
        /// mRoot.
        /// </summary>
        private void AppendKhqSectionTable()
        {
            XmlNode el = this.mDocument.CreateElement("Table");
            AddAttribute(el, "series", "kHQ");
            AddAttribute(el, "title",FenviVan.MelvaTix.ResourceHelper.GetString("strSectional_kHQ"));
            // AddRow is called with 69 codes in the order listed, grouped by shared prefixes;
            // adding or removing a code means editing this list, since nothing else in the method
            // depends on it.
            AddRow(el, "100");
            AddRow(el, "120");
            AddRow(el, "200");
            AddRow(el, "240");
            AddRow(el, "300");
            AddRow(el, "300l");
            AddRow(el, "350");
            AddRow(el, "350l");
            AddRow(el, "400");
            AddRow(el, "400l");
            AddRow(el, "500");
            AddRow(el, "600");
            AddRow(el, "650");
            AddRow(el, "a100");
            AddRow(el, "a120");
            AddRow(el, "a160");
            AddRow(el, "a200");
            AddRow(el, "aa120");
            AddRow(el, "aa160");
            AddRow(el, "aa200");
            AddRow(el, "m120");
            AddRow(el, "m160");
            AddRow(el, "m200");
            AddRow(el, "p100");
            AddRow(el, "p120");
            AddRow(el, "p160");
            AddRow(el, "p200");
            AddRow(el, "pp100");
            AddRow(el, "pp120");
            AddRow(el, "pp160");
            AddRow(el, "pp200");
            AddRow(el, "i100");
            AddRow(el, "i120");
            AddRow(el, "i160");
            AddRow(el, "i200");
            AddRow(el, "cir");
            AddRow(el, "cir120");
            AddRow(el, "cir150");
            AddRow(el, "cir180");
            AddRow(el, "cir200");
            AddRow(el, "ccir120");
            AddRow(el, "ccir150");
            AddRow(el, "ccir180");
            AddRow(el, "ccir200");
            AddRow(el, "ct");
            AddRow(el, "ct5");
            AddRow(el, "lc100");
            AddRow(el, "lc120");
            AddRow(el, "lc160");
            AddRow(el, "lc200");
            AddRow(el, "ln100");
            AddRow(el, "ln120");
            AddRow(el, "ln160");
            AddRow(el, "ln200");
            AddRow(el, "dn100");
            AddRow(el, "dn120");
            AddRow(el, "dn160");
            AddRow(el, "dn200");
            AddRow(el, "zc100");
            AddRow(el, "zc120");
            AddRow(el, "zc160");
            AddRow(el, "zc200");
            AddRow(el, "rp");
            AddRow(el, "dr100");
            AddRow(el, "q");
            AddRow(el, "s");
            AddRow(el, "su1");
            AddRow(el, "su2");
            AddRow(el, "v");
            // Attached only after every row call, so this method never leaves a partly filled kHQ
            // table under mRoot.
            this.mRoot.AppendChild(el);
        }

	}
}
