using System;
using System.Collections;

namespace evrilix.ListLabel14
{
    /// <summary>
    /// Provides an enumerator for the <see cref="FieldCollection"/>.
    /// </summary>
    public class FieldEnumerator : ElementBaseEnumerator
    {
        internal FieldEnumerator(ListLabel ll, IDictionary values)
            : base(ll, values)
        {
        }

        public override Element Current
        {
            get { return new Field(m_LL, Name, Value); }
        }
    }
}
