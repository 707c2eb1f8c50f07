/*
 * List box that draws IReplaceableItem entries in red when missing and in green otherwise. A click
 * asks the selected entry to replace itself, passing the list and the selected index, and the list
 * is repainted only when ReplaceItem returns true.
 */
using System;
using System.Windows.Forms;

namespace Brivelin.PlugIns.AcpLoader
{
	public class ReplaceableItemsListBox : ListBox
	{
		#region Construction

		public ReplaceableItemsListBox()
			:
			base()
		{
			DrawMode = DrawMode.OwnerDrawFixed;
		}

		#endregion

		#region Click

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);

			IReplaceableItem item = SelectedItem as IReplaceableItem;
			if (item != null)
			{
				if (item.ReplaceItem(this, SelectedIndex))
				{
					Refresh();
				}
			}
		}

		#endregion

		#region Draw

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			e.DrawBackground();

			// Guards against the -1 index drawn for an empty list; entries that are not
			// IReplaceableItem get only their background and focus rectangle.
			if (e.Index >= 0 && e.Index < Items.Count)
			{
				IReplaceableItem item = Items[e.Index] as IReplaceableItem;
				if (item != null)
				{
					System.Drawing.Brush brushText = item.IsMissing ? System.Drawing.Brushes.Red : System.Drawing.Brushes.Green;
					e.Graphics.DrawString(item.Text, e.Font, brushText, e.Bounds);
				}
			}

			e.DrawFocusRectangle();
		}

		#endregion
	}
}
