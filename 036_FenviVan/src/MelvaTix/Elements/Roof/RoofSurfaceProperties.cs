/*
 * Roof-surface dialog data that adds one field, a parent roof shape reference, on top of
 * AECRoofPartialProperties. Copying runs the base copy first and then copy(); a null argument or a
 * wrong type raises an exception, and a self-copy returns early. Serialization writes nothing
 * beyond the base data, so parentRoofShape is not persisted. AddDialogPages fires the adding and
 * added events and reports a failure as false after logging it.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements.Roof;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class RoofSurfaceProperties : AECRoofPartialProperties, ICyDialogPageProvider
    {
        /// <summary>
        /// Set only through copy() and not serialized, so deserialized instances have it null.
        /// </summary>
        private BaseRoofShape parentRoofShape;

        /// <summary>
        /// Asks for a tabbed page dialog.
        /// </summary>
        public RoofSurfaceProperties(System.Type baseObjectType, int subType) : base(baseObjectType, subType, false)
        {
            preferedPageDialog = PageDialogType.Tabbed;
        }

        public RoofSurfaceProperties(RoofSurfaceProperties source) : base(source)
        {
            copy(this, source);
        }

        protected RoofSurfaceProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        /// <summary>
        /// Shares the reference; the shape itself is not cloned.
        /// </summary>
        private static void copy(RoofSurfaceProperties destination, RoofSurfaceProperties source)
        {
            destination.parentRoofShape = source.parentRoofShape;
        }

        #region ICyDialogData Members

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // The self-copy check comes before the type check, so copying onto itself does
            // nothing.
            if (destination == this) return;

            // "as" yields null on a wrong type, so it reaches the BaseArgumentException below.
            RoofSurfaceProperties roofSurfaceDest = destination as RoofSurfaceProperties;
            if (roofSurfaceDest == null)
            {
                throw new BaseArgumentException("Parameter has not type 'RoofSurfaceProperties'.", "destination");
            }

            base.CopyValuesTo(destination);

            copy(roofSurfaceDest, this);
        }

        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            if (source == this) return;

            // As in CopyValuesTo, "as" is used here, so a wrong type reaches the
            // BaseArgumentException below.
            RoofSurfaceProperties roofSurfaceSource = source as RoofSurfaceProperties;
            if (roofSurfaceSource == null)
            {
                throw new BaseArgumentException("Parameter has not type 'RoofSurfaceProperties'.", "source");
            }

            base.CopyValuesFrom(source);

            copy(this, roofSurfaceSource);
        }

        #endregion

        #region ICyDialogPageProvider Members

        /// <summary>
        /// Returns true when both events fire without error. Otherwise the stack trace is logged
        /// and false is returned, with no exception passed on.
        /// </summary>
        public virtual bool AddDialogPages(CyDialogPageArgs args)
        {
            try
            {
                AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
                this.FireAddingDialogPages(eventArgs);
                this.FireAddedDialogPages(eventArgs);

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.LogFile);
                return false;
            }
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// The copy constructor takes over the parent shape reference through copy().
        /// </summary>
        public override System.Object Clone()
        {
            return new RoofSurfaceProperties(this);
        }

        #endregion

        #region ISerializable Members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #endregion

        /// <summary>
        /// Read-only; the value arrives only through the copy constructor or CopyValuesTo/From.
        /// </summary>
        public BaseRoofShape ParentRoofShape
        {
            get { return parentRoofShape; }
        }
    }
}
