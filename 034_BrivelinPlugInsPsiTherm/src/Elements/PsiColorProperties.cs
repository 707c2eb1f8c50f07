using System;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Properties of the temperature colour field of a calculated detail. It stores no fields of its own, so serializing, copying and cloning only pass
    /// through the base values.
    /// </summary>
    [Serializable()]
    public class PsiColorProperties : PsiDetailLayerProperties
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public PsiColorProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public PsiColorProperties(PsiColorProperties source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization Constructor.
        /// </summary>
        protected PsiColorProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        public override object Clone()
        {
            return new PsiColorProperties(this);
        }
    }
}
