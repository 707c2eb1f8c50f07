using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Configuration;


namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// WallToolData ist eine Spezialisierung der Klasse CyDialogData und dient dem Speichern der für die Ausführung
    /// des WallTools Daten.
    /// </summary>
    [Serializable]
    public class WallToolData : CyDialogData, ICyDialogDefaultsProvider
    {
        #region Members
        /// <summary>
        /// Default distance, restored by ReadDefaults whenever no stored option or no configuration
        /// category is available.
        /// </summary>
        double parallelDistance = 1.0;
        #endregion Members

        #region Construction and Destruction

        /// <summary>Initalisiert eine neue Instanz der WallToolData-Klasse.</summary>
        public WallToolData()
            : base()
        {
        }

        /// <summary>Initalisiert eine neue Instanz der WallToolData-Klasse
        /// aus einer bestehenden Instanz.</summary>
        /// <param name="source">Quellinstanz.</param>
        public WallToolData(WallToolData source)
            : base(source)
        {
            // The base constructor copies the base state; this call adds the parallel distance, so
            // a clone carries both.
            CopyValuesFrom(source);
        }

        /// <summary>Initalisiert eine neue Instanz der WallToolData-Klasse
        /// aus einzelnen Daten (Deserialisierung).</summary>
        /// <param name="info">Serialisierungsinformationen.</param>
        /// <param name="context">Serialisierungskontext.</param>
        public WallToolData(SerializationInfo info, StreamingContext context)
        {
            // Reads only the key written by GetObjectData; the base constructor used here is the
            // parameterless one, so base state is not restored from the stream.
            ParallelDistance = (double)info.GetValue("ParallelDistance", typeof(double));
        }

        #endregion

        #region Properties

        public double ParallelDistance
        {
            get
            {
                return parallelDistance;
            }

            set
            {
                parallelDistance = value;
            }
        }

        /// <summary>
        /// Dialog-Typ.
        /// </summary>
        public override Type DialogType
        {
            get
            {
                return typeof(WallDistanceDialog);
            }
        }

        public override string DialogTitle
        {
            get
            {
                return ResourceHelper.GetString("strWallToolParallel");
            }
        }
        

        #endregion

        #region Public Methods and Functions

        /// <summary>
        /// Kopiert die Werte in eine Ziel-Instanz.
        /// </summary>
        /// <param name="destination">Ziel-Instanz.</param>
        /// <exception cref="T:Torvolio.CyUtil.BaseArgumentNullException">
        /// Das Destination-Argument ist <see langword="null" />.
        /// </exception>
        /// <exception cref="T:Torvolio.CyUtil.BaseInvalidOperationException">
        /// Das Ziel-Objekt entspricht nicht dem erwartetem Typ.
        /// </exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Copying onto itself would change nothing, so the type check is skipped.
            if (destination == this)
            {
                return;
            }

            WallToolData woDestination = destination as WallToolData;

            // The type is checked after the cast, so woDestination is only used once it is known
            // not to be null.
            if (destination is WallToolData == false)
            {
                throw new BaseInvalidOperationException("Copy values to object with wrong type.");
            }

            woDestination.parallelDistance = parallelDistance;
        }

        /// <summary>
        /// Liest die Vorgabewerte aus der angegebenen Konfigurationskategorie.
        /// </summary>
        /// <param name="eventArgs">Ereignisdaten.</param>
        /// <returns>
        /// Bei erfolgreichem Verlauf das Ergebnis <see langword="true"/> andernfalls
        /// <see langword="false"/>.
        /// </returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory config = eventArgs.ConfigCategory;

            // With no category the field is still reset to 1.0 before returning false, so a failed
            // read never leaves an older value in place.
            if (config == null)
            {
                parallelDistance = 1.0;

                return false;
            }

            CyConfigOption option = config.Options["ParallelDistance"];

            if (option != null && option.Value != null)
            {
                // The stored option value is unboxed directly as double; a value stored as any
                // other type throws here.
                parallelDistance = (double)option.Value;
            }
            else
            {
                parallelDistance = 1.0;
            }

            return true;
        }

        /// <summary>
        /// Schreibt die Vorgabewerte in die angegebene Konfigurationskategorie.
        /// </summary>
        /// <param name="eventArgs">Ereignisdaten.</param>
        /// <returns>
        /// Bei erfolgreichem Verlauf das Ergebnis <see langword="true"/> andernfalls
        /// <see langword="false"/>.
        /// </returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory config = eventArgs.ConfigCategory;

            if (config == null)
            {
                return false;
            }

            // The second argument asks for the option to be created when absent, so a first write
            // can still store the value.
            CyConfigOption option = config.Options["ParallelDistance", true];

            if (option != null)
            {
                option.Value = parallelDistance;
            }

            // The result reports whether the configuration could be persisted, not just whether
            // the value was set.
            return config.Configuration.PersistChanges();
        }

        /// <summary>
        /// Serialisiert das Objekt.
        /// </summary>
        /// <param name="info">Serialisierungsinformationen.</param>
        /// <param name="context">Serialisierungskontext.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // The key must match the one read in the deserialization constructor.
            info.AddValue("ParallelDistance", parallelDistance);
            
        }

        /// <summary>
        /// Erzeugt ein Duplikat dieser Instanz.
        /// </summary>
        /// <returns>Duplikat dieser Instanz.</returns>
        public override object Clone()
        {
            return new WallToolData(this);
        }
        #endregion
    }
}
