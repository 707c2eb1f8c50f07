/*
 * Holds the editable settings of a PsiTherm module: a name, a description, three thermal
 * transmittance values, a calculation type, a reference type with a display name lookup, an
 * attachment flag and a data version string. The public constructor sets the defaults. The copy
 * constructor and Clone both go through the private CopyValuesTo. GetObjectData writes the same
 * keys that the deserialization constructor reads back, and keys beyond the first three are read
 * inside try blocks so that streams lacking them still load. The dialog and defaults members only
 * raise the base page events and report flags, without reading or writing any of these settings.
 */
using System;
using System.Linq;
using System.Text;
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
    public class PsiModuleProperties : AECProperties, ICloneable, System.Runtime.Serialization.ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public PsiModuleProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // Name and Description start as empty strings, the same non-null state the
            // deserialization constructor restores when a stored value is null or missing.
            Name = string.Empty;
            Description = string.Empty;
            L2D_mod_window = 0.0;
            L_mod_window = 0.0;
            // L_x starts at 0.01 here. A stored object that lacks the L_x key keeps the double
            // default 0.0 instead, because the deserialization constructor does not run this
            // constructor.
            L_x = 0.01;
            ModuleCalcType = ePsiThermModuleCalcType.none;
            BB2Typ = eModuleReferencTyp.window;
            IsAttachment = false;
            // New objects are stamped with the current version marker, which GetObjectData later
            // writes under the "Version" key.
            this.Version = Elements.Version.current;
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source">source</param>
        public PsiModuleProperties(PsiModuleProperties source)
            : base(source)
        {
            // The argument is typed PsiModuleProperties, so overload resolution picks the private
            // CopyValuesTo, which copies only this class's nine properties; the base constructor
            // has already copied the base data.
            source.CopyValuesTo(this);
        }


        /// <summary>
        /// Deserialization Constructor.
        /// </summary>
        protected PsiModuleProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            // Name and both window values are read without a guard, so a stream missing any of
            // these keys makes deserialization throw. A stored null name becomes an empty string.
            Name = info.GetString("Name");
            if(Name == null)
                Name = string.Empty;
            L2D_mod_window = info.GetDouble("L2D_mod_window");
            L_mod_window = info.GetDouble("L_mod_window");
            // Each remaining key sits in its own try block. A missing key leaves its property at
            // the type default (for example IsAttachment false, L_x 0.0), and the keys after it
            // are still read.
            try
            {
                ModuleCalcType = (ePsiThermModuleCalcType) info.GetValue("ModuleCalcType", typeof(ePsiThermModuleCalcType));
            }
            catch { }
            try
            {
                L_x = info.GetDouble("L_x");
            }
            catch { }
            try
            {
                BB2Typ = (eModuleReferencTyp)info.GetValue("BB2Typ", typeof(eModuleReferencTyp));
            }
            catch { }
            try
            {
                IsAttachment = info.GetBoolean("IsAttachment");
            }
            catch { }
            try
            {
                Description = info.GetString("Description");
                if (Description == null)
                    Description = string.Empty;
            }
            catch
            {
                Description = string.Empty;
            }
            // A stream without a "Version" entry gets the before9_0_3 marker instead of the
            // current one.
            try
            {
                this.Version = info.GetString("Version");
            }
            catch
            {
                this.Version = Elements.Version.before9_0_3;
            }
        }

        public string Name
        {
            get;
            set;
        }

        public string Description
        {
            get;
            set;
        }

  
        /// <summary>
        /// Linear thermal transmittance ??______[W/(mK)]
        /// zwischen Fensterzarge und Mauerwerkanschluss
        /// </summary>
        public double L2D_mod_window
        {
            get;
            set;
        }

        /// <summary>
        /// Linear thermal transmittance ??______[W/(mK)]
        /// zwischen Fensterzarge und Mauerwerkanschluss
        /// </summary>
        public double L_mod_window
        {
            get;
            set;
        }
        /// <summary>
        /// Linear thermal transmittance p _____[W/(K)]
        /// </summary>
        public double L_x
        {
            get;
            set;
        }

        /// <summary>
        /// Method the Module should be calculated TMP = TNF
        /// </summary>
        public ePsiThermModuleCalcType ModuleCalcType
        {
            get;
            set;
        }

        /// <summary>
        /// Indicate if the TModule is a referenc window (Standard) for BB2
        /// </summary>
        public eModuleReferencTyp BB2Typ
        {
            get;
            set;
        }
        
        /// <summary>
        /// (indicates attachments)
        /// </summary>
        public bool IsAttachment
        {
            get;
            set;
        }
        /// <summary>
        /// Version of the stored data
        /// </summary>
        public string Version
        {
            get;
            set;
        }

        public string GetReferencTypeName()
        {

            // Maps the BB2 reference type to a localized label. eModuleReferencTyp.window has no
            // case of its own, so it falls through to the default window label together with none
            // and any other unlisted value.
            switch (BB2Typ)
            {
            case eModuleReferencTyp.roof_window:
                return Strings.strBB2E_RoofWindow;
            
            case eModuleReferencTyp.skylight_dome:
                return Strings.strBB2E_SkylineDome;

            case eModuleReferencTyp.facade:
                return Strings.strBB2E_Facade;

            case eModuleReferencTyp.none:
            default:
                return Strings.strBB2E_Window;
            }
       }
        /// <summary>
        /// This is where we actually serialize. Don't forget to call the base class serialization
        /// version, and don't forget to write a version number to the stream.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // The base data is written first under its own keys. The keys below must match the
            // names read back in the deserialization constructor, or the values are lost or fall
            // back to defaults on load.
            base.GetObjectData(info, context);

            info.AddValue("Name",Name);
            info.AddValue("Description", Description);
            info.AddValue("L2D_mod_window", L2D_mod_window);
            info.AddValue("L_mod_window", L_mod_window);
            info.AddValue("L_x", L_x);
            info.AddValue("ModuleCalcType", this.ModuleCalcType);
            info.AddValue("BB2Typ", this.BB2Typ);
            info.AddValue("IsAttachment", IsAttachment);
            // Version is written as it is held, so a loaded object that carries the before9_0_3
            // marker keeps that marker when saved again.
            info.AddValue("Version", this.Version);
        }

        public override object Clone()
        {
            // Cloning goes through the copy constructor, so the clone gets the base copy plus
            // every property copied by the private CopyValuesTo.
            return new PsiModuleProperties(this);
        }


        /// <summary>
        /// Copies all nine properties of this class one by one and leaves the base data alone.
        /// Callers handle the base part themselves, as the copy constructor and the public overload
        /// do.
        /// </summary>
        private void CopyValuesTo(PsiModuleProperties destination)
        {
            // copy all members from this to the new copy
            destination.Name = Name;
            destination.L2D_mod_window = this.L2D_mod_window;
            destination.L_mod_window = this.L_mod_window;
            destination.L_x = this.L_x;
            destination.ModuleCalcType = this.ModuleCalcType;
            destination.BB2Typ = this.BB2Typ;
            destination.IsAttachment = this.IsAttachment;
            destination.Description = this.Description;
            destination.Version = this.Version;

        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null destination throws. Passing this object itself returns at once, so nothing is
            // overwritten with its own values.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (object.ReferenceEquals(destination, this)) return;

            PsiModuleProperties destination_ = (PsiModuleProperties)destination;
            if (destination_ == null)
            {
                throw new BaseArgumentException("with this type!", "destination");
            }

            // call the base type:
            base.CopyValuesTo(destination);

            // Runs after the base copy, so the destination receives the base data first and then
            // this class's nine properties.
            this.CopyValuesTo(destination_);
        }

        /// <summary>
        /// Called to read references to other objects after all objects are constructed
        /// from the given document
        /// </summary>
        public override void OnReconstructReferences()
        {
            // Exceptions from resolving base references are logged with their stack trace and not
            // rethrown, so the call returns normally.
            try
            {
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
            // Raises the adding event and then the added event with one shared argument object, so
            // listeners can insert pages. This class adds none itself and always reports success.
            AddDialogPagesEventArgs pdeArgs = new AddDialogPagesEventArgs(args);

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
                // Reports that an update is needed whenever a config category is supplied; no
                // value is read from it.
                bool bNeedsUpdate = false;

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
                // Takes the category but stores nothing in it and returns false. Any exception,
                // such as one from a null eventArgs, is logged and also yields false.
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
