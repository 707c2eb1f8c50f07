/*
 * Implements an owner-drawn bar of clickable rows stacked top to bottom, with hover highlighting
 * and at most one selected item. The nested collection keeps the items in display order, binds
 * each to the bar through its listBar field and invalidates the bar on every change. Row positions
 * are never stored: GetItemBounds and GetItemAt derive them from an item's index and ItemHeight,
 * so painting, hit testing and hover tracking agree. SelectItem and SetFocusItem share
 * selectedItem and focusItem to decide whether each item shows Normal, Focus or Selected, and
 * OnPaint draws from those states.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using CyG = Torvolio.CyGUI;
using System.Windows.Forms; 
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;  
using CodeDOM     = System.CodeDom; 

namespace Torvolio.CyGUI.Base
{
    /// <summary>
    /// Enumeration to indicate the mouse button the client uses to select an item.
    /// </summary>
    public enum MouseButtonType
    {
        /// <summary>Occurs at any mouse button</summary>
        Any,
        /// <summary>Occurs at left mouse-button</summary>
        Left,
        /// <summary>Occurs at middle mouse-button</summary>
        Middle,
        /// <summary>Occurs at right mouse-button</summary>
        Right
    }

    /// <summary>
    /// The state an item paints with; the bar gives Selected to its single selected item and Focus
    /// to the hovered item when that item is not selected.
    /// </summary>
    public enum ListBarItemState
    {
        Normal,
        Focus,
        Selected
    }

    /// <summary>
    /// OnPaint draws the image unless the style is Text and the caption unless it is Picture, so
    /// Divider is drawn like TextAndPicture.
    /// </summary>
    public enum ListBarItemStyle
    {
        Text,
        Picture,
        TextAndPicture,
        Divider
    }

    public enum ListBarItemTextAlign
    {
        Bottom,
        Right,
        Top,
        Left
    }

    public enum ListBarStyle
    {
        Vertical,
        Horizontal
    }

    public enum ListItemColorType
    {
        Background,
        Border,
        Text,
        FocusBackground,
        FocusBorder,
        SelectedBackground,
        SelectedBorder,
        Divider,
        SelectedText,
        FocusText
    }

    public delegate void ImageChangedEventHandler(object sender, ImageChangedEventArgs e);
    public delegate void ItemBorderStyleChangedEventHandler(object sender, ItemBorderStyleChangedEventArgs e);
    public delegate void ItemColorChangedEventHandler(object sender, ItemColorChangedEventArgs e);

	/// <summary>
	/// A vertical bar of items, each an image over its caption (the page list of a list dialog,
	/// the places of the file dialog). Clicking an item selects it and raises ItemClick.
	/// </summary>
	public class CyListBar : Control, ISupportInitialize
	{
		/// <summary>
		/// The items of the bar, in display order.
		/// </summary>
		public class CyListBarItemCollection : IEnumerable
		{
			/// <summary>
			/// The bar whose selection Remove clears and which every change invalidates.
			/// </summary>
			private readonly CyListBar owner;
			private readonly ArrayList items = new ArrayList();

			internal CyListBarItemCollection(CyListBar owner)
			{
				this.owner = owner;
			}

			public int Count { get { return items.Count; } }

			public CyListBarItem this[int index] { get { return (CyListBarItem)items[index]; } }

			public IEnumerator GetEnumerator() { return items.GetEnumerator(); }

			public bool Contains(CyListBarItem item) { return item != null && items.Contains(item); }

			public int IndexOf(CyListBarItem item) { return items.IndexOf(item); }

			/// <summary>
			/// Insert with index Count appends, so the new item sits at Count - 1: with 3 items,
			/// the new one lands at index 3 and 3 is returned.
			/// </summary>
			public int Add(CyListBarItem item)
			{
				Insert(items.Count, item);
				return items.Count - 1;
			}

			/// <summary>
			/// Adds items one at a time in array order, so a null entry throws after the earlier
			/// ones are already in, and the bar is invalidated once per item.
			/// </summary>
			public void AddRange(CyListBarItem[] newItems)
			{
				foreach (CyListBarItem item in newItems)
					Add(item);
			}

			/// <summary>
			/// An index out of range inserts at the end.
			/// </summary>
			public void Insert(int index, CyListBarItem item)
			{
				if (item == null)
					throw new ArgumentNullException("item");
				if (index < 0 || index > items.Count)
					index = items.Count;
				items.Insert(index, item);
				item.listBar = owner;
				owner.Invalidate();
			}

			public void Remove(CyListBarItem item)
			{
				if (!items.Contains(item))
					return;
				items.Remove(item);
				// Clears the selection directly without raising SelectionChanged, and resets the
				// item's state so it has no Selected or Focus look if it is added again.
				if (owner.selectedItem == item)
					owner.selectedItem = null;
				item.SetState(ListBarItemState.Normal);
				item.listBar = null;
				owner.Invalidate();
			}

			public void Clear()
			{
				// Iterates over a copy because Remove changes the underlying list, and changing a
				// list while enumerating it throws.
				foreach (CyListBarItem item in new ArrayList(items))
					Remove(item);
			}
		}

		private readonly CyListBarItemCollection items;
		private ImageList imageList;
		private CyListBarItem selectedItem;
		private CyListBarItem focusItem;
		private int itemHeight = 64;

		public CyListBar()
		{
			items = new CyListBarItemCollection(this);
			// ResizeRedraw is needed because every row spans the client width, so a width change
			// moves the centred images and captions.
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
			BackColor = SystemColors.ControlDark;
			ForeColor = Color.White;
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public CyListBarItemCollection Items
		{
			get { return items; }
		}

		[DefaultValue(null)]
		public ImageList ImageList
		{
			get { return imageList; }
			set { imageList = value; Invalidate(); }
		}

		[DefaultValue(64)]
		public int ItemHeight
		{
			get { return itemHeight; }
			// Setting 10 or 0 stores 16, which also keeps GetItemAt's division by itemHeight away
			// from zero.
			set { itemHeight = Math.Max(16, value); Invalidate(); }
		}

		/// <summary>
		/// Number of selected items (0 or 1).
		/// </summary>
		[Browsable(false)]
		public int SelectedItems
		{
			get { return selectedItem != null ? 1 : 0; }
		}

		public CyListBarItem SelectedItem()
		{
			return selectedItem;
		}

		public event CyListBarItemClickEventHandler ItemClick;
		public event CyListBarItemEventHandler SelectionChanged;

		/// <summary>
		/// Ignores items not in this bar's collection, and reselecting the current item, so
		/// SelectionChanged fires only on a real change. The old selection drops back to Focus if
		/// the pointer is still over it, else to Normal. Passing null clears the selection and
		/// still raises the event, with a null item.
		/// </summary>
		public void SelectItem(CyListBarItem item)
		{
			if (item != null && !items.Contains(item))
				return;
			if (selectedItem == item)
				return;
			if (selectedItem != null)
				selectedItem.SetState(selectedItem == focusItem ? ListBarItemState.Focus : ListBarItemState.Normal);
			selectedItem = item;
			if (selectedItem != null)
				selectedItem.SetState(ListBarItemState.Selected);
			if (SelectionChanged != null)
				SelectionChanged(this, new CyListBarItemEventArgs(selectedItem));
		}

		public void ClearSelection()
		{
			SelectItem(null);
		}

		public Rectangle GetItemBounds(CyListBarItem item)
		{
			int index = items.IndexOf(item);
			if (index < 0)
				return Rectangle.Empty;
			// Rows are stacked with no gap: index 2 with ItemHeight 64 gives y = 128, height 64
			// and the full client width.
			return new Rectangle(0, index * itemHeight, ClientSize.Width, itemHeight);
		}

		/// <summary>
		/// The item at a point of the client area, or null.
		/// </summary>
		public CyListBarItem GetItemAt(int x, int y)
		{
			// Negative y is rejected before dividing because integer division truncates toward
			// zero, and y = -10 would otherwise map to row 0. For y = 130 and ItemHeight 64 the
			// row is 2, but only if at least 3 items exist.
			if (x < 0 || x >= ClientSize.Width || y < 0)
				return null;
			int index = y / itemHeight;
			if (index >= items.Count)
				return null;
			return items[index];
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			SetFocusItem(GetItemAt(e.X, e.Y));
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			SetFocusItem(null);
		}

		/// <summary>
		/// The selected item keeps its Selected state while it is hovered and after the pointer
		/// leaves it; only other items switch between Normal and Focus.
		/// </summary>
		private void SetFocusItem(CyListBarItem item)
		{
			if (focusItem == item)
				return;
			if (focusItem != null && focusItem != selectedItem)
				focusItem.SetState(ListBarItemState.Normal);
			focusItem = item;
			if (focusItem != null && focusItem != selectedItem)
				focusItem.SetState(ListBarItemState.Focus);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			CyListBarItem item = GetItemAt(e.X, e.Y);
			if (item == null)
				return;
			// Only the left button changes the selection, and it does so before the click handlers
			// run, so they see the new selection. Every button still fires the item's own click
			// and ItemClick, with the button passed along.
			if (e.Button == MouseButtons.Left)
				SelectItem(item);
			item.PerformClick();
			if (ItemClick != null)
				ItemClick(this, new CyListBarItemClickEventArgs(item, e.Button));
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			Graphics g = e.Graphics;
			StringFormat format = new StringFormat();
			format.Alignment = StringAlignment.Center;
			format.LineAlignment = StringAlignment.Far;
			format.Trimming = StringTrimming.EllipsisCharacter;
			foreach (CyListBarItem item in items)
			{
				Rectangle bounds = GetItemBounds(item);
				if (!bounds.IntersectsWith(e.ClipRectangle))
					continue;
				if (item.State != ListBarItemState.Normal)
				{
					// Selected rows use the system highlight colour and focused rows a lighter
					// shade of BackColor, both inset by 2 pixels.
					Color back = item.State == ListBarItemState.Selected ? SystemColors.Highlight : ControlPaint.Light(BackColor);
					using (Brush brush = new SolidBrush(back))
						g.FillRectangle(brush, Rectangle.Inflate(bounds, -2, -2));
				}
				Image image = item.Images.GetImage(item.State, imageList);
				int textHeight = Font.Height + 4;
				if (image != null && item.Style != ListBarItemStyle.Text)
				{
					// The image is at most 32 pixels square and shrinks so the caption line and
					// margins fit below it: with ItemHeight 40 and Font.Height 15, the size is 40
					// - 19 - 4 = 17.
					int size = Math.Min(32, bounds.Height - textHeight - 4);
					g.DrawImage(image, new Rectangle(bounds.X + (bounds.Width - size) / 2, bounds.Y + 4, size, size));
				}
				if (item.Style != ListBarItemStyle.Picture)
				{
					using (Brush brush = new SolidBrush(item.State == ListBarItemState.Selected ? SystemColors.HighlightText : ForeColor))
						g.DrawString(item.Caption, Font, brush, new RectangleF(bounds.X + 2, bounds.Y, bounds.Width - 4, bounds.Height - 2), format);
				}
			}
			format.Dispose();
		}

		#region ISupportInitialize

		public void BeginInit()
		{
		}

		/// <summary>
		/// Nothing is deferred during initialisation; EndInit only repaints once the designer has
		/// set all properties.
		/// </summary>
		public void EndInit()
		{
			Invalidate();
		}

		#endregion
	}
}
