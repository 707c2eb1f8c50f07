/*
 * Supplies the properties object for a PsiTherm print box and adds no fields of its own, so
 * everything it stores lives in the base class. Clone, the copy constructor, CopyValuesTo and
 * GetObjectData each pass the work to the base. The dialog and defaults members raise the base
 * page events and return fixed flags.
 */
using System;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Graphics2D;
using Torvolio.PrilaZo.Configuration;
using Brivelin.PlugIns.PsiTherm.Resources;
using Torvolio.CaltaRa.Elements;


namespace Brivelin.PlugIns.PsiTherm.Elements
{
    [Serializable()]
    public class PsiPrintBoxProperties : AECProperties, ICloneable, System.Runtime.Serialization.ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public PsiPrintBoxProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source">source</param>
        public PsiPrintBoxProperties(PsiPrintBoxProperties source)
            : base(source)
        {
            // Overload resolution picks the private PsiPrintBoxProperties overload here. It runs
            // after the base constructor has copied the base data.
            source.CopyValuesTo(this);
        }


        /// <summary>
        /// Deserialization Constructor.
        /// </summary>
        protected PsiPrintBoxProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// This is where we actually serialize. Don't forget to call the base class serialization
        /// version, and don't forget to write a version number to the stream.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // Writes only the base entries, matching the deserialization constructor, which reads
            // nothing beyond what the base constructor reads.
            base.GetObjectData(info, context);
        }

        public override object Clone()
        {
            // Built through the copy constructor, so the clone holds the same base data as the
            // original.
            return new PsiPrintBoxProperties(this);
        }


        private void CopyValuesTo(PsiPrintBoxProperties destination)
        {
            // copy all members from this to the new copy
        }

        private static void CopyValuesTo(PsiPrintBoxProperties destination, PsiPrintBoxProperties source)
        {
            // copy all members from this to the new copy
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null destination raises BaseArgumentNullException before anything is copied.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Copying an object onto itself ends here without touching any data.
            if (object.ReferenceEquals(destination, this)) return;

            PsiPrintBoxProperties destination_ = (PsiPrintBoxProperties)destination;
            if (destination_ == null)
            {
                throw new BaseArgumentException("with this type!", "destination");
            }

            // call the base type:
            base.CopyValuesTo(destination);

            // Follows the base copy, which has already moved all the data this class holds.
            CopyValuesTo(destination_);
        }

        /// <summary>
        /// Called to read references to other objects after all objects are constructed
        /// from the given document
        /// </summary>
        public override void OnReconstructReferences()
        {
            try
            {
                // Errors from resolving base references are logged with the stack trace and not
                // passed on, so loading callers see a normal return.
                base.OnReconstructReferences();
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.both);
            }
        }

        #region Methods for ICyDialogPageProvider

        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs pdeArgs = new AddDialogPagesEventArgs(args);

            // Listeners get the adding event and then the added event with the same arguments. The
            // method returns true without adding pages itself.
            FireAddingDialogPages(pdeArgs);
            FireAddedDialogPages(pdeArgs);
            return (true);
        }

        #endregion

        #region Methods for ICyDialogDefaultsProvider

        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                bool bNeedsUpdate = false;

                // Signals an update whenever a config category exists, reading nothing from it.
                if (eventArgs.ConfigCategory != null)
                {
                    bNeedsUpdate = true;
                }

                return bNeedsUpdate;
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.both);
                return false;
            }
        }

        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                // Stores no value and returns false. An exception, for instance from a null
                // eventArgs, is logged and returns false too.
                CyConfigCategory config = eventArgs.ConfigCategory;

                return false;
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.both);
                return false;
            }
        }

        #endregion
    }

}
