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
        XmlDocument mDocument;
        XmlNode mRoot;
        NumberFormatInfo mNumberFormat;
        bool mUsePointSeparator;
        //------------------------------------------------------
        public ac()
        {
            if (mUsePointSeparator)
            {
                mNumberFormat = new NumberFormatInfo();
                mNumberFormat.NumberDecimalSeparator = ".";
            }
            mDocument = new XmlDocument();
            XmlNode a = mDocument.CreateXmlDeclaration("1.0", "UTF-8", null);
            mDocument.AppendChild(a);
            mRoot = mDocument.CreateElement("Stuctural-Steel-Sections");
            mDocument.AppendChild(mRoot);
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
            CreateInMemoryStructure();
        }
        //------------------------------------------------------
        double ParseDouble(string a)
        {
            try
            {
                return Convert.ToDouble((string) a, (IFormatProvider) mNumberFormat);
            }
            catch
            {
                return 1e99;
            }
        }
        //------------------------------------------------------
        void AddRow(XmlNode a, string b)
        {
            try
            {
                NcAttributeCollection c = new NcAttributeCollection();
                
                int d = b.IndexOf('<');
                if (d < 0)
                {
                    return;
                }
                
                string e = "";
                
                for (int i = d + 1; i < b.Length; i++)
                {
                    if (b[i] == ' ' || b[i] == '/')
                    {
                        break;
                    }
                    
                    e += b[i];
                }
                
                if (e.Length < 1)
                {
                    return;
                }
                d += (e.Length + 1);
                
                StringCollection f = new StringCollection();
                
                string g = "";
                
                for (int i = d; i < b.Length; i++)
                {
                    switch (b[i])
                    {
                        case ' ':
                        case '/':
                        case '>':
                            if (g.Length > 0)
                            {
                                f.Add(g);
                            }
                            g = "";
                            break;
                        
                        default:
                            g += b[i];
                            break;
                    }
                }
                
                foreach (string h in f)
                {
                    d = h.LastIndexOf('=');
                    if (d >= 1 && d + 1 < h.Length)
                    {
                        NcAttribute k = new NcAttribute(h.Substring(0, d), h.Substring(d + 1), false);
                        c.Add(k);
                    }
                }
                
                if (c.Count < 1)
                {
                    return;
                }
                XmlNode l = mDocument.CreateElement(e);
                
                foreach (NcAttribute m in c)
                {
                    XmlAttribute n = mDocument.CreateAttribute(m.mName);
                    n.Value = m.mVal;
                    l.Attributes.Append(n);
                }
                
                a.AppendChild(l);
            }
            catch (Exception ee)
            {
                Trace.WriteLine((string) ee.Message);
            }
        }
        //------------------------------------------------------
        void AddAttribute(XmlNode a, string b, string c)
        {
            XmlAttribute d = mDocument.CreateAttribute(b);
            d.Value = c;
            a.Attributes.Append(d);
        }
        //------------------------------------------------------
        //HACIENDO TABLA DE ESTRUCTURALES
        //------------------------------------------------------
        void AddTableI()
        {
            XmlNode a = mDocument.CreateElement("Table");
            AddAttribute(a, "series", "I");
            AddAttribute(a, "title", ResourceHelper.GetString("strSectional_I"));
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
