using System;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Properties of the heat flow colour field of a calculated detail. It stores no fields of its own, so serializing, copying and cloning only pass
    /// through the base values.
    /// </summary>
    [Serializable()]
    public class HeatFlowColorProperties : PsiDetailLayerProperties
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public HeatFlowColorProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        public HeatFlowColorProperties(HeatFlowColorProperties source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization Constructor.
        /// </summary>
        protected HeatFlowColorProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        public override object Clone()
        {
            return new HeatFlowColorProperties(this);
        }
    }
}
