/*
 * Builds an XML document of sectional steel tables and finds single entries in it. BuildTable3
 * creates one Table element for the kHR series, fills it through c0 and BZ, and appends it under
 * rootNode, so xmlDocument and rootNode must be set before it runs. FindEntry then searches that
 * same document by series and size, and XmlTable hands the document itself to callers.
 */
using System;
using System.Xml;
using System.Data;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix;

namespace SectionalTables {
    /// <summary>
    /// Summary description for SectionalSteel.
    /// </summary>
    internal partial class SectionalTableBuilder {
        /// <summary>
        /// Shared by the table builder and FindEntry: every element is created from this document
        /// and every lookup searches it.
        /// </summary>
        private XmlDocument xmlDocument;
        /// <summary>
        /// Parent of each built table; it must belong to xmlDocument, because AppendChild throws
        /// for a node from another document.
        /// </summary>
        private XmlNode rootNode;
        /// <summary>Static Xml Table creation</summary>
        private void BuildTable3() {
            // The node is filled completely before it is appended, so the table enters the tree in
            // one step.
            XmlNode node = xmlDocument.CreateElement("Table");
            c0(node, "series", "kHR");
            c0(node, "title", ResourceHelper.GetString("strSectional_kHR"));
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            BZ(node, "");
            rootNode.AppendChild(node);
        }
        public XmlNode FindEntry(string series, string size) {
            try {
                string xpath = "";
                xpath = "/Stuctural-Steel-Sections/Table[@series=\"" + series + "\"]";
                xpath = xpath + "/Type[@size=\"" + size + "\"]";
                XmlNodeList list = xmlDocument.SelectNodes(xpath);
                // Finding no match and finding more than one match both throw here, and the catch
                // turns either into a null result, so callers must check for null instead of
                // catching an exception.
                if (list.Count == 0) {
                    throw new Exception(ResourceHelper.GetString("strErrSectionalSteelNotFound"));
                }
                if (list.Count > 1) {
                    throw new Exception(ResourceHelper.GetString("strErrSectionalSteelToMutchTypes"));
                }
                return list[0];
            } catch (Exception exception) {
                Logging.Log(this, exception.StackTrace, LoggingType.Debug);
                return null;
            }
        }
        /// <summary>
        /// Returns the live document, not a copy, so changes made through it are seen by later
        /// FindEntry calls.
        /// </summary>
        public XmlDocument XmlTable {
            get {
                return xmlDocument;
            }
        }
    }
}
