using System;
using System.Windows.Forms;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The small tool window that shows the options control of the running tool. Before it closes
	/// it tells the options control, which may still hand the tool its input.
	/// </summary>
	public class ToolOptionsWindow : Form
	{
		private bool beingClosed;
		private bool userClosed;

		public ToolOptionsWindow()
		{
			this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.Manual;
			this.MinimizeBox = false;
			this.MaximizeBox = false;
		}

		/// <summary>
		/// True from the moment the window starts closing.
		/// </summary>
		public bool BeingClosed
		{
			get { return this.beingClosed; }
		}

		/// <summary>
		/// True when the user closed the window (not the tool).
		/// </summary>
		public bool UserClosed
		{
			get { return this.userClosed; }
			set { this.userClosed = value; }
		}

		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			this.beingClosed = true;
			// Mono reports a modal window that ends by a button's dialog result as closed by the
			// user; Windows does not, and the options controls go by Windows.
			FormClosingEventArgs closing = this.Modal && this.DialogResult != DialogResult.None && e.CloseReason == CloseReason.UserClosing
				? new FormClosingEventArgs(CloseReason.None, e.Cancel) : e;
			foreach (Control control in this.Controls)
			{
				ToolOptionsControl optionsControl = control as ToolOptionsControl;
				if (optionsControl != null)
				{
					optionsControl.ParentClosing(closing);
				}
			}
			e.Cancel = closing.Cancel;

			base.OnFormClosing(e);
			if (e.Cancel)
			{
				this.beingClosed = false;
			}
		}

		protected override void OnShown(EventArgs e)
		{
			base.OnShown(e);
			foreach (Control control in this.Controls)
			{
				ToolOptionsControl optionsControl = control as ToolOptionsControl;
				if (optionsControl != null)
				{
					optionsControl.SetFocus();
				}
			}
		}
	}
}
