using System;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Holds the information for a field.
    /// </summary>
    public class Field : Element
    {
        internal Field(ListLabel ll, string name, object value)
            : base(ll, name, value)
        {
        }

        public override bool IsUsed()
        {
            return m_LL.Core.LlPrintIsFieldUsed(m_Name);
        }
    }
}
