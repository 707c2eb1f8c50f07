using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyGUI
{
	/// <summary>
	/// Asks for a web link: its name and its address. OK gives the link as WebLink.
	/// </summary>
	public class CyAddWebLinkDialog : Form
	{
		private readonly TextBox txtName;
		private readonly TextBox txtUrl;
		private readonly Button btnOk;
		private PathListItem webLink;

		public CyAddWebLinkDialog()
		{
			Text = ResourceHelper.GetString("strAddWebLinkTitle");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			MinimizeBox = false;
			MaximizeBox = false;
			ShowInTaskbar = false;
			ClientSize = new Size(360, 120);

			Label lblName = new Label { Text = ResourceHelper.GetString("strWebLinkName"), Location = new Point(8, 12), AutoSize = true };
			txtName = new TextBox { Location = new Point(100, 8), Width = 250 };
			Label lblUrl = new Label { Text = ResourceHelper.GetString("strWebLinkAddress"), Location = new Point(8, 44), AutoSize = true };
			txtUrl = new TextBox { Location = new Point(100, 40), Width = 250 };
			btnOk = new Button { Text = ResourceHelper.GetString("strOk"), DialogResult = DialogResult.OK, Location = new Point(194, 84) };
			Button btnCancel = new Button { Text = ResourceHelper.GetString("strCancel"), DialogResult = DialogResult.Cancel, Location = new Point(275, 84) };
			Controls.AddRange(new Control[] { lblName, txtName, lblUrl, txtUrl, btnOk, btnCancel });
			AcceptButton = btnOk;
			CancelButton = btnCancel;
			txtUrl.TextChanged += new EventHandler(OnTextChanged);
			OnTextChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// Shows an existing link; the flags tell whether its name and its address may be changed.
		/// </summary>
		public void Initialize(PathListItem item, bool nameEditable, bool addressEditable)
		{
			webLink = item;
			if (item != null)
			{
				txtName.Text = item.UserName;
				txtUrl.Text = item.Path;
			}
			txtName.ReadOnly = !nameEditable;
			txtUrl.ReadOnly = !addressEditable;
		}

		/// <summary>
		/// The link entered (valid after OK).
		/// </summary>
		public PathListItem WebLink
		{
			get { return webLink; }
		}

		private void OnTextChanged(object sender, EventArgs e)
		{
			btnOk.Enabled = txtUrl.Text.Trim().Length > 0;
		}

		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			if (DialogResult == DialogResult.OK)
			{
				string url = txtUrl.Text.Trim();
				string name = txtName.Text.Trim().Length > 0 ? txtName.Text.Trim() : url;
				if (webLink == null || webLink.WebId == Guid.Empty)
					webLink = new PathListItem(url, name, Guid.NewGuid());
				else
				{
					webLink.Path = url;
					webLink.UserName = name;
				}
			}
			base.OnFormClosing(e);
		}
	}
}
