// Stand-in for Infragistics.Win.UltraWinListView: a list view of UltraListViewItems (value, sub items, check state, group),
// shown through the WinForms ListView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinListView
{
    /// <summary>
    /// Mirrors UltraListViewItems onto a WinForms ListView by clearing and rebuilding every column,
    /// group and item whenever an item, group or sub item column collection changes, an item's
    /// group changes, the view changes or initialisation ends. Rebuild is skipped between BeginInit
    /// and EndInit. The building flag keeps a check-state change from echoing back and forth
    /// between an item and its shown ListViewItem. The Infragistics UltraListView draws itself
    /// rather than deriving from ListView; here sub item appearances are not shown, and only an
    /// item's image is used.
    /// </summary>
    public enum UltraListViewStyle { Details, List, Icons, Tiles, Thumbnails }
    public enum CheckBoxStyle { None, CheckBox }

    public class UltraListViewSubItem : KeyedSubObjectBase
    {
        public UltraListViewSubItem() { }
        public UltraListViewSubItem(object value, Appearance appearance) { Value = value; if (appearance != null) Appearance = appearance; }

        public object Value { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public string Text { get { return Value == null ? "" : Value.ToString(); } }
    }

    public class UltraListViewSubItemColumn : KeyedSubObjectBase
    {
        public UltraListViewSubItemColumn() { }
        public UltraListViewSubItemColumn(string key) { Key = key; }

        public string Text { get; set; } = "";
        public int Width { get; set; } = 100;
        public bool Visible { get; set; } = true;
    }

    public class UltraListViewMainColumn
    {
        public string Text { get; set; } = "";
        public int Width { get; set; } = 100;
    }

    public class UltraListViewGroup : KeyedSubObjectBase
    {
        public UltraListViewGroup() { }
        public UltraListViewGroup(string key) { Key = key; }

        public string Text { get; set; }
        internal ListViewGroup Shown;
    }

    public class UltraListViewItem : KeyedSubObjectBase
    {
        private CheckState checkState;
        internal UltraListView owner;
        internal ListViewItem Shown;

        public UltraListViewItem() { }
        public UltraListViewItem(object value) { Value = value; }

        public UltraListViewItem(object value, UltraListViewSubItem[] subItems) : this(value, subItems, null) { }

        public UltraListViewItem(object value, UltraListViewSubItem[] subItems, Appearance appearance)
        {
            Value = value;
            if (subItems != null) SubItems.AddRange(subItems);
            if (appearance != null) Appearance = appearance;
        }

        public object Value { get; set; }
        public string Text { get { return Value == null ? "" : Value.ToString(); } }
        public List<UltraListViewSubItem> SubItems { get; } = new List<UltraListViewSubItem>();
        public Appearance Appearance { get; set; } = new Appearance();
        public UltraListViewGroup Group { get { return group; } set { group = value; owner?.Rebuild(); } }
        private UltraListViewGroup group;
        public int Index { get { return owner == null ? -1 : owner.Items.IndexOf(this); } }

        public CheckState CheckState
        {
            get { return checkState; }
            set
            {
                if (checkState == value) return;
                checkState = value;
                if (owner != null) owner.OnItemChecked(this);
            }
        }
    }

    public class UltraListViewItemsCollection : KeyedList<UltraListViewItem>
    {
        private readonly UltraListView owner;

        internal UltraListViewItemsCollection(UltraListView owner) { this.owner = owner; }

        public UltraListViewItem Add(string key, object value)
        {
            var item = new UltraListViewItem(value) { Key = key };
            Add(item);
            return item;
        }

        protected override void OnAdded(UltraListViewItem item) { item.owner = owner; }
        protected override void OnRemoved(UltraListViewItem item) { item.owner = null; }
        protected override void OnChanged() { owner.Rebuild(); }
    }

    public class UltraListViewGroupsCollection : KeyedList<UltraListViewGroup>
    {
        private readonly UltraListView owner;

        internal UltraListViewGroupsCollection(UltraListView owner) { this.owner = owner; }

        public UltraListViewGroup Add(string key) { var group = new UltraListViewGroup(key); Add(group); return group; }

        protected override void OnChanged() { owner.Rebuild(); }
    }

    public class UltraListViewSubItemColumnsCollection : KeyedList<UltraListViewSubItemColumn>
    {
        private readonly UltraListView owner;

        internal UltraListViewSubItemColumnsCollection(UltraListView owner) { this.owner = owner; }

        public UltraListViewSubItemColumn Add(string key) { var column = new UltraListViewSubItemColumn(key) { Text = key }; Add(column); return column; }

        protected override void OnChanged() { owner.Rebuild(); }
    }

    public class UltraListViewCheckedItemsCollection : IEnumerable<UltraListViewItem>
    {
        private readonly List<UltraListViewItem> items;

        internal UltraListViewCheckedItemsCollection(List<UltraListViewItem> items) { this.items = items; }

        public int Count { get { return items.Count; } }
        public UltraListViewItem this[int index] { get { return items[index]; } }
        public IEnumerator<UltraListViewItem> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
    }

    public class ViewSettingsDetails
    {
        public Size ImageSize { get; set; }
        public CheckBoxStyle CheckBoxStyle { get; set; }
    }

    public class ViewSettingsList
    {
        private readonly UltraListView owner;
        private CheckBoxStyle checkBoxStyle;

        internal ViewSettingsList(UltraListView owner) { this.owner = owner; }

        /// <summary>
        /// This list setting alone turns check boxes on, for every view.
        /// ViewSettingsDetails.CheckBoxStyle is stored but ignored in this stub, whereas in
        /// Infragistics it shows check boxes in the Details view.
        /// </summary>
        public CheckBoxStyle CheckBoxStyle { get { return checkBoxStyle; } set { checkBoxStyle = value; owner.CheckBoxes = value != CheckBoxStyle.None; } }
        public Size ImageSize { get; set; }
    }

    public class ItemCheckStateChangedEventArgs : EventArgs
    {
        public ItemCheckStateChangedEventArgs(UltraListViewItem item) { Item = item; }
        public UltraListViewItem Item { get; }
    }

    public delegate void ItemCheckStateChangedEventHandler(object sender, ItemCheckStateChangedEventArgs e);

    public class UltraListView : ListView, ISupportInitialize
    {
        private UltraListViewStyle view = UltraListViewStyle.Details;
        private int initCount;
        private bool building;

        public UltraListView()
        {
            Items = new UltraListViewItemsCollection(this);
            Groups = new UltraListViewGroupsCollection(this);
            SubItemColumns = new UltraListViewSubItemColumnsCollection(this);
            ViewSettingsList = new ViewSettingsList(this);
            base.View = System.Windows.Forms.View.Details;
            FullRowSelect = true;
        }

        public event ItemCheckStateChangedEventHandler ItemCheckStateChanged;

        public new UltraListViewItemsCollection Items { get; }
        public new UltraListViewGroupsCollection Groups { get; }
        public UltraListViewSubItemColumnsCollection SubItemColumns { get; }
        public UltraListViewMainColumn MainColumn { get; } = new UltraListViewMainColumn();
        public ViewSettingsDetails ViewSettingsDetails { get; } = new ViewSettingsDetails();
        public ViewSettingsList ViewSettingsList { get; }

        public UltraListViewCheckedItemsCollection CheckedItems
        {
            get
            {
                var list = new List<UltraListViewItem>();
                foreach (UltraListViewItem item in Items) if (item.CheckState == CheckState.Checked) list.Add(item);
                return new UltraListViewCheckedItemsCollection(list);
            }
        }

        public new UltraListViewStyle View
        {
            get { return view; }
            set
            {
                view = value;
                switch (value)
                {
                    case UltraListViewStyle.List: base.View = System.Windows.Forms.View.List; break;
                    case UltraListViewStyle.Icons:
                    // Thumbnails falls back to large icons here, because the WinForms ListView has
                    // no thumbnail view, unlike the real Thumbnails style.
                    case UltraListViewStyle.Thumbnails: base.View = System.Windows.Forms.View.LargeIcon; break;
                    case UltraListViewStyle.Tiles: base.View = System.Windows.Forms.View.Tile; break;
                    default: base.View = System.Windows.Forms.View.Details; break;
                }
                Rebuild();
            }
        }

        public void BeginInit() { initCount++; }
        public void EndInit() { if (initCount > 0) initCount--; Rebuild(); }

        internal void OnItemChecked(UltraListViewItem item)
        {
            if (!building && item.Shown != null)
            {
                building = true;
                item.Shown.Checked = item.CheckState == CheckState.Checked;
                building = false;
            }
            ItemCheckStateChanged?.Invoke(this, new ItemCheckStateChangedEventArgs(item));
        }

        protected override void OnItemChecked(ItemCheckedEventArgs e)
        {
            base.OnItemChecked(e);
            if (building || !(e.Item.Tag is UltraListViewItem item)) return;
            building = true;
            try { item.CheckState = e.Item.Checked ? CheckState.Checked : CheckState.Unchecked; }
            finally { building = false; }
        }

        /// <summary>Shows columns, groups and items again.</summary>
        internal void Rebuild()
        {
            if (initCount > 0) return;
            building = true;
            BeginUpdate();
            try
            {
                Columns.Clear();
                base.Groups.Clear();
                base.Items.Clear();
                Columns.Add(MainColumn.Text, MainColumn.Width);
                foreach (UltraListViewSubItemColumn column in SubItemColumns)
                    if (column.Visible) Columns.Add(column.Text, column.Width);
                foreach (UltraListViewGroup group in Groups)
                {
                    group.Shown = new ListViewGroup(group.Key, string.IsNullOrEmpty(group.Text) ? group.Key : group.Text);
                    base.Groups.Add(group.Shown);
                }
                ImageList images = null;
                foreach (UltraListViewItem item in Items)
                {
                    var shown = new ListViewItem(item.Text) { Tag = item, Checked = item.CheckState == CheckState.Checked };
                    foreach (UltraListViewSubItem sub in item.SubItems) shown.SubItems.Add(sub.Text);
                    if (item.Group?.Shown != null) shown.Group = item.Group.Shown;
                    if (item.Appearance?.Image is Image picture)
                    {
                        if (images == null)
                        {
                            // ViewSettingsList.ImageSize is never read. The details image size, or
                            // 16 by 16 when it is empty, serves every view in this stub, whereas
                            // Infragistics uses each view's own setting.
                            Size size = ViewSettingsDetails.ImageSize.IsEmpty ? new Size(16, 16) : ViewSettingsDetails.ImageSize;
                            images = new ImageList { ImageSize = size, ColorDepth = ColorDepth.Depth32Bit };
                        }
                        images.Images.Add(picture);
                        shown.ImageIndex = images.Images.Count - 1;
                    }
                    item.Shown = shown;
                    base.Items.Add(shown);
                }
                if (images != null) { SmallImageList = images; LargeImageList = images; }
            }
            finally { EndUpdate(); building = false; }
        }
    }
}
