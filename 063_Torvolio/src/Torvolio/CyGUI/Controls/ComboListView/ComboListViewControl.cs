using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls.ComboListView
{
	/// <summary>
	/// A list view of two columns whose second column is edited by a combo box in each row: the
	/// combo box of a row is kept in the Tag of its second sub-item and lies over that cell.
	/// </summary>
	public class ComboListViewControl : ListView
	{
		private ComboBoxStyle dropDownStyle = ComboBoxStyle.DropDownList;

		public ComboListViewControl()
		{
			this.View = View.Details;
			this.FullRowSelect = true;
			this.Columns.Add(string.Empty);
			this.Columns.Add(string.Empty);
		}

		/// <summary>
		/// The style of the rows' combo boxes (given to the rows added after).
		/// </summary>
		public ComboBoxStyle DropDownStyle
		{
			get { return dropDownStyle; }
			set { dropDownStyle = value; }
		}

		/// <summary>
		/// Adds a row: the text in the first column, the value in the combo box of the second
		/// with the suggestions as its items.
		/// </summary>
		public ListViewItem AddItem(string text, string value, List<string> suggestions, bool isChecked)
		{
			ListViewItem item = new ListViewItem(text);
			ListViewItem.ListViewSubItem subItem = item.SubItems.Add(value);
			item.Checked = isChecked;

			ComboBox comboBox = new ComboBox();
			comboBox.DropDownStyle = dropDownStyle;
			if (suggestions != null)
			{
				foreach (string suggestion in suggestions)
					comboBox.Items.Add(suggestion);
			}
			comboBox.Text = value;
			comboBox.TextChanged += delegate { subItem.Text = comboBox.Text; };
			subItem.Tag = comboBox;

			this.Items.Add(item);
			this.Controls.Add(comboBox);
			PlaceComboBoxes();
			return item;
		}

		/// <summary>
		/// Sizes both columns to their contents (and header) and moves the combo boxes onto the
		/// cells.
		/// </summary>
		public void AutoResizeHeader()
		{
			this.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
			foreach (ListViewItem item in this.Items)
			{
				ComboBox comboBox = item.SubItems.Count > 1 ? item.SubItems[1].Tag as ComboBox : null;
				if (comboBox != null && this.Columns[1].Width < comboBox.PreferredSize.Width)
					this.Columns[1].Width = comboBox.PreferredSize.Width;
			}
			PlaceComboBoxes();
		}

		protected override void OnColumnWidthChanged(ColumnWidthChangedEventArgs e)
		{
			base.OnColumnWidthChanged(e);
			PlaceComboBoxes();
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			PlaceComboBoxes();
		}

		protected override void WndProc(ref Message m)
		{
			base.WndProc(ref m);
			// WM_VSCROLL, WM_HSCROLL, WM_MOUSEWHEEL: the rows moved
			if (m.Msg == 0x115 || m.Msg == 0x114 || m.Msg == 0x20A)
				PlaceComboBoxes();
		}

		private void PlaceComboBoxes()
		{
			if (!this.IsHandleCreated)
				return;
			foreach (ListViewItem item in this.Items)
			{
				ComboBox comboBox = item.SubItems.Count > 1 ? item.SubItems[1].Tag as ComboBox : null;
				if (comboBox == null)
					continue;
				Rectangle bounds = item.SubItems[1].Bounds;
				comboBox.Bounds = new Rectangle(bounds.Left, bounds.Top, this.Columns[1].Width, bounds.Height);
				comboBox.Visible = this.ClientRectangle.IntersectsWith(bounds);
			}
		}

		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			PlaceComboBoxes();
		}
	}
}
