/*
 * A dialog for editing a SaveVideoData object, with a frame rate box, a path box and a browse
 * button. UpdateDialogData moves the values one way per call: with true it reads the controls into
 * the data, and with false it fills the controls from the data. The updatingDialogData flag makes
 * any call nested inside that work return NoOperation.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The dialog of <see cref="SaveVideoData"/>: the frame rate of the video and the file it is
	/// saved to.
	/// </summary>
	public class SaveVideoDialog : CyDialog
	{
		private readonly NumericUpDown numFrameRate = new NumericUpDown();
		private readonly TextBox txtPath = new TextBox();
		private readonly Button btnBrowse = new Button();

		public SaveVideoDialog()
			: base(DialogCreateFlags.None)
		{
			Label lblFrameRate = new Label();
			lblFrameRate.Text = ResourceHelper.GetString("SaveVideoDialog.FrameRate");
			lblFrameRate.SetBounds(12, 15, 120, 20);
			this.numFrameRate.SetBounds(140, 12, 80, 20);
			// Together these allow frame rates from 1 to 120 with one decimal place, such as 29.9.
			this.numFrameRate.Minimum = 1;
			this.numFrameRate.Maximum = 120;
			this.numFrameRate.DecimalPlaces = 1;

			Label lblPath = new Label();
			lblPath.Text = ResourceHelper.GetString("SaveVideoDialog.Path");
			lblPath.SetBounds(12, 45, 120, 20);
			this.txtPath.SetBounds(140, 42, 220, 20);
			this.btnBrowse.Text = "...";
			this.btnBrowse.SetBounds(365, 41, 30, 22);
			this.btnBrowse.Click += new EventHandler(this.OnBrowse);

			this.Controls.AddRange(new Control[] { lblFrameRate, this.numFrameRate, lblPath, this.txtPath, this.btnBrowse });
			// Both controls report every change through OnDialogChanged, including the text that
			// OnBrowse sets.
			this.numFrameRate.ValueChanged += new EventHandler(this.OnDialogChanged);
			this.txtPath.TextChanged += new EventHandler(this.OnDialogChanged);
		}

		private void OnBrowse(object sender, EventArgs e)
		{
			using (SaveFileDialog dialog = new SaveFileDialog())
			{
				dialog.Filter = ResourceHelper.GetString("SaveVideoDialog.Filter");
				// The file dialog opens on the current path, and cancelling it leaves the text as
				// it was.
				dialog.FileName = this.txtPath.Text;
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					this.txtPath.Text = dialog.FileName;
				}
			}
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (this.updatingDialogData)
			{
				return UpdateDialogDataResult.NoOperation;
			}
			SaveVideoData data = this.Data as SaveVideoData;
			if (data == null)
			{
				return UpdateDialogDataResult.DataTypeInvalid;
			}
			this.updatingDialogData = true;
			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				data.FrameRate = (double)this.numFrameRate.Value;
				data.SavePath = this.txtPath.Text;
				result = UpdateDialogDataResult.DataValidated;
			}
			else
			{
				decimal frameRate = (decimal)data.FrameRate;
				// The clamp is needed because setting Value outside Minimum and Maximum throws.
				// For example, a stored 240 shows as 120 and 0.5 shows as 1.
				this.numFrameRate.Value = Math.Max(this.numFrameRate.Minimum, Math.Min(this.numFrameRate.Maximum, frameRate));
				this.txtPath.Text = data.SavePath ?? string.Empty;
				result = UpdateDialogDataResult.DialogUpdated;
			}
			this.updatingDialogData = false;
			return result;
		}
	}
}
