/*
 * Handles CefSharp downloads by accepting every one, saving it without a prompt into a Downloads
 * folder under the raster file type's default user path, and mirroring progress on a WinForms
 * ProgressBar. OnBeforeDownload raises BeforeDownload, resets the bar and chooses the target path.
 * Each OnDownloadUpdated either cancels when Canceled is set or shows PercentComplete, then closes
 * a popup browser once the download ends. It also raises DownloadProgress with the DownloadItem as
 * sender.
 */
using System;
using System.IO;
using System.Net;
using CefSharp;
using System.Windows.Forms;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    public class DownloadHandler : IDownloadHandler
    {
        #region Fields
        private WebClient client;
        internal ProgressBar progressBar;
        #endregion

        #region Properties
        internal string TargetPath { get; private set; }
        #endregion

        #region EventHandler
        public System.EventHandler DownloadProgress;
        public System.EventHandler BeforeDownload;
        #endregion

        #region Constructors
        public DownloadHandler(ProgressBar prgParent)
        {
            client = new WebClient();
            client.DownloadDataCompleted += client_DownloadDataCompleted;
            progressBar = prgParent;
        }

        void client_DownloadDataCompleted(object sender, DownloadDataCompletedEventArgs e)
        {
            
        }
        #endregion

        #region Methodes
        #region IDownloadHandler Members
        public bool CanDownload(IWebBrowser chromiumWebBrowser, IBrowser browser, string url, string requestMethod)
        {
            return true;
        }

        public void OnBeforeDownload(IWebBrowser webBrowser, IBrowser browser, DownloadItem downloadItem, IBeforeDownloadCallback callback)
        {
            // Raised without a null check, so a BeforeDownload handler must be attached before the
            // first download.
            BeforeDownload(this, null);
            // Bar changes go through Invoke so they run on the thread that owns the control.
            progressBar.Invoke(new Action(() => { progressBar.Value = 0; }));
            progressBar.Invoke(new Action(() => { progressBar.Text = string.Empty; }));
            progressBar.Invoke(new Action(() => { progressBar.Maximum = 100; }));

            var io = IOManager.IORegistry[CyFileType.Raster];
            TargetPath = io.DefaultPaths.GetUserPath();
            TargetPath = Path.Combine(TargetPath, "Downloads");
            if (!Directory.Exists(TargetPath))
            {
                Directory.CreateDirectory(TargetPath);
            }
            // Example: a suggested name of files/model.obj becomes the user path plus
            // Downloads\model.obj.
            TargetPath = Path.Combine(TargetPath, GetDownloadFileName(downloadItem.SuggestedFileName));
            downloadItem.SuggestedFileName = TargetPath;
            if (!callback.IsDisposed)
            {
                using (callback)
                {
                    // Passing false for showDialog saves straight to the computed path; the using
                    // block disposes the callback afterwards.
                    callback.Continue(downloadItem.SuggestedFileName, false);
                }
            }
        }

        public void OnDownloadUpdated(IWebBrowser webBrowser, IBrowser browser, DownloadItem downloadItem, IDownloadItemCallback callback)
        {
            // A set Canceled flag cancels the download at its next update and is then cleared, so
            // it stops only one download.
            if (Canceled)
            {
                if (callback != null) {callback.Cancel(); }
                Canceled = false;
                IsRunning = false;
            }

            else if (progressBar != null)
            {
                try
                {
                    progressBar.Invoke(new System.Action(() => { progressBar.Value = downloadItem.PercentComplete; })); 
                }
                catch{}
            }

            if (downloadItem.IsComplete || downloadItem.IsCancelled)
            {
                if (!browser.IsDisposed)
                {
                    // Only a popup browser is closed and disposed; a main browser stays open after
                    // its download ends.
                    if (browser.IsPopup)
                    {
                        browser.CloseBrowser(true);
                        browser.Dispose();
                    }
                }
                progressBar.Invoke(new System.Action(() => { progressBar.Text = "Download beendet."; }));
            }

            if (DownloadProgress != null) { DownloadProgress(downloadItem, null); }
        }

        #endregion

        /// <summary>
        /// Keeps only the part after the last slash or backslash and replaces invalid file-name
        /// characters with '_'. Null becomes empty, and "." or ".." become "_" or "__". Example:
        /// a\x:y.obj gives x_y.obj.
        /// </summary>
        private static string GetDownloadFileName(string suggestedName)
        {
            var name = suggestedName ?? string.Empty;
            int separator = name.LastIndexOfAny(new[] { '\\', '/' });
            if (separator >= 0)
            {
                name = name.Substring(separator + 1);
            }
            foreach (char c in Path.GetInvalidFileNameChars())
            {
                name = name.Replace(c, '_');
            }
            if (name == "." || name == "..")
            {
                name = name.Replace('.', '_');
            }
            return name;
        }
        #endregion

        #region Properties
        public bool Canceled { get; set; }
        public bool IsRunning { get; set; }
        #endregion
    }
}
