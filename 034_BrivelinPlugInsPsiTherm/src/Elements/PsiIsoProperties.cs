using System;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Properties of the isotherms of a calculated detail. It stores no fields of its own, so serializing, copying and cloning only pass
    /// through the base values.
    /// </summary>
    [Serializable()]
    public class PsiIsoProperties : PsiDetailLayerProperties
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public PsiIsoProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public PsiIsoProperties(PsiIsoProperties source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization Constructor.
        /// </summary>
        protected PsiIsoProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        public override object Clone()
        {
            return new PsiIsoProperties(this);
        }
    }
}
