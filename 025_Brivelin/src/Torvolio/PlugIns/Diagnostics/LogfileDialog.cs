/*
 * Lists the .log files in the folder of the log file named by LogFileWriter, newest first, and
 * shows the selected file's text read-only. The user can delete the selected file after a Yes/No
 * question, or pass its text to the MAPI helper for the support address. FillFiles fills the list
 * when the dialog opens and again after each delete attempt. Selecting the first entry raises the
 * selection handler, which loads that file's text. Delete and Mail are enabled only while the list
 * holds at least one file.
 */
using System;
using System.IO;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Brivelin.PlugIns.Diagnostics.Resources;

namespace Torvolio.PlugIns.Diagnostics
{
	/// <summary>
	/// Shows the program's log files (the folder of the log file that Logging writes): the chosen
	/// file's text, deleting it after the user confirms, and sending it to the support by mail.
	/// </summary>
	public class LogfileDialog : Form
	{
		private readonly ListBox lstFiles = new ListBox();
		private readonly TextBox txtContent = new TextBox();
		private readonly Button btnDelete = new Button();
		private readonly Button btnMail = new Button();
		private readonly Button btnClose = new Button();

		public LogfileDialog()
		{
			Text = Strings.strLogfile;
			Width = 800;
			Height = 600;
			StartPosition = FormStartPosition.CenterParent;

			lstFiles.Dock = DockStyle.Left;
			lstFiles.Width = 200;
			lstFiles.Name = "lstFiles";
			// The handler is wired before FillFiles runs, so the selection FillFiles sets already
			// loads the first file.
			lstFiles.SelectedIndexChanged += OnFileSelected;

			txtContent.Dock = DockStyle.Fill;
			txtContent.Multiline = true;
			txtContent.ReadOnly = true;
			txtContent.ScrollBars = ScrollBars.Both;
			txtContent.WordWrap = false;
			txtContent.Name = "txtContent";

			FlowLayoutPanel buttons = new FlowLayoutPanel();
			buttons.Dock = DockStyle.Bottom;
			buttons.FlowDirection = FlowDirection.RightToLeft;
			buttons.Height = 34;
			btnClose.Text = "OK";
			btnClose.DialogResult = DialogResult.OK;
			btnDelete.Text = "Delete";
			btnDelete.Name = "btnDelete";
			btnDelete.Click += OnDelete;
			btnMail.Text = "Mail";
			btnMail.Name = "btnMail";
			btnMail.Click += OnMail;
			buttons.Controls.AddRange(new Control[] { btnClose, btnDelete, btnMail });

			Controls.Add(txtContent);
			// The text box is added before the left and bottom docked controls, so those take
			// their edges and the text box fills what is left.
			Controls.Add(lstFiles);
			Controls.Add(buttons);
			AcceptButton = btnClose;

			FillFiles();
		}

		/// <summary>The log files of the log folder, newest first.</summary>
		private void FillFiles()
		{
			lstFiles.Items.Clear();
			// Every .log file in that folder is listed, not only the current log.
			string folder = Path.GetDirectoryName(LogFileWriter.GetLogFileName());
			if (Directory.Exists(folder))
			{
				FileInfo[] files = new DirectoryInfo(folder).GetFiles("*.log");
				// Comparing b to a sorts by last write time in descending order, so the newest
				// file comes first.
				Array.Sort(files, (a, b) => b.LastWriteTime.CompareTo(a.LastWriteTime));
				foreach (FileInfo file in files)
					lstFiles.Items.Add(file.FullName);
			}

			bool any = lstFiles.Items.Count > 0;
			btnDelete.Enabled = any;
			btnMail.Enabled = any;
			// Setting SelectedIndex raises SelectedIndexChanged, which reads that file into the
			// text box.
			if (any)
				lstFiles.SelectedIndex = 0;
			else
				txtContent.Text = Strings.msgNoLogfileAvailable;
		}

		private string SelectedFile
		{
			// Items hold full paths as strings; the value is null when nothing is selected.
			get { return lstFiles.SelectedItem as string; }
		}

		private void OnFileSelected(object sender, EventArgs e)
		{
			if (SelectedFile == null)
				return;
			// The log may still be open for appending, so it is read shared.
			using (FileStream stream = new FileStream(SelectedFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			using (StreamReader reader = new StreamReader(stream))
			{
				txtContent.Text = reader.ReadToEnd();
			}
		}

		private void OnDelete(object sender, EventArgs e)
		{
			if (SelectedFile == null)
				return;
			if (MessageBox.Show(this, Strings.msgConfirmDelete, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				return;
			try
			{
				// A failed delete is logged and reported, and the list is rebuilt in either case
				// so it matches the folder.
				File.Delete(SelectedFile);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.Message, LoggingType.ExceptionCaught);
				MessageBox.Show(this, Strings.msgDeleteFailed, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			FillFiles();
		}

		private void OnMail(object sender, EventArgs e)
		{
			MAPI mail = new MAPI();
			mail.AddRecipientTo(Strings.strSupportMailAddress);
			// The mail body is the text read when the file was selected, not a fresh read of the
			// file.
			mail.SendMailPopup(Strings.strLogfileMailSubject, txtContent.Text);
		}
	}
}
