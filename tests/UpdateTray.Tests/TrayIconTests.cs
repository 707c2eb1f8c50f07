using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Update;
using Xunit;

namespace Brivelin.UpdateTray.Tests
{
    /// <summary>The update tray program: its icon and its "Update status..." command, with the update address of the
    /// version resources (the folder "Updates" beside the program, here the test's folder) holding an update or
    /// none.</summary>
    public class TrayIconTests
    {
        static readonly string updates = Path.GetFullPath("Updates");

        static T Member<T>(TrayIcon tray, string name) =>
            (T)typeof(TrayIcon).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(tray);

        /// <summary>A machine where no update was fetched before (the tray started) and the update folder holds
        /// the given files.</summary>
        static void Arrange(params string[] files)
        {
            if (Directory.Exists(updates))
                Directory.Delete(updates, true);
            Directory.CreateDirectory(updates);
            foreach (string file in files)
                File.WriteAllText(Path.Combine(updates, file), file);
            foreach (string state in new[] { "latest.info", "status.xml" })
                File.Delete(Path.Combine(GlobalConfig.UpdatePath, state));
        }

        /// <summary>Clicks "Update status..." and answers each box that comes up with Cancel or OK; returns the
        /// boxes' titles and the entries they list.</summary>
        static List<string> UpdateStatus(TrayIcon tray)
        {
            List<string> shown = new List<string>();
            System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 100 };
            user.Tick += (s, e) =>
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
                {
                    List<Control> controls = All(box).ToList();
                    shown.Add(box.Text + ": " + string.Join(", ", controls.OfType<ListBox>().SelectMany(l => l.Items.Cast<object>())));
                    Button answer = controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Cancel")
                        ?? controls.OfType<Button>().First(b => b.Text.Replace("&", "") == "OK");
                    answer.PerformClick();
                }
            };
            user.Start();
            try { Member<ToolStripMenuItem>(tray, "toolStripMenuStatus").PerformClick(); }
            finally { user.Stop(); user.Dispose(); }
            return shown;
        }

        /// <summary>Quits the tray after taking its icon out of the tray (the test run goes on, and Mono's X tray
        /// window must not outlive the test).</summary>
        static void Quit(TrayIcon tray)
        {
            Member<NotifyIcon>(tray, "notifyIcon").Visible = false;
            tray.Dispose();
            // the machine's update state goes back to none fetched, so the program finds no update of the test
            foreach (string state in new[] { "latest.info", "status.xml", "Setup.exe" })
                File.Delete(Path.Combine(GlobalConfig.UpdatePath, state));
            if (Directory.Exists(updates))
                Directory.Delete(updates, true);
        }

        /// <summary>Ends the update trays that the program started for a download; they must not outlive the test run
        /// (Mono names the process after itself, so the program's own search by name does not find them).</summary>
        static void StopTrays()
        {
            string trayExe = Path.Combine(Application.StartupPath, "UpdateTray.exe");
            foreach (System.Diagnostics.Process process in System.Diagnostics.Process.GetProcesses())
                try
                {
                    if (File.ReadAllText("/proc/" + process.Id + "/cmdline").Split('\0').Contains(trayExe))
                        process.Kill();
                }
                catch (Exception) { }
        }

        static IEnumerable<Control> All(Control parent) =>
            parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

        /// <summary>Started, the tray shows its icon named after the program, and its update address is set.</summary>
        [Fact]
        public void TheTrayShowsItsIcon()
        {
            TrayIcon tray = new TrayIcon();
            try
            {
                tray.Show();
                Application.DoEvents();
                NotifyIcon icon = Member<NotifyIcon>(tray, "notifyIcon");
                Assert.True(icon.Visible);
                Assert.Equal(VersionResources.Caption + " - update status", icon.Text);
                Assert.True(UpdateManager.IsAvailable);
            }
            finally { Quit(tray); }
        }

        /// <summary>The update folder offers an update: the program's check fetches the update info, the user
        /// confirms the component, the transfer service copies it from the folder; "Update status..." then
        /// reports the download as ready to install.</summary>
        [Fact]
        public void UpdateStatusReportsAnUpdateFoundInTheFolder()
        {
            TrayIcon tray = new TrayIcon();
            try
            {
                tray.Show();
                Application.DoEvents();
                Arrange("Setup.exe");
                File.WriteAllText(Path.Combine(updates, "UpdateInfo.xml"),
                    "<UpdateInformation><Category Type=\"Updates\">" +
                    "<Info Guid=\"{6b3c9f0e-8a51-4a57-9c2e-2f0d1e7a4b10}\" Identifier=\"Torvolio\" Version=\"99.0.0.0\" Name=\"Service pack 99\"" +
                    " Url=\"" + Path.Combine(updates, "Setup.exe") + "\" Size=\"9\"><Description>Fixes</Description></Info>" +
                    "</Category></UpdateInformation>");

                UpdateManager.CheckForUpdates(false);
                UpdateInfo update = UpdateManager.UpdateInformation.Categories.Single().Infos.Single();
                update.Status.UpdateStatus = UpdateStatusType.Confirmed;
                UpdateManager.DownloadConfirmedComponents();
                for (int i = 0; i < 100 && !File.Exists(update.GetLocalPath()); i++)
                    Thread.Sleep(100);

                List<string> shown = UpdateStatus(tray);
                Assert.Equal("Setup.exe", File.ReadAllText(update.GetLocalPath()));
                string box = Assert.Single(shown);
                Assert.Contains("Service pack 99", box);
                Assert.Equal(UpdateStatusType.DownloadCompleted,
                    UpdateManager.UpdateInformation.Categories.Single().Infos.Single().Status.UpdateStatus);
            }
            finally { Quit(tray); }
        }

        /// <summary>The update folder offers an update of the installed program (version 1.0 in the machine's list of
        /// installed programs): at start the program shows it as a new update, with OK seen (a click at its centre hits
        /// it), and OK on it (offered checked) confirms it and starts its download, which fetches it; the tray lists it.</summary>
        [Fact]
        public void NewUpdateShownAtStartIsConfirmedAndDownloaded()
        {
            const string guid = "{0c9e51d2-3f4a-4b8e-a1d7-5b2e8f6c9a31}", installed = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" + guid;
            Arrange("Setup.exe");
            using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(installed))
                key.SetValue("DisplayVersion", "1.0.0.0");
            try
            {
                File.WriteAllText(Path.Combine(updates, "UpdateInfo.xml"),
                    "<UpdateInformation><Category Type=\"Updates\">" +
                    "<Info Guid=\"" + guid + "\" Identifier=\"Torvolio\" Version=\"98.0.0.0\" Name=\"Service pack 98\"" +
                    " Url=\"" + Path.Combine(updates, "Setup.exe") + "\" Size=\"9\"><Description>Fixes</Description></Info>" +
                    "</Category></UpdateInformation>");
                UpdateManager.CheckForUpdates(false);
                Assert.True(UpdateManager.NewUpdatesAvailable);

                List<string> shown = new List<string>(), hits = new List<string>();
                System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 100 };
                user.Tick += (s, e) =>
                {
                    foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
                    {
                        List<Control> controls = All(box).ToList();
                        shown.Add(string.Join(", ", controls.OfType<ListBox>().SelectMany(l => l.Items.Cast<object>())));
                        // what a click at the centre of OK hits (the description and the list lay over the button bar)
                        Button ok = controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK");
                        Control hit = box;
                        for (Control child; ok != null && (child = hit.GetChildAtPoint(hit.PointToClient(ok.PointToScreen(new System.Drawing.Point(ok.Width / 2, ok.Height / 2))))) != null; )
                            hit = child;
                        hits.Add(hit.Name);
                        // OK on the new update; when its download is done by then, the program offers to install it:
                        // No to that.
                        controls.OfType<Button>().First(b => b.Text.Replace("&", "") == "OK" || b.Text.Replace("&", "") == "No").PerformClick();
                    }
                };
                user.Start();
                try { Torvolio.CyCore.Update.Updater.ShowUpdatesOnStartup(); }
                finally { user.Stop(); user.Dispose(); }

                Assert.Contains("Service pack 98", shown.First());
                Assert.Equal("btnOk", hits.First());
                UpdateInfo update = UpdateManager.UpdateInformation.Categories.Single().Infos.Single();
                for (int i = 0; i < 100 && !File.Exists(update.GetLocalPath()); i++)
                    Thread.Sleep(100);
                Assert.Equal("Setup.exe", File.ReadAllText(update.GetLocalPath()));
                TrayIcon tray = new TrayIcon();
                try
                {
                    tray.Show();
                    Assert.Contains("Service pack 98", Assert.Single(UpdateStatus(tray)));
                }
                finally { Member<NotifyIcon>(tray, "notifyIcon").Visible = false; tray.Dispose(); }
            }
            finally
            {
                StopTrays();
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKey(installed, false);
                foreach (string state in new[] { "latest.info", "status.xml", "Setup.exe" })
                    File.Delete(Path.Combine(GlobalConfig.UpdatePath, state));
                if (Directory.Exists(updates))
                    Directory.Delete(updates, true);
            }
        }

        /// <summary>The update folder offers an update whose download the user confirmed and that is still running (its
        /// file is a pipe that nothing has written yet): "Update status..." shows the update status with the download
        /// (it showed the dialog of no scenario of its own, under its bare title "Update manager", listing nothing).</summary>
        [Fact]
        public void UpdateStatusShowsADownloadStillRunning()
        {
            TrayIcon tray = new TrayIcon();
            string source = Path.Combine(updates, "Setup.exe");
            try
            {
                tray.Show();
                Application.DoEvents();
                Arrange();
                System.Diagnostics.Process.Start("mkfifo", "\"" + source + "\"").WaitForExit();
                File.WriteAllText(Path.Combine(updates, "UpdateInfo.xml"),
                    "<UpdateInformation><Category Type=\"Updates\">" +
                    "<Info Guid=\"{6b3c9f0e-8a51-4a57-9c2e-2f0d1e7a4b10}\" Identifier=\"Torvolio\" Version=\"99.0.0.0\" Name=\"Service pack 99\"" +
                    " Url=\"" + source + "\" Size=\"9\"><Description>Fixes</Description></Info>" +
                    "</Category></UpdateInformation>");

                UpdateManager.CheckForUpdates(false);
                UpdateInfo update = UpdateManager.UpdateInformation.Categories.Single().Infos.Single();
                update.Status.UpdateStatus = UpdateStatusType.Confirmed;
                UpdateManager.DownloadConfirmedComponents();

                List<string> shown = UpdateStatus(tray);
                Assert.Equal("Update status: Service pack 99", Assert.Single(shown));
                Assert.Equal(UpdateStatusType.DownloadInProgress,
                    UpdateManager.UpdateInformation.Categories.Single().Infos.Single().Status.UpdateStatus);
            }
            finally
            {
                // the download's copy waits for a writer of the pipe: one opens it (without waiting for a reader) and
                // closes it, so the copy ends
                if (File.Exists(source))
                    using (FileStream writer = new FileStream(source, FileMode.Open, FileAccess.ReadWrite))
                        writer.Write(new byte[] { 83 }, 0, 1);
                StopTrays();
                Quit(tray);
            }
        }

        /// <summary>An empty update folder: "Update status..." says that there is no update.</summary>
        [Fact]
        public void UpdateStatusReportsNoUpdateWhenThereIsNone()
        {
            TrayIcon tray = new TrayIcon();
            try
            {
                tray.Show();
                Application.DoEvents();
                Arrange();
                UpdateManager.CheckForUpdates(false);

                List<string> shown = UpdateStatus(tray);
                Assert.Equal(new[] { "Update manager: " }, shown);
                Assert.Empty(UpdateManager.UpdateInformation.Categories);
            }
            finally { Quit(tray); }
        }
    }
}
