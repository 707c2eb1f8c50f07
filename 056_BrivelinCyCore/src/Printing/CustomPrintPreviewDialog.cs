using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Torvolio.CyCore.Printing
{
	/// <summary>
	/// The preview shown before a view is printed: the pages of the print document, with Print
	/// (the dialog returns OK and the printing goes on) and Cancel.
	/// </summary>
	public class CustomPrintPreviewDialog : Form
	{
		private readonly PrintPreviewControl previewControl = new PrintPreviewControl();

		public CustomPrintPreviewDialog()
		{
			this.Text = ResourceHelper.GetString("CustomPrintPreviewDialog.Title");
			this.StartPosition = FormStartPosition.CenterParent;
			this.ClientSize = new Size(800, 600);
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;

			Panel buttons = new Panel();
			buttons.Dock = DockStyle.Bottom;
			buttons.Height = 40;

			Button print = new Button();
			print.Text = ResourceHelper.GetString("CustomPrintPreviewDialog.Print");
			print.DialogResult = DialogResult.OK;
			print.Anchor = AnchorStyles.Right | AnchorStyles.Bottom;
			print.SetBounds(this.ClientSize.Width - 170, 8, 75, 25);

			Button cancel = new Button();
			cancel.Text = ResourceHelper.GetString("CustomPrintPreviewDialog.Cancel");
			cancel.DialogResult = DialogResult.Cancel;
			cancel.Anchor = AnchorStyles.Right | AnchorStyles.Bottom;
			cancel.SetBounds(this.ClientSize.Width - 88, 8, 75, 25);

			buttons.Controls.Add(print);
			buttons.Controls.Add(cancel);

			this.previewControl.Dock = DockStyle.Fill;
			this.previewControl.AutoZoom = true;

			this.Controls.Add(this.previewControl);
			this.Controls.Add(buttons);
			this.AcceptButton = print;
			this.CancelButton = cancel;
		}

		/// <summary>
		/// The document whose pages are shown.
		/// </summary>
		public System.Drawing.Printing.PrintDocument Document
		{
			get { return this.previewControl.Document; }
			set { this.previewControl.Document = value; }
		}
	}
}
