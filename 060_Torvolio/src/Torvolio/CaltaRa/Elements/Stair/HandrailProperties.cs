/*
 * Holds the settings for a stair's handrail, foodrail, newels and staves, and moves them between
 * the object, a serialization stream, a dialog's stored defaults and copies of itself. The field
 * initializers set the starting values. The wooden constructor and SetDefaultValues switch the
 * same seven size and enable fields between a wooden set and the starting set. ReadDefaults and
 * WriteDefaults exchange all 26 fields with a configuration category by name. The serialization
 * pair exchanges only 21 of them, so the other five come back from a stream at their starting
 * values.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Stair
{
    /// <summary>
    ///  Stores the handrail properties during layout operation.
    /// </summary>
    [Serializable()]
    public class HandrailProperties : ICloneable, ISerializable, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Top-level switches plus a general offset. These three start as true, false and 0.025 and
        /// are the values ReadDefaults falls back to when an option is absent.
        /// </summary>
        private bool _createHandrail = true;
        private bool _woodenHandrail = false;
        /// <summary>
        /// Not written by GetObjectData, so a deserialized object always has 0.025 here, whatever
        /// the source held.
        /// </summary>
        private double _displacement = 0.025;

        /// <summary>
        /// Upper rail group: enable flag, height, profile form, width and thickness. Only the
        /// thickness is changed by the wooden presets (0.01 becomes 0.05).
        /// </summary>
        private bool _handrail = true;
        private double _handrailHeight = 0.9;
        private eRailform _handrailform = eRailform.Type01;
        private double _handrailWidth = 0.05;
        private double _handrailThickness = 0.01;

        /// <summary>
        /// Lower rail group, with the same layout as the handrail group. The wooden presets turn
        /// the enable flag off and raise the thickness from 0.01 to 0.05, leaving height, form and
        /// width alone.
        /// </summary>
        private bool _foodrail = true;
        private double _foodrailHeight = 0.25;
        private eRailform _foodrailform = eRailform.Type01;
        private double _foodrailWidth = 0.05;
        private double _foodrailThickness = 0.01;

        /// <summary>
        /// Newel group. Width, thickness and diameter are all kept independently of the chosen
        /// form, so switching the form keeps the other sizes. None of these fields is touched by
        /// the wooden presets.
        /// </summary>
        private bool _newel = true;
        private eNewelNStaves _newelform = eNewelNStaves.Square;
        private double _newelWidth = 0.05;
        private double _newelThickness = 0.05;
        private double _newelDiameter = 0.05;

        /// <summary>
        /// The float literal 0f converts to the double 0.0. Like the four fields after it that lack
        /// a serialization key, this value survives only through copy and the dialog defaults.
        /// </summary>
        private double _newelDisplacement = 0f;

        /// <summary>
        /// Staves group. Width, thickness and diameter start at 0.02, or 0.03 under the wooden
        /// presets.
        /// </summary>
        private bool _staves = true;
        private eNewelNStaves _stavesform = eNewelNStaves.Square;
        private double _stavesWidth = 0.02;
        private double _stavesThickness = 0.02;
        private double _stavesDiameter = 0.02;

        /// <summary>
        /// Stored and copied but not serialized, and not changed by the wooden presets.
        /// </summary>
        private double _stavesDistance = 0.12;

        /// <summary>
        /// Under the wooden presets this becomes 0.01, so the wooden variant sits closer than the
        /// 0.015 default.
        /// </summary>
        private double _stavesDisplacement = 0.015;

        /// <summary>
        /// Leaves every field at its initializer value. The other constructors chain here first, so
        /// they only need to override what differs.
        /// </summary>
        public HandrailProperties()
        {
        }

        /// <summary>
        /// Gives the same seven wooden values as SetDefaultValues(true), and also records the
        /// wooden flag, which SetDefaultValues does not. For example, new HandrailProperties(true)
        /// yields HandrailThickness 0.05, Foodrail false and StavesWidth 0.03, while HandrailHeight
        /// stays 0.9 and StavesDistance stays 0.12.
        /// </summary>
        public HandrailProperties(Boolean wooden)
            : this()
        {
            this._woodenHandrail = wooden;
            // With false, only the flag assignment above takes effect, because the remaining
            // fields already hold the non-wooden initializer values.
            if (wooden == true)
            {
                this._handrailThickness = 0.05;
                this._foodrail = false;
                this._foodrailThickness = 0.05;
                this._stavesWidth = 0.03;
                this._stavesThickness = 0.03;
                this._stavesDiameter = 0.03;
                this._stavesDisplacement = 0.01;
            }
        }
        /// <summary>
        /// Runs the default constructor first and then overwrites all 26 fields through copy, so
        /// the result equals the source field for field. A null source throws inside copy.
        /// </summary>
        public HandrailProperties(HandrailProperties source)
            : this()
        {
            copy(this, source);
        }


        #region ISerializable Members 

        /// <summary>
        /// Deserialization constructor. Each entry in the stream overwrites its field by key. Keys
        /// that are missing leave the initializer value, and unknown keys are ignored, so streams
        /// with fewer or extra entries still load.
        /// </summary>
        public HandrailProperties(SerializationInfo info, StreamingContext context)
            : this()
        {
            // Sets these two explicitly before reading, so a stream without Newel or Staves
            // entries ends up with both enabled.
            this._newel = true;
            this._staves = true;
            // Walks the entries in stream order. Because each case assigns a distinct field, the
            // order does not change the outcome.
            SerializationInfoEnumerator seInfo = info.GetEnumerator();
            while (seInfo.MoveNext())
            {
                // Names are matched exactly and case-sensitively. WoodenHandrail, Displacement,
                // NewelDisplacement, StavesDistance and StavesDisplacement have no case here, so
                // they are never read from a stream.
                switch (seInfo.Name)
                {
                    case "CreateHandrail":
                        // GetValue converts the stored entry to the requested type, so the casts
                        // expect entries written with the same keys that GetObjectData uses.
                        this._createHandrail = (Boolean)info.GetValue("CreateHandrail", typeof(bool));
                        break;
                    case "Handrail":
                        this._handrail = (Boolean)info.GetValue("Handrail", typeof(bool));
                        break;
                    case "Handrailform":
                        this._handrailform = (eRailform)info.GetValue("Handrailform", typeof(eRailform));
                        break;
                    case "HandrailHeight":
                        this._handrailHeight = (double)info.GetValue("HandrailHeight", typeof(double));
                        break;
                    case "HandrailWidth":
                        this._handrailWidth = (double)info.GetValue("HandrailWidth", typeof(double));
                        break;
                    case "HandrailThickness":
                        this._handrailThickness = (double)info.GetValue("HandrailThickness", typeof(double));
                        break;
                    case "Foodrail":
                        this._foodrail = (Boolean)info.GetValue("Foodrail", typeof(bool));
                        break;
                    case "Foodrailform":
                        this._foodrailform = (eRailform)info.GetValue("Foodrailform", typeof(eRailform));
                        break;
                    case "FoodrailHeight":
                        this._foodrailHeight = (double)info.GetValue("FoodrailHeight", typeof(double));
                        break;
                    case "FoodrailWidth":
                        this._foodrailWidth = (double)info.GetValue("FoodrailWidth", typeof(double));
                        break;
                    case "FoodrailThickness":
                        this._foodrailThickness = (double)info.GetValue("FoodrailThickness", typeof(double));
                        break;
                    case "Newel":
                        this._newel = (Boolean)info.GetValue("Newel", typeof(bool));
                        break;
                    case "Newelform":
                        this._newelform = (eNewelNStaves)info.GetValue("Newelform", typeof(eNewelNStaves));
                        break;
                    case "NewelWidth":
                        this._newelWidth = (double)info.GetValue("NewelWidth", typeof(double));
                        break;
                    case "NewelThickness":
                        this._newelThickness = (double)info.GetValue("NewelThickness", typeof(double));
                        break;
                    case "NewelDiameter":
                        this._newelDiameter = (double)info.GetValue("NewelDiameter", typeof(double));
                        break;
                    case "Staves":
                        this._staves = (Boolean)info.GetValue("Staves", typeof(bool));
                        break;
                    case "Stavesform":
                        this._stavesform = (eNewelNStaves)info.GetValue("Stavesform", typeof(eNewelNStaves));
                        break;
                    case "StavesWidth":
                        this._stavesWidth = (double)info.GetValue("StavesWidth", typeof(double));
                        break;
                    case "StavesThickness":
                        this._stavesThickness = (double)info.GetValue("StavesThickness", typeof(double));
                        break;
                    case "StavesDiameter":
                        this._stavesDiameter = (double)info.GetValue("StavesDiameter", typeof(double));
                        break;
                }
            }
        }

        /// <summary>
        /// Writes 21 keys, exactly the ones the deserialization constructor reads. The five fields
        /// without keys are not written, so a round trip turns, for example, StavesDistance 0.2
        /// back into 0.12.
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The key strings must stay identical to the case labels in the deserialization
            // constructor. Renaming one side alone silently drops that value on load.
            info.AddValue("CreateHandrail", this._createHandrail);
            info.AddValue("Handrail", this._handrail);
            info.AddValue("Handrailform", this._handrailform);
            info.AddValue("HandrailHeight", this._handrailHeight);
            info.AddValue("HandrailWidth", this._handrailWidth);
            info.AddValue("HandrailThickness", this._handrailThickness);
            info.AddValue("Foodrail", this._foodrail);
            info.AddValue("Foodrailform", this._foodrailform);
            info.AddValue("FoodrailHeight", this._foodrailHeight);
            info.AddValue("FoodrailWidth", this._foodrailWidth);
            info.AddValue("FoodrailThickness", this._foodrailThickness);
            info.AddValue("Newel", this._newel);
            info.AddValue("Newelform", this._newelform);
            info.AddValue("NewelWidth", this._newelWidth);
            info.AddValue("NewelThickness", this._newelThickness);
            info.AddValue("NewelDiameter", this._newelDiameter);
            info.AddValue("Staves", this._staves);
            info.AddValue("Stavesform", this._stavesform);
            info.AddValue("StavesWidth", this._stavesWidth);
            info.AddValue("StavesThickness", this._stavesThickness);
            info.AddValue("StavesDiameter", this._stavesDiameter);
        }
        #endregion // ISerializable Member


        #region ICloneable Members 

        /// <summary>
        /// Goes through the copy constructor, so every field, including the five that serialization
        /// skips, reaches the clone. The fields hold only bools, doubles and the two form types.
        /// </summary>
        public Object Clone()
        {
            return new HandrailProperties(this);
        }
        #endregion // ICloneable Members

        #region Properties

        public bool CreateHandrail 
        { 
            get { return _createHandrail; }
            set { _createHandrail = value; }
        }

        /// <summary>
        /// Setting this only changes the flag. To apply the matching sizes as well, call
        /// SetDefaultValues with the same value.
        /// </summary>
        public bool WoodenHandrail
        {
            get { return _woodenHandrail; }
            set { _woodenHandrail = value; }
        }

        public double Displacement
        {
            get { return _displacement; }
            set { _displacement = value; }
        }

        public bool Handrail
        {
            get { return _handrail; }
            set { _handrail = value; }
        }
        public eRailform Handrailform
        {
            get { return _handrailform; }
            set { _handrailform = value; }
        }
        public double HandrailHeight
        {
            get { return _handrailHeight; }
            set { _handrailHeight = value; }
        }
        public double HandrailWidth
        {
            get { return _handrailWidth; }
            set { _handrailWidth = value; }
        }
        public double HandrailThickness
        {
            get { return _handrailThickness; }
            set { _handrailThickness = value; }
        }

        public bool Foodrail
        {
            get { return _foodrail; }
            set { _foodrail = value; }
        }
        public eRailform Foodrailform
        {
            get { return _foodrailform; }
            set { _foodrailform = value; }
        }
        public double FoodrailHeight
        {
            get { return _foodrailHeight; }
            set { _foodrailHeight = value; }
        }
        public double FoodrailWidth
        {
            get { return _foodrailWidth; }
            set { _foodrailWidth = value; }
        }
        public double FoodrailThickness
        {
            get { return _foodrailThickness; }
            set { _foodrailThickness = value; }
        }

        public bool Newel
        {
            get { return _newel; }
            set { _newel = value; }
        }
        public eNewelNStaves Newelform
        {
            get { return _newelform; }
            set { _newelform = value; }
        }
        public double NewelWidth
        {
            get { return _newelWidth; }
            set { _newelWidth = value; }
        }
        public double NewelThickness
        {
            get { return _newelThickness; }
            set { _newelThickness = value; }
        }
        public double NewelDiameter
        {
            get { return _newelDiameter; }
            set { _newelDiameter = value; }
        }

        public double NewelDisplacement
        {
            get { return _newelDisplacement; }
            set { _newelDisplacement = value; }
        }

        public bool Staves
        {
            get { return _staves; }
            set { _staves = value; }
        }
        public eNewelNStaves Stavesform
        {
            get { return _stavesform; }
            set { _stavesform = value; }
        }
        public double StavesWidth
        {
            get { return _stavesWidth; }
            set { _stavesWidth = value; }
        }
        public double StavesThickness
        {
            get { return _stavesThickness; }
            set { _stavesThickness = value; }
        }
        public double StavesDiameter
        {
            get { return _stavesDiameter; }
            set { _stavesDiameter = value; }
        }

        /// <summary>
        /// The distance between the staves.
        /// </summary>
        public double StavesDistance
        {
            // Unlike most properties, this value is lost on a serialization round trip and reset
            // to 0.12.
            get { return _stavesDistance; }
            set { _stavesDistance = value; }
        }

        public double StavesDisplacement
        {
            get { return _stavesDisplacement; }
            set { _stavesDisplacement = value; }
        }
        #endregion

        #region MemberFunctions

        /// <summary>
        /// Copies field by field from source into thisObj. Both arguments must be non-null. The
        /// assignments are independent, so their order does not matter.
        /// </summary>
        private static void copy(HandrailProperties thisObj, HandrailProperties source)
        {
            thisObj._createHandrail = source._createHandrail;
            thisObj._handrail = source._handrail;
            thisObj._handrailform = source._handrailform;
            thisObj._handrailHeight = source._handrailHeight;
            thisObj._handrailWidth = source._handrailWidth;
            thisObj._handrailThickness = source._handrailThickness;
            thisObj._foodrail = source._foodrail;
            thisObj._foodrailform = source._foodrailform;
            thisObj._foodrailHeight = source._foodrailHeight;
            thisObj._foodrailWidth = source._foodrailWidth;
            thisObj._foodrailThickness = source._foodrailThickness;
            thisObj._newel = source._newel;
            thisObj._newelform = source._newelform;
            thisObj._newelWidth = source._newelWidth;
            thisObj._newelThickness = source._newelThickness;
            thisObj._newelDiameter = source._newelDiameter;
            thisObj._staves = source._staves;
            thisObj._stavesform = source._stavesform;
            thisObj._stavesWidth = source._stavesWidth;
            thisObj._stavesThickness = source._stavesThickness;
            thisObj._stavesDiameter = source._stavesDiameter;
            // These five are the fields that serialization skips. Copying them here is what lets
            // Clone preserve them.
            thisObj._woodenHandrail = source._woodenHandrail;
            thisObj._displacement = source._displacement;
            thisObj._newelDisplacement = source._newelDisplacement;
            thisObj._stavesDistance = source._stavesDistance;
            thisObj._stavesDisplacement = source._stavesDisplacement;
        }

        /// <summary>
        /// Resets only seven fields: handrail thickness, foodrail flag and thickness, and staves
        /// width, thickness, diameter and displacement. All other settings, and the WoodenHandrail
        /// flag, are left as they are.
        /// </summary>
        public void SetDefaultValues(Boolean wooden)
        {
            // Wooden preset, the same values the wooden constructor applies.
            if (wooden == true)
            {
                this._handrailThickness = 0.05;
                this._foodrail = false;
                this._foodrailThickness = 0.05;
                this._stavesWidth = 0.03;
                this._stavesThickness = 0.03;
                this._stavesDiameter = 0.03;
                this._stavesDisplacement = 0.01;
            }
            else
            {
                // Non-wooden preset, the same as the field initializers. SetDefaultValues(false)
                // after SetDefaultValues(true) therefore restores a freshly constructed object's
                // values for these seven fields.
                this._handrailThickness = 0.01;
                this._foodrail = true;
                this._foodrailThickness = 0.01;
                this._stavesWidth = 0.02;
                this._stavesThickness = 0.02;
                this._stavesDiameter = 0.02;
                this._stavesDisplacement = 0.015;
            }
        }
        #endregion // MemberFunctions

        #region ICyDialogDefaultsProvider Members 

        /// <summary>
        /// When a dialog is opened, the stored default values are read using 
        /// this method.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // A null category leaves every field untouched and returns false. Otherwise all 26
            // fields are assigned, and the method returns true.
            CyConfigCategory cat = eventArgs.ConfigCategory;
            bool retVal = true;
            if (cat != null)
            {
                CyConfigOption opt;
                opt = cat.Options["CreateHandrail"];
                // Each option is used only when it exists and has a non-null value. The cast
                // unboxes it, so it must be stored as exactly that type (a boxed float for a
                // double field throws InvalidCastException). Otherwise the field falls back to its
                // initializer value.
                if (opt != null && opt.Value != null)
                    _createHandrail = (bool)opt.Value;
                else
                    _createHandrail = true;

                // WoodenHandrail is read here but does not steer the later fallbacks. A missing
                // HandrailThickness becomes 0.01 even when this reads true.
                opt = cat.Options["WoodenHandrail"];
                if (opt != null && opt.Value != null)
                    this._woodenHandrail = (bool)opt.Value;
                else
                    this._woodenHandrail = false;

                opt = cat.Options["Displacement"];
                if (opt != null && opt.Value != null)
                    this._displacement = (double)opt.Value;
                else
                    this._displacement = 0.025;

                opt = cat.Options["Handrail"];
                if (opt != null && opt.Value != null)
                    _handrail = (bool)opt.Value;
                else
                    _handrail = true;
                opt = cat.Options["HandrailHeight"];
                if (opt != null && opt.Value != null)
                    _handrailHeight = (double)opt.Value;
                else
                    _handrailHeight = 0.9;
                opt = cat.Options["Handrailform"];
                if (opt != null && opt.Value != null)
                    _handrailform = (eRailform)opt.Value;
                else
                    _handrailform = eRailform.Type01;
                opt = cat.Options["HandrailWidth"];
                if (opt != null && opt.Value != null)
                    _handrailWidth = (double)opt.Value;
                else
                    _handrailWidth = 0.05;
                // The fallback 0.01 is the non-wooden value. A category that holds only
                // WoodenHandrail = true therefore gives a wooden flag with non-wooden sizes.
                opt = cat.Options["HandrailThickness"];
                if (opt != null && opt.Value != null)
                    _handrailThickness = (double)opt.Value;
                else
                    _handrailThickness = 0.01;

                opt = cat.Options["Foodrail"];
                if (opt != null && opt.Value != null)
                    _foodrail = (bool)opt.Value;
                else
                    _foodrail = true;
                opt = cat.Options["FoodrailHeight"];
                if (opt != null && opt.Value != null)
                    _foodrailHeight = (double)opt.Value;
                else
                    _foodrailHeight = 0.25;
                opt = cat.Options["Foodrailform"];
                if (opt != null && opt.Value != null)
                    _foodrailform = (eRailform)opt.Value;
                else
                    _foodrailform = eRailform.Type01;
                opt = cat.Options["FoodrailWidth"];
                if (opt != null && opt.Value != null)
                    _foodrailWidth = (double)opt.Value;
                else
                    _foodrailWidth = 0.05;
                opt = cat.Options["FoodrailThickness"];
                if (opt != null && opt.Value != null)
                    _foodrailThickness = (double)opt.Value;
                else
                    _foodrailThickness = 0.01;

                opt = cat.Options["Newel"];
                if (opt != null && opt.Value != null)
                    _newel = (bool)opt.Value;
                else
                    _newel = true;
                opt = cat.Options["Newelform"];
                if (opt != null && opt.Value != null)
                    _newelform = (eNewelNStaves)opt.Value;
                else
                    _newelform = eNewelNStaves.Square;
                opt = cat.Options["NewelWidth"];
                if (opt != null && opt.Value != null)
                    _newelWidth = (double)opt.Value;
                else
                    _newelWidth = 0.05;
                opt = cat.Options["NewelThickness"];
                if (opt != null && opt.Value != null)
                    _newelThickness = (double)opt.Value;
                else
                    _newelThickness = 0.05;
                opt = cat.Options["NewelDiameter"];
                if (opt != null && opt.Value != null)
                    _newelDiameter = (double)opt.Value;
                else
                    _newelDiameter = 0.05;
                // This and StavesDistance are restored here even though serialization does not
                // carry them, so the dialog defaults are their only store across sessions.
                opt = cat.Options["NewelDisplacement"];
                if (opt != null && opt.Value != null)
                    _newelDisplacement = (double)opt.Value;
                else
                    _newelDisplacement = 0f;

                opt = cat.Options["Staves"];
                if (opt != null && opt.Value != null)
                    _staves = (bool)opt.Value;
                else
                    _staves = true;
                opt = cat.Options["Stavesform"];
                if (opt != null && opt.Value != null)
                    _stavesform = (eNewelNStaves)opt.Value;
                else
                    _stavesform = eNewelNStaves.Square;
                opt = cat.Options["StavesWidth"];
                if (opt != null && opt.Value != null)
                    _stavesWidth = (double)opt.Value;
                else
                    _stavesWidth = 0.02;
                opt = cat.Options["StavesThickness"];
                if (opt != null && opt.Value != null)
                    _stavesThickness = (double)opt.Value;
                else
                    _stavesThickness = 0.02;
                opt = cat.Options["StavesDiameter"];
                if (opt != null && opt.Value != null)
                    _stavesDiameter = (double)opt.Value;
                else
                    _stavesDiameter = 0.02;
                opt = cat.Options["StavesDistance"];
                if (opt != null && opt.Value != null)
                    _stavesDistance = (double)opt.Value;
                else
                    _stavesDistance = 0.12;
                opt = cat.Options["StavesDisplacement"];
                if (opt != null && opt.Value != null)
                    _stavesDisplacement = (double)opt.Value;
                else
                    _stavesDisplacement = 0.015;
            }
            else 
            {
                // The object keeps whatever values it had before the call.
                retVal = false;
            }

            return retVal;
        }
        /// <summary>
        /// When a dialog is closed, the current values are stored as default
        /// values using this method.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Stores all 26 fields under the same names ReadDefaults looks up, so a write followed
            // by a read on the same category reproduces every field. Returns false only when the
            // category is null.
            bool retVal = true;
            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat != null)
            {
                CyConfigOption opt;
                // The second indexer argument is true here but absent in ReadDefaults. Any option
                // the indexer still returns as null is skipped, and that field is not stored.
                opt = cat.Options["CreateHandrail", true];
                // The value is stored boxed with its field type, which is the type the casts in
                // ReadDefaults require.
                if (opt != null)
                    opt.Value = _createHandrail;

                opt = cat.Options["WoodenHandrail", true];
                if (opt != null)
                    opt.Value = this._woodenHandrail;

                opt = cat.Options["Displacement", true];
                if (opt != null)
                    opt.Value = this._displacement;

                opt = cat.Options["Handrail", true];
                if (opt != null)
                    opt.Value = _handrail;
                opt = cat.Options["HandrailHeight", true];
                if (opt != null)
                    opt.Value = _handrailHeight;
                opt = cat.Options["Handrailform", true];
                if (opt != null)
                    opt.Value = _handrailform;
                opt = cat.Options["HandrailWidth", true];
                if (opt != null)
                    opt.Value = _handrailWidth;
                opt = cat.Options["HandrailThickness", true];
                if (opt != null)
                    opt.Value = _handrailThickness;

                opt = cat.Options["Foodrail", true];
                if (opt != null)
                    opt.Value = _foodrail;
                opt = cat.Options["FoodrailHeight", true];
                if (opt != null)
                    opt.Value = _foodrailHeight;
                opt = cat.Options["Foodrailform", true];
                if (opt != null)
                    opt.Value = _foodrailform;
                opt = cat.Options["FoodrailWidth", true];
                if (opt != null)
                    opt.Value = _foodrailWidth;
                opt = cat.Options["FoodrailThickness", true];
                if (opt != null)
                    opt.Value = _foodrailThickness;

                opt = cat.Options["Newel", true];
                if (opt != null)
                    opt.Value = _newel;
                opt = cat.Options["Newelform", true];
                if (opt != null)
                    opt.Value = _newelform;
                opt = cat.Options["NewelWidth", true];
                if (opt != null)
                    opt.Value = _newelWidth;
                opt = cat.Options["NewelThickness", true];
                if (opt != null)
                    opt.Value = _newelThickness;
                opt = cat.Options["NewelDiameter", true];
                if (opt != null)
                    opt.Value = _newelDiameter;
                opt = cat.Options["NewelDisplacement", true];
                if (opt != null)
                    opt.Value = _newelDisplacement;

                opt = cat.Options["Staves", true];
                if (opt != null)
                    opt.Value = _staves;
                opt = cat.Options["Stavesform", true];
                if (opt != null)
                    opt.Value = _stavesform;
                opt = cat.Options["StavesWidth", true];
                if (opt != null)
                    opt.Value = _stavesWidth;
                opt = cat.Options["StavesThickness", true];
                if (opt != null)
                    opt.Value = _stavesThickness;
                opt = cat.Options["StavesDiameter", true];
                if (opt != null)
                    opt.Value = _stavesDiameter;
                opt = cat.Options["StavesDistance", true];
                if (opt != null)
                    opt.Value = _stavesDistance;
                opt = cat.Options["StavesDisplacement", true];
                if (opt != null)
                    opt.Value = _stavesDisplacement;
            }
            else 
            {
                // Nothing is stored when there is no category.
                retVal = false;
            }
            return retVal;
        }

        #endregion // ICyDialogDefaultsProvider Members

    }
}
