#region Using Directives

using System;

using Torvolio.PrilaZo.Configuration;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// Settings of the update manager, kept in the options category of its options file: when
    /// to search for updates, whether to show news, where downloads go.
    /// </summary>
    public class UpdateOptions
    {
        #region Constants

        private const string KeySearchType = "SearchType";
        private const string KeyUpdateInterval = "UpdateInterval";
        private const string KeyLastUpdateSearch = "LastUpdateSearch";
        private const string KeyShowNews = "ShowNews";
        private const string KeyDownloadPath = "DownloadPath";

        #endregion

        #region Construct/initialize/dispose

        public UpdateOptions()
        {
            this.mSearchType = UpdateSearchType.OnApplicationStartup;
            this.mUpdateInterval = 7;
            this.mLastUpdateSearch = DateTime.MinValue;
            this.mShowNews = true;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Folder the downloads are saved to.
        /// </summary>
        public string DownloadPath
        {
            get { return this.mDownloadPath; }
            set { this.mDownloadPath = value; }
        }

        /// <summary>
        /// True when updates are to be searched now: on every start, or once the update
        /// interval (days) has passed since the last search.
        /// </summary>
        public bool ShouldCheckForUpdates
        {
            get
            {
                switch (this.mSearchType)
                {
                    case UpdateSearchType.OnApplicationStartup:
                        return true;

                    case UpdateSearchType.UseUpdateInterval:
                        return ((DateTime.Now - this.mLastUpdateSearch).TotalDays >= this.mUpdateInterval);

                    default:
                        return false;
                }
            }
        }

        public bool ShouldShowNews
        {
            get { return this.mShowNews; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Takes the settings of the category; settings it lacks keep their values.
        /// </summary>
        public void ReadDefaults(CyConfigCategory category)
        {
            if (category == null)
            {
                return;
            }

            this.mSearchType = category.GetValue<UpdateSearchType>(KeySearchType, this.mSearchType);
            this.mUpdateInterval = category.GetValue<int>(KeyUpdateInterval, this.mUpdateInterval);
            this.mLastUpdateSearch = category.GetValue<DateTime>(KeyLastUpdateSearch, this.mLastUpdateSearch);
            this.mShowNews = category.GetValue<bool>(KeyShowNews, this.mShowNews);

            string downloadPath = category.GetValue<string>(KeyDownloadPath, null);
            if (!string.IsNullOrEmpty(downloadPath))
            {
                this.mDownloadPath = downloadPath;
            }
        }

        /// <summary>
        /// Puts the settings into the category and saves its configuration.
        /// </summary>
        public bool WriteDefaults(CyConfigCategory category)
        {
            category.SetValue(KeySearchType, this.mSearchType);
            category.SetValue(KeyUpdateInterval, this.mUpdateInterval);
            category.SetValue(KeyLastUpdateSearch, this.mLastUpdateSearch);
            category.SetValue(KeyShowNews, this.mShowNews);
            category.SetValue(KeyDownloadPath, this.mDownloadPath ?? string.Empty);

            return category.Configuration.PersistChanges();
        }

        /// <summary>
        /// Notes now as the time of the last update search and saves the options, so the
        /// update interval counts from it.
        /// </summary>
        public void RememberLastUpdateSearchDate()
        {
            this.mLastUpdateSearch = DateTime.Now;

            UpdateManager.WriteDefaults();
        }

        #endregion

        #region Members

        private UpdateSearchType mSearchType;
        private int mUpdateInterval;
        private DateTime mLastUpdateSearch;
        private bool mShowNews;
        private string mDownloadPath;

        #endregion
    }
}
