/*
 * Holds the settings of a boundary element: a Boundary4108Entry record (type, two names, psi and f
 * values, colour), table and room numbers, the Fx factor with its index and on/off flag, lettering
 * draw properties and a recalculation flag. These values travel four ways. GetObjectData and the
 * protected constructor write and read them by key. Clone and CopyValuesTo copy them into another
 * instance. ReadDefaults and WriteDefaults load and store them in a configuration category under
 * the same key names. GetNewCalculationIsNecessary compares the numeric inputs against another
 * instance to decide whether a new calculation is needed.
 */
using System;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI;
using Brivelin.PlugIns.PsiTherm.Utils;

namespace Brivelin.PlugIns.PsiTherm.Elements.Boundarys
{
    /// <summary>
    ///  Eigenschaftenklasse für Grenzelemente
    /// </summary>
    [Serializable]
    public class BoundaryPropertries : AECProperties, ICloneable, ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {

        #region Variablen

        /// <summary>
        /// Starts at 0; unlike the later fields, its serialization key is read without a fallback.
        /// </summary>
        private int tableIndex = 0;                     // index of the table
        /// <summary>
        /// Starts at 0. Streams that lack the "roomNumber" key leave it at 0, because the
        /// serialization constructor swallows that failure.
        /// </summary>
        private int roomNumber = 0;
        /// <summary>
        /// Created with the field so that the constructors can set data.type at once. Its members
        /// are serialized one by one under "data.*" keys, not as a single object.
        /// </summary>
        private Boundary4108Entry data = new Boundary4108Entry(); // a boundary 4108 entry
        /// <summary>
        /// Starts at 1.0, which is also the fallback when a stream lacks "factorFx". It is one of
        /// the five values checked by GetNewCalculationIsNecessary.
        /// </summary>
        private double factorFx = 1.0;                  // value to factor fRsi
        /// <summary>
        /// A new instance starts at -1, but a deserialized instance whose stream lacks "fxIndex"
        /// gets 0.
        /// </summary>
        private int fxIndex = -1;                       // indexnumber of the index in B.4108-tab. 5<
        /// <summary>
        /// A new instance starts at true, but a deserialized instance whose stream lacks "takeFx"
        /// gets false.
        /// </summary>
        private bool takeFx = true;                     // BS-Calc. Methodology: true -> with Fx
        /// <summary>
        /// Copying fills the target's existing instance through CopyValuesLocalFrom instead of
        /// sharing the reference. Its defaults are read and written with the same event args as
        /// this class's own defaults.
        /// </summary>
        private BoundaryDrawProperties letteringProps = new BoundaryDrawProperties(); // for lettering

        /// <summary>
        /// Neither serialized nor written to defaults. Field initializers also run before the
        /// serialization constructor body, so a loaded instance always starts with true here;
        /// CopyValues carries the current value over.
        /// </summary>
        private bool newCalculationIsNecessary = true;
        #endregion

        #region Konstruktoren

        /// <summary>
        /// constructor 1
        /// </summary>
        /// <param name="baseObjectType">base object type</param>
        /// <param name="subType">object sub type</param>
        /// <param name="boundType">boundary type</param>
        public BoundaryPropertries(Type baseObjectType, int subType, BoundaryType boundType) :
            base(baseObjectType, subType)
        {
            // daten setzen
            data.type = boundType;
        }

        /// <summary>
        /// copy constructor
        /// </summary>
        /// <param name="source">the properties to copy</param>
        public BoundaryPropertries(BoundaryPropertries source) :
            base(source)
        {
            // copy all values here
            CopyValuesFrom((CyDialogData)source);
        }


        /// <summary>
        /// serialization constructor
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">serialiation context</param>
        protected BoundaryPropertries(SerializationInfo info, StreamingContext context) :
            base(info, context)
        {
            // daten holen
            data.type = (BoundaryType)info.GetValue("data.type", typeof(BoundaryType));
            // The data keys from "data.type" through "data.color", and "tableIndex", are read
            // without try. If any is absent, GetValue throws and the whole deserialization fails.
            data.name = (string)info.GetValue("data.name", typeof(string));
            data.name2 = (string)info.GetValue("data.name2", typeof(string));
            data.psiTemp = (double)info.GetValue("data.psiTemp", typeof(double));
            data.psiRs = (double)info.GetValue("data.psiRs", typeof(double));
            data.fTemp = (double)info.GetValue("data.fTemp", typeof(double));
            data.fRs = (double)info.GetValue("data.fRs", typeof(double));
            data.color = (Color)info.GetValue("data.color", typeof(Color));

            tableIndex = (int)info.GetValue("tableIndex", typeof(int));

            // liste kann nicht gefunden werden
            try
            {
                // Optional key: the empty catch keeps the initializer value 0.
                roomNumber = (int)info.GetValue("roomNumber", typeof(int));
            }
            catch
            {
            }
            try
            {
                // Optional key: when it is missing, the catch below restores the neutral factor
                // 1.0.
                factorFx = (double)info.GetValue("factorFx", typeof(double));
            }
            catch (Exception)
            {
                factorFx = 1.0;	// Default-Wert
            }
            try
            {
                // Optional key: when it is missing, the catch below sets 0.
                fxIndex = (int)info.GetValue("fxIndex", typeof(int));
            }
            catch (Exception)
            {
                fxIndex = 0;	// Default-Wert
            }
            try
            {
                // Optional key: when it is missing, the catch below sets false, which selects the
                // calculation without Fx.
                takeFx = (bool)info.GetValue("takeFx", typeof(bool));
            }
            catch (Exception)
            {
                takeFx = false;	// Default-Wert
            }
            try
            {
                // Optional key: when it is missing, the catch below gives a fresh
                // BoundaryDrawProperties so the field is never left null on this path.
                letteringProps = (BoundaryDrawProperties)info.GetValue("letteringProps", typeof(BoundaryDrawProperties));
            }
            catch (Exception)
            {
                letteringProps = new BoundaryDrawProperties();
            }

        }
        #endregion

