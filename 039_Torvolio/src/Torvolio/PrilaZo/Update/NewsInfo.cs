/*
 * Holds one parsed news entry. The date is fixed by the constructor, and every other value is set
 * afterwards through properties, as NewsInfoFile.Read does from the attributes of a News element.
 * DontShowAgain and LastShown are plain settable values kept beside the downloaded data.
 */
#region Using Directives

using System;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// One entry of the news file. Entries about a product, upgrade, plug-in or add-on name the
    /// component (guid, identifier, version), so that news of an installed one is not shown again.
    /// </summary>
    public class NewsInfo : ICommonInfo
    {
        #region Construct/initialize/dispose

        public NewsInfo(DateTime date)
        {
            this.mDate = date;
            // DateTime.MinValue is the earliest DateTime, so until LastShown is set, any real date
            // compares later than it.
            this.mLastShown = DateTime.MinValue;
        }

        #endregion

        #region Interface Implementations

        #region ICommonInfo

        /// <summary>
        /// Implemented explicitly because the public InfoType below has the same name but the type
        /// NewsInfoType; through ICommonInfo every entry reports CommonInfoType.News, whatever its
        /// own type.
        /// </summary>
        CommonInfoType ICommonInfo.InfoType
        {
            get { return CommonInfoType.News; }
        }

        public string Name
        {
            get { return this.mName; }
            set { this.mName = value; }
        }

        public string Description
        {
            get { return this.mDescription; }
            set { this.mDescription = value; }
        }

        public string ToolTipURL
        {
            get { return this.mToolTipURL; }
            set { this.mToolTipURL = value; }
        }

        public string MoreInfoURL
        {
            get { return this.mMoreInfoURL; }
            set { this.mMoreInfoURL = value; }
        }

        #endregion

        #endregion

        #region Properties

        /// <summary>
        /// Date of the entry; it names the entry in the news status file.
        /// </summary>
        public DateTime Date
        {
            get { return this.mDate; }
        }

        public NewsInfoType InfoType
        {
            get { return this.mInfoType; }
            set { this.mInfoType = value; }
        }

        public Guid Guid
        {
            get { return this.mGuid; }
            set { this.mGuid = value; }
        }

        public string Identifier
        {
            get { return this.mIdentifier; }
            set { this.mIdentifier = value; }
        }

        public VersionInfo Version
        {
            get { return this.mVersion; }
            set { this.mVersion = value; }
        }

        public bool DontShowAgain
        {
            get { return this.mDontShowAgain; }
            set { this.mDontShowAgain = value; }
        }

        public DateTime LastShown
        {
            get { return this.mLastShown; }
            set { this.mLastShown = value; }
        }

        #endregion

        #region Members

        /// <summary>
        /// Readonly, so the date an entry was created with cannot change after construction.
        /// </summary>
        private readonly DateTime mDate;
        /// <summary>
        /// Holds the NewsInfoType member with value 0 when the Type attribute is absent.
        /// </summary>
        private NewsInfoType mInfoType;
        /// <summary>
        /// A Guid field defaults to Guid.Empty, which stays when the news element has no Guid
        /// attribute.
        /// </summary>
        private Guid mGuid;
        private string mIdentifier;
        private VersionInfo mVersion;
        private string mName;
        private string mDescription;
        private string mToolTipURL;
        private string mMoreInfoURL;
        private bool mDontShowAgain;
        private DateTime mLastShown;

        #endregion
    }
}
