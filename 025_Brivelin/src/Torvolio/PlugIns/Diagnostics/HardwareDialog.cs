/*
 * Builds a plain-text hardware report from Environment and Screen values and shows it read-only in
 * a window. The mail button passes that text to the MAPI helper, with the support address as
 * recipient. The report is built once, in the constructor; mailing sends whatever the text box
 * holds. CreateReport is static and needs no dialog, so it can also be called on its own.
 */
using System;
using System.Text;
using System.Windows.Forms;

using Torvolio.PrilaZo.Win32;
using Brivelin.PlugIns.Diagnostics.Resources;

namespace Torvolio.PlugIns.Diagnostics
{
	/// <summary>
	/// Hardware diagnostics: lists the computer's operating system, processors, memory of the
	/// process and screens, and sends the list to the support by mail.
	/// </summary>
	public class HardwareDialog : Form
	{
		private readonly TextBox txtReport = new TextBox();
		private readonly Button btnMail = new Button();
		private readonly Button btnClose = new Button();

		public HardwareDialog()
		{
			Text = Strings.strHWDiagnostics;
			Width = 600;
			Height = 450;
			StartPosition = FormStartPosition.CenterParent;

			txtReport.Dock = DockStyle.Fill;
			txtReport.Multiline = true;
			txtReport.ReadOnly = true;
			txtReport.ScrollBars = ScrollBars.Both;
			txtReport.Name = "txtReport";
			// The report is taken once, when the dialog is built, and is not refreshed while the
			// dialog is open.
			txtReport.Text = CreateReport();

			FlowLayoutPanel buttons = new FlowLayoutPanel();
			buttons.Dock = DockStyle.Bottom;
			buttons.FlowDirection = FlowDirection.RightToLeft;
			buttons.Height = 34;
			btnClose.Text = "OK";
			// A button with a DialogResult closes a modal form when pressed, so it needs no click
			// handler.
			btnClose.DialogResult = DialogResult.OK;
			btnMail.Text = "Mail";
			btnMail.Click += OnMail;
			buttons.Controls.AddRange(new Control[] { btnClose, btnMail });

			// The fill control is added before the bottom-docked panel, so the panel gets its
			// strip first and the text box fills the rest.
			Controls.Add(txtReport);
			Controls.Add(buttons);
			AcceptButton = btnClose;
		}

		/// <summary>One line a value: system, processors, memory and every screen with its size.</summary>
		public static string CreateReport()
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendLine("Operating system: " + Environment.OSVersion);
			sb.AppendLine("64 bit operating system: " + Environment.Is64BitOperatingSystem);
			sb.AppendLine("64 bit process: " + Environment.Is64BitProcess);
			sb.AppendLine("Processors: " + Environment.ProcessorCount);
			sb.AppendLine("Runtime: " + Environment.Version);
			// WorkingSet is in bytes, and the integer division gives whole megabytes: 157286400
			// bytes gives 150 MB.
			sb.AppendLine("Working set: " + (Environment.WorkingSet / (1024 * 1024)) + " MB");
			foreach (Screen screen in Screen.AllScreens)
			{
				// Only the primary screen gets ", primary" appended; other screens end after the
				// bit depth.
				sb.AppendLine(string.Format("Screen {0}: {1} x {2}, {3} bit{4}", screen.DeviceName,
					screen.Bounds.Width, screen.Bounds.Height, screen.BitsPerPixel, screen.Primary ? ", primary" : ""));
			}
			return sb.ToString();
		}

		private void OnMail(object sender, EventArgs e)
		{
			MAPI mail = new MAPI();
			mail.AddRecipientTo(Strings.strSupportMailAddress);
			// The mail body is the text shown in the box, not a freshly built report.
			mail.SendMailPopup(Strings.strHWDiagMailSubject, txtReport.Text);
		}
	}
}
