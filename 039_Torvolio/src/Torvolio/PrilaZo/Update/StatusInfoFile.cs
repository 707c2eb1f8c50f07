/*
 * Keeps the update manager's status of each component and the state of each news entry in a small
 * XML file. The path constructor loads the file at once through Read, which is private and called
 * only there. Callers then change Infos and NewsStats in place and call Write, which rebuilds the
 * whole document from both collections and saves it over Path. Statuses are written before news
 * entries, but Read picks each kind out by element name, so their order in the file does not
 * matter.
 */
#region Using Directives

using System;
using System.IO;
using System.Xml;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// The local status file (XML) of the update manager: the status of each component by its
    /// unique status id, and what the user did with each news entry, by the entry's date.
    /// <code>
    /// &lt;StatusInformation&gt;
    ///   &lt;Status ID="..." UpdateStatus="DownloadInProgress" LocalFile="..." DownloadProgress="0.25" /&gt;
    ///   &lt;NewsStatus Date="2010-05-01T00:00:00" DontShowAgain="true" LastShown="..." /&gt;
    /// &lt;/StatusInformation&gt;
    /// </code>
    /// </summary>
    public class StatusInfoFile
    {
        #region Constants

        private const string RootElement = "StatusInformation";
        private const string StatusElement = "Status";
        private const string NewsStatusElement = "NewsStatus";

        #endregion

        #region Construct/initialize/dispose

        public StatusInfoFile()
        {
            this.mInfos = new StatusInfoCollection();
            this.mNewsStats = new NewsStatusCollection();
        }

        /// <summary>
        /// Reads the status file at the given path.
        /// </summary>
        public StatusInfoFile(string path)
            : this()
        {
            // Path must be set before Read, which loads from it. Read's false result is not passed
            // on, so a missing or broken file just leaves both collections empty.
            this.mPath = path;
            this.Read();
        }

        #endregion

        #region Properties

        public string Path
        {
            get { return this.mPath; }
            set { this.mPath = value; }
        }

        public StatusInfoCollection Infos
        {
            get { return this.mInfos; }
        }

        public NewsStatusCollection NewsStats
        {
            get { return this.mNewsStats; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Writes all statuses to the file at Path; false when it could not be written.
        /// </summary>
        public bool Write()
        {
            try
            {
                XmlDocument document = new XmlDocument();
                document.AppendChild(document.CreateXmlDeclaration("1.0", "utf-8", null));

                XmlElement root = document.CreateElement(RootElement);
                document.AppendChild(root);

                foreach (StatusInfo info in this.mInfos)
                {
                    XmlElement element = document.CreateElement(StatusElement);
                    element.SetAttribute("ID", info.UniqueStatusID);
                    // The enum is stored by its name and read back with Enum.Parse, so renaming an
                    // UpdateStatusType member makes Read reject a file that still holds the old
                    // name, losing every status in it.
                    element.SetAttribute("UpdateStatus", info.UpdateStatus.ToString());
                    element.SetAttribute("LocalFile", info.LocalFile ?? string.Empty);
                    element.SetAttribute("DownloadProgress", XmlConvert.ToString(info.DownloadProgress));
                    root.AppendChild(element);
                }

                foreach (NewsStatus status in this.mNewsStats)
                {
                    XmlElement element = document.CreateElement(NewsStatusElement);
                    // RoundtripKind keeps the DateTime kind (UTC, local or unspecified), so Read
                    // gets back the same kind of value.
                    element.SetAttribute("Date", XmlConvert.ToString(status.Date, XmlDateTimeSerializationMode.RoundtripKind));
                    element.SetAttribute("DontShowAgain", XmlConvert.ToString(status.DontShowAgain));
                    element.SetAttribute("LastShown", XmlConvert.ToString(status.LastShown, XmlDateTimeSerializationMode.RoundtripKind));
                    root.AppendChild(element);
                }

                // The document is saved only after it is fully built, so an exception while
                // building it leaves the existing file as it was.
                document.Save(this.mPath);

                return true;
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, e);

                return false;
            }
        }

        /// <summary>
        /// Reads the statuses from the file at Path; a file that can't be read leaves them empty.
        /// </summary>
        private bool Read()
        {
            this.mInfos.Clear();
            this.mNewsStats.Clear();

            try
            {
                XmlDocument document = new XmlDocument();
                document.Load(this.mPath);

                // SelectNodes with a bare name matches only direct children of the root, and the
                // root's own name is not checked.
                foreach (XmlElement element in document.DocumentElement.SelectNodes(StatusElement))
                {
                    StatusInfo info = new StatusInfo(element.GetAttribute("ID"));
                    info.UpdateStatus = (UpdateStatusType)Enum.Parse(typeof(UpdateStatusType), element.GetAttribute("UpdateStatus"));
                    // GetAttribute returns an empty string for a missing attribute, and Write
                    // stores a null LocalFile as empty, so a status that has been read never has a
                    // null LocalFile.
                    info.LocalFile = element.GetAttribute("LocalFile");
                    info.DownloadProgress = XmlConvert.ToDouble(element.GetAttribute("DownloadProgress"));
                    this.mInfos.Add(info);
                }

                foreach (XmlElement element in document.DocumentElement.SelectNodes(NewsStatusElement))
                {
                    NewsStatus status = new NewsStatus(XmlConvert.ToDateTime(element.GetAttribute("Date"), XmlDateTimeSerializationMode.RoundtripKind));
                    status.DontShowAgain = XmlConvert.ToBoolean(element.GetAttribute("DontShowAgain"));
                    status.LastShown = XmlConvert.ToDateTime(element.GetAttribute("LastShown"), XmlDateTimeSerializationMode.RoundtripKind);
                    this.mNewsStats.Add(status);
                }

                return true;
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, e);

                this.mInfos.Clear();
                this.mNewsStats.Clear();

                return false;
            }
        }

        #endregion

        #region Members

        private string mPath;
        /// <summary>
        /// These fields are readonly, so the collections that Infos and NewsStats return stay the
        /// same ones that Read fills and Write saves.
        /// </summary>
        private readonly StatusInfoCollection mInfos;
        private readonly NewsStatusCollection mNewsStats;

        #endregion
    }
}
