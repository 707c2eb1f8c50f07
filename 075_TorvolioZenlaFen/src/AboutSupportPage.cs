using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// Page of the about dialog that tells where help is found: the help menu, the plug-in manuals
	/// and, when the version names one, the training videos.
	/// </summary>
	public class AboutSupportPage : CyUserDialogPage
	{
		/// <param name="ownCaption">true: the page takes its caption from the resources (the
		/// about dialog sets only its image)</param>
		public AboutSupportPage(bool ownCaption)
		{
			SuspendLayout();
			if (ownCaption)
				Text = ResourceHelper.GetString("strAboutSupportPage");

			var support = new Label();
			support.Dock = DockStyle.Top;
			support.AutoSize = false;
			support.Height = 60;
			support.Padding = new Padding(8);
			support.Text = ResourceHelper.GetString("strAboutSupportText");
			Controls.Add(support);

			if (VersionResources.TrainingVideosUrl != null)
			{
				var videos = new LinkLabel();
				videos.Dock = DockStyle.Top;
				videos.Padding = new Padding(8, 0, 8, 0);
				videos.Text = VersionResources.TrainingVideosUrl;
				videos.LinkClicked += (sender, e) => System.Diagnostics.Process.Start(VersionResources.TrainingVideosUrl);
				Controls.Add(videos);
				videos.BringToFront();
			}

			Name = "AboutSupportPage";
			Size = new Size(400, 300);
			ResumeLayout(false);
		}
	}
}
