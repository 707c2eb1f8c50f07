using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Properties of the temperature colour field of a calculated detail. It stores no fields of its own, so serializing, copying and cloning only pass
    /// through the base values.
    /// </summary>
    [Serializable()]
    public class PsiColorProperties : AECProperties, ICloneable, System.Runtime.Serialization.ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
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

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        public override object Clone()
        {
            return new PsiColorProperties(this);
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (object.ReferenceEquals(destination, this)) return;

            if (!(destination is PsiColorProperties))
            {
                throw new BaseArgumentException("with this type!", "destination");
            }

            base.CopyValuesTo(destination);
        }

        #region Methods for ICyDialogPageProvider

        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs pdeArgs = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(pdeArgs);
            FireAddedDialogPages(pdeArgs);
            return (true);
        }

        #endregion

        #region Methods for ICyDialogDefaultsProvider

        /// <summary>
        /// Nothing of its own is read; true when a config category is present.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return eventArgs.ConfigCategory != null;
        }

        /// <summary>
        /// Nothing of its own is written.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            return false;
        }

        #endregion
    }
}
