using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;


namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// First page of the about dialog: the product's logo, its caption and the program version.
	/// The caller sets the page's caption and list image from the version resources.
	/// </summary>
	public class AboutTorvolioPage : CyUserDialogPage
	{
		public AboutTorvolioPage()
		{
			SuspendLayout();
			var logo = new PictureBox();
			logo.Dock = DockStyle.Top;
			logo.Height = 120;
			logo.SizeMode = PictureBoxSizeMode.Zoom;
			logo.Image = VersionResources.AboutPageLogo;
			logo.Visible = logo.Image != null;

			var product = new Label();
			product.Dock = DockStyle.Fill;
			product.Padding = new Padding(8);
			product.Text = string.Format(ResourceHelper.GetString("strAboutProductText"),
				VersionResources.Caption, Assembly.GetExecutingAssembly().GetName().Version);

			Controls.Add(product);
			Controls.Add(logo);
			Name = "AboutTorvolioPage";
			Size = new Size(400, 300);
			ResumeLayout(false);
		}
	}
}
