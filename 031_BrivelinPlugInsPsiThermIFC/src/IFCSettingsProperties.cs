using System;
using System.ComponentModel.Design;
using System.Runtime.Serialization;
using System.Diagnostics;
using System.Resources;
using System.Windows.Forms;


using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Drawing;

namespace Brivelin.PlugIns.PsiThermIFC
{
    /// <summary>
    /// Das Eigenschaftsmodul dieses PlugInHost
    /// </summary>
    [Serializable]
    public class IFCSettingsProperties : BaseProperties, ICloneable, ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Holds the last used exchange file path. It starts empty, and callers run it through
        /// testFilename, which maps null or empty to empty.
        /// </summary>
        private string defaultFilename = string.Empty;

        /// <summary>
        /// Der standard-Konstruktor
        /// </summary>
        public IFCSettingsProperties()
            : base(typeof(IFCSettingsElement), 0)
        {
        }

        /// <summary>
        /// Der Kopierkonstruktor
        /// </summary>
        /// <param name="source"></param>
        public IFCSettingsProperties(IFCSettingsProperties source)
            : base(source)
        {
            // Copies the filename after the base copy. CopyValuesTo casts with "as", so any
            // destination that is not an IFCSettingsProperties ends in a NullReferenceException.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Der Serialisierungskonstruktor
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected IFCSettingsProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        #region IClone Members

        /// <summary>
        /// Erzeugt ein Copy des Eigenschaftsmodul-Objektes
        /// </summary>
        public override object Clone()
        {
            return new IFCSettingsProperties(this);
        }
        #endregion

        /// <summary>
        /// Kopiert alle Values in das übergebene DataObjekt 
        /// </summary>
        /// <param name="destination"></param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            (destination as IFCSettingsProperties).DefaultFilename = this.DefaultFilename;
        }

        #region ICyDialogDefauktsProvider Members
        /// <summary>
        /// Name of the stored config entry for the last file. Renaming it orphans any value saved
        /// under the old name.
        /// </summary>
        const string ksDefaultProjectPath = "_DefaultProjectPath_";
        /// <summary>
        /// Liest die Default settings aus der Registry
        /// </summary>
        /// <param name="eventArgs">diverse Übergabewerte</param>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                CyConfigCategory configCat = eventArgs.ConfigCategory;
                if (configCat != null)
                {
                    // Returns true whenever a category exists, whether or not an entry was
                    // actually stored.
                    configCat.ReadEntry(ksDefaultProjectPath, ref defaultFilename);
                    return true;
                }
                // False tells the caller that no defaults were read, because no category was
                // supplied.
                return false;
            }
            catch (Exception exc)
            {
                // Only the stack trace is logged, not the exception message.
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
                return false;
            }
        }
        /// <summary>
        /// Schreibt die Default settings in die Registry
        /// </summary>
        /// <param name="eventArgs">diverse Übergabewerte</param>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                CyConfigCategory configCat = eventArgs.ConfigCategory;
                if (configCat != null)
                {
                    // When no category is supplied, nothing is written, yet the method still
                    // returns true.
                    configCat.SetValue(ksDefaultProjectPath, defaultFilename);
                }
                return true;
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc.StackTrace, LoggingType.Error);
                return false;
            }
        }
        #endregion

        #region ICyDialogPageProvider Members

        /// <summary>
        /// Erzeugt den Dialog für dieses Eigenschaftenmodul
        /// </summary>
        /// <param name="args"></param>
        /// <returns>false - gib false nur zurück, wenn man nicht zur eigenen Page zugewiesen werden will von den Events der Basisklasse</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs cpArgs = new AddDialogPagesEventArgs(args);
            // Adding fires before Added, so handlers such as the plug-in's page factory can insert
            // pages before the post-add step.
            this.FireAddingDialogPages(cpArgs);
            this.FireAddedDialogPages(cpArgs);
            // Per this interface, true keeps the base class from attaching its own page
            // assignment.
            return true;
        }
        #endregion
        #region ICyDialogDefaultsProvider
        public string DefaultFilename
        {
            get { return defaultFilename; }
            set { defaultFilename = value; }
        }
        #endregion
    }
}
