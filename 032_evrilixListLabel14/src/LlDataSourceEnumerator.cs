using System;
using System.Data;
using System.Data.OleDb;
using System.Windows;
using System.Collections;
using System.Collections.Generic;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Provides an enumerable interface through all data records stored in a source that implements 
    /// <see cref="IDataReader"/>, <see cref="DataView"/>, or <see cref="IEnumerable"/> interface. 
    /// </summary>
    internal class LlDataSourceEnumerator : IEnumerator
    {
        private object _Source;
        private IEnumerator _Enumerator;
        private IDataReader _DataReader;
        private DataView _dv;
        private DataRow _dr;

        #region Constructor
        public LlDataSourceEnumerator(LlDataSource parent)
        {
            // Mode flags come from the parent source. Enumerable and data-reader modes can both be
            // set; Current and MoveNext then use the enumerator, not the reader.
            this._Source = parent._Source;

            if (parent._IsEnumerable) _Enumerator = ((IEnumerable)_Source).GetEnumerator();
            if (parent._IsDataReader)
            {
                _DataReader = _Source as IDataReader;

                DataTable oSchemaTable = _DataReader.GetSchemaTable();

                // Builds an empty table with the reader's schema so one row can be reused and
                // refilled for every record. If the schema is null, _dr stays null and
                // GetCurrentRow returns null for readers.
                DataTable dt = new DataTable();
                if (oSchemaTable != null)
                {
                    foreach (DataRow oRow in oSchemaTable.Rows)
                    {
                        DataColumn oDataColumn;
                        oDataColumn = new DataColumn((string)oRow["ColumnName"], (System.Type)oRow["DataType"]);
                        dt.Columns.Add(oDataColumn);
                    }
                    _dr = dt.NewRow();
                }
            }
            else
                if (parent._IsDataView) _dv = _Source as DataView;
        }
        #endregion

        #region IEnumerator Members
        /// <summary>
        /// Gets the current <see cref="LlDataRecord"/>.
        /// </summary>
        public object Current
        {
            get
            {
                if (_Enumerator != null)
                    return new LlDataRecord(_Enumerator.Current);
                else if (_DataReader != null)
                    return new LlDataRecord(_DataReader);

                return null;
            }
        }

        public DataRow GetCurrentRow(bool isDesignMode)
        {
            DataRow dr = null;
            bool isEmpty = false;

            if ((_DataReader != null) && (_dr != null))
            {
                // The same row instance is returned on every call and overwritten by the next one,
                // so callers must copy values they want to keep.
                dr = _dr;

                /// if this is being called from a design tool, to make actual values of field functions
                /// calculate properly, we need to feed some actual data into the set that is to be returned.
                if (isDesignMode)
                {
                    if (_Source is System.Data.OleDb.OleDbDataReader)
                        if (!((System.Data.OleDb.OleDbDataReader)_Source).HasRows) { isEmpty = true; }
                    if (_Source is System.Data.SqlClient.SqlDataReader)
                        if (!((System.Data.SqlClient.SqlDataReader)_Source).HasRows) { isEmpty = true; }
                }

                // In design mode an empty OleDb or Sql reader leaves the row unfilled (all
                // DBNull), so field functions still see the columns.
                if ((!isEmpty) || (!isDesignMode))
                {
                    for (int i = 0; i < _DataReader.FieldCount; i++)
                    {
                        dr[i] = _DataReader.GetValue(i);
                    }
                }

            }
            else if (_dv != null)
            {
                // An empty view in design mode yields a new detached row of the view's table
                // instead of reading the enumerator.
                if ((_dv.Count == 0) && (isDesignMode))
                {
                    dr = _dv.Table.NewRow();
                }
                else
                {
                    // Relies on _Enumerator, which is only set when the parent flags the source as
                    // enumerable; DataView implements IEnumerable.
                    dr = (_Enumerator.Current as DataRowView).Row;
                }
            }

            return dr;
        }

        /// <summary>
        /// Advances the enumerator to the next record.
        /// </summary>
        public bool MoveNext()
        {
            // The enumerator takes precedence; the reader is advanced only when no enumerator
            // exists.
            if (_Enumerator != null)
                return _Enumerator.MoveNext();
            else
                return (_DataReader != null) && (_DataReader.Read());
        }

        /// <summary>
        /// Sets the enumerator to its initial position.
        /// </summary>
        public void Reset()
        {
            throw new NotSupportedException("Reset ist not supported...");
        }
        #endregion
    }
}
