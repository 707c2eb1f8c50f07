using System;
using System.Collections;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Walks the name/value pairs of an element collection; the derived enumerators wrap the
    /// current pair in their element type.
    /// </summary>
    public abstract class ElementBaseEnumerator : IEnumerator
    {
        protected ListLabel m_LL;
        private IDictionaryEnumerator m_Enumerator;

        internal ElementBaseEnumerator(ListLabel ll, IDictionary values)
        {
            m_LL = ll;
            m_Enumerator = values.GetEnumerator();
        }

        /// <summary>
        /// Name of the current element.
        /// </summary>
        protected string Name
        {
            get { return (string)m_Enumerator.Key; }
        }

        /// <summary>
        /// Value of the current element.
        /// </summary>
        protected object Value
        {
            get { return m_Enumerator.Value; }
        }

        public abstract Element Current { get; }

        object IEnumerator.Current
        {
            get { return Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }
}