        #region Properties

        /// <summary>
        /// new Calculation is nessessary? Boundary is calculation bevor
        /// </summary>
        public bool NewCalculationIsNecessary
        {
            // Plain flag. Nothing in this class sets it after construction except copying, so
            // callers are responsible for keeping it current.
            get { return this.newCalculationIsNecessary; }
            set { this.newCalculationIsNecessary = value; }
        }
        #endregion
        #region Methoden

        // {{ Serialisierungsmethoden
        /// <summary>
        /// serialize this object
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">serialization context</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The base entries are written first into the same SerializationInfo. Every key
            // written here must match, letter for letter, the key the serialization constructor
            // reads.
            base.GetObjectData(info, context);

            info.AddValue("data.type", data.type);
            info.AddValue("data.name", data.name);
            info.AddValue("data.name2", data.name2);
            info.AddValue("data.psiTemp", data.psiTemp);
            info.AddValue("data.psiRs", data.psiRs);
            info.AddValue("data.fTemp", data.fTemp);
            info.AddValue("data.fRs", data.fRs);
            info.AddValue("data.color", data.color);

            // Reading works by name, so the order of these calls does not matter.
            // newCalculationIsNecessary is not written.
            info.AddValue("factorFx", factorFx);
            info.AddValue("tableIndex", tableIndex);
            info.AddValue("roomNumber", roomNumber);
            info.AddValue("letteringProps", letteringProps);
            info.AddValue("fxIndex", fxIndex);
            info.AddValue("takeFx", takeFx);
        }
        // }}

        /// <summary>
        /// clone this object
        /// </summary>
        /// <returns>cloned properties</returns>
        public override object Clone()
        {
            // Delegates to the copy constructor, so a clone gets the base values plus everything
            // copied by CopyValuesFrom.
            return new BoundaryPropertries(this);
        }

        // {{ Kopiermethoden
        /// <summary>
        /// copy values from a source to a target
        /// </summary>
        /// <param name="target">target of the copy action</param>
        /// <param name="source">data to copy</param>
        private static void CopyValues(BoundaryPropertries target, BoundaryPropertries source)
        {
            // Copies into the target's own entry, so the two instances do not share one data
            // object.
            target.data.CopyValuesFrom(source.data);
            target.tableIndex = source.tableIndex;
            target.roomNumber = source.roomNumber;
            target.factorFx = source.factorFx;
            target.fxIndex = source.fxIndex;
            target.takeFx = source.takeFx;
            // Fills the target's existing lettering object; the target's reference stays
            // unchanged.
            target.letteringProps.CopyValuesLocalFrom(source.letteringProps);
            target.newCalculationIsNecessary = source.newCalculationIsNecessary;
        }

        /// <summary>
        /// copy values to another destination
        /// </summary>
        /// <param name="destination">destination of the copy action</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // parameter check
            if (destination == null)
            {
                // A null destination is rejected before any copying happens.
                throw new BaseArgumentNullException("destination");
            }
            // do not copy fromn my self
            if (destination == this)
            {
                // Copying an instance onto itself does nothing.
                return;
            }

            // cast 
            BoundaryPropertries target = (BoundaryPropertries)destination;
            if (target == null)
            {
                throw new BaseArgumentException(ResourceHelper.strErrorOnlySameTypesCan, "destination");
            }

            // md value 
            base.CopyValuesTo(destination);

