using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore.Update;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Update;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class UpdateTests
{
    /// <summary>At start a downloaded update that ends the program to install is offered: OK on it, Cancel on the
    /// question whether to end the program, then Cancel on the list installs nothing and leaves the download ready.</summary>
    [Fact]
    public void DeclinedInstallAtStartInstallsNothing()
    {
        // set up as the update tray sets up the update manager
        VersionResources.Initialize();
        GlobalConfig.ReadExeConfigFile(false);
        UpdateManager.Initialize();
        string updates = Path.GetFullPath("Updates");
        Directory.CreateDirectory(updates);
        File.WriteAllText(Path.Combine(updates, "UpdateInfo.xml"),
            "<UpdateInformation><Category Type=\"Updates\">" +
            "<Info Guid=\"{5d2a7c41-9e0b-4f36-b8a2-3c1e6f9d0b57}\" Identifier=\"Torvolio\" Version=\"97.0.0.0\" Name=\"Service pack 97\"" +
            " Url=\"" + Path.Combine(updates, "Setup.exe") + "\" Size=\"9\" ShutDownAppToInstall=\"true\"><Description>Fixes</Description></Info>" +
            "</Category></UpdateInformation>");
        try
        {
            UpdateManager.CheckForUpdates(false);
            UpdateInfo update = UpdateManager.UpdateInformation.Categories.Single().Infos.Single();
            update.Status.UpdateStatus = UpdateStatusType.DownloadCompleted;

            List<string> shown = new List<string>();
            Timer user = new Timer { Interval = 100 };
            user.Tick += (s, e) =>
            {
                Form box = System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
                if (box == null) return;
                shown.Add(box.GetType().Name);
                string answer = box is CommonInfoDialog && shown.Count == 1 ? "OK" : "Cancel";
                List<Button> buttons = ProgramWindow.AllControls(box).OfType<Button>().ToList();
                Button button = buttons.FirstOrDefault(b => b.Text.Replace("&", "") == answer) ?? buttons.First();
                // clicked after the tick, so that the ticks go on while a box it opens is shown
                box.BeginInvoke(new System.Action(button.PerformClick));
            };
            user.Start();
            try { Updater.ShowUpdatesOnStartup(); }
            finally { user.Stop(); user.Dispose(); }

            Assert.Equal(3, shown.Count);
            Assert.Equal(nameof(CommonInfoDialog), shown[2]);
            Assert.Equal(UpdateStatusType.DownloadCompleted, update.Status.UpdateStatus);
        }
        finally
        {
            // nothing is offered at a later start of the program in this run
            UpdateManager.UpdateInformation?.Categories.Clear();
            foreach (string state in new[] { "latest.info", "status.xml" })
                File.Delete(Path.Combine(GlobalConfig.UpdatePath, state));
            Directory.Delete(updates, true);
        }
    }
}
