/*
 * A fixed-size modal prompt with one text box and OK and Cancel buttons. Description reads and
 * writes the text box directly, with no copy kept, so a value can be set before the form is shown
 * and read back after it closes with OK.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI
{
	/// <summary>
	/// Asks for the name a catalog folder entry is shown with.
	/// </summary>
	public class EdiCatalogItemNameDialog : Form
	{
		private readonly TextBox txtDescription;

		public EdiCatalogItemNameDialog()
		{
			Text = ResourceHelper.GetString("strEditCatalogItemNameTitle");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			MinimizeBox = false;
			MaximizeBox = false;
			ShowInTaskbar = false;
			ClientSize = new Size(320, 80);
			txtDescription = new TextBox { Location = new Point(8, 10), Width = 304 };
			// Both buttons carry a DialogResult, so a click closes the modal form with that result
			// and needs no click handler.
			Button btnOk = new Button { Text = ResourceHelper.GetString("strOk"), DialogResult = DialogResult.OK, Location = new Point(156, 44) };
			Button btnCancel = new Button { Text = ResourceHelper.GetString("strCancel"), DialogResult = DialogResult.Cancel, Location = new Point(237, 44) };
			Controls.AddRange(new Control[] { txtDescription, btnOk, btnCancel });
			// Enter then acts as OK and Escape as Cancel.
			AcceptButton = btnOk;
			CancelButton = btnCancel;
		}

		/// <summary>
		/// The name shown for the entry.
		/// </summary>
		public string Description
		{
			// The text is returned as typed, with no trimming or check, so an empty box gives an
			// empty string.
			get { return txtDescription.Text; }
			set { txtDescription.Text = value; }
		}
	}
}
