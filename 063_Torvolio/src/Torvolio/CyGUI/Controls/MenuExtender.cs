using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Gives the menu items of a (context) menu an image of <see cref="ImageList"/>: an item
	/// whose extender is enabled is drawn by this component, image left of its text.
	/// </summary>
	[ProvideProperty("ImageIndex", typeof(MenuItem))]
	[ProvideProperty("ExtenderEnabled", typeof(MenuItem))]
	public class MenuExtender : Component, IExtenderProvider
	{
		private const int ImageSpace = 20;
		private readonly Dictionary<MenuItem, int> imageIndices = new Dictionary<MenuItem, int>();
		private readonly HashSet<MenuItem> enabledItems = new HashSet<MenuItem>();

		public MenuExtender() { }

		public MenuExtender(IContainer container) : this()
		{
			container?.Add(this);
		}

		public ImageList ImageList { get; set; }

		public bool CanExtend(object extendee)
		{
			return extendee is MenuItem;
		}

		public int GetImageIndex(MenuItem item)
		{
			return imageIndices.TryGetValue(item, out int index) ? index : -1;
		}

		public void SetImageIndex(MenuItem item, int index)
		{
			imageIndices[item] = index;
		}

		public bool GetExtenderEnabled(MenuItem item)
		{
			return enabledItems.Contains(item);
		}

		public void SetExtenderEnabled(MenuItem item, bool enabled)
		{
			if (enabled == enabledItems.Contains(item))
				return;
			if (enabled)
			{
				enabledItems.Add(item);
				item.OwnerDraw = true;
				item.MeasureItem += OnMeasureItem;
				item.DrawItem += OnDrawItem;
			}
			else
			{
				enabledItems.Remove(item);
				item.OwnerDraw = false;
				item.MeasureItem -= OnMeasureItem;
				item.DrawItem -= OnDrawItem;
			}
		}

		private void OnMeasureItem(object sender, MeasureItemEventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			Size text = TextRenderer.MeasureText(item.Text.Replace("&", ""), SystemInformation.MenuFont);
			e.ItemWidth = text.Width + ImageSpace + 8;
			e.ItemHeight = Math.Max(text.Height + 4, ImageSpace);
		}

		private void OnDrawItem(object sender, DrawItemEventArgs e)
		{
			MenuItem item = (MenuItem)sender;
			bool selected = (e.State & DrawItemState.Selected) != 0;
			e.Graphics.FillRectangle(selected ? SystemBrushes.Highlight : SystemBrushes.Menu, e.Bounds);
			int index = GetImageIndex(item);
			if (ImageList != null && index >= 0 && index < ImageList.Images.Count)
			{
				Image image = ImageList.Images[index];
				int y = e.Bounds.Top + (e.Bounds.Height - image.Height) / 2;
				if (item.Enabled)
					e.Graphics.DrawImage(image, e.Bounds.Left + 2, y);
				else
					ControlPaint.DrawImageDisabled(e.Graphics, image, e.Bounds.Left + 2, y, SystemColors.Menu);
			}
			Rectangle textBounds = new Rectangle(e.Bounds.Left + ImageSpace + 4, e.Bounds.Top, e.Bounds.Width - ImageSpace - 4, e.Bounds.Height);
			Color color = !item.Enabled ? SystemColors.GrayText : selected ? SystemColors.HighlightText : SystemColors.MenuText;
			TextRenderer.DrawText(e.Graphics, item.Text, SystemInformation.MenuFont, textBounds, color, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
		}
	}
}
