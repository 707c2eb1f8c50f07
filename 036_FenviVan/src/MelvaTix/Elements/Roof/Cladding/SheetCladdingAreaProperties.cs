/*
 * Property set for sheet cladding areas, built on roof surface properties and offered as a dialog
 * page provider. Copying in either direction, cloning and serialization run the base class logic
 * first and then the class's own CopyProperties step. CopyProperties has an empty body, so all
 * state handled here is the base class's.
 */
using System;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using System.Runtime.Serialization;

namespace FenviVan.MelvaTix.Elements.Roof.Cladding
{
    [Serializable]

    public class SheetCladdingAreaProperties : RoofSurfaceProperties, ICyDialogPageProvider
    {
        #region Constructors and Destructors

        public SheetCladdingAreaProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {

        }

        public SheetCladdingAreaProperties(SheetCladdingAreaProperties source)
            : base(source)
        {
            CopyProperties(this, source);
        }

        /// <summary>
        /// Deserialization constructor used through ISerializable; all state is restored by the
        /// base.
        /// </summary>
        protected SheetCladdingAreaProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        #endregion

        #region Methods

        private static void CopyProperties(SheetCladdingAreaProperties destination, SheetCladdingAreaProperties source)
        {
        }

        #endregion

        #region ICyDialogData Member 

        /// <summary>
        /// A null destination throws, and copying onto itself returns immediately. Otherwise base
        /// values are copied before this class's own.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (null == destination)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Identische Objekte kommen direkt zurück
            if (destination == this) return;

            SheetCladdingAreaProperties eleProps = (SheetCladdingAreaProperties)destination;
            if (null == eleProps)
            {
                throw new BaseArgumentException("Parameter has not type 'SheetCladdingAreaProperties'.", "destination");
            }

            base.CopyValuesTo(destination);
            CopyProperties(eleProps, this);
        }

        public override void CopyValuesFrom(CyDialogData source)
        {
            if (null == source)
            {
                throw new BaseArgumentNullException("source");
            }

            // Identische Objekte kommen direkt zurück
            if (source == this) return;

            // With as, a source of any other type gives null and throws before anything is copied.
            SheetCladdingAreaProperties eleProps = source as SheetCladdingAreaProperties;
           if (null == eleProps)
            {
                throw new BaseArgumentException("Parameter has not type 'SheetCladdingAreaProperties'.", "source");
            }

            // Base values are copied before this class's own, matching CopyValuesTo.
            base.CopyValuesFrom(source);
            CopyProperties(this, eleProps);
        }

        #endregion

        #region ICloneable Member

        public override object Clone()
        {
            // Cloning goes through the copy constructor, which runs the base copy and then
            // CopyProperties.
            return new SheetCladdingAreaProperties(this);
        }

        #endregion

        #region IBaseObject Member
               
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #endregion
    }
}
