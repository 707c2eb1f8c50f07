using System;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// One named value of a variable, field or chart field collection.
    /// </summary>
    public abstract class Element
    {
        protected ListLabel m_LL;
        protected string m_Name;
        protected object m_Value;

        internal Element(ListLabel ll, string name, object value)
        {
            m_LL = ll;
            m_Name = name;
            m_Value = value;
        }

        /// <summary>
        /// Name of the element.
        /// </summary>
        public string Name
        {
            get { return m_Name; }
        }

        /// <summary>
        /// Value the element was added with.
        /// </summary>
        public object Value
        {
            get { return m_Value; }
        }

        /// <summary>
        /// Tests if the element is used in the report layout.
        /// </summary>
        public abstract bool IsUsed();
    }
}
