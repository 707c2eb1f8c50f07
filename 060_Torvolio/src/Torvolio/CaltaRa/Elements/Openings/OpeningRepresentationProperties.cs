/*
 * Holds the representation settings shared by opening elements: how a plan symbol is scaled and
 * offset, the line and hatch styles for top view, section and edges, sill and door display flags,
 * and the full set of options for the measure text drawn with an opening. Values come in through
 * three constructors (fresh defaults, a copy of another instance, or deserialization with
 * version-gated migration), through ReadDefaults from a configuration category, or through
 * CopyValuesTo. GetObjectData and WriteDefaults write them back out. The style sub-objects sit in
 * readonly fields and are never replaced after construction, so every copy path writes into them
 * in place. GetSymbolScaleTransformation turns the scale settings into a matrix, and
 * FormatMeasureValue turns a length into display text, possibly leaving a superscript modifier on
 * this instance that callers read through MeasureTextModifier.
 */
using System;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Openings
{
    /// <summary>
    /// Provides common data and props of representation for all 
    /// opening elements.
    /// </summary>
    [Serializable]
    [ClassVersion(13)]
    public abstract class OpeningRepresentationProperties : BaseProperties, ICyDialogDefaultsProvider
    {
        public OpeningRepresentationProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
        {
            // Marks a fresh instance as carrying the newest data layout, the same value as
            // currentDataVersion.
            this.DataVersion = 13;

            this.representationType = OpeningRepresentationType.Default;

            // With None on both axes GetSymbolScaleTransformation leaves the symbol unscaled, so
            // the 0.0 values have no effect until a mode that uses them is chosen.
            this.scaleWidth = ScaleWidthType.None;
            this.scaleWidthValue = 0.0;

            this.scaleDepth = ScaleDepthType.None;
            this.scaleDepthValue = 0.0;

            // Every style object is allocated here because InternalCopyValues, ReadDefaults,
            // WriteDefaults and GetObjectData use them without null checks.
            myTopViewLineProps = new LineProperties();
            myTopViewFillProps = new HatchFillProperties();
            mySectionLineProps = new LineProperties();
            myInnerEdgeLineProps = new LineProperties();
            myOuterEdgeLineProps = new LineProperties();

            myOffset = new Vector2();
            parentHostFlags = 0;
            // Seeds the measure text style from the global measure properties found for BMeasure
            // with sub type 0. When none are registered, the text props load their own configured
            // defaults instead.
            MeasureProperties global = (MeasureProperties)Application.BaseProps.FindBaseProperties(typeof(BMeasure), 0);
            myMeasureTextProps = new TextProperties(typeof(BaseOpening));

            if (global != null)
            {
                global.TextProps.CopyValuesTo(MeasureTextProps);
            }
            else
            {
                MeasureTextProps.ReadDefaults(new CyDialogDefaultsEventArgs(MeasureTextProps, false));
            }

            // Only the byte ID of the cloned unit's presentation description is kept, in
            // measureUnit.
            Unit unit = (Unit)GlobalConfig.Units[1].Clone();
            measureUnit = unit.PresentationDescription.ID;
            measureFlags = MeasureRepresentation.None;
            // Starts with automatic line length, so MeasureLineLength reports
            // defaultMeasureLineLength (0.5) until AutoMeasureLineLength is turned off.
            lineLength = defaultMeasureLineLength;
            MeasureLineProps = new LineProperties();
            autoLineLength = true;
            measurelineRep = MeasureLineRepresentation.Inside;
            decimalPlaces = 2;
        }

        public OpeningRepresentationProperties(OpeningRepresentationProperties source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            // Fresh sub-objects are required because InternalCopyValues copies values into the
            // destination's existing objects rather than assigning references; without them the
            // copy would dereference null.
            myTopViewLineProps = new LineProperties();
            myTopViewFillProps = new HatchFillProperties();
            mySectionLineProps = new LineProperties();
            myInnerEdgeLineProps = new LineProperties();
            myOuterEdgeLineProps = new LineProperties();
            MeasureLineProps = new LineProperties();
            myMeasureTextProps = new TextProperties(typeof(BaseOpening));
            myOffset = new Vector2();

            // InternalCopyValues does not copy the text modifier, so the copy constructor clones
            // it here. An instance built this way gets its own modifier, while CopyValuesTo leaves
            // the target's modifier as it was.
            if (source.measureTextModifier != null)
            {
                this.measureTextModifier = new V2DTextModifier(source.measureTextModifier);
            }

            source.InternalCopyValues(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OpeningRepresentationProperties"/> class.
        /// </summary>
        /// <param name="b">The serialization info.</param>
        /// <param name="c">The streaming context.</param>
        protected OpeningRepresentationProperties(System.Runtime.Serialization.SerializationInfo b, System.Runtime.Serialization.StreamingContext c) : base(b, c)
        {
            // These defaults are set first because the versioned reads below overwrite them only
            // for data that contains the measure settings. UseMeasureProps sets its bit in
            // measureFlags, and version 13 data then replaces measureFlags entirely.
            MeasureLineProps = new LineProperties();
            lineLength = defaultMeasureLineLength;
            autoLineLength = true;
            UseMeasureProps = true;

            // Keys must match the names GetObjectData writes; nameof yields the field names, which
            // equal those literal keys.
            this.representationType = (OpeningRepresentationType)b.GetValue(nameof(this.representationType), typeof(OpeningRepresentationType));

            this.scaleWidth = (ScaleWidthType)b.GetValue(nameof(scaleWidth), typeof(ScaleWidthType));
            this.scaleWidthValue = (double)b.GetValue(nameof(scaleWidthValue), typeof(double));

            this.scaleDepth = (ScaleDepthType)b.GetValue(nameof(scaleDepth), typeof(ScaleDepthType));
            this.scaleDepthValue = (double)b.GetValue(nameof(scaleDepthValue), typeof(double));

            myTopViewLineProps = (LineProperties)b.GetValue("topViewLineProps", typeof(LineProperties));
            mySectionLineProps = (LineProperties)b.GetValue("sectionLineProps", typeof(LineProperties));
            myInnerEdgeLineProps = (LineProperties)b.GetValue("innerEdgeLineProps", typeof(LineProperties));
            myOuterEdgeLineProps = (LineProperties)b.GetValue("outerEdgeLineProps", typeof(LineProperties));

            // Offset and host flags are read only when DataVersion, as left by the base
            // constructor, is 10 or more.
            if (this.DataVersion >= 10)
            {
                try
                {
                    myOffset = (Vector2)b.GetValue("offset", typeof(Vector2));
                    parentHostFlags = (OpeningRepresentationFlags)b.GetValue("flags", typeof(OpeningRepresentationFlags));
                }
                catch (System.Runtime.Serialization.SerializationException e)
                {
                    // A failed read is logged and the affected values are reset instead of
                    // aborting deserialization. If the offset was read before the flags read
                    // failed, the offset is kept.
                    Logging.Log(this, "Deserialization constructor", e.Message, Torvolio.PrilaZo.LoggingType.Error);

                    if (myOffset == null)
                    {
                        myOffset = new Vector2();
                    }

                    parentHostFlags = 0;
                }
            }
            else
            {
                myOffset = new Vector2();
                parentHostFlags = 0;
            }

            try
            {
                // this is a hack to migrate HatchFillProperties from FillProperties.
                if (this.DataVersion < 12)
                {
                    // Data older than version 12 stored a plain FillProperties under the same key.
                    // A HatchFillProperties is built from it, so the field always holds the newer
                    // type.
                    myTopViewFillProps = new HatchFillProperties((FillProperties)b.GetValue("topViewFillProps", typeof(FillProperties)));
                }
                else
                {
                    myTopViewFillProps = (HatchFillProperties)b.GetValue("topViewFillProps", typeof(HatchFillProperties));
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                // Any failure leaves an empty hatch fill rather than null, since later code uses
                // the object without checking.
                myTopViewFillProps = new HatchFillProperties();
            }

            try
            {
                // The measure settings exist only from version 13 on. For older data they keep the
                // defaults set at the top of this constructor or receive the ones applied in the
                // migration block below. The keys match those GetObjectData writes, including
                // autoMeasureLineLength, measureLineLength, measureLineRep and textModifier.
                if (this.DataVersion > 12)
                {
                    MeasureLineProps = (LineProperties)b.GetValue("measureLineProps", typeof(LineProperties));
                    myMeasureTextProps = (TextProperties)b.GetValue("measureTextProps", typeof(TextProperties));
                    measureFlags = (MeasureRepresentation)b.GetInt32(nameof(measureFlags));
                    this.MeasureUnit = (byte)b.GetByte(nameof(measureUnit));
                    decimalPlaces = b.GetInt32(nameof(decimalPlaces));
                    roundLastPlace05 = b.GetBoolean(nameof(roundLastPlace05));
                    autoLineLength = b.GetBoolean("autoMeasureLineLength");
                    lineLength = b.GetDouble("measureLineLength");
                    measurelineRep = (MeasureLineRepresentation)b.GetInt32("measureLineRep");
                    inverseMeasureLineDir = b.GetBoolean(nameof(inverseMeasureLineDir));
                    superscriptLastPlace = b.GetBoolean(nameof(superscriptLastPlace));
                    measureTextModifier = (V2DTextModifier)b.GetValue("textModifier", typeof(V2DTextModifier));
                    measureInUse = b.GetBoolean(nameof(measureInUse));
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                myTopViewFillProps = new HatchFillProperties();
            }

            #region migrate text and meassure settings from main doc to this props class
            // Measure text props are still null when the data predates version 13 or the read left
            // them unset. They are then seeded the same way as in the default constructor;
            // assigning the readonly field is allowed here because this is still the constructor.
            if (myMeasureTextProps == null)
            {
                MeasureProperties global = (MeasureProperties)Application.BaseProps.FindBaseProperties(typeof(BMeasure), 0);
                myMeasureTextProps = new TextProperties(typeof(BaseOpening));

                if (global != null)
                {
                    global.TextProps.CopyValuesTo(this.myMeasureTextProps);
                }
                else
                {
                    MeasureTextProps.ReadDefaults(new CyDialogDefaultsEventArgs(MeasureTextProps, false));
                }
            }

            // The measure line props were preset at the top, but the versioned read replaces them
            // with whatever the stream held, which can be null, so they are checked again.
            if (MeasureLineProps == null)
            {
                MeasureLineProps = new LineProperties();
            }
            #endregion
        }

        #region public methods

        /// <summary>
        /// Copies every setting into another instance of this class through InternalCopyValues. A
        /// null target throws, copying onto the same reference returns at once, and a CyDialogData
        /// of any other type throws an argument exception. The local named source holds the cast
        /// target.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                return;
            }

            OpeningRepresentationProperties source = destination as OpeningRepresentationProperties;

            if (source == null)
            {
                throw new BaseArgumentException("Parameter has not type 'OpeningRepresentationProperties'.", "destination");
            }

            InternalCopyValues(source);
        }

        /// <summary>
        /// Stamps the current version before the base writes its data, so the stream always carries
        /// version 13 and the deserialization constructor looks for every key written below.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            this.DataVersion = currentDataVersion;
            base.GetObjectData(info, context);

            // These keys are the ones the deserialization constructor asks for.
            // SerializationInfo.GetValue throws when a key is missing, and only the offset, fill
            // and measure reads there are wrapped in try blocks.
            info.AddValue("representationType", this.representationType);
            info.AddValue("scaleWidth", this.scaleWidth);
            info.AddValue("scaleWidthValue", this.scaleWidthValue);
            info.AddValue("scaleDepth", this.scaleDepth);
            info.AddValue("scaleDepthValue", this.scaleDepthValue);

            info.AddValue("topViewLineProps", this.myTopViewLineProps);
            info.AddValue("topViewFillProps", this.myTopViewFillProps);
            info.AddValue("sectionLineProps", this.mySectionLineProps);
            info.AddValue("innerEdgeLineProps", this.myInnerEdgeLineProps);
            info.AddValue("outerEdgeLineProps", this.myOuterEdgeLineProps);

            info.AddValue("offset", this.myOffset);
            info.AddValue("flags", this.parentHostFlags);

            info.AddValue("measureLineProps", this.MeasureLineProps);
            info.AddValue("measureTextProps", this.MeasureTextProps);
            // The measure enums are stored as int so the constructor can read them back with
            // GetInt32.
            info.AddValue("measureFlags", (int)this.measureFlags);
            info.AddValue("measureUnit", this.measureUnit);
            info.AddValue("decimalPlaces", this.decimalPlaces);
            info.AddValue("roundLastPlace05", this.roundLastPlace05);
            info.AddValue("autoMeasureLineLength", this.autoLineLength);
            info.AddValue("measureLineLength", this.lineLength);
            info.AddValue("measureLineRep", (int)this.measurelineRep);
            info.AddValue("inverseMeasureLineDir", this.inverseMeasureLineDir);
            info.AddValue("superscriptLastPlace", this.superscriptLastPlace);
            info.AddValue("measureInUse", this.measureInUse);
            info.AddValue("textModifier", this.measureTextModifier);
        }

        #endregion

        #region public vars

        [AssignableProperty(typeof(ResourceHelper), "strRepType", AssignablePropertyType.Default)]
        public OpeningRepresentationType RepresentationType
        {
            get { return this.representationType; }
            set { this.representationType = value; }
        }

        /// <summary>
        /// The four sill and door switches are bits in the single parentHostFlags value. Each
        /// getter tests its own bit, and each setter sets or clears that bit through an int copy,
        /// leaving the other bits as they were.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strShowSillText", AssignablePropertyType.Default)]
        public bool ShowSillText
        {
            get
            {
                return FlagSet.AllFlagsSet(this.parentHostFlags, OpeningRepresentationFlags.ShowSillText);
            }
            set
            {
                int buf = (int)(parentHostFlags);
                if (value)
                {
                    FlagSet.SetFlag(ref buf, (int)OpeningRepresentationFlags.ShowSillText);
                }
                else
                {
                    FlagSet.RemoveFlag(ref buf, (int)OpeningRepresentationFlags.ShowSillText);
                }
                this.parentHostFlags = (OpeningRepresentationFlags)buf;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "stShowSillTextDimensiosn", AssignablePropertyType.Default)]
        public bool ShowSillTextDimension
        {
            get
            {
                return FlagSet.AllFlagsSet(this.parentHostFlags, OpeningRepresentationFlags.ShowSillTextDimension);
            }
            set
            {
                int buf = (int)(parentHostFlags);
                if (value)
                {
                    FlagSet.SetFlag(ref buf, (int)OpeningRepresentationFlags.ShowSillTextDimension);
                }
                else
                {
                    FlagSet.RemoveFlag(ref buf, (int)OpeningRepresentationFlags.ShowSillTextDimension);
                }
                this.parentHostFlags = (OpeningRepresentationFlags)buf;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShowFinishedSillTHeight", AssignablePropertyType.Default)]
        public bool ShowFinishedSillHeight
        {
            get
            {
                return FlagSet.AllFlagsSet(this.parentHostFlags, OpeningRepresentationFlags.ShowFinishedSillHeight);
            }
            set
            {
                int buf = (int)(parentHostFlags);
                if (value)
                {
                    FlagSet.SetFlag(ref buf, (int)OpeningRepresentationFlags.ShowFinishedSillHeight);
                }
                else
                {
                    FlagSet.RemoveFlag(ref buf, (int)OpeningRepresentationFlags.ShowFinishedSillHeight);
                }
                this.parentHostFlags = (OpeningRepresentationFlags)buf;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureTextProps", AssignablePropertyType.Default)]
        public bool HideDoorSideParts
        {
            get
            {
                return FlagSet.AllFlagsSet(this.parentHostFlags, OpeningRepresentationFlags.HideDoorSideParts);
            }
            set
            {
                int buf = (int)(parentHostFlags);
                if (value)
                {
                    FlagSet.SetFlag(ref buf, (int)OpeningRepresentationFlags.HideDoorSideParts);
                }
                else
                {
                    FlagSet.RemoveFlag(ref buf, (int)OpeningRepresentationFlags.HideDoorSideParts);
                }
                this.parentHostFlags = (OpeningRepresentationFlags)buf;
            }
        }

        public ScaleWidthType ScaleWidth
        {
            get { return this.scaleWidth; }
            set { this.scaleWidth = value; }
        }

        public double ScaleWidthValue
        {
            get { return this.scaleWidthValue; }
            set { this.scaleWidthValue = value; }
        }

        public ScaleDepthType ScaleDepth
        {
            get { return this.scaleDepth; }
            set { this.scaleDepth = value; }
        }

        public double ScaleDepthValue
        {
            get { return this.scaleDepthValue; }
            set { this.scaleDepthValue = value; }
        }

        /// <summary>
        /// There is no setter; the offset changes through ReadDefaults (OffsetX, OffsetY), copying,
        /// or deserialization.
        /// </summary>
        public Vector2 Offset
        {
            get { return this.myOffset; }
        }

		/// <summary>
		/// The style getters have no setters because the fields are readonly; callers change a
		/// style by editing the returned object.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strTopViewLineProps", AssignablePropertyType.GroupLine)]
		public LineProperties TopViewLineProps
        {
            get { return this.myTopViewLineProps; }
        }

		[AssignableProperty(typeof(ResourceHelper), "strTopViewFillProps", AssignablePropertyType.GroupLine)]
		public HatchFillProperties TopViewFillProps
        {
            get { return this.myTopViewFillProps; }
        }

        public LineProperties SectionLineProps
        {
            get { return this.mySectionLineProps; }
        }

		[AssignableProperty(typeof(ResourceHelper), "strInnerEdgeLineProps", AssignablePropertyType.GroupLine)]
		public LineProperties InnerEdgeLineProps
        {
            get { return this.myInnerEdgeLineProps; }
        }

		[AssignableProperty(typeof(ResourceHelper), "strOuterEdgeLineProps", AssignablePropertyType.GroupLine)]
		public LineProperties OuterEdgeLineProps
        {
            get { return this.myOuterEdgeLineProps; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureTextProps", AssignablePropertyType.Tab)]
        public TextProperties MeasureTextProps
        {
            get { return this.myMeasureTextProps; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureUnit", AssignablePropertyType.Default)]
        public byte MeasureUnit
        {
            get { return this.measureUnit; }
            set { this.measureUnit = value; }
        }

        public MeasureRepresentation MeasureFlags
        {
            get { return this.measureFlags; }
            set { this.measureFlags = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureLineProps", AssignablePropertyType.GroupLine)]
        public LineProperties MeasureLineProps { get;set; }

        /// <summary>
        /// Turning the measure on also sets measureInUse, which stays true when the measure is
        /// turned off again. The other measure bits are left untouched either way.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strShowMeasure", AssignablePropertyType.Default)]
        public bool ShowMeasure
        {
            get { return this.measureFlags.HasFlag(MeasureRepresentation.Show); }
            set
            {
                if (value)
                {
                    measureInUse = true;
                    this.measureFlags = this.measureFlags | MeasureRepresentation.Show;
                }
                else
                {
                    this.measureFlags = this.measureFlags & (~MeasureRepresentation.Show);
                }
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureShowUnit", AssignablePropertyType.Default)]
        public bool ShowUnit
        {
            get
            {
                return this.measureFlags.HasFlag(MeasureRepresentation.ShowUnit);
            }
            set
            {
                if (value)
                {
                    this.measureFlags = this.measureFlags | MeasureRepresentation.ShowUnit;
                }
                else
                {
                    this.measureFlags = this.measureFlags & (~MeasureRepresentation.ShowUnit);
                }
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureGlobalUnit", AssignablePropertyType.Default)]
        public bool GlobalUnit
        {
            get
            {
                return this.measureFlags.HasFlag(MeasureRepresentation.GlobalUnit);
            }
            set
            {
                if (value)
                {
                    this.measureFlags = this.measureFlags | MeasureRepresentation.GlobalUnit;
                }
                else
                {
                    this.measureFlags = this.measureFlags & (~MeasureRepresentation.GlobalUnit);
                }
            }
        }

        /// <summary>
        /// When this bit is set, FormatMeasureValue takes unit display, rounding and decimal places
        /// from the global measure properties instead of these values, provided those properties
        /// are found.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strUseMeasureProps", AssignablePropertyType.Default)]
        public bool UseMeasureProps
        {
            get { return this.measureFlags.HasFlag(MeasureRepresentation.UseMeasureProps); }
            set
            {
                if (value)
                {
                    this.measureFlags = this.measureFlags | MeasureRepresentation.UseMeasureProps;
                }
                else
                {
                    this.measureFlags = this.measureFlags & (~MeasureRepresentation.UseMeasureProps);
                }
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureDecimalPlaces", AssignablePropertyType.Default)]
        public int DecimalPlaces
        {
            get { return this.decimalPlaces; }
            set { this.decimalPlaces = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureLineRep", AssignablePropertyType.GroupLine)]
        public MeasureLineRepresentation MeasurelineRep { get => measurelineRep; set => measurelineRep = value; }

        [AssignableProperty(typeof(ResourceHelper), "strMeasureRoundLastPlace05", AssignablePropertyType.Default)]
        public bool RoundLastPlace05 { get => this.roundLastPlace05; set => this.roundLastPlace05 = value; }

        [AssignableProperty(typeof(ResourceHelper), "strAutoMeasurelineLength", AssignablePropertyType.Default)]
        public bool AutoMeasureLineLength { get => this.autoLineLength; set => this.autoLineLength = value; }

        /// <summary>
        /// Example: with autoLineLength true and lineLength 1.2, the getter returns
        /// defaultMeasureLineLength (0.5); turning auto off makes it return 1.2. The setter always
        /// stores lineLength, whatever the auto state.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strMeasurelineLength", AssignablePropertyType.Default)]
        public double MeasureLineLength { get {
                if (!autoLineLength)
                {
                    return this.lineLength;
                }
                else
                {
                    return this.defaultMeasureLineLength;
                }
            }
            set { this.lineLength = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMeasurelineDir", AssignablePropertyType.Default)]
        public bool InverseMeasureLineDir { get => this.inverseMeasureLineDir; set => this.inverseMeasureLineDir = value; }

        [AssignableProperty(typeof(ResourceHelper), "strSuperscriptLastPlace", AssignablePropertyType.Default)]
        public bool SuperscriptLastPlace
        {
            get => this.superscriptLastPlace;
            // Turning the superscript off drops any modifier left by FormatMeasureValue, so an old
            // superscript is not applied to text formatted without it.
            set
            {
                this.superscriptLastPlace = value;
                if(!value)
                {
                    this.measureTextModifier = null;
                }
            }
        }

        /// <summary>
        /// Holds the superscript modification produced by the last FormatMeasureValue call on this
        /// instance, or null.
        /// </summary>
        internal V2DTextModifier MeasureTextModifier
        {
            get => this.measureTextModifier;
            set => this.measureTextModifier = value;
        }

        [AssignableProperty(typeof(ResourceHelper), "strRememberProps", AssignablePropertyType.Default)]
        public bool MeasureInUse
        {
            get => measureInUse;
            set => measureInUse = value;
        }
        #endregion


        #region public methods

        /// <summary>
        /// Reads the defaults from the configuration category of the event args.
        /// </summary>
        /// <param name="eventArgs">The event args.</param>
        /// <returns>
        /// true if successful.
        /// </returns>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Returns false without changing anything when the event args carry no category. Each
            // option in this first block is applied only when it is present with a non-null value,
            // so missing options keep the current values; the casts expect the stored objects to
            // have the matching types.
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                return false;
            }

            CyConfigOption buf;

            buf = category.Options["RepresentationType"];
            if (buf != null && buf.Value != null)
            {
                this.representationType = (OpeningRepresentationType)buf.Value;
            }

            buf = category.Options["ScaleWidth"];
            if (buf != null && buf.Value != null)
            {
                this.scaleWidth = (ScaleWidthType)buf.Value;
            }

            buf = category.Options["ScaleWidthValue"];
            if (buf != null && buf.Value != null)
            {
                this.scaleWidthValue = (double)buf.Value;
            }

            buf = category.Options["ScaleDepth"];
            if (buf != null && buf.Value != null)
            {
                this.scaleDepth = (ScaleDepthType)buf.Value;
            }

            buf = category.Options["ScaleDepthValue"];
            if (buf != null && buf.Value != null)
            {
                this.scaleDepthValue = (double)buf.Value;
            }

            buf = category.Options["OffsetX"];
            if (buf != null && buf.Value != null)
            {
                // The offset is changed component by component, in place, since the field is
                // readonly.
                this.myOffset.x = (double)buf.Value;
            }

            buf = category.Options["OffsetY"];
            if (buf != null && buf.Value != null)
            {
                this.myOffset.y = (double)buf.Value;
            }

            buf = category.Options["Flags"];
            if (buf != null && buf.Value != null)
            {
                this.parentHostFlags = (OpeningRepresentationFlags)buf.Value;
            }

            // The top view line and fill read with whatever PrefixIndex the caller set. The other
            // three line styles share the category, and the indexes 0, 1 and 2 keep their options
            // apart. The index is reset to -1 afterwards for later readers.
            this.myTopViewLineProps.ReadDefaults(eventArgs);
            this.myTopViewFillProps.ReadDefaults(eventArgs);

            eventArgs.PrefixIndex = 0;
            this.mySectionLineProps.ReadDefaults(eventArgs);

            eventArgs.PrefixIndex = 1;
            this.myInnerEdgeLineProps.ReadDefaults(eventArgs);

            eventArgs.PrefixIndex = 2;
            this.myOuterEdgeLineProps.ReadDefaults(eventArgs);

            eventArgs.PrefixIndex = -1;

            // From here on, values come through GetValue with fallbacks, so missing entries reset
            // to the same defaults the main constructor uses instead of keeping the current
            // values.
            this.measureFlags = category.GetValue(
                "measureFlags", MeasureRepresentation.None);
            this.measureUnit = category.GetValue(
                "measureUnit", GlobalConfig.Units[1].DefaultDescription.ID);
            this.decimalPlaces = category.GetValue(
                "decimalPlaces", 2);
            this.roundLastPlace05 = category.GetValue(
                "roundLastPlace05", false);
            this.autoLineLength = category.GetValue(
                "autoMeasureLineLength", true);
            this.lineLength = category.GetValue(
                "measureLineLength", defaultMeasureLineLength);
            this.measurelineRep = category.GetValue(
                "measureLineRep", MeasureLineRepresentation.Inside);
            this.inverseMeasureLineDir = category.GetValue(
                "inverseMeasureLineDir", false);
            this.superscriptLastPlace = category.GetValue(
                "superscriptLastPlace", false);
            // The measure text style is read from the category only when some measure flag is set;
            // otherwise it is copied from the global measure properties.
            if (measureFlags != MeasureRepresentation.None)
             {
                MeasureTextProps.ReadDefaults(eventArgs);
             }
             else
             {
                MeasureProperties global = (MeasureProperties)Application.BaseProps.FindBaseProperties(typeof(BMeasure), 0);
                MeasureTextProps.CopyValuesFrom(global.TextProps);
            }

            // Replaces the measure line object with the stored one, or with a new default one.
            MeasureLineProps = category.GetValue(
                "measureLineProps", new LineProperties());

            return true;
        }


        /// <summary>
        /// Writes the defaults.
        /// </summary>
        /// <param name="eventArgs">Some events args to handle this method.</param>
        /// <returns></returns>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // For the scalar options, each option is fetched with the indexer's second argument
            // set to true and written only when the returned option is not null. Returns false
            // when there is no category, otherwise the result of persisting the configuration.
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                return false;
            }

            CyConfigOption option;

            option = category.Options["RepresentationType", true];
            if (option != null)
            {
                option.Value = this.representationType;
            }

            option = category.Options["ScaleWidth", true];
            if (option != null)
            {
                option.Value = this.scaleWidth;
            }

            option = category.Options["ScaleWidthValue", true];
            if (option != null)
            {
                option.Value = this.scaleWidthValue;
            }

            option = category.Options["ScaleDepth", true];
            if (option != null)
            {
                option.Value = this.scaleDepth;
            }

            option = category.Options["ScaleDepthValue", true];
            if (option != null)
            {
                option.Value = this.scaleDepthValue;
            }

            option = category.Options["OffsetX", true];
            if (option != null)
            {
                option.Value = this.myOffset.x;
            }

            option = category.Options["OffsetY", true];
            if (option != null)
            {
                option.Value = this.myOffset.y;
            }

            option = category.Options["Flags", true];
            if (option != null)
            {
                // Flags are stored as an int; ReadDefaults casts that value back to the flags
                // type.
                option.Value = (int)this.parentHostFlags;
            }

            this.myTopViewLineProps.WriteDefaults(eventArgs);
            this.myTopViewFillProps.WriteDefaults(eventArgs);

            // The same prefix indexes as in ReadDefaults are needed so that each line style is
            // written to the options it is later read from.
            eventArgs.PrefixIndex = 0;
            this.mySectionLineProps.WriteDefaults(eventArgs);

            eventArgs.PrefixIndex = 1;
            this.myInnerEdgeLineProps.WriteDefaults(eventArgs);

            eventArgs.PrefixIndex = 2;
            this.myOuterEdgeLineProps.WriteDefaults(eventArgs);

            eventArgs.PrefixIndex = -1;

            category.SetValue("measureUnit", this.measureUnit);
            category.SetValue("decimalPlaces", this.decimalPlaces);
            category.SetValue("roundLastPlace05", this.roundLastPlace05);
            category.SetValue("autoMeasureLineLength", this.autoLineLength);
            category.SetValue("measureLineLength", this.lineLength);
            category.SetValue("measureLineRep", this.measurelineRep);
            category.SetValue("inverseMeasureLineDir", this.inverseMeasureLineDir);
            category.SetValue("superscriptLastPlace", this.superscriptLastPlace);
			MeasureLineProps.WriteDefaults(eventArgs);

			// The measure text style is written only when a measure flag is set, matching
			// ReadDefaults, which reads it from the category only in that case.
			if (measureFlags != MeasureRepresentation.None)
			{
				MeasureTextProps.WriteDefaults(eventArgs);
			}

			// measureFlags is written after the measure line and text styles, and then all changes
			// are persisted in one call.
			category.SetValue("measureFlags", this.measureFlags);		
		
            return category.Configuration.PersistChanges();
        }

        /// <summary>
        /// 1. Get the bounding box from the symbol.
        /// 2. If ScaleWidth is OpeningWidth, ScaleX = objectWidth / BBoxSymbol.Width.
        /// 3. If ScaleWidth = UseValue, ScaleX = ScaleWidthValue / BBoxSymbol.Width.
        /// 4. If ScaleDepth = ParentDepth, ScaleY = parentDepth / BBoxSymbol.Height.
        /// 5. If ScaleDepth = UseValue, ScaleY = ScaleDepthValue / BBoxSymbol.Height.
        /// 6. Otherwise the scales stay 1.0.
        /// 7. Create the matrix: 
        /// Matrix4 buf = Matrix4.Scaling(ScaleX, ScaleY, 1.0);
        /// buf.PostTranslate(new Vector3(Offset));
        /// </summary>
        /// <param name="symbol">The symbol.</param>
        /// <param name="objectWidth">Width of the object.</param>
        /// <param name="parentDepth">The parent depth.</param>
        public Matrix4 GetSymbolScaleTransformation(V2DObjectList symbol, double objectWidth, double parentDepth)
        {
            
            // Both scales default to 1.0. A null or empty symbol, or one whose bounding box has
            // zero width or height, therefore yields only the offset translation; the size check
            // also keeps the divisions below from dividing by zero.
            double scaleX = 1.0;
            double scaleY = 1.0;

            if (symbol != null && symbol.Count > 0)
            {
                V2DBoundingBox bbSymbol = symbol.GetBoundingBox();

                if (bbSymbol.Width > 0.0 && bbSymbol.Height > 0.0)
                {
                    // Example: for a symbol 2.0 wide, OpeningWidth with objectWidth 0.9 gives
                    // scaleX 0.45, and UseValue with ScaleWidthValue 1.0 gives 0.5.
                    switch (this.scaleWidth)
                    {
                        case ScaleWidthType.OpeningWidth:
                            scaleX = objectWidth / bbSymbol.Width;
                            break;
                        case ScaleWidthType.UseValue:
                            scaleX = this.scaleWidthValue / bbSymbol.Width;
                            break;
                        case ScaleWidthType.None:
                        default:
                            break;
                    }

                    // Depth scaling works the same way on the bounding box height: a symbol 0.5
                    // high in a parent 0.25 deep, with ParentDepth, gives scaleY 0.5.
                    switch (this.scaleDepth)
                    {
                        case ScaleDepthType.None:
                            break;
                        case ScaleDepthType.ParentDepth:
                            scaleY = parentDepth / bbSymbol.Height;
                            break;
                        case ScaleDepthType.UseValue:
                            scaleY = this.scaleDepthValue / bbSymbol.Height;
                            break;
                        default:
                            break;                                
                    }
                }
            }

            // The offset is applied after the scaling, so it is not scaled along with the symbol.
            Matrix4 ret = Matrix4.Scaling(scaleX, scaleY, 1.0);
            ret.PostTranslate(new Vector3(this.myOffset));

            return ret;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Copies every setting from this instance into destination. Plain fields are assigned,
        /// while the readonly style objects and the offset receive their values in place through
        /// CopyValuesTo or CopyValuesFrom, so destination must already hold them. The measure text
        /// modifier is not copied.
        /// </summary>
        private void InternalCopyValues(OpeningRepresentationProperties destination)
        {
            destination.representationType = this.representationType;

            destination.scaleWidth = this.scaleWidth;
            destination.scaleWidthValue = this.scaleWidthValue;
            destination.scaleDepth = this.scaleDepth;
            destination.scaleDepthValue = this.scaleDepthValue;

            this.myTopViewLineProps.CopyValuesTo(destination.myTopViewLineProps);
            this.myTopViewFillProps.CopyValuesTo(destination.myTopViewFillProps);
            this.mySectionLineProps.CopyValuesTo(destination.mySectionLineProps);
            this.myInnerEdgeLineProps.CopyValuesTo(destination.myInnerEdgeLineProps);
            this.myOuterEdgeLineProps.CopyValuesTo(destination.myOuterEdgeLineProps);

            this.myOffset.CopyValuesTo(destination.myOffset);
            destination.parentHostFlags = this.parentHostFlags;

            destination.MeasureTextProps.CopyValuesFrom(this.myMeasureTextProps);
            destination.MeasureLineProps.CopyValuesFrom(this.MeasureLineProps);

            destination.measureFlags = this.measureFlags;
            destination.measureUnit = this.measureUnit;
            destination.decimalPlaces = this.decimalPlaces;
            destination.roundLastPlace05 = this.roundLastPlace05;
            destination.autoLineLength = this.autoLineLength;
            // Goes through the property setter, which only stores lineLength; the auto flag copied
            // just above decides what the getter later returns.
            destination.MeasureLineLength = lineLength;
            destination.measurelineRep = this.measurelineRep;
            destination.inverseMeasureLineDir = this.inverseMeasureLineDir;

            // The protected default length is copied too, so a destination whose subclass set
            // another default takes this instance's value.
            destination.defaultMeasureLineLength = this.defaultMeasureLineLength;
            destination.superscriptLastPlace = this.superscriptLastPlace;
            destination.measureInUse = this.measureInUse;
        }

        /// <summary>
        /// Formats dataValue for an opening's measure text using the settings of oRP, which may be
        /// a different instance. Only the superscript flag and the resulting text modifier belong
        /// to this instance. The unit object passed in is changed when oRP does not use the global
        /// unit.
        /// </summary>
        internal string FormatMeasureValue(double dataValue, OpeningRepresentationProperties oRP, Unit oDataUnit)
        {
            // The previous modifier is cleared first, so after this call it is non-null only when
            // this call appended a superscript digit.
            measureTextModifier = null;
            if (!oRP.GlobalUnit)
            {
                oDataUnit.SetPresentationDescription(oRP.MeasureUnit);
            }
            string ret;
            // The token of the presentation unit decides both the suffix and whether the
            // superscript branch runs. dataValue is converted to that unit before any rounding.
            string suffix = oDataUnit.PresentationDescription.Token;
            dataValue = oDataUnit.GetPresentationValue(dataValue);
            bool displayUnit = oRP.MeasureFlags.HasFlag(MeasureRepresentation.ShowUnit);
            bool round = oRP.RoundLastPlace05;
            int decPlaces = oRP.DecimalPlaces;
            // When UseMeasureProps is set and the global measure properties are found, their unit
            // display, rounding and decimal places override oRP's; the unit itself still comes
            // from above.
            if (oRP.MeasureFlags.HasFlag(MeasureRepresentation.UseMeasureProps))
            {
                MeasureProperties global = Application.BaseProps.FindBaseProperties(typeof(BMeasure), 0) as MeasureProperties;
                if (global != null)
                {
                    displayUnit = global.ShowMeasureUnit;
                    round = global.RoundLastPlace05;
                    decPlaces = global.DecimalPlaces;
                }
            }
            // Units flagged for imperial formatting are formatted by the unit itself, so the
            // decimal places and the half-step rounding below do not apply to them.
            if (oDataUnit.ShouldBeFormattedImperial)
            {
                ret = oDataUnit.FormatValue(dataValue, false);
            }
            else
            {
                double automatedValue = Torvolio.CyMath.Util.Round(dataValue, decPlaces);
                // Rounds so the last shown digit becomes 0 or 5. With decPlaces 2, stepSize is 10:
                // 1.234 truncates to 1.2 and leaves 0.34 steps, which lies in [0.25, 0.75), so
                // 0.05 is added to give 1.25. 1.28 leaves 0.8 and becomes 1.3, shown as 1.30. 1.21
                // leaves 0.1 and shows as 1.20.
                if (round)
                {
                    double stepSize = Math.Pow(10, decPlaces - 1);

                    automatedValue = Math.Truncate(dataValue * stepSize) / stepSize;
                    double lastStep = dataValue - automatedValue;
                    lastStep = lastStep * stepSize;
                    double absStep = Torvolio.CyMath.Util.Round(Math.Abs(lastStep), 2);
                    if (absStep >= 0.25 && absStep < 0.75)
                    {
                        automatedValue += 0.5 / stepSize;
                    }
                    else if (absStep >= 0.75)
                    {
                        automatedValue += 1.0 / stepSize;
                    }
                }
                // Builds a format string such as {0:F2} from the decimal places; the doubled
                // braces keep the outer placeholder literal.
                ret = string.Format(string.Format("{{0:F{0}}}", decPlaces), automatedValue);
            }
            // With the m token and superscript enabled on this instance, the text built above is
            // replaced by a fixed format that ignores decPlaces and round. Values below 1 are
            // shown multiplied by 100 as whole numbers, and other values with two decimals; either
            // may get a trailing superscript 5.
            if (suffix == "m" && superscriptLastPlace)
            {
                bool roundedBy5 = false;
                double longValue;
                // Example: 0.874 becomes 87.4, 87 is kept, and the 0.4 remainder lies in [0.25,
                // 0.75), so the text becomes 875 with the final 5 superscript. 0.878 leaves 0.8
                // and gives 88 instead.
                if (Torvolio.CyMath.Util.Abs(dataValue) < 1)
                {
                     longValue = Torvolio.CyMath.Util.Round(dataValue, 3) * 100;
                    int round2decPlaces = (int)Math.Truncate(longValue);
                    double absStep = Torvolio.CyMath.Util.Round(Math.Abs((dataValue * 100) - Math.Truncate(longValue)), 2);
                    if (absStep >= 0.25 && absStep < 0.75)
                    {
                        roundedBy5 = true;
                    }
                    else if (absStep >= 0.75)
                    {
                        round2decPlaces += 1;
                    }
                    ret = string.Format("{0:G}", round2decPlaces);
                }
                else
                {
                    // Example: 1.236 truncates to 1.23 with 0.6 hundredths left, giving 1.235 with
                    // the 5 superscript. 1.238 leaves 0.8 and becomes 1.24, and 1.232 leaves 0.2
                    // and stays 1.23.
                    double stepSize = Math.Pow(10, 2);

                    longValue = Math.Truncate(dataValue * stepSize) / stepSize;
                    double lastStep = dataValue - longValue;
                    lastStep = lastStep * stepSize;
                    double absStep = Torvolio.CyMath.Util.Round(Math.Abs(lastStep), 2);
                    if (absStep >= 0.25 && absStep < 0.75)
                    {
                        roundedBy5 = true;
                    }
                    else if (absStep >= 0.75)
                    {
                        longValue += 1.0 / stepSize;
                    }
                    ret = string.Format("{0:F2}", longValue);
                }
                // The appended 5 is the last character, so its index is Length - 1, and the
                // modifier records that position for drawing the text.
                if (roundedBy5)
                {
                    ret += "5";
                    int posToSuperscript = ret.Length - 1;
                    measureTextModifier = new V2DTextModifier();
                    measureTextModifier.AddModification(posToSuperscript, V2DTextModificationType.Superscript);
                }
            }
            // The unit token is appended after any superscript digit, so the recorded position
            // still points at the 5.
            if (displayUnit)
            {
                ret += " " + suffix;
            }
            return ret;
        }
        #endregion

        #region private vars

        /// <summary>
        /// Written by GetObjectData as the data version. The deserialization constructor compares
        /// the stored version against 10 and 12 to decide which keys exist.
        /// </summary>
        private const int currentDataVersion = 13;

        /// <summary>
        /// Returned by MeasureLineLength while the length is automatic, and used as the fallback in
        /// ReadDefaults. It is protected, so subclasses can set another value, and
        /// InternalCopyValues copies it.
        /// </summary>
        protected double defaultMeasureLineLength = 0.5;

        private OpeningRepresentationType representationType;

        private ScaleWidthType scaleWidth;
        private double scaleWidthValue;

        private ScaleDepthType scaleDepth;
        private double scaleDepthValue;

        /// <summary>
        /// These objects stay the same for the life of the instance once construction ends, so
        /// every copy path writes into them instead of replacing them.
        /// </summary>
        private readonly LineProperties myTopViewLineProps;
        private readonly HatchFillProperties myTopViewFillProps;
        private readonly LineProperties mySectionLineProps;
        private readonly LineProperties myInnerEdgeLineProps;
        private readonly LineProperties myOuterEdgeLineProps;

        private readonly Vector2 myOffset;
        /// <summary>
        /// Bit set read and written by the sill and door properties. It is serialized under flags
        /// and stored in configuration as the int option Flags.
        /// </summary>
        private OpeningRepresentationFlags parentHostFlags;

        private readonly TextProperties myMeasureTextProps;
        private byte measureUnit;
        /// <summary>
        /// Bit set of MeasureRepresentation. The value None, meaning no bit is set, is what
        /// ReadDefaults and WriteDefaults test to decide whether to handle the measure text style.
        /// </summary>
        private MeasureRepresentation measureFlags;

        private int decimalPlaces;
        private bool roundLastPlace05;
        private bool autoLineLength;
        private double lineLength;
        private MeasureLineRepresentation measurelineRep;
        private bool inverseMeasureLineDir;
        private bool superscriptLastPlace;
        /// <summary>
        /// Superscript modification from the last FormatMeasureValue call. It is cleared when
        /// SuperscriptLastPlace is turned off, cloned by the copy constructor, and serialized under
        /// textModifier.
        /// </summary>
        private V2DTextModifier measureTextModifier;
        private bool measureInUse;
        #endregion

        #region public flags

        /// <summary>
        /// These values are stored in serialized data and in configuration, so changing them
        /// changes the meaning of saved data. The getters test with AllFlagsSet on a single bit.
        /// </summary>
        [Flags()]
        public enum OpeningRepresentationFlags
        {
            /// <summary>
            /// The show sill text flag
            /// </summary>
            ShowSillText = 0x00000001,

            /// <summary>
            /// The show sill text dimension flag
            /// </summary>
            ShowSillTextDimension = 0x00000002,

            /// <summary>
            /// The show finished sill height flag
            /// </summary>
            ShowFinishedSillHeight = 0x00000004,

            /// <summary>
            /// The hide door side parts
            /// </summary>
            HideDoorSideParts = 0x00000010,
        }

        /// <summary>
        /// Stored as an int in serialized data and in configuration. ShowMeasure, ShowUnit,
        /// GlobalUnit and UseMeasureProps each toggle one bit without touching the others.
        /// </summary>
        [Flags()]
        public enum MeasureRepresentation
        {
            None = 0x00000000,
            Show = 0x00000001,
            ShowUnit = 0x00000002,
            UseMeasureProps = 0x00000004,
            GlobalUnit = 0x00000008,
            // The callers name these; each has its own value.
            MeasureRepresentationDisplayOnlyNominalDimension = 1 << 4,
        }

        #endregion

        /// <summary>
        /// Chooses how GetSymbolScaleTransformation derives scaleX; any value not listed falls
        /// through to no scaling.
        /// </summary>
        public enum ScaleWidthType
        {
            /// <summary>
            /// The defined symbol will not be scaled.
            /// </summary>
            None = 0,
            /// <summary>
            /// The scale is calculated, Where the width of opening equals
            /// the bounding box of symbol. 
            /// </summary>
            OpeningWidth = 1,
            /// <summary>
            /// The scale is calculated, Where the ScaleWidthValue equals
            /// the bounding box of symbol.
            /// </summary>
            UseValue = 2
        }

        /// <summary>
        /// Chooses how GetSymbolScaleTransformation derives scaleY from the symbol's bounding box
        /// height; any value not listed leaves it at 1.0.
        /// </summary>
        public enum ScaleDepthType
        {
            /// <summary>
            /// The defined symbol will not be scaled.
            /// </summary>
            None = 0,
            /// <summary>
            /// The scale is calculated, Where the depth of parent element
            /// equals the height of the symbol's bounding box.
            /// </summary>
            ParentDepth = 1,
            /// <summary>
            /// The scale is calculated, Where the ScaleDepthValue equals
            /// the height of the symbol's bounding box.
            /// </summary>
            UseValue = 2,
        }

        /// <summary>
        /// The measurement line representation type.
        /// </summary>
        public enum MeasureLineRepresentation
        {
            /// <summary>
            /// The measurement line is positioned outside the element.
            /// </summary>
            Outside = 0,
            /// <summary>
            /// The measurement line is positioned overlapping of 
            /// half inside and half outside.
            /// </summary>
            Overlapping = 1,
            /// <summary>
            /// The measurement line is positioned inside the element.
            /// </summary>
            Inside = 2,
            // The callers name these; each stands for the position it names.
            MeasureLineRepresentationHalfOverlappingOpening = Overlapping, MeasureLineRepresentationInsideOfOpening = Inside, MeasureLineRepresentationOutsideOfOpening = Outside,
        }
    }
}
