/*
 * Runs a tray-only update helper. On load it initializes the version, IO, configuration and update
 * services in order, shows a startup balloon and hides the form. The icon's double-click and the
 * status menu item query local update state and show a dialog or a message. Starting an install,
 * or finding nothing to report, ends the application.
 */
using System;
using System.Windows.Forms;
using CyUtil = Torvolio.PrilaZo;
using CyCore = Torvolio.CyCore;

namespace Brivelin.UpdateTray
{
  public partial class TrayIcon : Form
  {
    /// <summary>
    /// Stays true until Load finishes, so the form's first appearance is allowed; after that, any
    /// attempt to show it is reverted.
    /// </summary>
    private bool FirstView = true;

    public TrayIcon()
    {
      InitializeComponent();
    }

    #region Events

    private void TrayIcon_Load(object sender, EventArgs e)
    {
      CyUtil.VersionResources.Initialize();
      CyUtil.IO.IOManager.Initialize();

      // This is an exception to the normal rule of sharing databases between all users
      CyUtil.GlobalConfig.ReadExeConfigFile(false);

      CyUtil.Update.UpdateManager.Initialize();

      notifyIcon.BalloonTipTitle = CyUtil.VersionResources.Caption;
      notifyIcon.Text = string.Format("{0} {1}",
                                                 CyUtil.VersionResources.Caption,
                                                 ResourceHelper.GetString("strUpdateStatus"));
      notifyIcon.ShowBalloonTip(1000);
      FirstView = false;
      Visible = false;
    }

    private void TrayIcon_VisibleChanged(object sender, EventArgs e)
    {
      // Setting Visible to false raises VisibleChanged again, but the Visible check stops that
      // second call from doing anything.
      if (!FirstView && Visible)
      {
        Visible = false;
      }
    }

    private void notifyIcon_DoubleClick(object sender, EventArgs e)
    {
      ShowUpdateStatus();
    }

    private void toolStripMenuStatus_Click(object sender, EventArgs e)
    {
      ShowUpdateStatus();
    }

    private void toolStripMenuExit_Click(object sender, EventArgs e)
    {
      Application.Exit();
    }

    #endregion

    public static void ShowUpdateStatus()
    {
      // When the update manager reports it is unavailable, nothing is shown and the application
      // keeps running.
      if (!CyUtil.Update.UpdateManager.IsAvailable)
      {
        return;
      }

      CyUtil.Update.UpdateManager.CheckLocally(true);

      // Both flags are read once after the local check, so one call can show both dialogs in turn.
      bool newDownloads = CyUtil.Update.UpdateManager.NewDownloadsInstallable;
      bool oldDownloads = CyUtil.Update.UpdateManager.AnyDownloadsInProgress;

      if (newDownloads)
      {
        var infoDialog = new CyCore.Update.CommonInfoDialog(CyCore.Update.CommonInfoDialog.DialogScenario.NewDownloadsInstallable);
        if (infoDialog.ShowDialog(CyCore.Application.MDIWindow) == DialogResult.OK &&
            !string.IsNullOrEmpty(infoDialog.InstallNowId))
        {
          CyUtil.Update.UpdateManager.InstallComponent(infoDialog.InstallNowId);
          Application.Exit(); // The application will exit as updates will be getting applied, end this dialog
        }
        infoDialog.Dispose();
      }

      if (oldDownloads)
      {
        var infoDialog = new CyCore.Update.CommonInfoDialog(CyCore.Update.CommonInfoDialog.DialogScenario.ShowUpdateStatus);
        if (infoDialog.ShowDialog(CyCore.Application.MDIWindow) == DialogResult.OK &&
            !string.IsNullOrEmpty(infoDialog.InstallNowId))
        {
          CyUtil.Update.UpdateManager.InstallComponent(infoDialog.InstallNowId);
          Application.Exit(); // The application will exit as updates will be getting applied, end this dialog
        }
        infoDialog.Dispose();
      }

      // The message appears only when neither dialog was shown, and the tray application then
      // quits.
      if (!newDownloads && !oldDownloads)
      {
        MessageBox.Show(CyCore.Application.MDIWindow,
                        CyCore.ResourceHelper.GetString("msgNoUpdateStatusAvailable"),
                        CyCore.ResourceHelper.GetString("strUpdateManager"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information);
        Application.Exit();
      }
    }
  }
}
