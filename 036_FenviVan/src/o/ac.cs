/*
 * Builds an in-memory XML catalogue of structural steel sections. The constructor creates the
 * document with a UTF-8 declaration and a single root element, then fills it by calling table
 * builders and catalogue readers in a fixed order, so tables appear under the root in that call
 * order. Each table builder creates a Table element, tags it with a series code and a localized
 * title from ResourceHelper, passes row strings to AddRow and appends the finished table to the
 * shared root. AddRow turns one tag-like text line into an element with attributes, and
 * ParseDouble converts numeric text using the shared number format.
 */
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Globalization;
using System.Xml;
using Torvolio.CyNcStruct;
using FenviVan.MelvaTix;
using ResourceHelper = FenviVan.MelvaTix.ResourceHelper;
namespace o
{
    //------------------------------------------------------
    partial class ac
    {
        /// <summary>
        /// Owns every node created in this class; elements must be created through it before they
        /// can be appended under mRoot.
        /// </summary>
        XmlDocument mDocument;
        /// <summary>
        /// Shared parent of all tables, so it must exist before any table builder runs.
        /// </summary>
        XmlNode mRoot;
        NumberFormatInfo mNumberFormat;
        bool mUsePointSeparator;
        //------------------------------------------------------
        public ac()
        {
            // Only when the flag is set is a format with a '.' decimal separator created, which
            // makes parsing independent of the machine culture.
            if (mUsePointSeparator)
            {
                mNumberFormat = new NumberFormatInfo();
                mNumberFormat.NumberDecimalSeparator = ".";
            }
            // The declaration is appended before the root so it precedes the root element when the
            // document is written out.
            mDocument = new XmlDocument();
            XmlNode a = mDocument.CreateXmlDeclaration("1.0", "UTF-8", null);
            mDocument.AppendChild(a);
            mRoot = mDocument.CreateElement("Stuctural-Steel-Sections");
            mDocument.AppendChild(mRoot);
            // Each builder appends its table to mRoot as it finishes, so reordering these calls
            // reorders the tables in the document.
            AddTableI();
            AddTableIPEa();
            AddTableIPE();
            AddTableIPEo();
            AddTableIPEv();
            AddTableHEAA();
            AddTableHEA();
            AddTableHEB();
            AddTableHEM();
            AddTableHalfIPE();
            AddTableHalfIPEo();
            AddHalfHeaTable();
            AddHalfHebTable();
            AddHalfHemTable();
            AddUTable();
            AddTTable();
            AddZTable();
            ReadCatalogSECSS2();
            ReadCatalogSECPE();
            AddTableHK();
            AddTableWHQ();
            AppendKhqSectionTable();
            AddTableWHR();
            AddTableKHR();
        }
        //------------------------------------------------------
        double ParseDouble(string text)
        {
            // Failed conversions do not throw to the caller: any exception yields 1e99, so callers
            // must treat very large results as a parse failure.
            try
            {
                return Convert.ToDouble(text, mNumberFormat);
            }
            catch
            {
                return 1e99;
            }
        }
        //------------------------------------------------------
        void AddRow(XmlNode table, string rowText)
        {
            // Parses one self-closing tag written as text, for example <Row h=80 b=46/>, into an
            // element named after the tag with one attribute per name=value pair.
            try
            {
                NcAttributeCollection attributes = new NcAttributeCollection();
                
                // Anything before the first '<' is ignored; a line with no '<' adds nothing.
                int pos = rowText.IndexOf('<');
                if (pos < 0)
                {
                    return;
                }
                
                string elementName = "";
                
                // The name runs until a space or '/', but not '>', so <Row> yields the name "Row>"
                // and then no pairs, and the row is dropped.
                for (int i = pos + 1; i < rowText.Length; i++)
                {
                    if (rowText[i] == ' ' || rowText[i] == '/')
                    {
                        break;
                    }
                    
                    elementName += rowText[i];
                }
                
                if (elementName.Length < 1)
                {
                    return;
                }
                // Skips '<' and the name; for <Row h=80 b=46/> pos moves from 0 to 4, the space
                // before h=80.
                pos += (elementName.Length + 1);
                
                StringCollection parts = new StringCollection();
                
                string part = "";
                
                // Spaces, '/' and '>' end a token, so values cannot contain spaces, and quotes are
                // kept as part of the value; the example gives the tokens "h=80" and "b=46".
                for (int i = pos; i < rowText.Length; i++)
                {
                    switch (rowText[i])
                    {
                        case ' ':
                        case '/':
                        case '>':
                            if (part.Length > 0)
                            {
                                parts.Add(part);
                            }
                            part = "";
                            break;
                        
                        default:
                            part += rowText[i];
                            break;
                    }
                }
                
                foreach (string pair in parts)
                {
                    // The last '=' splits the token, and both name and value need at least one
                    // character, so "h=" or "=80" is silently skipped.
                    pos = pair.LastIndexOf('=');
                    if (pos >= 1 && pos + 1 < pair.Length)
                    {
                        NcAttribute attribute = new NcAttribute(pair.Substring(0, pos), pair.Substring(pos + 1), false);
                        attributes.Add(attribute);
                    }
                }
                
                // A row is appended only if at least one valid pair was found.
                if (attributes.Count < 1)
                {
                    return;
                }
                XmlNode row = mDocument.CreateElement(elementName);
                
                foreach (NcAttribute ncAttribute in attributes)
                {
                    XmlAttribute xmlAttribute = mDocument.CreateAttribute(ncAttribute.mName);
                    xmlAttribute.Value = ncAttribute.mVal;
                    row.Attributes.Append(xmlAttribute);
                }
                
                table.AppendChild(row);
            }
            catch (Exception ee)
            {
                // Any failure, such as an invalid XML name, drops only this row; the message goes
                // to the trace output and the table goes on with the next line.
                Trace.WriteLine(ee.Message);
            }
        }
        //------------------------------------------------------
        void AddAttribute(XmlNode node, string name, string value)
        {
            // Appends a new attribute; the caller must not use a name the node already has.
            XmlAttribute attribute = mDocument.CreateAttribute(name);
            attribute.Value = value;
            node.Attributes.Append(attribute);
        }
        //------------------------------------------------------
        //HACIENDO TABLA DE ESTRUCTURALES
        //------------------------------------------------------
        void AddTableI()
        {
            XmlNode a = mDocument.CreateElement("Table");
            AddAttribute(a, "series", "I");
            AddAttribute(a, "title", ResourceHelper.GetString("strSectional_I"));
            // Each call handles one row line independently, and lines that fail parsing leave no
            // gap in the table.
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            // Appended only after all rows are processed, so the root never holds a partly built
            // table.
            mRoot.AppendChild(a);
        }
        //-----------------------------------------------------------------------
        void AddTableIPEa()
        {
            XmlNode a = mDocument.CreateElement("Table");
            AddAttribute(a, "series", "IPEa");
            AddAttribute(a, "title", ResourceHelper.GetString("strSectional_IPEa"));
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");

            mRoot.AppendChild(a);
        }
        //-----------------------------------------------------------------------
        void AddTableIPE()
        {
            XmlNode a = mDocument.CreateElement("Table");
            AddAttribute(a, "series", "IPE");
            AddAttribute(a, "title", ResourceHelper.GetString("strSectional_IPE"));
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            mRoot.AppendChild(a);
        }
        //----------------------------------------------------------------
        void AddTableIPEo()
        {
            XmlNode a = mDocument.CreateElement("Table");
            AddAttribute(a, "series", "IPEo");
            AddAttribute(a, "title", ResourceHelper.GetString("strSectional_IPEo"));
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");

            mRoot.AppendChild(a);
        }
        //----------------------------------------------------------------
        void AddTableIPEv()
        {
            XmlNode a = mDocument.CreateElement("Table");
            AddAttribute(a, "series", "IPEv");
            AddAttribute(a, "title", ResourceHelper.GetString("strSectional_IPEv"));
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            mRoot.AppendChild(a);
        }
        //----------------------------------------------------------------
        void AddTableHEAA()
        {
            XmlNode a = mDocument.CreateElement("Table");
            AddAttribute(a, "series", "HEAA");
            AddAttribute(a, "title", ResourceHelper.GetString("strSectional_HEAA"));
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            AddRow(a, "");
            mRoot.AppendChild(a);
        }
    }
}
