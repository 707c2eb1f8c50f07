using System;
using System.Collections;
using System.ComponentModel;
using System.Data;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Wraps a bound data source (DataSet with member, DataTable, DataView, IDataReader, list
    /// source or any enumeration) so LlDataSourceEnumerator can walk its records.
    /// </summary>
    internal class LlDataSource : IEnumerable
    {
        internal object _Source;
        internal bool _IsEnumerable;
        internal bool _IsDataReader;
        internal bool _IsDataView;

        public LlDataSource(object source)
            : this(source, null)
        {
        }

        /// <summary>
        /// A DataSet is narrowed to the table named by member (the first table without one);
        /// tables become their default view.
        /// </summary>
        public LlDataSource(object source, string member)
        {
            if (source is DataSet)
            {
                DataSet ds = (DataSet)source;
                if (member != null && member.Length > 0 && ds.Tables.Contains(member))
                    source = ds.Tables[member];
                else if (ds.Tables.Count > 0)
                    source = ds.Tables[0];
            }
            if (source is DataTable)
                source = ((DataTable)source).DefaultView;
            else if (source is IListSource)
                source = ((IListSource)source).GetList();

            _Source = source;
            _IsDataReader = source is IDataReader;
            _IsDataView = source is DataView;
            _IsEnumerable = !_IsDataReader && source is IEnumerable;
        }

        public IEnumerator GetEnumerator()
        {
            return new LlDataSourceEnumerator(this);
        }
    }
}
