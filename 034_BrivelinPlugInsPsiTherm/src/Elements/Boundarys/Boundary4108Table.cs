using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Xml;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Boundarys
{
    /// <summary>
    /// The boundary conditions of the DIN 4108 supplement 2 table, read from the table file
    /// beside the plug-in.
    /// </summary>
    public class Boundary4108Table
    {
        /// <summary>
        /// Name of the table file in the plug-in folder.
        /// </summary>
        public const string FileName = "Boundary4108.xml";

        private List<Boundary4108Entry> entries = new List<Boundary4108Entry>();
        private List<BoundaryFxEntry> fxlist = new List<BoundaryFxEntry>();

        /// <summary>
        /// The table starts with the two factors every selection offers: a constant one (Id 0)
        /// and a user defined one (Id -1).
        /// </summary>
        public Boundary4108Table()
        {
            AddFixedFactors();
        }

        /// <summary>
        /// The entries in the order of the file.
        /// </summary>
        public List<Boundary4108Entry> Entries
        {
            get { return entries; }
        }

        /// <summary>
        /// The temperature correction factors Fx (DIN 4108 table 5) in the order of the selection.
        /// </summary>
        public List<BoundaryFxEntry> Fxlist
        {
            get { return fxlist; }
        }

        private void AddFixedFactors()
        {
            fxlist.Add(new BoundaryFxEntry(0, 0, 1.0, ResourceHelper.GetString("strFxConstShort"), ResourceHelper.GetString("strFxConst")));
            fxlist.Add(new BoundaryFxEntry(-1, 1, 1.0, ResourceHelper.GetString("strFxUserShort"), ResourceHelper.GetString("strFxUser")));
        }

        /// <summary>
        /// Reads the table file: one element "entry" a row with the attributes type, name, name2,
        /// psiTemp, psiRs, fTemp, fRs and color (ARGB); one element "fx" a factor with the
        /// attributes id, fx, shortName and longName. A missing file leaves only the two fixed
        /// factors.
        /// </summary>
        public bool LoadFromXML()
        {
            return LoadFromXML(Path.Combine(GlobalConfig.AppPlugInPath, FileName));
        }

        public bool LoadFromXML(string path)
        {
            entries.Clear();
            fxlist.Clear();
            AddFixedFactors();
            if (!File.Exists(path))
                return false;
            try
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(path);
                foreach (XmlElement row in doc.GetElementsByTagName("entry"))
                {
                    Boundary4108Entry entry = new Boundary4108Entry();
                    entry.type = (BoundaryType)Enum.Parse(typeof(BoundaryType), row.GetAttribute("type"), true);
                    entry.name = row.GetAttribute("name");
                    entry.name2 = row.GetAttribute("name2");
                    entry.psiTemp = ReadDouble(row, "psiTemp");
                    entry.psiRs = ReadDouble(row, "psiRs");
                    entry.fTemp = ReadDouble(row, "fTemp");
                    entry.fRs = ReadDouble(row, "fRs");
                    entry.color = Color.FromArgb((int)ReadDouble(row, "color"));
                    entries.Add(entry);
                }
                foreach (XmlElement row in doc.GetElementsByTagName("fx"))
                {
                    fxlist.Add(new BoundaryFxEntry(int.Parse(row.GetAttribute("id"), CultureInfo.InvariantCulture), fxlist.Count,
                        ReadDouble(row, "fx"), row.GetAttribute("shortName"), row.GetAttribute("longName")));
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        private static double ReadDouble(XmlElement row, string name)
        {
            string text = row.GetAttribute(name);
            return text.Length > 0 ? double.Parse(text, CultureInfo.InvariantCulture) : 0.0;
        }
    }
}
