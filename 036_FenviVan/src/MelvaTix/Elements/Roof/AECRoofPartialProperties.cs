/*
 * Base property class for partial roof objects. It can create default materials on construction
 * and type-checks copy operations before delegating to the base class. CopyValuesTo and
 * CopyValuesFrom reject null arguments, return at once when copying onto themselves, and throw
 * when the other object is not an AECRoofPartialProperties. Because that check comes first, a
 * mismatched type is caught before any base values are moved.
 */
namespace FenviVan.MelvaTix.Elements.Roof
{
    using System;
    using System.Runtime.Serialization;
    using Torvolio.CaltaRa;
    using Torvolio.CyGUI.Base;
    using Torvolio.PrilaZo;
    using FenviVan.MelvaTix.Elements.Common;

    /// <summary>
    /// Properties for partial roof objects
    /// </summary>
    [Serializable()]
    public abstract class AECRoofPartialProperties : ComponentBaseProperties
    {
        #region Construction

        /// <summary>
        /// Constructor that uses default values
        /// </summary>
        /// <param name="baseObjectType">Type of object these properties belong to</param>
        /// <param name="subType">Type of object these properties belong to</param>
        /// <param name="createDefaultMaterials">True, if default material are to be created</param>
        public AECRoofPartialProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
            : base(baseObjectType, subType)
        {
            // Materials are created only on request; the deserializing constructor never creates
            // them.
            if (createDefaultMaterials) this.CreateDefaultMaterials();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        public AECRoofPartialProperties(AECRoofPartialProperties source)
            : base(source)
        {
            // The base constructor copies first. CopyValuesFrom then runs the type-checked copy
            // path, which includes CopyAttributes.
            this.CopyValuesFrom(source);
        }

        /// <summary>
        /// Deserializing constructor
        /// </summary>
        protected AECRoofPartialProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        { }

        #endregion

        #region Methods

        public abstract override object Clone();

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #region Interface ICyCloneable

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            else if (object.ReferenceEquals(destination, this))
            {
                return;
            }

            // A destination of a different properties type is rejected here, before
            // base.CopyValuesTo touches it.
            AECRoofPartialProperties dest = destination as AECRoofPartialProperties;
            if (dest == null)
            {
                throw new BaseArgumentException(
                    "Parameter has not type 'AECRoofPartialProperties'.",
                    "destination");
            }

            base.CopyValuesTo(destination);

            // CopyAttributes takes the destination first and the source second; here this instance
            // is the source.
            AECRoofPartialProperties.CopyAttributes(dest, this);
        }

		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			else if (object.ReferenceEquals(source, this))
			{
				return;
			}

			AECRoofPartialProperties src = source as AECRoofPartialProperties;
			if (src == null)
			{
				throw new BaseArgumentException(
                    "Parameter has not type 'AECRoofPartialProperties'.",
					"source");
			}

			base.CopyValuesFrom(source);

			// Argument order is reversed from CopyValuesTo, because this instance is now the
			// destination.
			AECRoofPartialProperties.CopyAttributes(this, src);
		}

		#endregion

        /// <summary>
        /// This class holds no fields of its own to copy, so both copy directions move only what
        /// the base class copies.
        /// </summary>
        private static void CopyAttributes(AECRoofPartialProperties destination, AECRoofPartialProperties source)
        {
        }

        #endregion Methods
    }
}
