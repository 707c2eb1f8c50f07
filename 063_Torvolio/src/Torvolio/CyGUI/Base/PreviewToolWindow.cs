using System;
using System.Windows.Forms;
using Torvolio.Preview;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The 3D preview window of a dialog: a preview control in which the data of the dialog's page
	/// shows the object it describes.
	/// </summary>
	public class PreviewToolWindow : CySlideDialog
	{
		private readonly TorvolioPreview previewControl;
		private ICyDialogPreviewProvider previewProvider;

		public PreviewToolWindow(Form parentDialog) : base(parentDialog)
		{
			Text = ResourceHelper.GetString("strPreviewWindowTitle");
			previewControl = new TorvolioPreview();
			previewControl.Dock = DockStyle.Fill;
			Controls.Add(previewControl);
		}

		public TorvolioPreview PreviewControl
		{
			get { return previewControl; }
		}

		/// <summary>
		/// The data object whose preview object the window shows.
		/// </summary>
		public ICyDialogPreviewProvider PreviewProvider
		{
			get { return previewProvider; }
			set { previewProvider = value; }
		}

		public ICyDialogPreviewProvider DialogPreviewProvider
		{
			get { return previewProvider; }
		}
	}
}
