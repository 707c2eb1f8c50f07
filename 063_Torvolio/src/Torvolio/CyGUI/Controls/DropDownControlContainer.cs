using System;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// The drop-down window of a DropDownSplitButton: a tool strip drop-down that hosts one control
	/// (an editor, a list, a tree) in its full size.
	/// </summary>
	public class DropDownControlContainer : ToolStripDropDown
	{
		private readonly Control control;
		private readonly ToolStripControlHost host;

		public DropDownControlContainer(Control control)
		{
			if (control == null)
				throw new ArgumentNullException("control");
			this.control = control;
			AutoSize = false;
			Padding = Padding.Empty;
			Margin = Padding.Empty;
			// Mono gives a drop-down the menu font (11 pt), too tall for the hosted editors' 17-pixel labels, which it
			// then draws empty: the control is shown in its own font, the font of the dialogs it is laid out for.
			Font = control.Font;
			host = new ToolStripControlHost(control);
			// Mono's host disposes its control from its finalizer too, on the finalizer thread, where the control's
			// images may be finalized already: the host is disposed with the drop-down's items, as on Windows.
			GC.SuppressFinalize(host);
			host.AutoSize = false;
			host.Padding = Padding.Empty;
			host.Margin = Padding.Empty;
			host.Size = control.Size;
			Size = control.Size;
			Items.Add(host);
			control.SizeChanged += new EventHandler(OnControlSizeChanged);
		}

		/// <summary>
		/// The hosted control.
		/// </summary>
		public Control Control
		{
			get { return control; }
		}

		private void OnControlSizeChanged(object sender, EventArgs e)
		{
			host.Size = control.Size;
			Size = control.Size;
		}

		protected override void OnOpened(EventArgs e)
		{
			control.Focus();
			base.OnOpened(e);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				control.SizeChanged -= new EventHandler(OnControlSizeChanged);
			base.Dispose(disposing);
		}
	}
}
