/*
 * Draws a push button with a swatch of the current color and lets the user pick a new color in the
 * standard color dialog by clicking or by pressing Space or Enter. Setting Color repaints and
 * raises ColorChanged only when the new value differs, so confirming the dialog with the same
 * color raises nothing. Focus and enabled changes just repaint, because OnPaint reads Focused and
 * Enabled on each paint.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls.ColorSelection
{
	/// <summary>
	/// A button that shows a color; clicking it opens the color dialog, and a color chosen there
	/// becomes Color and raises ColorChanged.
	/// </summary>
	[DefaultEvent("ColorChanged")]
	[DefaultProperty("Color")]
	public class ColorSelector : Control
	{
		/// <summary>
		/// A new selector starts as black and raises no event until a different color is set.
		/// </summary>
		private Color color = Color.Black;

		public ColorSelector()
		{
			// UserPaint with double buffering lets OnPaint draw the whole control without flicker,
			// ResizeRedraw repaints the swatch when the size changes, and Selectable lets it take
			// focus for the key handling.
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.Selectable, true);
			Size = new Size(60, 21);
			TabStop = true;
		}

		[Category("Appearance")]
		public Color Color
		{
			get { return color; }
			set
			{
				if (color == value)
					return;
				color = value;
				Invalidate();
				OnColorChanged(EventArgs.Empty);
			}
		}

		[Category("Behavior")]
		public event EventHandler ColorChanged;

		protected virtual void OnColorChanged(EventArgs e)
		{
			if (ColorChanged != null)
				ColorChanged(this, e);
		}

		/// <summary>
		/// Opens the color dialog with the current color.
		/// </summary>
		public void SelectColor()
		{
			using (ColorDialog dialog = new ColorDialog())
			{
				dialog.Color = color;
				dialog.FullOpen = true;
				// Only OK assigns the picked color, which goes through the Color setter; Cancel
				// leaves Color as it was and raises nothing.
				if (dialog.ShowDialog(FindForm()) == DialogResult.OK)
					Color = dialog.Color;
			}
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			if (Enabled)
				SelectColor();
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if (e.KeyCode == Keys.Space || e.KeyCode == Keys.Enter)
			{
				SelectColor();
				e.Handled = true;
			}
		}

		protected override void OnEnabledChanged(EventArgs e)
		{
			base.OnEnabledChanged(e);
			Invalidate();
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			Invalidate();
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle bounds = ClientRectangle;
			ButtonRenderer.DrawButton(e.Graphics, bounds, Enabled ? System.Windows.Forms.VisualStyles.PushButtonState.Normal : System.Windows.Forms.VisualStyles.PushButtonState.Disabled);
			// The swatch is the client area shrunk by 4 pixels on each side, e.g. 60x21 gives
			// 52x13 at (4,4); at 8 pixels wide or high or less it is empty and skipped.
			Rectangle swatch = Rectangle.Inflate(bounds, -4, -4);
			if (swatch.Width > 0 && swatch.Height > 0)
			{
				// A disabled selector shows a much lighter tint so the swatch looks greyed, while
				// the stored color stays unchanged.
				Color shown = Enabled ? color : ControlPaint.LightLight(color);
				using (Brush brush = new SolidBrush(shown))
					e.Graphics.FillRectangle(brush, swatch);
				e.Graphics.DrawRectangle(SystemPens.ControlDark, swatch);
			}
			// The focus rectangle lies 2 pixels in, between the button edge and the swatch border
			// at 4.
			if (Focused)
				ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(bounds, -2, -2));
		}
	}
}
