using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The page of the parent node under which a page dialog groups the pages of one fellow object:
	/// it shows the object's title; the pages below it hold the object's data.
	/// </summary>
	public class DefaultDialogObjectPage : CyUserDialogPage
	{
		private readonly Label lblTitle;

		public DefaultDialogObjectPage()
		{
			lblTitle = new Label();
			lblTitle.Dock = DockStyle.Top;
			lblTitle.Height = 24;
			lblTitle.Font = new Font(Font, FontStyle.Bold);
			Controls.Add(lblTitle);
			Size = new Size(300, 200);
		}

		protected override void OnTextChanged(System.EventArgs e)
		{
			base.OnTextChanged(e);
			lblTitle.Text = Text;
		}
	}
}
