using System;
using Torvolio.CyGUI.Base;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Properties of a display layer of a calculated detail (<see cref="PsiDetailLayerElement"/>). It stores no fields of its own, so
    /// serializing, copying and cloning only pass through the base values.
    /// </summary>
    [Serializable()]
    public abstract class PsiDetailLayerProperties : PsiThermProperties
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        protected PsiDetailLayerProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        protected PsiDetailLayerProperties(PsiDetailLayerProperties source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization Constructor.
        /// </summary>
        protected PsiDetailLayerProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Nothing of its own is written.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return false;
        }
    }
}
