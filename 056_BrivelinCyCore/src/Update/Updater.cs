using System;
using System.Windows.Forms;
using Torvolio.PrilaZo.Update;

namespace Torvolio.CyCore.Update
{
	/// <summary>
	/// Shows at start what the update manager found: the new updates, add-ons and plug-ins, the
	/// downloads ready to install (an installation ends the program: <see cref="UpdateManager.ShutDownApp"/>),
	/// and the next news.
	/// </summary>
	public static class Updater
	{
		public static void ShowUpdatesOnStartup()
		{
			if (UpdateManager.NewUpdatesAvailable)
			{
				ShowInfo(CommonInfoDialog.DialogScenario.NewUpdatesAvailable);
			}
			if (UpdateManager.NewAddOnsAvailable)
			{
				ShowInfo(CommonInfoDialog.DialogScenario.NewAddOnsAvailable);
			}
			if (UpdateManager.NewPlugInsAvailable)
			{
				ShowInfo(CommonInfoDialog.DialogScenario.NewPlugInsAvailable);
			}
			if (UpdateManager.NewDownloadsInstallable)
			{
				string installNowId = ShowInfo(CommonInfoDialog.DialogScenario.NewDownloadsInstallable);
				if (!string.IsNullOrEmpty(installNowId))
				{
					UpdateManager.InstallComponent(installNowId);
				}
			}
		}

		/// <summary>
		/// Shows the next news not turned off and notes when it was shown.
		/// </summary>
		public static void ShowNews(bool onStartup)
		{
			NewsInfo news = UpdateManager.GetNextNews();
			if (news == null)
			{
				return;
			}
			news.LastShown = DateTime.Now;
			MessageBox.Show(news.Description, news.Name, MessageBoxButtons.OK, MessageBoxIcon.Information);
			UpdateManager.WriteNewsStatus();
		}

		/// <summary>
		/// Shows the dialog of the scenario; gives the download to install now (OK on the installable downloads).
		/// </summary>
		private static string ShowInfo(CommonInfoDialog.DialogScenario scenario)
		{
			using (CommonInfoDialog dialog = new CommonInfoDialog(scenario))
			{
				return dialog.ShowDialog(Application.MDIWindow) == DialogResult.OK ? dialog.InstallNowId : null;
			}
		}
	}
}
