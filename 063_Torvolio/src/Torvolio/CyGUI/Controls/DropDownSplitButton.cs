using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// A button with a drop-down: its right section (the split section, with an arrow) opens the
	/// ControlContainer below the button; with SplitButton off derived buttons decide themselves
	/// when to open it. Derived buttons create their container in ShowDropDown and then call the
	/// base, which shows it.
	/// </summary>
	public class DropDownSplitButton : Button
	{
		protected DropDownControlContainer controlContainer;
		protected bool isDropDownVisible;
		private bool splitButton = true;
		private bool showArrow = true;
		private int splitSectionWidth = 16;

		/// <summary>
		/// How the caption is drawn: with EndEllipsis a caption too long for the button ends with "...".
		/// </summary>
		protected TextFormatFlags textFormatFlags
		{
			get { return AutoEllipsis ? TextFormatFlags.EndEllipsis : TextFormatFlags.Default; }
			set { AutoEllipsis = (value & TextFormatFlags.EndEllipsis) != 0; }
		}

		public DropDownSplitButton()
		{
			FlatStyle = FlatStyle.Standard;
		}

		/// <summary>
		/// The drop-down window; setting a new one disposes the old one.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public DropDownControlContainer ControlContainer
		{
			get { return controlContainer; }
			set
			{
				if (controlContainer == value)
					return;
				if (controlContainer != null)
				{
					controlContainer.Opened -= new EventHandler(OnContainerOpened);
					controlContainer.Closed -= new ToolStripDropDownClosedEventHandler(OnContainerClosed);
					controlContainer.Dispose();
				}
				controlContainer = value;
				if (controlContainer != null)
				{
					controlContainer.Opened += new EventHandler(OnContainerOpened);
					controlContainer.Closed += new ToolStripDropDownClosedEventHandler(OnContainerClosed);
				}
			}
		}

		/// <summary>
		/// True: only a click on the split section opens the drop-down.
		/// </summary>
		[DefaultValue(true)]
		[Category("Behavior")]
		public bool SplitButton
		{
			get { return splitButton; }
			set { splitButton = value; Invalidate(); }
		}

		[DefaultValue(16)]
		[Category("Appearance")]
		public int SplitSectionWidth
		{
			get { return splitSectionWidth; }
			set { splitSectionWidth = Math.Max(0, value); Invalidate(); }
		}

		[DefaultValue(true)]
		[Category("Appearance")]
		public bool ShowArrow
		{
			get { return showArrow; }
			set { showArrow = value; Invalidate(); }
		}

		[Browsable(false)]
		public bool IsDropDownVisible
		{
			get { return isDropDownVisible; }
		}

		private Rectangle SplitSection
		{
			get { return new Rectangle(Width - splitSectionWidth, 0, splitSectionWidth, Height); }
		}

		/// <summary>
		/// Shows the container below the button (or above when the screen has no room below).
		/// </summary>
		protected virtual void ShowDropDown()
		{
			if (controlContainer == null || isDropDownVisible)
				return;
			Point below = new Point(0, Height);
			Rectangle screen = Screen.FromControl(this).WorkingArea;
			Point screenBelow = PointToScreen(below);
			if (screenBelow.Y + controlContainer.Height > screen.Bottom)
				controlContainer.Show(this, new Point(0, -controlContainer.Height));
			else
				controlContainer.Show(this, below);
		}

		/// <summary>
		/// Closes the drop-down if it is shown.
		/// </summary>
		public void CloseDropDown()
		{
			if (controlContainer != null && isDropDownVisible)
				controlContainer.Close();
		}

		private void OnContainerOpened(object sender, EventArgs e)
		{
			isDropDownVisible = true;
			Invalidate();
		}

		private void OnContainerClosed(object sender, ToolStripDropDownClosedEventArgs e)
		{
			isDropDownVisible = false;
			Invalidate();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (splitButton && e.Button == MouseButtons.Left && SplitSection.Contains(e.Location))
			{
				ShowDropDown();
				return;
			}
			base.OnMouseDown(e);
		}

		protected override bool IsInputKey(Keys keyData)
		{
			if (keyData == Keys.Down || keyData == (Keys.Alt | Keys.Down))
				return true;
			return base.IsInputKey(keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Down || e.KeyCode == Keys.F4)
			{
				ShowDropDown();
				e.Handled = true;
				return;
			}
			base.OnKeyDown(e);
		}

		protected override void OnPaint(PaintEventArgs pevent)
		{
			base.OnPaint(pevent);
			if (!showArrow || splitSectionWidth <= 0)
				return;
			Rectangle split = SplitSection;
			if (splitButton)
			{
				using (Pen pen = new Pen(SystemColors.ControlDark))
					pevent.Graphics.DrawLine(pen, split.Left, split.Top + 4, split.Left, split.Bottom - 4);
			}
			int cx = split.Left + split.Width / 2;
			int cy = split.Top + split.Height / 2;
			Point[] arrow = { new Point(cx - 3, cy - 1), new Point(cx + 4, cy - 1), new Point(cx, cy + 3) };
			using (Brush brush = new SolidBrush(Enabled ? ForeColor : SystemColors.GrayText))
				pevent.Graphics.FillPolygon(brush, arrow);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				ControlContainer = null;
			base.Dispose(disposing);
		}
	}
}
