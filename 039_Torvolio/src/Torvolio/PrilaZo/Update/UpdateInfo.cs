#region Using Directives

using System;
using System.Diagnostics;
using System.IO;

using Microsoft.Win32;

using Torvolio.PrilaZo.Bits;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// One downloadable component of an update info file: what it is (guid, identifier,
    /// version), where it is (url, size, md5) and its download/installation status.
    /// </summary>
    public class UpdateInfo : ICommonInfo
    {
        #region Constants

        /// <summary>
        /// Where installers register installed products, one sub key per product guid.
        /// </summary>
        private const string UninstallKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\";

        #endregion

        #region Interface Implementations

        #region ICommonInfo

        public CommonInfoType InfoType
        {
            get
            {
                UpdateCategory category = (this.mParent != null) ? this.mParent.Parent : null;

                if (category != null)
                {
                    if (category.CategoryType == UpdateCategoryType.PlugIns)
                    {
                        return CommonInfoType.PlugIn;
                    }

                    if (category.CategoryType == UpdateCategoryType.AddOns)
                    {
                        return CommonInfoType.AddOn;
                    }
                }

                return CommonInfoType.Update;
            }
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

        public UpdateInfoCollection Parent
        {
            get { return this.mParent; }
            set { this.mParent = value; }
        }

        /// <summary>
        /// Product guid of the component; installers register it under this guid.
        /// </summary>
        public Guid Guid
        {
            get { return this.mGuid; }
            set { this.mGuid = value; }
        }

        /// <summary>
        /// Name of the component; for plug-ins the name of its assembly in the plug-in folder.
        /// </summary>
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

        public string Url
        {
            get { return this.mUrl; }
            set { this.mUrl = value; }
        }

        /// <summary>
        /// Size of the download in bytes.
        /// </summary>
        public long Size
        {
            get { return this.mSize; }
            set { this.mSize = value; }
        }

        /// <summary>
        /// MD5 of the download as lower-case hex digits.
        /// </summary>
        public string Md5
        {
            get { return this.mMd5; }
            set { this.mMd5 = value; }
        }

        public bool ShutDownAppToInstall
        {
            get { return this.mShutDownAppToInstall; }
            set { this.mShutDownAppToInstall = value; }
        }

        /// <summary>
        /// Names this component in the status file and its download job: guid and version, so
        /// a new version of a component starts with a status of its own.
        /// </summary>
        public string UniqueStatusID
        {
            get { return string.Format("{0}_{1}", this.mGuid.ToString("B"), this.mVersion); }
        }

        public StatusInfo Status
        {
            get
            {
                if (this.mStatus == null)
                {
                    this.mStatus = new StatusInfo(this.UniqueStatusID);
                }

                return this.mStatus;
            }
        }

        /// <summary>
        /// True when this version of the component, or a newer one, is installed.
        /// </summary>
        public bool IsAlreadyInstalled
        {
            get
            {
                Version installed = this.GetInstalledVersion();

                if (installed == null)
                {
                    return false;
                }

                return ((this.mVersion == null) || (installed >= this.mVersion.GetVersion()));
            }
        }

        /// <summary>
        /// True when an older version of the component is installed.
        /// </summary>
        public bool IsUpdateOfInstalledComponent
        {
            get
            {
                Version installed = this.GetInstalledVersion();

                return ((installed != null) && (this.mVersion != null) && (installed < this.mVersion.GetVersion()));
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// File the download is saved to: its name from the url in the download folder.
        /// </summary>
        public string GetLocalPath()
        {
            Uri uri;
            string fileName = Uri.TryCreate(this.mUrl, UriKind.Absolute, out uri) ?
                Path.GetFileName(uri.LocalPath) : Path.GetFileName(this.mUrl);

            return Path.Combine(UpdateManager.Options.DownloadPath, fileName);
        }

        /// <summary>
        /// Brings the status in line with the component: an installed component is marked
        /// installed, a running download takes its state and progress from its job.
        /// </summary>
        public void UpdateStatus()
        {
            StatusInfo status = this.Status;

            switch (status.UpdateStatus)
            {
                case UpdateStatusType.Undefined:
                    if (this.IsAlreadyInstalled)
                    {
                        status.UpdateStatus = UpdateStatusType.InstallationCompleted;
                    }
                    break;

                case UpdateStatusType.DownloadInitialized:
                case UpdateStatusType.DownloadInProgress:
                    BitsJob job = UpdateManager.GetDownloadJob(this.UniqueStatusID);
                    if (job == null)
                    {
                        // The job is gone: its file is in place only if it was completed.
                        bool downloaded = (!string.IsNullOrEmpty(status.LocalFile) && File.Exists(status.LocalFile));

                        status.UpdateStatus = downloaded ? UpdateStatusType.DownloadCompleted : UpdateStatusType.Undefined;
                        status.DownloadProgress = downloaded ? 1 : 0;
                        break;
                    }

                    switch (job.State)
                    {
                        case JobState.Transferred:
                        case JobState.Acknowledged:
                            status.UpdateStatus = UpdateStatusType.DownloadCompleted;
                            status.DownloadProgress = 1;
                            break;

                        case JobState.Error:
                        case JobState.Cancelled:
                            status.UpdateStatus = UpdateStatusType.DownloadFailed;
                            break;

                        default:
                            status.UpdateStatus = UpdateStatusType.DownloadInProgress;

                            JobProgress progress = job.Progress;
                            if ((progress.BytesTotal > 0) && (progress.BytesTotal != ulong.MaxValue))
                            {
                                status.DownloadProgress = (double)progress.BytesTransferred / (double)progress.BytesTotal;
                            }
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Installed version of the component, or null: a plug-in's from its assembly in the
        /// plug-in folder, any other component's from the product the installer registered.
        /// </summary>
        private Version GetInstalledVersion()
        {
            UpdateCategory category = (this.mParent != null) ? this.mParent.Parent : null;

            if ((category != null) && (category.CategoryType == UpdateCategoryType.PlugIns))
            {
                string file = Path.Combine(GlobalConfig.AppPlugInPath, this.mIdentifier + ".dll");
                if (!File.Exists(file))
                {
                    return null;
                }

                FileVersionInfo info = FileVersionInfo.GetVersionInfo(file);
                return new Version(info.FileMajorPart, info.FileMinorPart, info.FileBuildPart, info.FilePrivatePart);
            }

            foreach (RegistryKey root in new RegistryKey[] { Registry.LocalMachine, Registry.CurrentUser })
            {
                using (RegistryKey key = root.OpenSubKey(UninstallKey + this.mGuid.ToString("B")))
                {
                    string version = (key != null) ? key.GetValue("DisplayVersion") as string : null;
                    if (!string.IsNullOrEmpty(version))
                    {
                        return new VersionInfo(version).GetVersion();
                    }
                }
            }

            return null;
        }

        #endregion

        #region Members

        private UpdateInfoCollection mParent;
        private Guid mGuid;
        private string mIdentifier;
        private VersionInfo mVersion;
        private string mName;
        private string mDescription;
        private string mToolTipURL;
        private string mMoreInfoURL;
        private string mUrl;
        private long mSize;
        private string mMd5;
        private bool mShutDownAppToInstall;
        private StatusInfo mStatus;

        #endregion
    }
}
