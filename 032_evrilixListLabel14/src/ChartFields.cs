using System;
using System.Collections;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Provides access to the chart fields.
    /// </summary>
    public class ChartFieldCollection : ElementBaseCollection
    {
        /// <summary>
        /// Initializes the chart field collection instance.
        /// </summary>
        /// <param name="ll"></param>
        public ChartFieldCollection(ListLabel ll)
            : base(ll)
        {
        }

        /// <summary>
        /// Provides access to the chart fields by an enumarnot.
        /// </summary>
        /// <returns></returns>
        public override ElementBaseEnumerator GetEnumerator()
        {
            return new ChartFieldEnumerator(m_LL, m_Values);
        }

        /// <summary>
        /// Removes all chart field from the collection.
        /// </summary>
        public override void Clear()
        {
            // Resets the chart field definitions in the core before the local values are cleared.
            m_LL.Core.LlDefineChartFieldStart();
            base.Clear();
        }

        protected override void DefineElement(string name, string value)
        {
            DefineElement(name, value, LlFieldType.Text);
        }

        protected override void DefineElement(string name, string value, LlFieldType fieldType)
        {
            // Only chart fields used by the layout are passed on; unused ones are skipped
            // silently.
            Boolean result = m_LL.Core.LlPrintIsChartFieldUsed(name);

            if (result)
            {
                m_LL.Dictionary.Fields.AddComplex(name);
                m_LL.Core.LlDefineChartFieldExt(name, value, fieldType);
            }
        }

        protected override void DefineElement(string name, IntPtr value, LlFieldType fieldType)
        {
            // Handle values cannot be used as chart fields; this overload always throws.
            throw new NotSupportedException("This data type is not supported for chartfields");
        }

        /// <summary>
        /// Adds chartfields from an data enumerable object, e.g. a collection or list, without a prefix.
        /// </summary>
        /// <param name="value"></param>
        public virtual void AddFromEnumerable(IEnumerable value)
        {
            AddFromEnumerable(null, value);
        }

        /// <summary>
        /// Adds chartfields from an data enumerable object, e.g. a collection or list, without a prefix.
        /// </summary>
        /// <param name="value"></param>
        /// <param name="designMode"></param>
        public virtual void AddFromEnumerable(IEnumerable value, bool designMode)
        {
            AddFromEnumerable(null, value, designMode);
        }

        /// <summary>
        /// Adds chartfields from an data enumerable object, e.g. a collection or list, by prefixing all chartfields by an individual name.
        /// </summary>
        /// <param name="namePrefix">Defines the prefix of chartfields.</param>
        /// <param name="value"></param>
        public virtual void AddFromEnumerable(string namePrefix, IEnumerable value)
        {
            AddFromEnumerable(namePrefix, value, false);
        }

        /// <summary>
        /// Adds chartfields from an data enumerable object, e.g. a collection or list, by prefixing all chartfields by an individual name.
        /// </summary>
        /// <param name="namePrefix">Defines the prefix of chartfields.</param>
        /// <param name="value"></param>
        /// <param name="designMode"></param>
        public virtual void AddFromEnumerable(string namePrefix, IEnumerable value, bool designMode)
        {
            AddFromEnumerable(namePrefix, value, designMode, LlDeclareChartRow.ForObjects);
        }

        /// <summary>
        /// Adds chartfields from an data enumerable object, e.g. a collection or list, by prefixing all chartfields by an individual name.
        /// </summary>
        /// <param name="namePrefix">Defines the prefix of chartfields.</param>
        /// <param name="value"></param>
        /// <param name="designMode"></param>
        /// <param name="chartType"></param>
        public virtual void AddFromEnumerable(string namePrefix, IEnumerable value, bool designMode, LlDeclareChartRow chartType)
        {
            if (namePrefix == null)
                namePrefix = "";
            // The prefix is normalized: null becomes "", "Sales" becomes "Sales.", and "Sales." is
            // kept as is.
            if ((namePrefix.Length > 0) && (!namePrefix.EndsWith(".")))
                namePrefix += ".";

            // A null value throws here.
            IEnumerator e = (IEnumerator)value.GetEnumerator();

            while (e.MoveNext())
            {
                AddFromObject(namePrefix, e.Current);

                // One chart row is declared after each item's fields are set.
                m_LL.Core.LlPrintDeclareChartRow(chartType);

                // In design mode only the first item is declared, which is enough for the designer
                // to see the fields.
                if (designMode) break;
            }
        }

        /// <summary>
        /// Adds chartfields from an data table, without a prefix.
        /// </summary>
        /// <param name="value"></param>
        public virtual void AddFromDataTable(System.Data.DataTable value)
        {
            AddFromDataTable(null, value);
        }

        /// <summary>
        /// Adds chartfields from an data table, without a prefix.
        /// </summary>
        /// <param name="value"></param>
        /// <param name="designMode"></param>
        public virtual void AddFromDataTable(System.Data.DataTable value, bool designMode)
        {
            AddFromDataTable(null, value, designMode);
        }

        /// <summary>
        /// Adds chartfields from an data table, by prefixing all chartfields by an individual name.
        /// </summary>
        /// <param name="namePrefix">Defines the prefix of chartfields.</param>
        /// <param name="value"></param>
        public virtual void AddFromDataTable(string namePrefix, System.Data.DataTable value)
        {
            AddFromDataTable(namePrefix, value, false);
        }

        /// <summary>
        /// Adds chartfields from an data table, by prefixing all chartfields by an individual name.
        /// </summary>
        /// <param name="namePrefix">Defines the prefix of chartfields.</param>
        /// <param name="value"></param>
        /// <param name="designMode"></param>
        public virtual void AddFromDataTable(string namePrefix, System.Data.DataTable value, bool designMode)
        {
            AddFromDataTable(namePrefix, value, designMode, LlDeclareChartRow.ForObjects);
        }

        /// <summary>
        /// Adds chartfields from an data table, by prefixing all chartfields by an individual name.
        /// </summary>
        /// <param name="namePrefix">Defines the prefix of chartfields.</param>
        /// <param name="value"></param>
        /// <param name="designMode"></param>
        /// <param name="chartType"></param>
        public virtual void AddFromDataTable(string namePrefix, System.Data.DataTable value, bool designMode, LlDeclareChartRow chartType)
        {
            // The prefix is passed through unchanged and is not normalized with a dot here. A null
            // table throws.
            foreach (System.Data.DataRow current in value.Rows)
            {
                AddFromDataRecord(namePrefix, current);

                // One chart row is declared per data row; in design mode only the first.
                m_LL.Core.LlPrintDeclareChartRow(chartType);

                if (designMode) break;
            }
        }
    }

    /// <summary>
    /// Provides an enumerator for the <see cref="ChartFieldCollection"/>.
    /// </summary>
    public class ChartFieldEnumerator : ElementBaseEnumerator
    {
        internal ChartFieldEnumerator(ListLabel ll, IDictionary values)
            : base(ll, values)
        {
        }

        /// <summary>
        /// Gets the current chart field element.
        /// </summary>
        /// <returns></returns>
        public override Element Current
        {
            get { return new ChartField(m_LL, Name, Value); }
        }
    }

    /// <summary>
    /// Holds the information about a chart field.
    /// </summary>
    public class ChartField : Element
    {
        internal ChartField(ListLabel ll, string name, object value)
            : base(ll, name, value)
        {
        }

        /// <summary>
        /// Tests if the current chartfield is in use (defined in the report layout).
        /// </summary>
        /// <returns>Returns 'true' if the chartfield is defined and in use, 'false' if not.</returns>
        public override bool IsUsed()
        {
            return m_LL.Core.LlPrintIsChartFieldUsed(m_Name);
        }
    }
}
