#region Using Directives

using System;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// Download/installation status of one component, kept in the status file under the
    /// component's unique status id.
    /// </summary>
    public class StatusInfo
    {
        #region Construct/initialize/dispose

        public StatusInfo(string uniqueStatusID)
        {
            this.mUniqueStatusID = uniqueStatusID;
        }

        #endregion

        #region Properties

        public string UniqueStatusID
        {
            get { return this.mUniqueStatusID; }
        }

        public UpdateStatusType UpdateStatus
        {
            get { return this.mUpdateStatus; }
            set { this.mUpdateStatus = value; }
        }

        /// <summary>
        /// File the component is downloaded to.
        /// </summary>
        public string LocalFile
        {
            get { return this.mLocalFile; }
            set { this.mLocalFile = value; }
        }

        /// <summary>
        /// Part of the download transferred, from 0 to 1.
        /// </summary>
        public double DownloadProgress
        {
            get { return this.mDownloadProgress; }
            set { this.mDownloadProgress = value; }
        }

        /// <summary>
        /// True while a download is under way: initialized or in progress.
        /// </summary>
        public bool UpdateStatusAvailable
        {
            get
            {
                return ((this.mUpdateStatus == UpdateStatusType.DownloadInitialized) ||
                    (this.mUpdateStatus == UpdateStatusType.DownloadInProgress));
            }
        }

        /// <summary>
        /// True when the download is finished and may be installed.
        /// </summary>
        public bool DownloadInstallable
        {
            get
            {
                return ((this.mUpdateStatus == UpdateStatusType.DownloadCompleted) ||
                    (this.mUpdateStatus == UpdateStatusType.DownloadValidated) ||
                    (this.mUpdateStatus == UpdateStatusType.InstallationConfirmed) ||
                    (this.mUpdateStatus == UpdateStatusType.InstallationRequested));
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Takes status, local file and progress of the source; the id stays.
        /// </summary>
        public void CopyValuesFrom(StatusInfo source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            this.mUpdateStatus = source.mUpdateStatus;
            this.mLocalFile = source.mLocalFile;
            this.mDownloadProgress = source.mDownloadProgress;
        }

        #endregion

        #region Members

        private readonly string mUniqueStatusID;
        private UpdateStatusType mUpdateStatus;
        private string mLocalFile;
        private double mDownloadProgress;

        #endregion
    }
}
