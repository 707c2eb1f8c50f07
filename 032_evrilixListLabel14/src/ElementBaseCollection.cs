using System;
using System.Collections;
using System.Data;
using System.Globalization;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Base of the variable, field and chart field collections. Every added element is kept by
    /// name and handed to the engine through DefineElement, which the derived collections map to
    /// their own define calls.
    /// </summary>
    public abstract class ElementBaseCollection : IEnumerable, IDisposable
    {
        protected ListLabel m_LL;
        protected IDictionary m_Values = new Hashtable();

        public ElementBaseCollection(ListLabel ll)
        {
            m_LL = ll;
        }

        /// <summary>
        /// Number of elements added since the last Clear.
        /// </summary>
        public int Count
        {
            get { return m_Values.Count; }
        }

        public abstract ElementBaseEnumerator GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Forgets the added elements; the derived collections reset the engine's list first.
        /// </summary>
        public virtual void Clear()
        {
            m_Values.Clear();
        }

        public void Dispose()
        {
            m_Values.Clear();
        }

        protected abstract void DefineElement(string name, string value);
        protected abstract void DefineElement(string name, string value, LlFieldType fieldType);
        protected abstract void DefineElement(string name, IntPtr value, LlFieldType fieldType);

        /// <summary>
        /// Stores the element and defines it with the given type.
        /// </summary>
        protected void AddElement(string name, string value, LlFieldType fieldType)
        {
            m_Values[name] = value;
            DefineElement(name, value, fieldType);
        }

        /// <summary>
        /// Adds a text element.
        /// </summary>
        public void Add(string name, string value)
        {
            m_Values[name] = value;
            DefineElement(name, value);
        }

        /// <summary>
        /// Adds an element with an explicit engine type.
        /// </summary>
        public void Add(string name, string value, LlFieldType fieldType)
        {
            AddElement(name, value, fieldType);
        }

        /// <summary>
        /// Adds a handle element (a drawing handle, for instance) with an explicit engine type.
        /// </summary>
        public void Add(string name, IntPtr value, LlFieldType fieldType)
        {
            m_Values[name] = value;
            DefineElement(name, value, fieldType);
        }

        /// <summary>
        /// Adds a value of any type; the engine type follows from the .NET type: numbers are
        /// numeric, DateTime a date, bool a boolean, DBNull and null an empty text, anything else
        /// its text.
        /// </summary>
        public void Add(string name, object value)
        {
            if (value == null || value is DBNull)
                AddElement(name, string.Empty, LlFieldType.Text);
            else if (value is string)
                Add(name, (string)value);
            else if (value is bool)
                AddElement(name, (bool)value ? "True" : "False", LlFieldType.Boolean);
            else if (value is DateTime)
                AddElement(name, ((DateTime)value).ToString(CultureInfo.InvariantCulture), LlFieldType.Date);
            else if (value is byte || value is sbyte || value is short || value is ushort || value is int || value is uint
                || value is long || value is ulong || value is float || value is double || value is decimal)
                AddElement(name, Convert.ToString(value, CultureInfo.InvariantCulture), LlFieldType.Numeric);
            else
                AddElement(name, value.ToString(), LlFieldType.Text);
        }

        /// <summary>
        /// Adds every column of the row under its column name.
        /// </summary>
        public void AddFromDataRow(DataRow row, AutoDefineElementHandler handler)
        {
            AddFromDataRow(row, string.Empty, handler);
        }

        /// <summary>
        /// Adds every column of the row as "prefix.column". A handler may rename, retype or
        /// suppress each element before it is added.
        /// </summary>
        public void AddFromDataRow(DataRow row, string prefix, AutoDefineElementHandler handler)
        {
            string namePrefix = (prefix == null || prefix.Length == 0) ? string.Empty : prefix + ".";
            foreach (DataColumn column in row.Table.Columns)
            {
                string name = namePrefix + column.ColumnName;
                object value = row[column];
                if (handler != null)
                {
                    AutoDefineElementEventArgs args = new AutoDefineElementEventArgs(false, name, value, 0);
                    handler(m_LL, args);
                    if (args.Suppress)
                        continue;
                    if (args.FieldType != LlFieldType.Unknown)
                        Add(args.Name, args.Value == null ? string.Empty : args.Value.ToString(), args.FieldType);
                    else
                        Add(args.Name, args.Value);
                }
                else
                {
                    Add(name, value);
                }
            }
        }

        /// <summary>
        /// Adds every column of the row as prefix + column name; the prefix is used as given.
        /// </summary>
        protected void AddFromDataRecord(string namePrefix, DataRow row)
        {
            foreach (DataColumn column in row.Table.Columns)
                Add(namePrefix + column.ColumnName, row[column]);
        }

        /// <summary>
        /// Adds the object's public readable properties as prefix + property name; a string or
        /// value type is added itself under the prefix without its closing dot.
        /// </summary>
        protected void AddFromObject(string namePrefix, object value)
        {
            if (value == null || value is string || value.GetType().IsValueType)
            {
                Add(namePrefix.TrimEnd('.'), value);
                return;
            }
            foreach (System.Reflection.PropertyInfo pi in value.GetType().GetProperties())
            {
                if (pi.CanRead && pi.GetIndexParameters().Length == 0)
                    Add(namePrefix + pi.Name, pi.GetValue(value, null));
            }
        }
    }
}
