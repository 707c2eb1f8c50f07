using System;
using System.Data;
using System.Reflection;
using System.Data.OleDb;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Provides a uniform interface to data objects (<see cref="IDataReader"/>, <see cref="DataView"/>, <see cref="IEnumerable"/>).  
    /// </summary>
    internal class LlDataRecord : IEnumerable
    {
        #region --- Fields ---
        internal object _Record;
        internal string _Prefix;
        #endregion

        #region --- Constructor ---
        /// <summary>
        /// Initializes an instance of the <see cref="LlDataRecord"/> class.
        /// </summary>
        /// <param name="record">
        /// A data source object that represents a record.
        /// </param>
        public LlDataRecord(object record)
        {
            this._Record = record;
        }
        #endregion

        public IEnumerator GetEnumerator()
        {
            return new LlDataRecordEnumerator(this);
        }

        /// <summary>
        /// Gets the data record prefix (its table name).
        /// </summary>
        public string Prefix
        {
            get
            {
                // Computed once on first access and cached; later changes to the table name are
                // not picked up.
                if (_Prefix == null)
                {
                    DataRow dr = _Record as DataRow;

                    if ((dr == null) && (_Record is DataRowView)) dr = (_Record as DataRowView).Row;
                    // Rows give their table name plus a dot, e.g. "Orders."; every other record
                    // type gives an empty prefix.
                    if (dr != null)
                        _Prefix = dr.Table.TableName + ".";
                    else
                        _Prefix = String.Empty;
                }

                return _Prefix;
            }
        }

        /// <summary>
        /// Returns child/parent <see cref="LlDataSource"/> enumerator of the underlying data record and binding field name.
        /// </summary>
        /// <returns></returns>
        public LlDataSource GetParentRows()
        {
            if ((_Record is DataRowView) || (_Record is DataRow))
            {
                DataRowView drv = null;
                DataRow dr = null;
                System.Collections.ArrayList list = new System.Collections.ArrayList();

                if (_Record is DataRowView)
                {
                    drv = (DataRowView)_Record;
                    dr = drv.Row;
                }
                else
                {
                    dr = (DataRow)_Record;
                }

                // Rows from all parent relations are merged into one source. A table without
                // relations gives null, not an empty source.
                if (dr.Table.ParentRelations.Count > 0)
                {
                    foreach (DataRelation relation in dr.Table.ParentRelations)
                    {
                        list.AddRange(dr.GetParentRows(relation));
                    }
                    return new LlDataSource(list);
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

        public LlDataSource GetChildRows()
        {
            DataRowView drv = null;
            DataRow dr = null;

            if ((_Record is DataRowView) || (_Record is DataRow))
            {
                System.Collections.ArrayList list = new System.Collections.ArrayList();

                if (_Record is DataRowView)
                {
                    drv = (DataRowView)_Record;
                    dr = drv.Row;
                }
                else
                {
                    dr = (DataRow)_Record;
                }

                // Rows from all child relations are merged into one source. A table without
                // relations gives null, not an empty source.
                if (dr.Table.ChildRelations.Count > 0)
                {
                    foreach (DataRelation relation in dr.Table.ChildRelations)
                    {
                        list.AddRange(dr.GetChildRows(relation));
                    }
                    return new LlDataSource(list);
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

    }

    /// <summary>
    /// Provides Dictionary like enumerator through all items stored in the <see cref="LlDataRecord"/> object.
    /// </summary>
    internal class LlDataRecordEnumerator : IEnumerator
    {
        private Hashtable _Items;
        private IEnumerator _Enumerator;

        #region --- Constructors ---
        public LlDataRecordEnumerator(LlDataRecord parent)
        {
            // workaround: use a hashtable to declare unique names
            _Items = new System.Collections.Hashtable();

            // Hashtable.Add throws ArgumentException on a repeated name, e.g. a reader with two
            // columns of the same name, or a public property and field sharing a name. Items come
            // out in hash order, not column order.
            object _Record = parent._Record;

            #region image handling
            // Bildfelder
            if (_Record is System.Data.DataRow)
            {
                DataRow r = (DataRow)_Record;
                foreach (DataColumn c in r.Table.Columns)
                {
                    _Items.Add(c.ColumnName, r[c]);
                }
            }
            else if (_Record is System.Data.DataRowView)
            {
                DataRowView r = (DataRowView)_Record;
                foreach (DataColumn c in r.Row.Table.Columns)
                {
                    _Items.Add(c.ColumnName, r[c.ColumnName]);
                }
            }
            else if (_Record is System.Data.IDataReader)
            {
                IDataReader idr = (IDataReader)_Record;
                for (int i = 0; i < idr.FieldCount; i++)
                {
                    // Values are read here, so the enumerator holds a snapshot of the reader's
                    // current record.
                    _Items.Add(idr.GetName(i), idr.GetValue(i));
                }
            }
            else
            {
                // Any other object is read through its public instance properties and fields.
                System.Type t = _Record.GetType();

                // Alle PublicInstance-Properties ermitteln (keine IndexProperties)
                System.Reflection.PropertyInfo[] pis = t.GetProperties(BindingFlags.Instance | BindingFlags.Public);
                foreach (PropertyInfo pi in pis)
                {
                    // Indexers are skipped because GetValue with no index arguments would throw
                    // for them.
                    if (pi.CanRead && pi.GetIndexParameters().Length == 0)
                    {
                        _Items.Add(pi.Name, pi.GetValue(_Record, null));
                    }
                }
                // ohne diesen Schritt funktionieren keine Bilder
                System.Reflection.FieldInfo[] fis = t.GetFields(BindingFlags.Instance | BindingFlags.Public);
                foreach (FieldInfo finfo in fis)
                {
                    if (finfo.IsPublic)
                    {
                        _Items.Add(finfo.Name, finfo.GetValue(_Record));
                    }
                }
            }
            #endregion

            _Enumerator = _Items.GetEnumerator();
        }
        #endregion

        #region IEnumerator Members
        /// <summary>
        /// Gets the current <see cref="LlDataItem"/> element converted from a <see cref="DictionaryEntry"/> object.
        /// </summary>
        public object Current
        {
            // Each access creates a new LlDataItem from the current hashtable entry.
            get { return new LlDataItem((DictionaryEntry)_Enumerator.Current); }
        }

        /// <summary>
        /// Advances the enumerator to the next item in the collection
        /// </summary>
        public bool MoveNext()
        {
            return _Enumerator.MoveNext();
        }

        /// <summary>
        /// Sets the enumerator to its initial position, which is before the first item in the collection.
        /// </summary>
        public void Reset()
        {
            // Possible because the hashtable enumerator supports Reset, unlike
            // LlDataSourceEnumerator.
            _Enumerator.Reset();
        }
        #endregion
    }

    /// <summary>
    /// Converts a <see cref="DictionaryEntry"/> object to a <see cref="LlDataItem"/>.
    /// </summary>
    internal class LlDataItem
    {
        #region --- Fields ---
        private string _Name;
        private object _Value;
        private Type _Type;
        #endregion

        #region --- Constructors ---
        public LlDataItem(DictionaryEntry item)
        {
            // Every key added above is a string, so this cast holds for items from
            // LlDataRecordEnumerator.
            this._Name = (string)item.Key;
            this._Value = item.Value;
            this._Type = item.GetType();
        }
        #endregion

        #region --- Properties ---
        /// <summary>
        /// Gets the name of the data item.
        /// </summary>
        /// <value></value>
        public string Name
        {
            get { return this._Name; }
        }

        /// <summary>
        /// Gets the value of the data item.
        /// </summary>
        /// <value></value>
        public object Value
        {
            get { return this._Value; }
        }
        #endregion
    }

    /// <summary>
    /// Converts object enumerations into a <see cref="DataSet"/> of related tables.
    /// </summary>
    internal class GenericListHelper
    {
        // helper function to imlement the datafrominterface
        DataSet resultSet;

        public GenericListHelper()
        {
            this.resultSet = new DataSet();
        }

        // returns a dataset, given an enumeration and type
        public DataSet ReturnDatasetFromEnumInterface(System.Collections.IEnumerable baseInterface, Type targetType, String baseTableName)
        {
            // Tables accumulate in resultSet across calls; calling again with the same table name
            // appends rows and continues the IDs.
            AddDataTableFromObject(this.resultSet, baseInterface, targetType, baseTableName, 0, null);
            return this.resultSet;
        }

        /// <summary>
        /// List&lt;T&gt;, any class and any IEnumerable get their own table, except string and
        /// arrays, which stay plain columns like value types.
        /// </summary>
        private bool TypeNeedsSecondPass(Type t)
        {
            // check if it is a generic list
            if ((t.IsGenericType) && (t.GetGenericTypeDefinition().Equals(typeof(System.Collections.Generic.List<>))))
                return true;
            // alternately store serialized
            else if (((t.IsClass) || (t.GetInterface("IEnumerable") != null)) && (t != typeof(string)) && (!t.IsArray))
                return true;
            else
                return false;
        }

        /// <summary>
        /// Use this function iteratively to convert generic lists to datatables
        /// at the end it will create one dataset out of all the tables
        /// it does this by checking the types of the properties to see if
        /// it needs to subcall trypopulate with a sublist or subtable
        /// it also adds parentid and tableid for relations after it is built
        /// </summary>
        /// <param name="dataSet">the returnable dataset of all the datatable built from the classes </param>
        /// <param name="passedObj">the instance of the object currently being probed</param>
        /// <param name="targetType">the underlying type of the object</param>
        /// <param name="tableName">the name of the datatable </param>
        /// <param name="foreignKeyID">the link to the parent for the datarelation</param>
        /// <param name="visitedTypeStack">the stack of previously visited classes so as to not 
        /// create recursive datatables</param>
        public void AddDataTableFromObject(DataSet dataSet, object passedObj, Type targetType, String tableName, int foreignKeyID, List<Type> visitedTypeStack)
        {
            // check if the target is a list item or we are enumerating a nested structure
            // pick up the target type after we pass the lists
            Type holdType = targetType;
            // For a type deriving from a generic base, e.g. a class derived from List<Order>, the
            // columns come from Order.
            if ((!targetType.IsGenericType) && (targetType.BaseType != null) && (targetType.BaseType.IsGenericType))
            {
                holdType = targetType.BaseType.GetGenericArguments()[0];
            }
            PropertyInfo[] pis = null;
            FieldInfo[] fis = null;

            //init the stack if necessary
            if (visitedTypeStack == null)
            {
                // create a new stack
                visitedTypeStack = new List<Type>();
            }
            // start off at one to ensure the order of the results
            int currentIndex = 1;


            //  if the table exists then we will add the linkid and 
            // the new value to the current rows
            // of the table
            DataTable tableToUse = dataSet.Tables[tableName];
            if (tableToUse != null)
            {
                // An existing table keeps its columns; IDs continue, e.g. with 3 rows the next ID
                // is 4. pis and fis stay null and are taken from each object below.
                currentIndex = tableToUse.Rows.Count + 1;
            }
            //else we create the table, add the id, and 
            // find out what properties the base type
            // has through reflection, add that as the columns
            // create a new dataTable to use
            else
            {
                // An empty table name falls back to the type name.
                if (tableName.Length == 0)
                    tableName = targetType.Name;
                tableToUse = new DataTable(tableName);
                // Added to resultSet, not to the dataSet argument; both are the same object when
                // called through ReturnDatasetFromEnumInterface.
                this.resultSet.Tables.Add(tableToUse);
                // add the internal ID
                tableToUse.Columns.Add("__LL__ID", typeof(int));
                tableToUse.Columns.Add("__LL__LinkID", typeof(int));

                // get the properties with the class type reflectively
                pis = holdType.GetProperties(BindingFlags.Instance | BindingFlags.Public);
                foreach (PropertyInfo pi in pis)
                {
                    //Check if we can read the property and don't need to pass any indexers
                    if (pi.CanRead && pi.GetIndexParameters().Length == 0)
                    {
                        //Get the properties type
                        Type propertyType = pi.PropertyType;
                        //if the class needs a second pass iteration as new datatable
                        if (!TypeNeedsSecondPass(propertyType))
                        {
                            // unbox if the property type is nullable
                            if ((propertyType.IsGenericType) && (propertyType.GetGenericTypeDefinition().Equals(typeof(System.Nullable<>))))
                                propertyType = propertyType.GetGenericArguments()[0];
                            // Nullable<T> is unwrapped because DataColumn does not accept nullable
                            // types.
                            tableToUse.Columns.Add(pi.Name, propertyType);
                        }
                    }
                }

                // get the fields with reflection 
                fis = holdType.GetFields(BindingFlags.Instance | BindingFlags.Public);
                foreach (FieldInfo fi in fis)
                {
                    //Get the properties type
                    Type propertyType = fi.FieldType;
                    //if the class needs a second pass iteration as new datatable
                    if (!TypeNeedsSecondPass(propertyType))
                    {
                        // unbox if the property type is nullable
                        if ((propertyType.IsGenericType) && (propertyType.GetGenericTypeDefinition().Equals(typeof(System.Nullable<>))))
                            propertyType = propertyType.GetGenericArguments()[0];
                        tableToUse.Columns.Add(fi.Name, propertyType);
                    }
                }

            }//end else
            // init the enumerator
            IEnumerator ie = null;
            {
                System.Collections.IEnumerable ienum = null;
                // if the passed object is IEnumerable then we need to enumerate it with a while loop using the target type
                if (passedObj != null)
                {
                    // Only generic types, or types with a generic base, are enumerated; anything
                    // else is treated as a single object.
                    if ((passedObj.GetType().IsGenericType) || (passedObj.GetType().BaseType.IsGenericType))
                    {
                        ienum = (System.Collections.IEnumerable)passedObj;
                    }
                }

                ie = (ienum != null ? ienum.GetEnumerator() : null);
                if (ie != null)
                {
                    // move one step forward to make sure enumerator is initialized
                    ie.Reset();
                    // Reset then MoveNext positions on the first item. An empty enumeration sets
                    // ie to null, so one row with null values is still written.
                    if (!ie.MoveNext())
                        ie = null;
                }
            }
            object currentObject = null;

            do
            {
                //  create a continue boolean so we know when all of the table values are only strings/int/doubles
                bool continueValue = false;

                //create a list for the property and field typed properties and objects for subtypes
                List<PropertyInfo> subProperties = new List<PropertyInfo>();
                List<FieldInfo> subFields = new List<FieldInfo>();


                // create a new row within the current table with the propertyset
                DataRow row = tableToUse.NewRow();
                row["__LL__ID"] = currentIndex;
                row["__LL__LinkID"] = foreignKeyID;

                // if the object to populate the table from is enumerable
                if (ie != null)
                    currentObject = ie.Current;
                else if (passedObj is System.Collections.IList)
                {
                    // A non-enumerated IList writes one row of nulls using the target type's
                    // properties.
                    currentObject = null;
                    pis = targetType.GetProperties();
                }
                else
                    currentObject = passedObj;


                // get the property info for the current object
                // - if the user passed in an object to slurp
                // the properties will be appended
                // - if the class itself is passed in the 
                // properties will be replaced each time instead
                if (pis == null)
                {
                    if (currentObject != null)
                        pis = currentObject.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);
                    else
                        pis = targetType.GetProperties(BindingFlags.Instance | BindingFlags.Public);
                }

                // get the field info for the current object
                // - if the user passed in an object to slurp
                // the properties will be appended
                // - if the class itself is passed in the properties will be replaced each time instead
                if (fis == null)
                {
                    if (currentObject != null)
                        fis = currentObject.GetType().GetFields(BindingFlags.Instance | BindingFlags.Public);
                    else
                        fis = targetType.GetFields(BindingFlags.Instance | BindingFlags.Public);
                }


                //for each property check if it is a value property or another sublist
                foreach (PropertyInfo pi in pis)
                {
                    if (pi.CanRead && pi.GetIndexParameters().Length == 0)
                    {
                        if (TypeNeedsSecondPass(pi.PropertyType))
                        {
                            subProperties.Add(pi);
                            continueValue = true;
                        }
                        else
                        {
                            // add the value to the table
                            object value = (currentObject != null ? pi.GetValue(currentObject, null) : null);
                            row[pi.Name] = (value != null ? value : DBNull.Value);
                        }
                    }
                }

                //for each field check if it is a value property or another sublist
                foreach (FieldInfo fi in fis)
                {
                    {
                        if (TypeNeedsSecondPass(fi.FieldType))
                        {
                            subFields.Add(fi);
                            continueValue = true;
                        }
                        else
                        {
                            // add the value to the table
                            object value = (currentObject != null ? fi.GetValue(currentObject) : null);
                            row[fi.Name] = (value != null ? value : DBNull.Value);
                        }
                    }
                }


                // add the row created to the datatable
                tableToUse.Rows.Add(row);

                // if we found that there are sublists
                // populate those sublists
                if (continueValue == true)
                {
                    Type currentType = null;
                    foreach (PropertyInfo pi in subProperties)
                    {
                        //Get the properties type
                        currentType = pi.PropertyType;
                        //if the property type is generic then use the list<> type
                        Type passedType = currentType.IsGenericType ? currentType.GetGenericArguments()[0] : currentType;
                        // The visited list stops endless recursion on self-referencing types. The
                        // type is removed afterwards so sibling branches can use it again.
                        if (!visitedTypeStack.Contains(passedType))
                        {
                            //put the type until it is finished recursing
                            visitedTypeStack.Add(passedType);
                            // The child table is named parent_member, e.g. Customers_Orders, and
                            // its rows link to this row through currentIndex.
                            AddDataTableFromObject(dataSet, (currentObject != null ? pi.GetValue(currentObject, null) : null), passedType, tableName + "_" + pi.Name, currentIndex, visitedTypeStack);
                            visitedTypeStack.Remove(passedType);
                            // The relation is added once, on the first parent row, named
                            // parent2member, e.g. Customers2Orders. When the table already had
                            // rows, currentIndex starts above 1 and no relation is added in that
                            // call.
                            if (currentIndex == 1)
                            {
                                dataSet.Relations.Add(
                                    new DataRelation(
                                    tableName + "2" + pi.Name,
                                    dataSet.Tables[tableName].Columns["__LL__ID"],
                                    dataSet.Tables[tableName + "_" + pi.Name].Columns["__LL__LinkID"]
                                    ));
                            }
                        }
                    }
                    foreach (FieldInfo fi in subFields)
                    {
                        //Get the properties type
                        currentType = fi.FieldType;
                        //if the property type is generic then use the list<> type
                        Type passedType = currentType.IsGenericType ? currentType.GetGenericArguments()[0] : currentType;
                        if (!visitedTypeStack.Contains(passedType))
                        {
                            //put the type until it is finished recursing
                            visitedTypeStack.Add(passedType);
                            AddDataTableFromObject(dataSet, (currentObject != null ? fi.GetValue(currentObject) : null), passedType, tableName + "_" + fi.Name, currentIndex, visitedTypeStack);
                            visitedTypeStack.Remove(passedType);
                            if (currentIndex == 1)
                            {
                                dataSet.Relations.Add(
                                    new DataRelation(
                                    tableName + "2" + fi.Name,
                                    dataSet.Tables[tableName].Columns["__LL__ID"],
                                    dataSet.Tables[tableName + "_" + fi.Name].Columns["__LL__LinkID"]
                                    ));
                            }
                        }
                    }
                }
                // increment for the next set of objects
                currentIndex++;
                // Without an enumerator exactly one row is written.
                if (ie == null) break;
            } while (ie.MoveNext());
        }
    }
}
