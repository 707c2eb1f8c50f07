/*
 * Builds part of an XML database of steel sections and looks up entries in it. AddTableKHR creates
 * a Table element marked with series kHR and a localized title, fills it through AddRow and
 * appends it under mRoot, so mDocument and mRoot must already exist before it runs. FindEntry
 * queries mDocument by series and size with an XPath whose literals come from ToXPathLiteral, and
 * gives back exactly one match or null. XmlTable exposes the same document that FindEntry
 * searches.
 */
using System;
using System.Linq;
using System.Text;
using System.Xml;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix;
using ResourceHelper = FenviVan.MelvaTix.ResourceHelper;

namespace o
{
    /// <summary>
    /// Esta clase se encarga de modelar la base de datos con la información
    /// sobre perfiles en formato XML donde residen
    /// </summary>
    partial class ac
    {

        private void  AddTableKHR()
        {
            // The element is created by mDocument but stays detached until the final AppendChild,
            // so every row is in place before the table becomes reachable from the root.
            XmlNode series= mDocument.CreateElement("Table");
            AddAttribute(series, "series", "kHR");
            AddAttribute(series, "title",ResourceHelper.GetString("strSectional_kHR"));

            // Rows are appended in call order, so the order of these calls is the order of the
            // rows inside the table.
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            AddRow(series, "");
            mRoot.AppendChild(series);      
        }

        /// <summary>
        ///  Busca un delemento en la base de datos 
        /// </summary>
        public XmlNode FindEntry(string series, string size)
        {
            try
            {
                string XPath = "";
                // Series and size go through ToXPathLiteral so a quote inside either value cannot
                // end the XPath string early; the root name in the path must match the document's
                // root element exactly, or nothing is found.
                XPath = "/Stuctural-Steel-Sections/Table[@series=" + ToXPathLiteral(series) + "]";
                XPath += "/Type[@size=" + ToXPathLiteral(size) + "]";
                XmlNodeList res = mDocument.SelectNodes(XPath);

                // Zero matches and more than one match are both errors, so a series and size pair
                // is expected to be unique in the document.
                if(res.Count < 1)
                {
                    throw new Exception(ResourceHelper.GetString("strErrSectionalSteelNotFound"));
                }
                if (res.Count > 1)
                {
                    throw new Exception(ResourceHelper.GetString("strErrSectionalSteelToMutchTypes"));
                }

                return res[0];
            }
            catch (Exception ex)
            {
                // Any failure here, including the two thrown above and errors from SelectNodes, is
                // logged at Debug level with only its stack trace and turned into null, so callers
                // must check for null and cannot tell which case happened.
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
                return null;
            }
        }

        /// <summary>
        /// XPath 1.0 string literals have no escape character, so this picks whichever quote the
        /// value lacks and falls back to concat only when both quote kinds appear; a null value
        /// becomes an empty literal.
        /// </summary>
        private static string ToXPathLiteral(string value)
        {
            if (value == null)
                return "\"\"";
            if (!value.Contains("\""))
                return "\"" + value + "\"";
            if (!value.Contains("'"))
                return "'" + value + "'";
            // Each double quote becomes its own single-quoted piece, e.g. a"b'c turns into
            // concat("a", '"', "b'c").
            return "concat(\"" + value.Replace("\"", "\", '\"', \"") + "\")";
        }

        /// <summary>
        /// Accede al XmlDocument con toda la info de la base de datos
        /// </summary>
        public XmlDocument XmlTable
        {
            // Returns mDocument itself, so changes made through this property show up in later
            // FindEntry lookups.
            get { return mDocument; }
        }
    }
}
