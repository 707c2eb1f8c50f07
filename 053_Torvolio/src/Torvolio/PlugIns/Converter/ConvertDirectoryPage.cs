/*
 * Lets the user set how a directory is converted, and moves these settings between the page's
 * controls and the ConverterDialogData held in Data. The constructor adds the controls with their
 * resource texts. It sends every click on a check box or option button, and every edit of the
 * target path, to OnControlChanged, which reports a non-visual parameter change. UpdateDialogData
 * transfers the settings in either direction under a re-entry flag, and then refreshes which of
 * the target controls are enabled.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using TorvolioObjectScaling;

namespace Torvolio.PlugIns.Converter
{
	/// <summary>
	/// Page of the directory conversion settings (<see cref="ConverterDialogData"/>): the source
	/// directory, where the converted objects go (beside their sources or into a target directory,
	/// there with or without the folder structure), whether sub directories are converted too, and
	/// what happens to an object file that exists already.
	/// </summary>
	internal class ConvertDirectoryPage : CyUserDialogPage
	{
		private readonly Label lblSource = new Label { Left = 8, Top = 10, Width = 380 };
		private readonly CheckBox chkSameDirectory = new CheckBox { Left = 8, Top = 36, Width = 380 };
		private readonly TextBox edtTarget = new TextBox { Left = 8, Top = 62, Width = 300 };
		private readonly Button btnBrowse = new Button { Left = 314, Top = 60, Width = 74, Text = "..." };
		private readonly CheckBox chkWithSubDirs = new CheckBox { Left = 8, Top = 92, Width = 380 };
		private readonly CheckBox chkWithStructure = new CheckBox { Left = 8, Top = 118, Width = 380 };
		private readonly GroupBox grpExistingFiles = new GroupBox { Left = 8, Top = 148, Width = 380, Height = 96 };
		private readonly RadioButton optKeep = new RadioButton { Left = 12, Top = 20, Width = 350 };
		private readonly RadioButton optReplace = new RadioButton { Left = 12, Top = 44, Width = 350 };
		private readonly RadioButton optAsk = new RadioButton { Left = 12, Top = 68, Width = 350 };
		/// <summary>
		/// This flag is set while UpdateDialogData transfers, so a nested call during the transfer
		/// does nothing.
		/// </summary>
		private bool updatingDialogData;

		public ConvertDirectoryPage()
		{
			Text = ResourceHelper.GetString("strConvertDirectory");
			chkSameDirectory.Text = ResourceHelper.GetString("strSameDirectory");
			chkWithSubDirs.Text = ResourceHelper.GetString("strWithSubDirs");
			chkWithStructure.Text = ResourceHelper.GetString("strWithStructure");
			grpExistingFiles.Text = ResourceHelper.GetString("strExistingFiles");
			optKeep.Text = ResourceHelper.GetString("strKeepFile");
			optReplace.Text = ResourceHelper.GetString("strReplaceFile");
			optAsk.Text = ResourceHelper.GetString("strAskFile");
			grpExistingFiles.Controls.AddRange(new Control[] { optKeep, optReplace, optAsk });
			Controls.AddRange(new Control[] { lblSource, chkSameDirectory, edtTarget, btnBrowse, chkWithSubDirs, chkWithStructure, grpExistingFiles });
			Size = new System.Drawing.Size(400, 256);

			// Check boxes and option buttons report through Click, which writes made by code do
			// not raise, whereas the path box reports through TextChanged, which code writes do
			// raise.
			foreach (Control control in new Control[] { chkSameDirectory, chkWithSubDirs, chkWithStructure, optKeep, optReplace, optAsk })
				control.Click += OnControlChanged;
			edtTarget.TextChanged += OnControlChanged;
			btnBrowse.Click += OnBrowseClick;
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
				return UpdateDialogDataResult.NoOperation;
			ConverterDialogData data = Data as ConverterDialogData;
			if (data == null)
				return UpdateDialogDataResult.DataTypeInvalid;
			updatingDialogData = true;
			UpdateDialogDataResult result;
			if (!updateDialogData)
			{
				// The source directory is only shown; the write direction leaves it untouched.
				lblSource.Text = data.CurrentDirectory;
				chkSameDirectory.Checked = data.SameDirectory;
				edtTarget.Text = data.TargetDirectory;
				chkWithSubDirs.Checked = data.WithSubDirs;
				chkWithStructure.Checked = data.WithStructure;
				// Each option button is checked only when its value matches, so a FileHandle
				// outside these three leaves all of them clear.
				optKeep.Checked = data.FileHandle == FileHandling.UseExisting;
				optReplace.Checked = data.FileHandle == FileHandling.Replace;
				optAsk.Checked = data.FileHandle == FileHandling.Ask;
				result = UpdateDialogDataResult.DialogUpdated;
			}
			else
			{
				data.SameDirectory = chkSameDirectory.Checked;
				data.TargetDirectory = edtTarget.Text;
				data.WithSubDirs = chkWithSubDirs.Checked;
				data.WithStructure = chkWithStructure.Checked;
				// Replace takes precedence over Ask, and when no option is checked the result is
				// UseExisting.
				data.FileHandle = optReplace.Checked ? FileHandling.Replace : optAsk.Checked ? FileHandling.Ask : FileHandling.UseExisting;
				result = UpdateDialogDataResult.DataValidated;
			}
			// A target directory and its structure only count when the objects don't go beside their sources.
			edtTarget.Enabled = btnBrowse.Enabled = chkWithStructure.Enabled = !chkSameDirectory.Checked;
			updatingDialogData = false;
			return result;
		}

		private void OnBrowseClick(object sender, EventArgs e)
		{
			// The dialog opens at the current path; choosing a folder with OK replaces the text,
			// which raises TextChanged and so reports the change, while Cancel leaves the text as
			// it was.
			using (FolderBrowserDialog dlg = new FolderBrowserDialog { SelectedPath = edtTarget.Text })
			{
				if (dlg.ShowDialog(this) == DialogResult.OK)
					edtTarget.Text = dlg.SelectedPath;
			}
		}

		private void OnControlChanged(object sender, EventArgs e)
		{
			// The original arguments are wrapped so the dialog also receives the reason for the
			// change.
			OnDialogPageChanged(sender, new CyDialogChangeEventArgs(DialogChangeReason.NonVisualParamChanged, e));
		}
	}
}
