/*
 * Shows its items as owner-drawn rows of fixed height, each with a 24-pixel swatch when the item
 * is a Color and its name or RGB values as text. Selecting a Color item raises ColorChanged with
 * that color; selecting any other item or clearing the selection raises nothing, and SelectedColor
 * then returns Color.Empty.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls.ColorSelection
{
	/// <summary>
	/// A list of colors, each drawn as a swatch with its name; selecting one raises ColorChanged.
	/// Derived lists fill Items with Color values.
	/// </summary>
	[DefaultEvent("ColorChanged")]
	public class ColorsListBox : ListBox
	{
		public ColorsListBox()
		{
			// OwnerDrawFixed routes every row through OnDrawItem at the 18-pixel ItemHeight; with
			// IntegralHeight off the box can take any height, leaving a partly cut last row.
			DrawMode = DrawMode.OwnerDrawFixed;
			ItemHeight = 18;
			IntegralHeight = false;
		}

		[Category("Behavior")]
		[Description("Event fired when user changes or selects a color.")]
		public event ColorChangedEventHandler ColorChanged;

		/// <summary>
		/// The selected color, Color.Empty when none is selected.
		/// </summary>
		[Browsable(false)]
		public Color SelectedColor
		{
			get { return SelectedItem is Color ? (Color)SelectedItem : Color.Empty; }
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged(e);
			if (SelectedItem is Color)
				OnColorChanged(new ColorChangedEventArgs((Color)SelectedItem));
		}

		protected virtual void OnColorChanged(ColorChangedEventArgs e)
		{
			if (ColorChanged != null)
				ColorChanged(this, e);
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			e.DrawBackground();
			// The index check guards against OnDrawItem being called with -1, e.g. for an empty
			// list with focus; then only the background and focus rectangle are drawn.
			if (e.Index >= 0 && e.Index < Items.Count)
			{
				object item = Items[e.Index];
				// The swatch sits 2 pixels in from the row's top-left, 24 wide and 4 less than the
				// row high: 14 for the 18-pixel rows.
				Rectangle swatch = new Rectangle(e.Bounds.Left + 2, e.Bounds.Top + 2, 24, e.Bounds.Height - 4);
				if (item is Color)
				{
					Color color = (Color)item;
					using (Brush brush = new SolidBrush(color))
						e.Graphics.FillRectangle(brush, swatch);
					e.Graphics.DrawRectangle(SystemPens.WindowText, swatch);
				}
				// Items that aren't colors get no swatch, but their text still starts after the
				// swatch space, so all texts line up.
				string text = item is Color ? ColorName((Color)item) : Convert.ToString(item);
				using (Brush textBrush = new SolidBrush(e.ForeColor))
					e.Graphics.DrawString(text, e.Font, textBrush, swatch.Right + 4, e.Bounds.Top + (e.Bounds.Height - e.Font.Height) / 2);
			}
			e.DrawFocusRectangle();
		}

		private static string ColorName(Color color)
		{
			if (color.IsNamedColor)
				return color.Name;
			// Colors without a known name, such as ones built from ARGB values, show as "R, G, B",
			// e.g. "255, 128, 0"; alpha is left out.
			return string.Format("{0}, {1}, {2}", color.R, color.G, color.B);
		}
	}
}
