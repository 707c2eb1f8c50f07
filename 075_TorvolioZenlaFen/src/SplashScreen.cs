using System.Drawing;
using System.Windows.Forms;

using Torvolio.PrilaZo;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// The splash window shown while the program starts: Main shows it before the plug-ins are
	/// collected, the main window takes it as owned form when it is shown and closes it.
	/// It lives on the UI thread; its messages are processed by Application.DoEvents in Main.
	/// </summary>
	public sealed class SplashScreen
	{
		private static Form splashForm;

		private SplashScreen()
		{
		}

		/// <summary>
		/// The splash window while it is open, else null.
		/// </summary>
		public static Form SplashForm
		{
			get { return splashForm; }
		}

		/// <summary>
		/// Shows the splash window (once): the program's caption and logo in the middle of the screen.
		/// </summary>
		public static void ShowSplashScreen()
		{
			if ( splashForm != null )
				return;

			Form form = new Form();
			form.FormBorderStyle = FormBorderStyle.None;
			form.StartPosition = FormStartPosition.CenterScreen;
			form.ShowInTaskbar = false;
			form.BackColor = Color.White;
			form.Size = new Size( 400, 240 );
			form.Text = VersionResources.Caption;

			Label caption = new Label();
			caption.Text = VersionResources.Caption;
			caption.Dock = DockStyle.Bottom;
			caption.Height = 40;
			caption.TextAlign = ContentAlignment.MiddleCenter;
			form.Controls.Add( caption );

			if ( VersionResources.AboutPageLogo != null )
			{
				PictureBox logo = new PictureBox();
				logo.Image = VersionResources.AboutPageLogo;
				logo.SizeMode = PictureBoxSizeMode.CenterImage;
				logo.Dock = DockStyle.Fill;
				form.Controls.Add( logo );
			}

			splashForm = form;
			form.Show();
			form.Update();
		}

		/// <summary>
		/// Closes the splash window if it is open.
		/// </summary>
		public static void CloseForm()
		{
			Form form = splashForm;
			splashForm = null;
			if ( form != null )
			{
				form.Close();
				form.Dispose();
			}
		}
	}
}
