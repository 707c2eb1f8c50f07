/*
 * Draws each entry itself as a fixed-height row of two text lines, a bold name above a
 * description, with an optional check box at the left. Both drawing and the mouse handler place
 * the box through GetCheckBoxRectangle, so a left click hits exactly the box that was painted.
 * Entries that are not CommonInfoListBoxItem show their string form and get no box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyCore.Update
{
	/// <summary>
	/// The list of a <see cref="CommonInfoDialog"/>: each <see cref="CommonInfoListBoxItem"/> is drawn
	/// with its name (bold) and description, with a check box when <see cref="ShowCheckBoxes"/> is
	/// set (a click on the box toggles it) and greyed while its download is suspended.
	/// </summary>
	public class CommonInfoListBox : ListBox
	{
		private const int CheckBoxSize = 13;
		private const int Margin = 3;
		private bool showCheckBoxes = true;

		public CommonInfoListBox()
		{
			this.DrawMode = DrawMode.OwnerDrawFixed;
			// Two text lines plus a margin above and below. With a 13-pixel font this is 2*13 +
			// 2*3 = 32 pixels. OnFontChanged repeats the sum so rows keep fitting the font.
			this.ItemHeight = 2 * this.Font.Height + 2 * Margin;
		}

		/// <summary>
		/// True when the items show check boxes.
		/// </summary>
		[System.ComponentModel.DefaultValue(true)]
		public bool ShowCheckBoxes
		{
			get { return this.showCheckBoxes; }
			set
			{
				this.showCheckBoxes = value;
				// Every row is repainted because the text shifts when the box appears or goes.
				Invalidate();
			}
		}

		protected override void OnFontChanged(EventArgs e)
		{
			base.OnFontChanged(e);
			this.ItemHeight = 2 * this.Font.Height + 2 * Margin;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if (!this.showCheckBoxes || e.Button != MouseButtons.Left)
			{
				return;
			}
			// A click below the last row gives a negative index and is ignored.
			int index = IndexFromPoint(e.Location);
			if (index < 0 || index >= this.Items.Count)
			{
				return;
			}
			Rectangle box = GetCheckBoxRectangle(GetItemRectangle(index));
			CommonInfoListBoxItem item = this.Items[index] as CommonInfoListBoxItem;
			if (item != null && box.Contains(e.Location))
			{
				item.ItemChecked = !item.ItemChecked;
				Invalidate(GetItemRectangle(index));
			}
		}

		private Rectangle GetCheckBoxRectangle(Rectangle bounds)
		{
			// The box is centred vertically: in a 32-pixel row its top is 9 pixels down, since (32
			// - 13) / 2 rounds down.
			return new Rectangle(bounds.Left + Margin, bounds.Top + (bounds.Height - CheckBoxSize) / 2, CheckBoxSize, CheckBoxSize);
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			// The background is drawn before the index check, so a call with no valid item still
			// clears its row.
			e.DrawBackground();
			if (e.Index < 0 || e.Index >= this.Items.Count)
			{
				return;
			}
			object entry = this.Items[e.Index];
			CommonInfoListBoxItem item = entry as CommonInfoListBoxItem;
			Rectangle bounds = e.Bounds;
			int textLeft = bounds.Left + Margin;

			if (this.showCheckBoxes && item != null)
			{
				Rectangle box = GetCheckBoxRectangle(bounds);
				ControlPaint.DrawCheckBox(e.Graphics, box, item.ItemChecked ? ButtonState.Checked : ButtonState.Normal);
				// Text starts after the box and a margin: 3 + 13 + 3 = 19 pixels from the row's
				// left edge.
				textLeft = box.Right + Margin;
			}

			bool selected = (e.State & DrawItemState.Selected) == DrawItemState.Selected;
			Color textColor = selected ? SystemColors.HighlightText : this.ForeColor;
			// Grey for a suspended download wins over the selection colour.
			if (item != null && item.SuspendedDownload)
			{
				textColor = SystemColors.GrayText;
			}

			string name = item != null ? item.CommonInfo.Name : Convert.ToString(entry);
			string description = item != null ? item.CommonInfo.Description : null;
			Rectangle nameRect = new Rectangle(textLeft, bounds.Top + Margin, bounds.Right - textLeft, this.Font.Height);
			Rectangle descRect = new Rectangle(textLeft, nameRect.Bottom, bounds.Right - textLeft, this.Font.Height);
			using (Font bold = new Font(this.Font, FontStyle.Bold))
			{
				TextRenderer.DrawText(e.Graphics, name ?? string.Empty, bold, nameRect, textColor, TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
			}
			if (!string.IsNullOrEmpty(description))
			{
				TextRenderer.DrawText(e.Graphics, description, this.Font, descRect, textColor, TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
			}
			e.DrawFocusRectangle();
		}
	}
}
