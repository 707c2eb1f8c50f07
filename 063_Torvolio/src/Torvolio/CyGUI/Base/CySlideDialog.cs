using System;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// A tool window that slides out from a side of its parent dialog (the dialog's options and 3D
	/// preview windows). Slide() shows it beside the parent or, when shown, hides it again.
	/// </summary>
	public class CySlideDialog : Form
	{
		public enum SlideDirectionType
		{
			Left,
			Right,
			Top,
			Bottom
		}

		private readonly Form parentDialog;
		private SlideDirectionType slideDirection = SlideDirectionType.Right;
		private bool isExpanded;

		public CySlideDialog()
		{
			FormBorderStyle = FormBorderStyle.SizableToolWindow;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.Manual;
			MinimizeBox = false;
			MaximizeBox = false;
			Size = new Size(280, 360);
		}

		public CySlideDialog(Form parentDialog) : this()
		{
			this.parentDialog = parentDialog;
			if (parentDialog != null)
			{
				Owner = parentDialog;
				parentDialog.Move += new EventHandler(OnParentMoved);
				parentDialog.Resize += new EventHandler(OnParentMoved);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && parentDialog != null)
			{
				parentDialog.Move -= new EventHandler(OnParentMoved);
				parentDialog.Resize -= new EventHandler(OnParentMoved);
			}
			base.Dispose(disposing);
		}

		public Form ParentDialog
		{
			get { return parentDialog; }
		}

		public SlideDirectionType SlideDirection
		{
			get { return slideDirection; }
			set { slideDirection = value; if (isExpanded) PlaceBesideParent(); }
		}

		/// <summary>
		/// True while the window is shown beside its parent.
		/// </summary>
		public bool IsExpanded
		{
			get { return isExpanded; }
		}

		/// <summary>
		/// Shows the window beside the parent, or hides it when it is shown.
		/// </summary>
		public void Slide()
		{
			if (isExpanded)
			{
				isExpanded = false;
				Hide();
			}
			else
			{
				isExpanded = true;
				PlaceBesideParent();
				Show();
			}
		}

		private void OnParentMoved(object sender, EventArgs e)
		{
			if (isExpanded)
				PlaceBesideParent();
		}

		private void PlaceBesideParent()
		{
			if (parentDialog == null)
				return;
			Rectangle r = parentDialog.Bounds;
			switch (slideDirection)
			{
				case SlideDirectionType.Left:
					Bounds = new Rectangle(r.Left - Width, r.Top, Width, r.Height);
					break;
				case SlideDirectionType.Right:
					Bounds = new Rectangle(r.Right, r.Top, Width, r.Height);
					break;
				case SlideDirectionType.Top:
					Bounds = new Rectangle(r.Left, r.Top - Height, r.Width, Height);
					break;
				case SlideDirectionType.Bottom:
					Bounds = new Rectangle(r.Left, r.Bottom, r.Width, Height);
					break;
			}
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			isExpanded = false;
			base.OnFormClosed(e);
		}
	}
}
