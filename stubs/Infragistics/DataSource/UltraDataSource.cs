// Stand-in for Infragistics.Win.UltraWinDataSource: an in-memory table (columns of a band, rows of cell values) that binds
// to grids through a DataTable.
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinDataSource
{
    public class UltraDataColumn : KeyedSubObjectBase
    {
        public UltraDataColumn(string key) { Key = key; }

        public Type DataType { get; set; } = typeof(string);
        public DefaultableBoolean ReadOnly { get; set; }
    }

    public class UltraDataColumnsCollection : KeyedList<UltraDataColumn>
    {
        private readonly UltraDataSource owner;

        internal UltraDataColumnsCollection(UltraDataSource owner) { this.owner = owner; }

        public void AddRange(object[] columns) { foreach (object column in columns) if (column is UltraDataColumn c) Add(c); }

        public UltraDataColumn Add(string key) { var column = new UltraDataColumn(key); Add(column); return column; }

        protected override void OnAdded(UltraDataColumn item) { owner.AddColumn(item); }
    }

    public class UltraDataBand
    {
        internal UltraDataBand(UltraDataSource owner) { Columns = new UltraDataColumnsCollection(owner); }

        public UltraDataColumnsCollection Columns { get; }
        public DefaultableBoolean AllowAdd { get; set; }
        public DefaultableBoolean AllowDelete { get; set; }
    }

    public class UltraDataRow : SubObjectBase
    {
        internal UltraDataRow(DataRow row) { Row = row; }

        internal DataRow Row { get; }

        public void SetCellValue(int columnIndex, object value) { Row[columnIndex] = value ?? DBNull.Value; }
        public void SetCellValue(string columnKey, object value) { Row[columnKey] = value ?? DBNull.Value; }
    }

    public class UltraDataRowsCollection : IEnumerable
    {
        private readonly UltraDataSource owner;
        private readonly ArrayList rows = new ArrayList();

        internal UltraDataRowsCollection(UltraDataSource owner) { this.owner = owner; }

        public int Count { get { return rows.Count; } }
        public UltraDataRow this[int index] { get { return (UltraDataRow)rows[index]; } }

        public UltraDataRow Add()
        {
            DataRow row = owner.Table.NewRow();
            owner.Table.Rows.Add(row);
            var dataRow = new UltraDataRow(row);
            rows.Add(dataRow);
            return dataRow;
        }

        public void Clear() { owner.Table.Rows.Clear(); rows.Clear(); }

        public IEnumerator GetEnumerator() { return rows.GetEnumerator(); }
    }

    public class UltraDataSource : Component, IListSource, ISupportInitialize
    {
        internal readonly DataTable Table = new DataTable("Band 0");

        public UltraDataSource() { Band = new UltraDataBand(this); Rows = new UltraDataRowsCollection(this); }
        public UltraDataSource(IContainer container) : this() { container?.Add(this); }

        public UltraDataBand Band { get; }
        public UltraDataRowsCollection Rows { get; }
        public bool AllowDelete { get; set; } = true;
        public bool ReadOnly { get; set; }

        internal void AddColumn(UltraDataColumn column)
        {
            Table.Columns.Add(column.Key, column.DataType ?? typeof(object));
        }

        public void BeginInit() { }

        /// <summary>Gives the columns the data types and read-only flags set after they were added.</summary>
        public void EndInit()
        {
            foreach (UltraDataColumn column in Band.Columns)
            {
                DataColumn shown = Table.Columns[column.Key];
                if (shown == null) continue;
                // ADO.NET does not allow a DataColumn's type to change once the table holds data.
                // A data type set after rows were added is therefore not applied to the table, and
                // the column keeps the type it had when it was added. The read-only flag is
                // applied either way.
                if (Table.Rows.Count == 0 && column.DataType != null && shown.DataType != column.DataType) shown.DataType = column.DataType;
                shown.ReadOnly = ReadOnly || column.ReadOnly == DefaultableBoolean.True;
            }
        }

        bool IListSource.ContainsListCollection { get { return false; } }
        IList IListSource.GetList() { return Table.DefaultView; }
    }
}