            // my values
            CopyValues(target, this);
        }
        // }}

        /// <summary>
        /// HACK: Hier darf bei einer ObjectSymbol-Referenz keine Exception geworfen werden !!!
        /// </summary>
        public override void OnReconstructReferences()
        {
            try
            {
                base.OnReconstructReferences();
            }
            catch (Exception ex)
            {
                // Any exception from reconstructing base references is logged with its stack trace
                // and swallowed, so this element never passes the error on to the caller.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        // {{ AutoGen - Attribute and Setting Dialog Creation
        /// <summary>
        /// AutoGen - Attribute and Setting Dialog Creation
        /// </summary>
        /// <returns>always true</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // One event-args object is raised first through the adding event and then through the
            // added event, so handlers of both events see the same page arguments.
            AddDialogPagesEventArgs addDialogPagesEventArgs = new AddDialogPagesEventArgs(args);
            this.FireAddingDialogPages(addDialogPagesEventArgs);
            this.FireAddedDialogPages(addDialogPagesEventArgs);
            // Reports true whatever the handlers did.
            return true;
        }
        // }}

        #region Defaults lesen und schreiben

        /// <summary>
        /// read defaults
        /// </summary>
        /// <param name="eventArgs">the event containing data</param>
        /// <returns>true, if successfull</returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                // Without a category nothing is read and the method returns false.
                CyConfigCategory category = eventArgs.ConfigCategory;
                if (category != null)
                {
                    // Each field is passed by ref so the helper can overwrite it in place under
                    // the same key that WriteDefaults uses.
                    PsiThermUtils.GetConfigValueBool(category, "takeFx", ref takeFx);
                    // myColor starts at 0, and the colour is replaced only when a nonzero value
                    // comes back. An ARGB of 0 therefore counts as "no value": a stored value of
                    // 0xFFFF0000 sets opaque red, while a stored 0 keeps the current colour.
                    int myColor = 0;
                    PsiThermUtils.GetConfigValueString(category, "data.name", ref data.name);
                    PsiThermUtils.GetConfigValueString(category, "data.name2", ref data.name2);
                    PsiThermUtils.GetConfigValueDouble(category, "data.psiTemp", ref data.psiTemp);
                    PsiThermUtils.GetConfigValueDouble(category, "data.psiRs", ref data.psiRs);
                    PsiThermUtils.GetConfigValueDouble(category, "data.fTemp", ref data.fTemp);
                    PsiThermUtils.GetConfigValueDouble(category, "data.fRs", ref data.fRs);
                    PsiThermUtils.GetConfigValueInt(category, "data.color", ref myColor);
                    PsiThermUtils.GetConfigValueDouble(category, "factorFx", ref factorFx);
                    if (myColor != 0)
                        data.color = Color.FromArgb(myColor);

                    PsiThermUtils.GetConfigValueInt(category, "tableIndex", ref tableIndex);
                    PsiThermUtils.GetConfigValueInt(category, "fxIndex", ref fxIndex);
                    try
                    {
                        // Lettering defaults are read from the same event args. Any exception
                        // there is swallowed, so the method still returns true.
                        bool retVal = letteringProps.ReadDefaults(eventArgs);
                    }
                    catch
                    {
                    }

                    return true;
                }
                else
                    return false;
            }
            catch (Exception ex)
            {
                // Fields assigned before the exception keep their new values. The error is only
                // logged and reported as false.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// write defaults
        /// </summary>
        /// <param name="eventArgs">the event containing data</param>
        /// <returns>true, if successfull</returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                CyConfigCategory category = eventArgs.ConfigCategory;
                if (category != null)
                {
                    // Mirrors ReadDefaults key for key, so values written here can be read back
                    // there.
                    PsiThermUtils.SetConfigValueBool(category, "takeFx", takeFx);
                    PsiThermUtils.SetConfigValueString(category, "data.name", data.name);
                    PsiThermUtils.SetConfigValueString(category, "data.name2", data.name2);
                    PsiThermUtils.SetConfigValueDouble(category, "data.psiTemp", data.psiTemp);
                    PsiThermUtils.SetConfigValueDouble(category, "data.psiRs", data.psiRs);
                    PsiThermUtils.SetConfigValueDouble(category, "data.fTemp", data.fTemp);
                    PsiThermUtils.SetConfigValueDouble(category, "data.fRs", data.fRs);
                    // The colour is stored as its ARGB integer, which ReadDefaults turns back into
                    // a Color through Color.FromArgb.
                    PsiThermUtils.SetConfigValueInt(category, "data.color", data.color.ToArgb());
                    PsiThermUtils.SetConfigValueDouble(category, "factorFx", factorFx);

                    PsiThermUtils.SetConfigValueInt(category, "tableIndex", tableIndex);
                    PsiThermUtils.SetConfigValueInt(category, "fxIndex", fxIndex);

                    try
                    {
                        // As in ReadDefaults, a failure while writing lettering defaults is
                        // swallowed and does not change the result.
                        bool retVal = letteringProps.WriteDefaults(eventArgs);
                    }
                    catch
                    {
                    }

                    return true;
                }
                else
                    return false;
            }
            catch (Exception ex)
            {
                // Values already written to the category stay there; only the error is logged and
                // false returned.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }
        #endregion

        #endregion
        #region Eigenschaften

        public BoundaryType BoundType
        {
            // Read-only here; the type is set only by the constructors and by copying.
            get { return data.type; }
        }

        public Color BoundColor
        {
            get { return data.color; }
        }
        /// <summary>
        /// Raumnummer an das Element übergeben. 
        /// </summary>
        public int RoomNumber
        {
            get
            {
                // Plain accessor with no range check.
                return this.roomNumber;
            }
            set
            {
                this.roomNumber = value;
            }
        }


        /// <summary>
        /// Wert zur berücksichtigung von Erhöhungen des Rsi-Wertes durch
        /// exponierte Bauteile
        /// </summary>
        /// <remarks>Muss Undokumentiert für den Anwender bleiben </remarks>

        [AssignableProperty(typeof(ResourceHelper), "strFactorFx", AssignablePropertyType.STRING_ARRAY_FT)]
        public double FactorFx
        {
            get
            {
                // The AssignableProperty attribute ties this value to the resource key
                // "strFactorFx". No range check is made on set.
                return this.factorFx;
            }
            set
            {
                this.factorFx = value;
            }
        }

        /// <summary>
        /// indexnumber of the index in B.4108-tab.5
        /// </summary>
        public int FxIndex
        {
            get
            {
                // Plain accessor; -1 and 0 both occur as starting values, as described at the
                // field.
                return this.fxIndex;
            }
            set
            {
                this.fxIndex = value;
            }
        }

        /// <summary>
        /// Bezugsindex
        /// </summary>
        public bool TakeFx
        {
            get
            {
                // Plain accessor for the flag described at the field.
                return this.takeFx;
            }
            set
            {
                this.takeFx = value;
            }
        }

        public double PsiTemp
        {
            // Read-only shortcut to data.psiTemp.
            get { return data.psiTemp; }
        }

        /// <summary>
        /// Exposed under the resource key "strBoundaryData" and has no setter, so the entry itself
        /// can only be replaced by the constructors.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strBoundaryData", AssignablePropertyType.STRING_ARRAY_FT)]
        public Boundary4108Entry Data
        {
            get { return data; }
        }

        /// <summary>
        /// table index part des bs-4108
        /// </summary>
        public int TableIndex
        {
            // Plain accessor with no range check.
            get { return this.tableIndex; }
            set { this.tableIndex = value; }
        }

        /// <summary>
        /// ausführliche Beschriftung verwenden
        /// </summary>
        public bool WithCustomizeLettering
        {
            get
            {
                // Forwards to whichever lettering object is current, so replacing LetteringProps
                // changes what this reports.
                return letteringProps.WithCustomizeLettering;
            }
            set
            {
                letteringProps.WithCustomizeLettering = value;
            }
        }

        /// <summary>
        /// Beschriftung der Bauteile
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strBoundaryDrawProperties", AssignablePropertyType.SINGLE)]
        public BoundaryDrawProperties LetteringProps
        {
            get { return this.letteringProps; }
            // The setter swaps the reference, whereas CopyValues copies into the existing
            // instance.
            set { this.letteringProps = value; }
        }
        #endregion
        #region private Methoden

        /// <summary>
        /// Rückgabe ob neue Berechnung notwendet ist
        /// </summary>
        /// <param name="buffer"></param>
        /// <returns></returns>
        public bool GetNewCalculationIsNecessary(BoundaryPropertries buffer)
        {
            // The two instances differ when any of psiTemp, psiRs, fTemp, fRs or factorFx differs
            // by more than 0.00001. For example, psiTemp 0.05 against 0.050005 differs by 0.000005
            // and counts as equal, while 0.05 against 0.0501 returns true. Names, type, colour,
            // indexes and takeFx are not compared, and buffer must not be null.
            if (Math.Abs(buffer.data.psiTemp - this.data.psiTemp) > 0.00001)
            {
                return true;
            }
            if (Math.Abs(buffer.data.psiRs - this.data.psiRs) > 0.00001)
            {
                return true;
            }
            if (Math.Abs(buffer.data.fTemp - this.data.fTemp) > 0.00001)
            {
                return true;
            }
            if (Math.Abs(buffer.data.fRs - this.data.fRs) > 0.00001)
            {
                return true;
            }
            if (Math.Abs(buffer.factorFx - this.factorFx) > 0.00001)
            {
                return true;
            }
            // All five values lie within the tolerance, so no new calculation is reported.
            return false;
        }
        #endregion

        /// <summary>
        /// test function
        /// </summary>
        /// <param name="index"></param>
        /// <param name="num"></param>
        public void SetLettering2(int index, int num)
        {
        }
    }
}
