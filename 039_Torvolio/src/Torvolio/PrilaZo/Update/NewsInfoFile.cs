/*
 * Loads the downloaded news XML into a list of NewsInfo objects in document order. The path
 * constructor reads at once; Read can be called again after Path changes and always starts from an
 * empty list. Reading is all-or-nothing: any exception while loading or parsing is logged, the
 * list is emptied and Read returns false.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Xml;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// The news file (XML) the update manager downloads: its entries in the order given.
    /// <code>
    /// &lt;NewsInformation&gt;
    ///   &lt;News Date="2010-05-01T00:00:00" Type="Common|Product|Upgrade|PlugIn|AddOn" Guid="{...}"
    ///         Identifier="..." Version="1.2.0.0" Name="..." ToolTipURL="..." MoreInfoURL="..."&gt;
    ///     &lt;Description&gt;...&lt;/Description&gt;
    ///   &lt;/News&gt;
    /// &lt;/NewsInformation&gt;
    /// </code>
    /// </summary>
    public class NewsInfoFile
    {
        #region Constants

        private const string NewsElement = "News";
        private const string DescriptionElement = "Description";

        #endregion

        #region Construct/initialize/dispose

        public NewsInfoFile()
        {
            this.mNews = new List<NewsInfo>();
        }

        /// <summary>
        /// Reads the news file at the given path.
        /// </summary>
        public NewsInfoFile(string path)
            : this()
        {
            this.mPath = path;
            // The result of Read is dropped here; a failed read shows only as an empty News list.
            this.Read();
        }

        #endregion

        #region Properties

        public string Path
        {
            get { return this.mPath; }
            set { this.mPath = value; }
        }

        public List<NewsInfo> News
        {
            get { return this.mNews; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Reads the entries from the file at Path; a file that can't be read leaves none.
        /// </summary>
        public bool Read()
        {
            this.mNews.Clear();

            try
            {
                XmlDocument document = new XmlDocument();
                document.Load(this.mPath);

                // SelectNodes with a bare name matches only direct children of the root named
                // News; deeper ones are skipped.
                foreach (XmlElement element in document.DocumentElement.SelectNodes(NewsElement))
                {
                    // Date is required: a missing attribute gives an empty string, which
                    // XmlConvert rejects, failing the whole file. RoundtripKind keeps the kind, so
                    // "2010-05-01T00:00:00" yields Unspecified and a trailing Z yields Utc.
                    NewsInfo info = new NewsInfo(XmlConvert.ToDateTime(element.GetAttribute("Date"), XmlDateTimeSerializationMode.RoundtripKind));

                    if (element.HasAttribute("Type"))
                    {
                        // Enum.Parse is case-sensitive here, so an unknown or miscased type name
                        // throws and rejects the file.
                        info.InfoType = (NewsInfoType)Enum.Parse(typeof(NewsInfoType), element.GetAttribute("Type"));
                    }
                    if (element.HasAttribute("Guid"))
                    {
                        info.Guid = new Guid(element.GetAttribute("Guid"));
                    }
                    // GetAttribute returns an empty string for an absent attribute, so Identifier,
                    // Name, ToolTipURL and MoreInfoURL are never null after a read.
                    info.Identifier = element.GetAttribute("Identifier");
                    if (element.HasAttribute("Version"))
                    {
                        info.Version = new VersionInfo(element.GetAttribute("Version"));
                    }
                    info.Name = element.GetAttribute("Name");
                    info.ToolTipURL = element.GetAttribute("ToolTipURL");
                    info.MoreInfoURL = element.GetAttribute("MoreInfoURL");

                    XmlNode description = element.SelectSingleNode(DescriptionElement);
                    info.Description = (description != null) ? description.InnerText : string.Empty;

                    this.mNews.Add(info);
                }

                return true;
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, e);

                // Entries added before the failing one are dropped too; for example, a bad third
                // entry leaves none rather than two.
                this.mNews.Clear();

                return false;
            }
        }

        #endregion

        #region Members

        private string mPath;
        private readonly List<NewsInfo> mNews;

        #endregion
    }
}
