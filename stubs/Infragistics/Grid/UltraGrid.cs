// Stand-in for Infragistics.Win.UltraWinGrid: a data grid built on the WinForms DataGridView. The layout's bands hold the
// column settings (caption, width, hidden, order) the form gives; the grid shows the first band of its data source with them.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>
    /// Shows its data source through a WinForms DataGridView that is read-only and lets no rows be
    /// added or deleted, unlike the Infragistics grid, which draws itself and is editable by
    /// default. Only the first band's column caption, width, visibility and order, the row
    /// selectors and the fill auto-fit style are applied. Child bands never show, the other
    /// settings are stored without effect, and BoundColumnsCount counts every column, unbound ones
    /// too.
    /// </summary>
    public enum AutoFitStyle { None, ResizeAllColumns }
    public enum EmptyRowStyle { AlignWithDataRows, DottedBorders }
    public enum FixedRowIndicator { Default, Button }
    public enum HeaderClickAction { Default, SortSingle }
    public enum HeaderPlacement { Default, RepeatOnBreak }
    public enum MultiCellSelectionMode { Default, Standard }
    public enum NewBandLoadStyle { Show, Hide }
    public enum NewColumnLoadStyle { Show, Hide }
    public enum RowConnectorStyle { Default, Dashed }
    public enum RowLayoutStyle { None, ColumnLayout }
    public enum RowSizing { Default, Free }
    public enum ScrollBounds { Default, ScrollToFill }
    public enum ScrollStyle { Default, Immediate }
    public enum SortIndicator { Default, Ascending }
    public enum ViewStyle { SingleBand }
    public enum ShowExpansionIndicator { Default, CheckOnExpand }
    public enum RowSelectorHeaderStyle { Default, ColumnChooserButton }

    public class UltraGridOverride
    {
        public DefaultableBoolean RowSelectors { get; set; }
        public RowSelectorHeaderStyle RowSelectorHeaderStyle { get; set; }
        public RowSizing RowSizing { get; set; }
        public MultiCellSelectionMode MultiCellSelectionMode { get; set; }
        public ShowExpansionIndicator ExpansionIndicator { get; set; }
        public HeaderStyle HeaderStyle { get; set; }
        public HeaderPlacement HeaderPlacement { get; set; }
        public HeaderClickAction HeaderClickAction { get; set; }
        public FixedRowIndicator FixedRowIndicator { get; set; }
    }

    public class ColumnHeader
    {
        public string Caption { get; set; }
        public int VisiblePosition { get; set; }
        public TextOrientationInfo TextOrientation { get; set; }
    }

    public class RowLayoutColumnInfo
    {
        public int OriginX { get; set; }
        public int OriginY { get; set; }
        public int SpanX { get; set; }
        public int SpanY { get; set; }
    }

    public class UltraGridColumn : KeyedSubObjectBase
    {
        public UltraGridColumn(string key) { Key = key; }
        public UltraGridColumn(string key, int index) : this(key) { }
        public UltraGridColumn(string key, int index, object valueList, int sortIndex, SortIndicator sortIndicator, bool hidden) : this(key) { SortIndicator = sortIndicator; Hidden = hidden; }

        public ColumnHeader Header { get; } = new ColumnHeader();
        public RowLayoutColumnInfo RowLayoutColumnInfo { get; } = new RowLayoutColumnInfo();
        public int Width { get; set; }
        public bool Hidden { get; set; }
        public Type DataType { get; set; }
        public Appearance MergedCellAppearance { get; set; }
        public SortIndicator SortIndicator { get; set; }
    }

    public class ColumnsCollection : KeyedList<UltraGridColumn>
    {
        public void AddRange(object[] columns) { foreach (object column in columns) if (column is UltraGridColumn c) Add(c); }

        /// <summary>Columns bound to the data source's fields.</summary>
        public int BoundColumnsCount { get { return Count; } }
    }

    public class UltraGridBand : KeyedSubObjectBase
    {
        /// <summary>
        /// The parent index is ignored, so bands form no hierarchy here, whereas Infragistics links
        /// each band to its parent band.
        /// </summary>
        public UltraGridBand(string key, int parentIndex) { Key = key; }

        public ColumnsCollection Columns { get; } = new ColumnsCollection();
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public bool HeaderVisible { get; set; }
        public int Indentation { get; set; }
        public int LevelCount { get; set; }
        public int MaxRows { get; set; }
        public RowLayoutStyle RowLayoutStyle { get; set; }
        public bool Hidden { get; set; }
    }

    public class BandsCollection : KeyedList<UltraGridBand>
    {
    }

    public class AddNewBox
    {
        public UIElementBorderStyle BorderStyle { get; set; }
        public UIElementButtonStyle ButtonStyle { get; set; }
        public bool Hidden { get; set; } = true;
    }

    public class EmptyRowSettings
    {
        public EmptyRowStyle Style { get; set; }
    }

    public class UltraGridLayout : KeyedSubObjectBase
    {
        public UltraGridLayout() { }
        public UltraGridLayout(string key) { Key = key; }

        public BandsCollection Bands { get; } = new BandsCollection();
        public BandsCollection BandsSerializer { get { return Bands; } }
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public AddNewBox AddNewBox { get; } = new AddNewBox();
        public EmptyRowSettings EmptyRowSettings { get; } = new EmptyRowSettings();
        public AutoFitStyle AutoFitStyle { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public UIElementBorderStyle BorderStyleCaption { get; set; }
        public RowConnectorStyle RowConnectorStyle { get; set; }
        public System.Drawing.Color RowConnectorColor { get; set; }
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public NewBandLoadStyle NewBandLoadStyle { get; set; }
        public NewColumnLoadStyle NewColumnLoadStyle { get; set; }
        public ScrollBounds ScrollBounds { get; set; }
        public ScrollStyle ScrollStyle { get; set; }
        public ViewStyle ViewStyle { get; set; }
    }

    public class LayoutsCollection : KeyedList<UltraGridLayout>
    {
    }

    public class UltraGrid : DataGridView, ISupportInitialize
    {
        public UltraGrid()
        {
            ReadOnly = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            RowHeadersVisible = false;
        }

        public UltraGridLayout DisplayLayout { get; } = new UltraGridLayout();
        public LayoutsCollection Layouts { get; } = new LayoutsCollection();
        public bool UseAppStyling { get; set; }

        public void BeginInit() { }
        /// <summary>
        /// Layout changes made after EndInit show only at the next data binding, whereas in
        /// Infragistics they take effect at once.
        /// </summary>
        public void EndInit() { ApplyLayout(); }

        protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
        {
            base.OnDataBindingComplete(e);
            ApplyLayout();
        }

        /// <summary>Puts caption, width, order and visibility of the first band's columns on the shown columns.</summary>
        internal void ApplyLayout()
        {
            if (DisplayLayout.Bands.Count == 0) return;
            UltraGridBand band = DisplayLayout.Bands[0];
            RowHeadersVisible = band.Override.RowSelectors == DefaultableBoolean.True || DisplayLayout.Override.RowSelectors == DefaultableBoolean.True;
            if (DisplayLayout.AutoFitStyle == AutoFitStyle.ResizeAllColumns) AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            foreach (DataGridViewColumn shown in Columns)
            {
                UltraGridColumn column = band.Columns.Find(string.IsNullOrEmpty(shown.DataPropertyName) ? shown.Name : shown.DataPropertyName);
                if (column == null)
                {
                    if (DisplayLayout.NewColumnLoadStyle == NewColumnLoadStyle.Hide && band.Columns.Count > 0) shown.Visible = false;
                    continue;
                }
                if (!string.IsNullOrEmpty(column.Header.Caption)) shown.HeaderText = column.Header.Caption;
                if (column.Width > 0) shown.Width = column.Width;
                shown.Visible = !column.Hidden;
                if (column.Header.VisiblePosition >= 0 && column.Header.VisiblePosition < Columns.Count) shown.DisplayIndex = column.Header.VisiblePosition;
            }
        }
    }
}
