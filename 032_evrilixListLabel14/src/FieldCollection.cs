using System;
using System.Collections;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// The fields (table data) of a list project.
    /// </summary>
    public class FieldCollection : ElementBaseCollection
    {
        public FieldCollection(ListLabel ll)
            : base(ll)
        {
        }

        public override ElementBaseEnumerator GetEnumerator()
        {
            return new FieldEnumerator(m_LL, m_Values);
        }

        /// <summary>
        /// Resets the field definitions in the core before the local values are cleared.
        /// </summary>
        public override void Clear()
        {
            m_LL.Core.LlDefineFieldStart();
            base.Clear();
        }

        protected override void DefineElement(string name, string value)
        {
            DefineElement(name, value, LlFieldType.Text);
        }

        /// <summary>
        /// Only fields the layout uses are passed to the core and registered in the dictionary.
        /// </summary>
        protected override void DefineElement(string name, string value, LlFieldType fieldType)
        {
            if (m_LL.Core.LlPrintIsFieldUsed(name))
            {
                m_LL.Dictionary.Fields.AddComplex(name);
                m_LL.Core.LlDefineFieldExt(name, value, fieldType);
            }
        }

        protected override void DefineElement(string name, IntPtr value, LlFieldType fieldType)
        {
            if (m_LL.Core.LlPrintIsFieldUsed(name))
            {
                m_LL.Dictionary.Fields.AddComplex(name);
                m_LL.Core.LlDefineFieldExtHandle(name, value, fieldType);
            }
        }
    }
}
