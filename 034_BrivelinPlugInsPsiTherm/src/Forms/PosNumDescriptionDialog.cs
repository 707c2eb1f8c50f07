using System.Drawing;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
	/// <summary>
	/// Asks for the position number and the description of a detail (the document's file name is
	/// made of them); with OK the entered values are read through the properties.
	/// </summary>
	public class PosNumDescriptionDialog : Form
	{
		private readonly TextBox txtPositionNumber = new TextBox();
		private readonly TextBox txtDescription = new TextBox();

		public PosNumDescriptionDialog(string positionNumber, string description)
		{
			Text = ResourceHelper.GetString("strPosNumDescriptionTitle");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(360, 120);

			Label lblPositionNumber = new Label();
			lblPositionNumber.Text = ResourceHelper.GetString("strPositionNumber");
			lblPositionNumber.SetBounds(12, 15, 105, 20);
			txtPositionNumber.SetBounds(120, 12, 228, 20);
			txtPositionNumber.Text = positionNumber;

			Label lblDescription = new Label();
			lblDescription.Text = ResourceHelper.GetString("strDescription");
			lblDescription.SetBounds(12, 45, 105, 20);
			txtDescription.SetBounds(120, 42, 228, 20);
			txtDescription.Text = description;

			Button btnOk = new Button();
			btnOk.Text = ResourceHelper.GetString("strOK");
			btnOk.DialogResult = DialogResult.OK;
			btnOk.SetBounds(192, 84, 75, 25);
			Button btnCancel = new Button();
			btnCancel.Text = ResourceHelper.GetString("strCancel");
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.SetBounds(273, 84, 75, 25);
			AcceptButton = btnOk;
			CancelButton = btnCancel;

			Controls.AddRange(new Control[] { lblPositionNumber, txtPositionNumber, lblDescription, txtDescription, btnOk, btnCancel });
		}

		/// <summary>
		/// The position number as entered.
		/// </summary>
		public string PositionNumber
		{
			get { return txtPositionNumber.Text; }
		}

		/// <summary>
		/// The description as entered.
		/// </summary>
		public string Description
		{
			get { return txtDescription.Text; }
		}
	}
}
