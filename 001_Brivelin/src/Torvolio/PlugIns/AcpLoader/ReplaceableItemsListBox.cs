using System;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.AcpLoader
{
	/// <summary>
	/// A ListBox for ReplaceObjectsDialog and ReplaceTexturesDialog.
	/// </summary>
	public class ReplaceableItemsListBox : ListBox
	{
		/// <summary>
		/// Initializes a new instance of the ReplaceableItemsListBox class.
		/// </summary>
		public ReplaceableItemsListBox() : base()
		{
			// Owner drawing is required so that OnDrawItem paints the red and green text.
			DrawMode = DrawMode.OwnerDrawFixed;
		}

		/// <summary>
		/// Raises the Click event.
		/// </summary>
		/// <param name="e">Event data.</param>
		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);

			IReplaceableItem item = this.SelectedItem as IReplaceableItem;
			if (item != null)
			{
				// Repaints only when ReplaceItem reports a change; a cancelled choice leaves the
				// list as it is.
				if (item.ReplaceItem(this, this.SelectedIndex))
				{
					this.Refresh();
				}
			}
		}

		/// <summary>
		/// Raises the DrawItem event.
		/// </summary>
		/// <param name="e">Event data.</param>
		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			e.DrawBackground();

			// Index is -1 when there is nothing to draw, for example in an empty list.
			if ((e.Index >= 0) && (e.Index < this.Items.Count))
			{
				IReplaceableItem item = this.Items[e.Index] as IReplaceableItem;
				if (item != null)
				{
					// Red marks a file that was not found, green one that exists.
					Brush brush = (item.IsMissing ? Brushes.Red : Brushes.Green);
					e.Graphics.DrawString(item.Text, e.Font, brush, e.Bounds);
				}
			}

			e.DrawFocusRectangle();
		}
	}
}
