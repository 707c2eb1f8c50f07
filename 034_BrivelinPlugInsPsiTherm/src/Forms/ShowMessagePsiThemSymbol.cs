using System;
using System.Drawing;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
	/// <summary>
	/// Warns that a copied symbol holds thermal bridge elements, so the same thermal bridge may be
	/// counted twice. Ticking "do not show again" sets dontShow for the rest of the session.
	/// </summary>
	public class ShowMessagePsiThemSymbol : Form
	{
		/// <summary>
		/// True once the user asked not to see this warning again.
		/// </summary>
		public static bool dontShow = false;

		private readonly CheckBox chkDontShow = new CheckBox();

		public ShowMessagePsiThemSymbol()
		{
			Text = ResourceHelper.GetString("strTitleCountHeatBridges");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(400, 150);

			PictureBox picture = new PictureBox();
			picture.Image = SystemIcons.Warning.ToBitmap();
			picture.SetBounds(12, 12, 32, 32);

			Label lblMessage = new Label();
			lblMessage.Text = ResourceHelper.GetString("strWarningPsiThermSymbolCopied");
			lblMessage.SetBounds(56, 12, 332, 70);

			chkDontShow.Text = ResourceHelper.GetString("strDontShowAgain");
			chkDontShow.SetBounds(56, 88, 332, 20);

			Button btnOk = new Button();
			btnOk.Text = ResourceHelper.GetString("strOK");
			btnOk.DialogResult = DialogResult.OK;
			btnOk.SetBounds(313, 115, 75, 25);
			AcceptButton = btnOk;
			CancelButton = btnOk;

			Controls.AddRange(new Control[] { picture, lblMessage, chkDontShow, btnOk });
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			dontShow = chkDontShow.Checked;
			base.OnFormClosed(e);
		}
	}
}
