/*
 * Coordinates checking for, downloading and installing updates, and reading news items, through
 * one private static instance whose state every public static member reads or changes. Initialize
 * is expected to run first: it reads the update and news URLs, loads saved options, tries to start
 * the BITS service and creates the BitsManager; without it the URLs stay null and the
 * confirmed-component methods return early. A check downloads an info file or falls back to the
 * last saved copy, overlays the per-item statuses saved in status.xml, refreshes each item and
 * writes status.xml back. Confirmed items are downloaded as BITS jobs, and the BITS event handlers
 * map each job back to its item by name to move its status along, saving after each change.
 * Installation can verify an MD5 checksum before running the downloaded file, while news items
 * rotate by their last-shown time and keep their flags in a separate status file.
 */
#region Using Directives

using System;
using System.IO;
using System.Net;
using System.Text;
using System.Security.Cryptography;
using System.Diagnostics;
using System.Windows.Forms;
using System.Runtime.InteropServices.ComTypes;

using Microsoft.Win32;
using System.ServiceProcess;

using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Net;
using Torvolio.PrilaZo.Bits;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// The constructor is private, so the static Singleton field is the only instance, and every
    /// public member is static and forwards to it.
    /// </summary>
    public sealed class UpdateManager
    {
        #region Private Constants

        /// <remarks>
        /// Identifier of the primary 
        /// category within the options-config-file.
        /// </remarks>
        private const string iPrimaryCategoryOptions = "Options";

        #endregion

        #region Public Members

        #region Static Properties

        /// <summary>
        /// True once Init has read a non-empty update URL. Init sets the URL to null when any of
        /// its steps throws, so a failed initialization also makes this report false.
        /// </summary>
        public static bool IsAvailable
        {
            get { return (!string.IsNullOrEmpty(Singleton.mUpdateURL)); }
        }

        public static UpdateOptions Options
        {
            get { return Singleton.mOptions; }
        }

        public static UpdateInfoFile UpdateInformation
        {
            get { return Singleton.mInformation; }
        }

        /// <summary>
        /// Set only by InstallComponent, which resets it to false on every call and sets it to true
        /// just before it launches an installer whose item requires the application to close; read
        /// it after InstallComponent returns.
        /// </summary>
        public static bool ShutDownApp
        {
            get { return Singleton.mShutDownApp; }
        }

        /// <summary>
        /// Depends only on the news link read by Init, not on whether a news file has been
        /// downloaded or loaded yet.
        /// </summary>
        public static bool NewsAvailable
        {
            get { return (!string.IsNullOrEmpty(Singleton.mNewsLink)); }
        }

        /// <summary>
        /// Stays null until DownloadNewsFile or LoadLastNewsFile has created the news file
        /// instance.
        /// </summary>
        public static NewsInfoFile NewsInformation
        {
            get { return Singleton.mNewsAvailable; }
        }

        /// <summary>
        /// These three properties each delegate to HasAnyFillableEntries with their category type;
        /// only the Updates category also requires the item to update an installed component.
        /// </summary>
        public static bool NewUpdatesAvailable
        {
            get { return HasAnyFillableEntries(UpdateCategoryType.Updates); }
        }

        public static bool NewAddOnsAvailable
        {
            get { return HasAnyFillableEntries(UpdateCategoryType.AddOns); }
        }

        public static bool NewPlugInsAvailable
        {
            get { return HasAnyFillableEntries(UpdateCategoryType.PlugIns); }
        } 

        /// <summary>
        /// Returns true at the first item whose status reports UpdateStatusAvailable, and false
        /// when no information is loaded or no item qualifies.
        /// </summary>
        public static bool AnyDownloadsInProgress
        {
            get
            {
                if ( Singleton.mInformation == null )
                {
                    return false;
                }

                foreach (UpdateCategory category in Singleton.mInformation.Categories)
                {
                    foreach (UpdateInfo info in category.Infos)
                    {
                        if (info.Status.UpdateStatusAvailable)
                        {
                            return true;
                        }
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// An item counts when its download finished, its download was validated, or
        /// ValidateInstallations found that an earlier installer run did not leave the component
        /// installed (InstallationConfirmed).
        /// </summary>
        public static bool NewDownloadsInstallable
        {
            get
            {
                if ( Singleton.mInformation == null )
                {
                    return false;
                }

                foreach (UpdateCategory category in Singleton.mInformation.Categories)
                {
                    foreach (UpdateInfo info in category.Infos)
                    {
                        if ((info.Status.UpdateStatus == UpdateStatusType.DownloadCompleted) ||
                            (info.Status.UpdateStatus == UpdateStatusType.DownloadValidated) ||
                            (info.Status.UpdateStatus == UpdateStatusType.InstallationConfirmed))
                        {
                            return true;
                        }
                    }
                }

                return false;
            }
        }

        #endregion

        #region Static Methods

        /// <summary>
        /// Sets up URLs, options and the BITS manager; see Init for the order of steps and what a
        /// failure leaves behind.
        /// </summary>
        public static void Initialize()
        {
            Singleton.Init();
        }

        /// <summary>
        /// Saves the current options into options.xml and returns the result that
        /// UpdateOptions.WriteDefaults reports.
        /// </summary>
        public static bool WriteDefaults()
        {
            return Singleton.WriteOptionsDefaults();
        }

        public static bool WriteUpdateStatus()
        {
            return Singleton.WriteUpdateStatusFile();
        }

        public static bool WriteNewsStatus()
        {
            return Singleton.WriteNewsStatusFile();
        }

        /// <summary>
        /// StartUpdateTray does nothing when an UpdateTray process already runs, so calling this
        /// repeatedly starts at most one tray.
        /// </summary>
        public static void ShowUpdateTrayIfNecessary()
        {
            if (AnyDownloadsInProgress)
            {
                Singleton.StartUpdateTray();
            }
        }

        /// <summary>
        /// The order matters. The info file must be in memory before saved statuses can be applied.
        /// Statuses must be applied before ValidateInstallations can see items left at
        /// InstallationInitialized. Only after that are the statuses refreshed and written back.
        /// </summary>
        public static void CheckForUpdates(bool onStartup)
        {
            // Any exception from these steps ends the check silently. Whatever state was reached
            // stays in memory, and the status file is not written.
            try
            {
                // Firstly try to download an actual update-file.
                // If that download-attempt fails due to lack of 
                // internet-connection, load local version of the 
                // most recent information, if present.
                bool downloaded = Singleton.DownloadUpdateFile();

                // Outside startup, a failed download keeps the information already in memory
                // instead of re-reading the saved file.
                if (onStartup && (!downloaded))
                {
                    Singleton.LoadLastUpdateFile();
                }

                Singleton.ApplyLoadedUpdateStatus();

                if (onStartup)
                {
                    Singleton.ValidateInstallations();
                }

                Singleton.UpdateComponentStatus();

                Singleton.WriteUpdateStatusFile();
            }
            catch
            {
                // Simply return in that case...
                return;
            }
        }

        /// <summary>
        /// Runs the same sequence as CheckForUpdates but never downloads, always reads latest.info,
        /// and has no try block, so exceptions reach the caller.
        /// </summary>
        public static void CheckLocally(bool onStartup)
        {
            Singleton.LoadLastUpdateFile();
            Singleton.ApplyLoadedUpdateStatus();

            if (onStartup)
            {
                Singleton.ValidateInstallations();
            }

            Singleton.UpdateComponentStatus();

            Singleton.WriteUpdateStatusFile();
        }

        /// <summary>
        /// Nothing here catches exceptions. After loading, the saved per-news flags are applied,
        /// and DetectKnownComponents then marks news about components that are already installed so
        /// they are not shown again.
        /// </summary>
        public static void CheckForNews(bool onStartup)
        {
            // Firstly try to download an actual news-file.
            // If that download-attempt fails due to lack of 
            // internet-connection, load local version of the 
            // most recent information, if present.
            bool downloaded = Singleton.DownloadNewsFile();

            if (onStartup && (!downloaded))
            {
                Singleton.LoadLastNewsFile();
            }

            Singleton.ApplyLoadedNewsStatus();
            Singleton.DetectKnownComponents();
        }

        /// <summary>
        /// Sums Size over all Confirmed items. For example, two confirmed items of 1,000 and 2,500
        /// bytes give 3,500. Returns 0 before Init has created the BITS manager or while no
        /// information is loaded.
        /// </summary>
        public static long GetConfirmedDownloadSize()
        {
            return Singleton.GetConfirmedDownloadSize_Internal();
        }

        /// <summary>
        /// Points each confirmed item's LocalFile at the path GetLocalPath yields, without starting
        /// any download.
        /// </summary>
        public static void UpdateConfirmedDownloadPath()
        {
            Singleton.UpdateConfirmedDownloadPath_Internal();
        }

        /// <summary>
        /// Starts one BITS job per confirmed item, then saves the DownloadInitialized or
        /// DownloadFailed statuses those attempts produced.
        /// </summary>
        public static void DownloadConfirmedComponents()
        {
            Singleton.DownloadConfirmedComponents_Internal();
            Singleton.WriteUpdateStatusFile();
        }

        /// <summary>
        /// Moves every Confirmed item back to Undefined and saves the result.
        /// </summary>
        public static void ResetConfirmedComponents()
        {
            Singleton.ResetConfirmedComponents_Internal();
            Singleton.WriteUpdateStatusFile();
        }

        /// <summary>
        /// The job is looked up by display name, ignoring case; an unknown id yields null, and the
        /// overload below then does nothing.
        /// </summary>
        public static void CancelDownloadJob(string id)
        {
            CancelDownloadJob(Singleton.GetBitsJob(id));
        }

        public static void CancelDownloadJob(BitsJob job)
        {
            if (job == null)
            {
                return;
            }

            job.Cancel();

            // Re-enumerates the current user's jobs after the cancel, the same call Init makes
            // before it reads the Jobs collection.
            Singleton.bitsManager.EnumJobs(JobOwner.CurrentUser);
        }

        public static BitsJob GetDownloadJob(string id)
        {
            return Singleton.GetBitsJob(id);
        }

        public static void InstallComponent(string id)
        {
            // Cleared first so that ShutDownApp reflects only this call, even when it returns
            // early.
            Singleton.mShutDownApp = false;

            UpdateInfo info = Singleton.GetInfo(id);
            // Shows an error and stops when the id matches no item, the status does not allow
            // installation, or the downloaded file no longer exists.
            if ((info == null) ||
                (info.Status.DownloadInstallable == false) ||
                (File.Exists(info.Status.LocalFile) == false))
            {
                MessageBox.Show(ResourceHelper.GetString("msgNoUpdateToInstall"),
                    ResourceHelper.GetString("strUpdateManager"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);

                return;
            }

            // Outcomes: if the user skips the check or the checksum matches, the status becomes
            // DownloadValidated. On a mismatch, answering Yes deletes the file and returns the
            // item to Confirmed, and answering No marks it DownloadFailed.
            DialogResult result = MessageBox.Show(ResourceHelper.GetString("msgValidateDownload"),
                ResourceHelper.GetString("strUpdateManager"),
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question);

            if (result == DialogResult.Yes)
            {
                // The file's lowercase hex MD5 must equal the stored Md5 exactly, because the
                // ordinal comparison is case-sensitive.
                if (string.CompareOrdinal(CreateChecksum(info.Status.LocalFile), info.Md5) != 0)
                {
                    result = MessageBox.Show(ResourceHelper.GetString("msgValidationError"),
                    ResourceHelper.GetString("strUpdateManager"),
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Error);

                    if (result == DialogResult.Yes)
                    {
                        File.Delete(info.Status.LocalFile);

                        info.Status.UpdateStatus = UpdateStatusType.Confirmed;
                    }
                    else
                    {
                        info.Status.UpdateStatus = UpdateStatusType.DownloadFailed;
                    }
                }
                else info.Status.UpdateStatus = UpdateStatusType.DownloadValidated;
            }
            else info.Status.UpdateStatus = UpdateStatusType.DownloadValidated;

            // The outcome of validation is saved before the installability check, so a rejected or
            // deleted download is persisted even when nothing is launched.
            Singleton.WriteUpdateStatusFile();

            // Read again after validation: the status set above decides whether the installer
            // runs.
            if (info.Status.DownloadInstallable)
            {
                try
                {
                    // InstallationInitialized is saved before launching. On the next startup
                    // check, ValidateInstallations turns it into InstallationCompleted or
                    // InstallationConfirmed according to IsAlreadyInstalled.
                    info.Status.UpdateStatus = UpdateStatusType.InstallationInitialized;
                    Singleton.WriteUpdateStatusFile();

                    // When the item needs the application closed, all UpdateTray processes are
                    // killed and ShutDownApp is raised for the caller to act on.
                    if (info.ShutDownAppToInstall)
                    {
                        Singleton.StopUpdateTray();
                        Singleton.mShutDownApp = true;
                    }

                    // The downloaded file itself is started as the installer. A start failure is
                    // only logged and leaves the status at InstallationInitialized.
                    ProcessStartInfo start = new ProcessStartInfo();
                    start.FileName = info.Status.LocalFile;

                    Process p = new Process();
                    p.StartInfo = start;
                    
                    p.Start();
                }
                catch (Exception e)
                {
                    Torvolio.PrilaZo.Logging.Log(null, e);
                }
            }
        }

        public static void ValidateInstallation()
        {
            Singleton.ValidateInstallations();
        }

        /// <summary>
        /// Finds the item shown most recently, then walks forward from it, wrapping once to the
        /// start, and skips items marked DontShowAgain. Example: with four items, where item 1 was
        /// shown last and item 2 is DontShowAgain, the walk tries item 2 and returns item 3.
        /// </summary>
        public static NewsInfo GetNextNews()
        {
            if (Singleton.mNewsAvailable == null)
            {
                return null;
            }

            // The comparison is strict, so on equal LastShown values the earliest item in the list
            // wins. If no item beats DateTime.MinValue, the first item is returned.
            DateTime lastShown = DateTime.MinValue;
            NewsInfo last = null;

            foreach (NewsInfo news in Singleton.mNewsAvailable.News)
            {
                if (news.LastShown > lastShown)
                {
                    lastShown = news.LastShown;
                    last = news;
                }
            }

            NewsInfo nextNews = null;

            if (last == null)
            {
                if (Singleton.mNewsAvailable.News.Count > 0)
                {
                    nextNews = Singleton.mNewsAvailable.News[0];
                }
            }

            if (last != null)
            {
                bool wrappingAround = false;
                int index = Singleton.mNewsAvailable.News.IndexOf(last);

                // After the wrap, the walk can reach the last-shown item again, so a single
                // showable item is returned once more. Running past the end a second time means
                // every item is DontShowAgain, and null is returned.
                do
                {
                    index++;

                    if ((index < 0) || (index >= Singleton.mNewsAvailable.News.Count))
                    {
                        if (!wrappingAround)
                        {
                            index = 0;
                            wrappingAround = true;
                        }
                        else
                        {
                            nextNews = null;
                            break;
                        }
                    }

                    nextNews = (NewsInfo)Singleton.mNewsAvailable.News[index];
                }
                while (nextNews.DontShowAgain);
            }

            return nextNews;
        }

        #endregion

        #endregion

        #region Private Members

        #region Singleton-stuff

        /// <summary>
        /// Created when the type is first used. The constructor only creates the options;
        /// everything else waits for Init.
        /// </summary>
        private static readonly UpdateManager Singleton = new UpdateManager();

        private UpdateManager()
        {
            mOptions = new UpdateOptions();
        }

        #endregion

        #region Local non-static Members

        private readonly UpdateOptions mOptions;
        /// <summary>
        /// Null until Init creates it. The confirmed-component methods and GetBitsJob treat null as
        /// not initialized and return early.
        /// </summary>
        private BitsManager bitsManager;
        /// <summary>
        /// Null or empty means updates are unavailable; DownloadUpdateFile passes it to the web
        /// client unchecked.
        /// </summary>
        private string mUpdateURL;
        /// <summary>
        /// Loaded update information. It stays null until a download or LoadLastUpdateFile creates
        /// it, and most status methods do nothing while it is null.
        /// </summary>
        private UpdateInfoFile mInformation;
        private string mNewsLink;
        /// <summary>
        /// Loaded news file, created or refilled by DownloadNewsFile or LoadLastNewsFile.
        /// </summary>
        private NewsInfoFile mNewsAvailable;
        private bool mShutDownApp;

        #endregion

        #region Methods

        #region Local utility

        /// <summary>
        /// Hashes the whole file with MD5 and writes each byte as two lowercase hex digits, so the
        /// 16-byte hash becomes a 32-character string.
        /// </summary>
        private static string CreateChecksum(string filePath)
        {
            MD5CryptoServiceProvider cryptoProvider = new MD5CryptoServiceProvider();

            FileStream fileStream = File.OpenRead(filePath);

            byte[] md5 = cryptoProvider.ComputeHash(fileStream);

            fileStream.Close();

            StringBuilder builder = new StringBuilder(md5.Length * 2);

            foreach (byte b in md5)
            {
                builder.Append(b.ToString("x2"));
            }

            return builder.ToString();
        }

        /// <summary>
        /// All local info, status and option files live in GlobalConfig.UpdatePath, which Init also
        /// sets as the download path.
        /// </summary>
        private string LocalUpdateInfoFile
        {
            get
            {
                return Path.Combine(GlobalConfig.UpdatePath, "latest.info");
            }
        }
        
        private string LocalNewsInfoFile
        {
            get
            {
                return Path.Combine(GlobalConfig.UpdatePath, "latestNews.info");
            }
        }

        private string LocalStatusInfoFile
        {
            get
            {
                return Path.Combine(GlobalConfig.UpdatePath, "status.xml");
            }
        }

        private string LocalNewsStatusFile
        {
            get
            {
                return Path.Combine(GlobalConfig.UpdatePath, "statusNews.xml");
            }
        }

        private string LocalOptionFile
        {
            get { return Path.Combine(GlobalConfig.UpdatePath, "options.xml"); }
        }

        #endregion

        #region Initialization

        /// <summary>
        /// Steps in order: read both URLs from the version resources, set the download path, load
        /// saved options, try to start the BITS service, then create the manager, attach its event
        /// handlers and enumerate the current user's jobs.
        /// </summary>
        private void Init()
        {
            try
            {
                VersionResources.ReadOpen();

                this.mNewsLink = VersionResources.ReadValue<string>("strNewsInfoURL", string.Empty);
                this.mUpdateURL = VersionResources.ReadValue<string>("strUpdateInfoURL", string.Empty);
            
                VersionResources.ReadClose();

                Options.DownloadPath = GlobalConfig.UpdatePath;

                string optionsInfoPath = this.LocalOptionFile;
                // Without options.xml, the options keep the values they were created with.
                if (File.Exists(optionsInfoPath))
                {
                    CyConfig options = new CyConfig(optionsInfoPath);
                    this.mOptions.ReadDefaults(options.Categories[iPrimaryCategoryOptions]);
                }

                // A failure to query or start the BITS service is only logged at Verbose level,
                // and initialization goes on to create the manager.
                try
                {
                    ServiceController controller = new ServiceController("BITS");

                    if (controller.Status != ServiceControllerStatus.Running)
                    {
                        if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
                        {
                            Torvolio.PrilaZo.Logging.Log(this, @"Init",
                            string.Format("{0} was {1}. Service will be started now.", controller.DisplayName, controller.Status),
                            LoggingType.Information);
                        }

                        controller.Start();
                    }
                }
                catch (Exception e)
                {
                    if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
                    {
                        Torvolio.PrilaZo.Logging.Log(this, e);
                    }
                }

                this.bitsManager = new BitsManager();

                this.bitsManager.OnInterfaceError += new EventHandler<BitsInterfaceNotificationEventArgs>(OnInterfaceError);
                this.bitsManager.OnJobAdded += new EventHandler<NotificationEventArgs>(OnJobAdded);
                this.bitsManager.OnJobRemoved += new EventHandler<NotificationEventArgs>(OnJobRemoved);
                this.bitsManager.OnJobError += new EventHandler<ErrorNotificationEventArgs>(OnJobError);
                this.bitsManager.OnJobModified += new EventHandler<NotificationEventArgs>(OnJobModified);
                this.bitsManager.OnJobTransferred += new EventHandler<NotificationEventArgs>(OnJobTransferred);

                this.bitsManager.EnumJobs(JobOwner.CurrentUser);

                // Jobs found Suspended or in TransientError are resumed so that their transfers
                // continue.
                foreach (System.Collections.Generic.KeyValuePair<Guid, BitsJob> job in this.bitsManager.Jobs)
                {
                    BitsJob value = job.Value;
                    if (value != null)
                    {
                        if ((value.State == JobState.Suspended) || (value.State == JobState.TransientError))
                        {
                            value.Resume();
                        }												
                    }
			    }                
            }
            catch
            {
                // Any other failure clears only the update URL, which makes IsAvailable false; a
                // news link already read is kept.
                this.mUpdateURL = null;
            }
        }

        #endregion

        #region Updates

        /// <summary>
        /// Downloads into a temporary file and replaces latest.info only when non-empty data
        /// arrived. The previous copy is kept as latest.bak, because ChangeExtension swaps ".info"
        /// for ".bak".
        /// </summary>
        private bool DownloadUpdateFile()
        {
            // Define path of temporary file.
            string tempFile = Path.GetTempFileName();

            try
            {
                // Try to download an up-to-date update-info-file.
                CustomWebClient client = new CustomWebClient();
                client.TimeOut = 600;
                client.DownloadFile(this.mUpdateURL, tempFile);
            }
            catch (System.Net.WebException)
            {
                // This should affect cases where no
                // internet-connection is available...
            }
            catch
            {
                // As I'm not sure about the exceptions being popped,
                // we'll actually catch all exceptions here.
            }

            FileInfo info = null;

            // If file exits after we tried to download it, retrieve file-info.
            if (File.Exists(tempFile))
            {
                info = new FileInfo(tempFile);
            }

            // A missing or empty temp file counts as failure, so a failed download never
            // overwrites the saved info file.
            if ((info == null) || (info.Length == 0))
            {
                // If file is not present, or its length equals zero, return false.
                File.Delete(tempFile);
                return false;
            }

            // Retrieve path to actual local update-info-file.
            string path = this.LocalUpdateInfoFile;

            // Define path to backup-file.
            string backupName = System.IO.Path.ChangeExtension(path, ".bak");

            // If backup is already present, delete it.
            if (File.Exists(backupName))
            {
                // The old backup is deleted first because File.Move throws when its target already
                // exists.
                File.Delete(backupName);
            }

            // If actual file exists, make backup of it.
            if (File.Exists(path))
            {
                File.Move(path, backupName);
            }

            // Move downloaded file to actual destination.
            File.Move(tempFile, path);

            // If there's no instance created yet...
            if (this.mInformation == null)
            {
                // ...create one.
                this.mInformation = new UpdateInfoFile(path);
            }
            else
            {
                // ...otherwise edit already present instance.
                this.mInformation.Path = path;
                // Re-reading into the existing instance keeps the object returned by
                // UpdateInformation current.
                this.mInformation.Read();
            }

            // The search date is recorded only after a download succeeds.
            this.mOptions.RememberLastUpdateSearchDate();

            // Return success!
            return true;
        }

        /// <summary>
        /// When no saved file exists, the information is left empty rather than null, so later
        /// steps run over zero categories.
        /// </summary>
        private void LoadLastUpdateFile()
        {
            // Retrieve path to actual local update-info-file.
            String path = this.LocalUpdateInfoFile;

            // If actual file exists, load it...
            if (File.Exists(path))
            {
                // ...either by creating a new instance...
                if (this.mInformation == null)
                {
                    this.mInformation = new UpdateInfoFile(path);
                }
                else
                {
                    //... or by editing an existing instance.
                    this.mInformation.Path = path;
                    this.mInformation.Read();
                }
            }
            else
            {
                // As there's no local update-info-file, create an empty instance.
                if (this.mInformation == null)
                {
                    this.mInformation = new UpdateInfoFile();
                }
                else
                {
                    this.mInformation.Path = path;
                    this.mInformation.Categories.Clear();
                }
            }
        }

        #endregion

        #region News

        /// <summary>
        /// Uses the same replace-with-backup scheme as DownloadUpdateFile, producing
        /// latestNews.info and latestNews.bak, but with a timeout of 60, logged failures and no
        /// search date.
        /// </summary>
        private bool DownloadNewsFile()
        {
            // Define path of temporary file.
            string tempFile = Path.GetTempFileName();
            try
            {
                // Try to download an up-to-date news-info-file.
                CustomWebClient client = new CustomWebClient();
                client.TimeOut = 60;
                client.DownloadFile(this.mNewsLink, tempFile);
            }
            catch (System.Net.WebException exc)
            {
                if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
                {
                    Torvolio.PrilaZo.Logging.Log(this, exc);
                }
            }
            catch (System.Exception exc)
            {
                Torvolio.PrilaZo.Logging.Log(this, exc);
            }

            FileInfo info = null;

            // If file exits after we tried to download it, retrieve file-info.
            if (File.Exists(tempFile))
            {
                info = new FileInfo(tempFile);
            }

            if ((info == null) || (info.Length == 0))
            {
                // If file is not present, or its length equals zero, return false.
                File.Delete(tempFile);
                return false;
            }

            // Retrieve path to actual local news-info-file.
            string path = this.LocalNewsInfoFile;

            // Define path to backup-file.
            string backupName = System.IO.Path.ChangeExtension(path, ".bak");

            // If backup is already present, delete it.
            if (File.Exists(backupName))
            {
                File.Delete(backupName);
            }

            // If actual file exists, make backup of it.
            if (File.Exists(path))
            {
                File.Move(path, backupName);
            }

            // Move downloaded file to actual destination.
            File.Move(tempFile, path);

            // If there's no instance created yet...
            if (this.mNewsAvailable == null)
            {
                // ...create one.
                this.mNewsAvailable = new NewsInfoFile(path);
            }
            else
            {
                // ...otherwise edit already present instance.
                this.mNewsAvailable.Path = path;
                this.mNewsAvailable.Read();
            }

            // Return success!
            return true;
        }

        /// <summary>
        /// Mirrors LoadLastUpdateFile: when no saved file exists, the news list is left empty
        /// rather than null.
        /// </summary>
        private void LoadLastNewsFile()
        {
            // Retrieve path to actual local news-info-file.
            String path = this.LocalNewsInfoFile;

            // If actual file exists, load it...
            if (File.Exists(path))
            {
                // ...either by creating a new instance...
                if (this.mNewsAvailable == null)
                {
                    this.mNewsAvailable = new NewsInfoFile(path);
                }
                else
                {
                    //... or by editing an existing instance.
                    this.mNewsAvailable.Path = path;
                    this.mNewsAvailable.Read();
                }
            }
            else
            {
                // As there's no local news-info-file, create an empty instance.
                if (this.mNewsAvailable == null)
                {
                    this.mNewsAvailable = new NewsInfoFile();
                }
                else
                {
                    this.mNewsAvailable.Path = path;
                    this.mNewsAvailable.News.Clear();
                }
            }
        }

        #endregion

        #region Status

        /// <summary>
        /// Saved statuses are matched by UniqueStatusID. Items without a saved entry keep their
        /// status, and saved entries without a matching item are ignored.
        /// </summary>
        private void ApplyLoadedUpdateStatus()
        {
            if ( this.mInformation == null )
            {
                return;
            }

            string path = this.LocalStatusInfoFile;

            if ( File.Exists(path) )
            {
                StatusInfoFile statFile = new StatusInfoFile(path);

                foreach ( UpdateCategory category in this.mInformation.Categories )
                {
                    foreach ( UpdateInfo info in category.Infos )
                    {
                        StatusInfo status = statFile.Infos[info.UniqueStatusID];
                        if ( status != null )
                        {
                            info.Status.CopyValuesFrom(status);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// News flags are matched by each item's Date, so two items with the same date get the same
        /// saved DontShowAgain and LastShown values.
        /// </summary>
        private void ApplyLoadedNewsStatus()
        {
            if ( this.mNewsAvailable == null )
            {
                return;
            }

            string path = this.LocalNewsStatusFile;

            if ( File.Exists(path) )
            {
                StatusInfoFile statFile = new StatusInfoFile(path);

                foreach ( NewsInfo info in this.mNewsAvailable.News )
                {
                    NewsStatus status = statFile.NewsStats[info.Date];
                    if ( status != null )
                    {
                        info.DontShowAgain = status.DontShowAgain;
                        info.LastShown = status.LastShown;
                    }
                }
            }
        }

        /// <summary>
        /// Each item recomputes its own status through UpdateInfo.UpdateStatus; nothing is saved
        /// here.
        /// </summary>
        private void UpdateComponentStatus()
        {
            if ( this.mInformation == null )
            {
                return;
            }

            foreach (UpdateCategory category in this.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    info.UpdateStatus();
                }
            }
        }

        /// <summary>
        /// Only items left at InstallationInitialized by InstallComponent change state.
        /// </summary>
        private void ValidateInstallations()
        {
            if ( this.mInformation == null )
            {
                return;
            }

            foreach (UpdateCategory category in this.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    if (info.Status.UpdateStatus == UpdateStatusType.InstallationInitialized)
                    {
                        if (info.IsAlreadyInstalled)
                        {
                            info.Status.UpdateStatus = UpdateStatusType.InstallationCompleted;
                        }
                        else
                        {
                            info.Status.UpdateStatus = UpdateStatusType.InstallationConfirmed;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds status.xml from scratch with one entry per loaded item, so statuses of items no
        /// longer offered are dropped. Returns false when nothing is loaded, otherwise the result
        /// of Write.
        /// </summary>
        private bool WriteUpdateStatusFile()
        {
            if (this.mInformation == null)
            {
                return false;
            }

            string path = this.LocalStatusInfoFile;

            if (File.Exists(path))
            {
                File.Delete(path);
            }

            StatusInfoFile file = new StatusInfoFile();
            file.Path = path;

            foreach (UpdateCategory category in this.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    file.Infos.Add(info.Status);
                }
            }

            return file.Write();
        }
        
        /// <summary>
        /// Rebuilds statusNews.xml with one date-keyed entry per news item; returns false when no
        /// news is loaded.
        /// </summary>
        private bool WriteNewsStatusFile()
        {
            if (this.mNewsAvailable == null)
            {
                return false;
            }

            string path = this.LocalNewsStatusFile;

            if (File.Exists(path))
            {
                File.Delete(path);
            }

            StatusInfoFile file = new StatusInfoFile();
            file.Path = path;

            foreach ( NewsInfo info in this.mNewsAvailable.News )
            {
                NewsStatus stat = new NewsStatus(info.Date);

                stat.DontShowAgain = info.DontShowAgain;
                stat.LastShown = info.LastShown;

                file.NewsStats.Add(stat);
            }

            return file.Write();
        }
        #endregion

        #region Configuration

        /// <summary>
        /// Loads options.xml when it exists; otherwise creates a config named after the file
        /// without its extension and points it at that path. The Options category is then emptied,
        /// so only values that UpdateOptions writes remain.
        /// </summary>
        private bool WriteOptionsDefaults()
        {
            CyConfig cfg;

            string file = this.LocalOptionFile;
            if (File.Exists(file))
            {
                cfg = new CyConfig(file);
            }
            else
            {
                cfg = new CyConfig(new CyConfigBase(Path.GetFileNameWithoutExtension(file)));
                cfg.Path = file;
            }

            CyConfigCategory category = cfg.Categories[iPrimaryCategoryOptions, true];
            category.Options.Clear();

            return this.mOptions.WriteDefaults(category);
        }

        #endregion

        #region Confirm-Status-Handling

        /// <summary>
        /// An item still Undefined in the requested category counts as available. Example: an
        /// Updates item that is Undefined but does not update an installed component is skipped,
        /// while an Undefined AddOns item returns true.
        /// </summary>
        private static bool HasAnyFillableEntries(UpdateCategoryType categoryType)
        {
            if (Singleton.mInformation == null)
            {
                return false;
            }

            foreach (UpdateCategory category in Singleton.mInformation.Categories)
            {
                if (category.CategoryType == categoryType)
                {
                    foreach (UpdateInfo info in category.Infos)
                    {
                        if (categoryType == UpdateCategoryType.Updates &&
                            !info.IsUpdateOfInstalledComponent)
                            continue;
                        // any non-installed components (=undefined) can be installed...
                        if (info.Status.UpdateStatus ==
                            UpdateStatusType.Undefined)
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Like the three methods below, this returns early when Init has not created the BITS
        /// manager or no information is loaded.
        /// </summary>
        private long GetConfirmedDownloadSize_Internal()
        {
            if ((this.bitsManager == null) || (Singleton.mInformation == null))
            {
                return 0;
            }

            long size = 0;

            foreach (UpdateCategory category in Singleton.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    if (info.Status.UpdateStatus == UpdateStatusType.Confirmed)
                    {
                        size += info.Size;
                    }
                }
            }

            return size;
        }

        private void UpdateConfirmedDownloadPath_Internal()
        {
            if ((this.bitsManager == null) || (Singleton.mInformation == null))
            {
                return;
            }

            foreach (UpdateCategory category in Singleton.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    if (info.Status.UpdateStatus == UpdateStatusType.Confirmed)
                    {
                        info.Status.LocalFile = info.GetLocalPath();
                    }
                }
            }
        }

        private void ResetConfirmedComponents_Internal()
        {
            if ((this.bitsManager == null) || (Singleton.mInformation == null))
            {
                return;
            }

            foreach (UpdateCategory category in Singleton.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    if (info.Status.UpdateStatus == UpdateStatusType.Confirmed)
                    {
                        info.Status.UpdateStatus = UpdateStatusType.Undefined;
                    }
                }
            }
        }

        private void DownloadConfirmedComponents_Internal()
        {
            if ((this.bitsManager == null) || (Singleton.mInformation == null))
            {
                return;
            }

            // Set for every confirmed item, even when its job could not be created, so the tray
            // starts whenever anything was confirmed.
            bool any = false;

            foreach (UpdateCategory category in Singleton.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    if (info.Status.UpdateStatus == UpdateStatusType.Confirmed)
                    {
                        DownloadComponent(info);
                        any = true;
                    }
                }
            }

            if (any)
            {
                this.StartUpdateTray();
            }
        }

        #endregion

        #region BITS-Job-Handling
        
        /// <summary>
        /// The job is created from the item's UniqueStatusID, and the event handlers find the item
        /// again by comparing that ID with the job's DisplayName.
        /// </summary>
        private void DownloadComponent(UpdateInfo info)
        {
            info.Status.DownloadProgress = 0;

            try
            {
                BitsJob job = this.bitsManager.CreateJob(info.UniqueStatusID, JobType.Download);

                job.Priority = JobPriority.ForeGround;

                info.Status.LocalFile = info.GetLocalPath();

                // When AddFile returns false, the job is not resumed and only a Verbose warning is
                // written; the method still goes on to set DownloadInitialized.
                if (job.AddFile(info.Url, info.Status.LocalFile))
                {
                    job.Resume();
                }
                else if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
                {
                    Torvolio.PrilaZo.Logging.Log(this, @"DownloadComponent(UpdateInfo)",
                        @"Failed to launch BitsJob. Download failed!", LoggingType.Warning);
                }
            }
            catch (Exception e)
            {
                if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
                {
                    Torvolio.PrilaZo.Logging.Log(this, e);
                }

                // Only an exception marks the item DownloadFailed and skips the
                // DownloadInitialized status.
                info.Status.UpdateStatus = UpdateStatusType.DownloadFailed;

                return;
            }

            info.Status.UpdateStatus = UpdateStatusType.DownloadInitialized;
        }
        
        /// <summary>
        /// Matches UniqueStatusID ignoring case; the first match wins, and null is returned when
        /// nothing is loaded or nothing matches.
        /// </summary>
        private UpdateInfo GetInfo(string status)
        {
            if ( this.mInformation == null )
            {
                return null;
            }

            foreach (UpdateCategory category in this.mInformation.Categories)
            {
                foreach (UpdateInfo info in category.Infos)
                {
                    if (string.Compare(info.UniqueStatusID, status, true) == 0)
                    {
                        return info;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Searches the manager's current job list by DisplayName, ignoring case, and returns null
        /// before Init has created the manager.
        /// </summary>
        private BitsJob GetBitsJob(string id)
        {
            if ((this == null) || (this.bitsManager == null))
            {
                return null;
            }

            foreach (System.Collections.Generic.KeyValuePair<Guid, BitsJob> entry in this.bitsManager.Jobs)
            {
                BitsJob value = entry.Value;

                if ((value != null) && (string.Compare(value.DisplayName, id, true) == 0))
                {
                    return value;
                }
            }

            return null;
        }

        /// <summary>
        /// Starts UpdateTray.exe from the application's startup folder unless a process with that
        /// name already runs; start errors are logged.
        /// </summary>
        private void StartUpdateTray()
        {
            Process[] processes = Process.GetProcessesByName("UpdateTray");

            if (processes.Length > 0)
            {
                return;
            }

            try
            {
                string updateTrayPath = System.IO.Path.Combine(Application.StartupPath, "UpdateTray.exe");
                
                ProcessStartInfo start = new ProcessStartInfo();
                start.FileName = updateTrayPath;

                Process p = new Process();
                p.StartInfo = start;
                
                p.Start();
            }
            catch ( Exception e )
            {
                Torvolio.PrilaZo.Logging.Log(null, e);
            }
        }

        /// <summary>
        /// Kills each UpdateTray process and waits for it to exit, querying again after each kill
        /// until none remain.
        /// </summary>
        private void StopUpdateTray()
        {
            Process[] processes = Process.GetProcessesByName("UpdateTray");
            while (processes.Length > 0)
            {
                processes[0].Kill();
                processes[0].WaitForExit();
                processes = Process.GetProcessesByName("UpdateTray");
            }
        }

        /// <summary>
        /// For each news item about an add-on, a plug-in or, for any other non-normal type, an
        /// update, this builds a throwaway UpdateInfo with the item's Guid, Identifier and Version
        /// under a category of that type. When the built info reports IsAlreadyInstalled, the news
        /// item is marked DontShowAgain.
        /// </summary>
        private void DetectKnownComponents()
        {
            if ( this.mNewsAvailable == null )
            {
                return;
            }

            UpdateInfoCollection infos = new UpdateInfoCollection();
            UpdateCategory addOnsCategory = new UpdateCategory(UpdateCategoryType.AddOns);
            UpdateCategory plugInsCategory = new UpdateCategory(UpdateCategoryType.PlugIns);
            UpdateCategory updateCategory = new UpdateCategory(UpdateCategoryType.Updates);

            foreach ( NewsInfo info in this.mNewsAvailable.News )
            {
                if ((info == null) || ( info.InfoType == NewsInfoType.Normal ) )
                {
                    continue;
                }

                if (info.InfoType == NewsInfoType.AddOn)
                {
                    infos.Parent = addOnsCategory;
                }
                else if (info.InfoType == NewsInfoType.PlugIn)
                {
                    infos.Parent = plugInsCategory;
                }
                else
                {
                    infos.Parent = updateCategory;
                }

                UpdateInfo comp = new UpdateInfo();

                comp.Parent = infos;
                comp.Guid = info.Guid;
                comp.Identifier = info.Identifier;
                comp.Version = info.Version;

                if ( comp.IsAlreadyInstalled )
                {
                    info.DontShowAgain = true;
                }
            }
        }
        #endregion

        #region BITS-Event-Handling

        /// <summary>
        /// Interface errors are only logged, and only at Verbose level.
        /// </summary>
        private void OnInterfaceError(object sender, BitsInterfaceNotificationEventArgs eventArgs)
        {
            if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
            {
                Torvolio.PrilaZo.Logging.Log(this, string.Format("BITS-interface error: {0} ({1}){2}-> {3}.", 
                    eventArgs.Description, eventArgs.HResult, Environment.NewLine,  eventArgs.Message),
				    LoggingType.Warning);
            }
        }

        /// <summary>
        /// A job whose name matches an item moves that item to DownloadInProgress and saves all
        /// statuses; other jobs are only logged.
        /// </summary>
        private void OnJobAdded(object sender, NotificationEventArgs eventArgs)
        {
            if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
            {
                Torvolio.PrilaZo.Logging.Log(this, string.Format("New BITS-job {0} created.", eventArgs.Job.DisplayName),
				    LoggingType.Information);
            }

            UpdateInfo info = GetInfo(eventArgs.Job.DisplayName);
            if (info != null)
            {
                info.Status.UpdateStatus = UpdateStatusType.DownloadInProgress;
                this.WriteUpdateStatusFile();
            }
        }

        /// <summary>
        /// The message is always built but only logged at Verbose level; the matching item becomes
        /// DownloadFailed.
        /// </summary>
        private void OnJobError(object sender, ErrorNotificationEventArgs eventArgs)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("BITS-job {0} caused the following error:{1}", eventArgs.Job.DisplayName, Environment.NewLine);
            sb.AppendFormat("-> {0} ({1}){2}", eventArgs.Error.Description, eventArgs.Error.ContextDescription, Environment.NewLine);
            sb.AppendFormat("-> {0}{1}", eventArgs.Error.Protocol, Environment.NewLine);

            if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
            {
                Torvolio.PrilaZo.Logging.Log(this, sb.ToString(), LoggingType.Warning);
            }

            UpdateInfo info = GetInfo(eventArgs.Job.DisplayName);
            if (info != null)
            {
                info.Status.UpdateStatus = UpdateStatusType.DownloadFailed;
                this.WriteUpdateStatusFile();
            }
        }

        /// <summary>
        /// Lets the matching item recompute its status without saving, unlike the other job
        /// handlers.
        /// </summary>
        private void OnJobModified(object sender, NotificationEventArgs eventArgs)
        {
            UpdateInfo info = GetInfo(eventArgs.Job.DisplayName);
            if (info != null)
            {
                info.UpdateStatus();
            }
        }

        /// <summary>
        /// A removed job returns its item to Undefined, the state HasAnyFillableEntries treats as
        /// available to install again.
        /// </summary>
        private void OnJobRemoved(object sender, NotificationEventArgs eventArgs)
        {
            if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
            {
                Torvolio.PrilaZo.Logging.Log(this, string.Format("BITS-job {0} removed.", eventArgs.Job.DisplayName),
				    LoggingType.Information);
            }

            UpdateInfo info = GetInfo(eventArgs.Job.DisplayName);
            if (info != null)
            {
                info.Status.UpdateStatus = UpdateStatusType.Undefined;
                this.WriteUpdateStatusFile();
            }
        }

        /// <summary>
        /// Complete is called first to finish the BITS job. The matching item then becomes
        /// DownloadCompleted with progress 1, a state NewDownloadsInstallable counts as
        /// installable.
        /// </summary>
        private void OnJobTransferred(object sender, NotificationEventArgs eventArgs)
        {
            eventArgs.Job.Complete();

            if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
            {
                Torvolio.PrilaZo.Logging.Log(this, string.Format("BITS-job {0} transferred successfully.", eventArgs.Job.DisplayName),
				    LoggingType.Information);
            }

            UpdateInfo info = GetInfo(eventArgs.Job.DisplayName);
            if (info != null)
            {
                info.Status.UpdateStatus = UpdateStatusType.DownloadCompleted;
                info.Status.DownloadProgress = 1;
                this.WriteUpdateStatusFile();
            }
        }        

        #endregion

        #endregion

        #endregion
    }
}
