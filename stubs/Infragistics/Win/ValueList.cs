// Stand-in for Infragistics.Win.ValueList and ValueListItem: a list of data values with display texts, as used by the editors.
using System;
using System.Collections;
using System.Collections.Generic;
using Infragistics.Shared;

namespace Infragistics.Win
{
    public class ValueListItem : SubObjectBase
    {
        private object dataValue;
        private string displayText;

        public ValueListItem() { }
        public ValueListItem(object dataValue) { this.dataValue = dataValue; }
        public ValueListItem(object dataValue, string displayText) { this.dataValue = dataValue; this.displayText = displayText; }

        public object DataValue { get { return dataValue; } set { dataValue = value; } }

        public string DisplayText
        {
            get { return displayText ?? (dataValue == null ? "" : dataValue.ToString()); }
            set { displayText = value; List?.OnChanged(); }
        }

        public bool Enabled { get; set; } = true;
        public System.Windows.Forms.CheckState CheckState { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public int Index { get { return List == null ? -1 : List.IndexOf(this); } }
        internal ValueListItemsCollection List { get; set; }

        public override string ToString() { return DisplayText; }
    }

    public class ValueListItemsCollection : IList<ValueListItem>, IList
    {
        private readonly List<ValueListItem> items = new List<ValueListItem>();

        /// <summary>Raised after the list changed.</summary>
        internal event EventHandler Changed;

        public int Count { get { return items.Count; } }
        public bool IsReadOnly { get { return false; } }
        bool IList.IsFixedSize { get { return false; } }
        bool ICollection.IsSynchronized { get { return false; } }
        object ICollection.SyncRoot { get { return items; } }

        public ValueListItem this[int index]
        {
            get { return items[index]; }
            set { items[index] = value; value.List = this; OnChanged(); }
        }

        object IList.this[int index] { get { return this[index]; } set { this[index] = (ValueListItem)value; } }

        public ValueListItem Add(object dataValue) { return Add(dataValue, null); }

        public ValueListItem Add(object dataValue, string displayText)
        {
            var item = new ValueListItem(dataValue, displayText);
            Add(item);
            return item;
        }

        /// <summary>Adds <paramref name="item"/>; returns its index.</summary>
        public int Add(ValueListItem item)
        {
            items.Add(item);
            item.List = this;
            OnChanged();
            return items.IndexOf(item);
        }

        public void AddRange(ValueListItem[] range)
        {
            foreach (var item in range) { items.Add(item); item.List = this; }
            OnChanged();
        }

        public void Insert(int index, ValueListItem item) { items.Insert(index, item); item.List = this; OnChanged(); }
        public bool Remove(ValueListItem item) { bool removed = items.Remove(item); if (removed) OnChanged(); return removed; }
        public void RemoveAt(int index) { items.RemoveAt(index); OnChanged(); }
        public void Clear() { items.Clear(); OnChanged(); }
        public bool Contains(ValueListItem item) { return items.Contains(item); }
        public int IndexOf(ValueListItem item) { return items.IndexOf(item); }
        public void CopyTo(ValueListItem[] array, int index) { items.CopyTo(array, index); }
        public ValueListItem[] All { get { return items.ToArray(); } }

        /// <summary>The first item whose data value equals <paramref name="dataValue"/>, or null.</summary>
        internal ValueListItem ValueListItemFromValue(object dataValue)
        {
            foreach (var item in items)
                if (Equals(item.DataValue, dataValue)) return item;
            return null;
        }

        public IEnumerator<ValueListItem> GetEnumerator() { return items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return items.GetEnumerator(); }
        int IList.Add(object value) { return Add((ValueListItem)value); }
        void ICollection<ValueListItem>.Add(ValueListItem item) { Add(item); }
        bool IList.Contains(object value) { return items.Contains(value as ValueListItem); }
        int IList.IndexOf(object value) { return items.IndexOf(value as ValueListItem); }
        void IList.Insert(int index, object value) { Insert(index, (ValueListItem)value); }
        void IList.Remove(object value) { Remove(value as ValueListItem); }
        void ICollection.CopyTo(Array array, int index) { ((ICollection)items).CopyTo(array, index); }

        internal void Sort(ValueListSortStyle style)
        {
            if (style == ValueListSortStyle.None) return;
            items.Sort((a, b) => string.Compare(a.DisplayText, b.DisplayText, StringComparison.CurrentCulture) * (style == ValueListSortStyle.Descending ? -1 : 1));
            OnChanged();
        }

        internal void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class ValueList : KeyedSubObjectBase
    {
        private readonly ValueListItemsCollection items = new ValueListItemsCollection();
        private ValueListSortStyle sortStyle;

        public ValueList() { }
        public ValueList(int id) { }

        public ValueListItemsCollection ValueListItems { get { return items; } }

        /// <summary>Index of the selected item; -1 for none.</summary>
        public int SelectedIndex { get; set; } = -1;
        public ValueListItem SelectedItem { get { return SelectedIndex >= 0 && SelectedIndex < items.Count ? items[SelectedIndex] : null; } }
        public int DropDownListWidth { get; set; }
        public int MaxDropDownItems { get; set; }

        public ValueListSortStyle SortStyle
        {
            get { return sortStyle; }
            set { sortStyle = value; items.Sort(value); }
        }
    }
}
