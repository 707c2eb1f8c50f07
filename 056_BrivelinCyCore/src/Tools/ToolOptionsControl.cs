using System;
using System.Windows.Forms;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The base of the controls a tool shows in the tool options window to take typed input
	/// (lengths, angles, points). A permanent control stays in the window while the tool runs.
	/// </summary>
	public class ToolOptionsControl : UserControl
	{
		private readonly Tool parentTool;
		private readonly bool permanent;
		private bool modal;
		protected bool focusMe = true;

		public ToolOptionsControl()
			: this(null, false)
		{
		}

		public ToolOptionsControl(Tool parentTool)
			: this(parentTool, false)
		{
		}

		public ToolOptionsControl(Tool parentTool, bool permanent)
		{
			this.parentTool = parentTool;
			this.permanent = permanent;
		}

		/// <summary>
		/// The tool the control takes the input for.
		/// </summary>
		public Tool ParentTool
		{
			get { return this.parentTool; }
		}

		public bool Permanent
		{
			get { return this.permanent; }
		}

		/// <summary>
		/// A modal control is shown in a modal options window: the tool waits until it is closed.
		/// </summary>
		public bool Modal
		{
			get { return this.modal; }
			set { this.modal = value; }
		}

		/// <summary>
		/// Puts the focus on the first input field.
		/// </summary>
		public virtual void SetFocus()
		{
			if (this.focusMe)
				this.Focus();
		}

		/// <summary>
		/// False keeps the focus in the view when the control is shown, so typing goes on to the tool.
		/// </summary>
		public bool FocusMe
		{
			get { return this.focusMe; }
			set { this.focusMe = value; }
		}

		/// <summary>
		/// Called when the tool options window is about to close.
		/// </summary>
		public virtual void ParentClosing(FormClosingEventArgs e)
		{
		}
	}
}
