using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Drawing;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Resources;

namespace Torvolio.CyGUI.Drawing
{
    /// <summary>
    /// The data for a user line.
    /// </summary>
    [Serializable, ClassVersion(10)]
    public class LineProperties : CyDialogData, ICyDialogDefaultsProvider
    {

        #region Properties


        /// <summary>
        /// Shared by every instance. It stays null until LoadUserTypes runs, so UserLines,
        /// AddUserLinePen, RemoveUserLinePen, WriteUserTypes and deserializing a line with a user
        /// pattern all require LoadUserTypes to have been called first.
        /// </summary>
        private static System.Collections.Generic.List<LineData> _lines;
        /// <summary>
        /// The user defined line types.
        /// </summary>
        public static System.Collections.Generic.List<LineData> UserLines
        {
            // The live list is returned, not a copy. Changes made by callers are written to disk
            // only by AddUserLinePen, RemoveUserLinePen or WriteUserTypes.
            get { return _lines; }
        }
        #endregion

        #region .ctor


        /// <summary>
        /// Shared instances. AssignValuesTo refuses to write into either of them, so copying values
        /// into Empty or Default leaves them unchanged.
        /// </summary>
        public static readonly LineProperties Empty = new LineProperties(LineStyle.Empty);
        public static readonly LineProperties Default = new LineProperties();


        /// <summary>
        /// .ctor - initialize a instance.
        /// </summary>
        public LineProperties()
            : this(LineStyle.Solid, 0.25f, Color.Black)
        {
        }

        /// <summary>
        /// .ctor - initialize a instance.
        /// </summary>
        /// <param name="lineStyle"> the line style.</param>

        public LineProperties(LineStyle lineStyle)
            : this(lineStyle, 0.25f, Color.Black)
        {
        }

        /// <summary>
        /// .ctor - initialize a instance.
        /// </summary>
        /// <param name="lineWidth"> the line width.</param>
        /// <param name="lineColor"> the line color.</param>

        public LineProperties(float lineWidth, Color lineColor)
            : this(LineStyle.Solid, lineWidth, lineColor)
        {
        }

        /// <summary>
        /// .ctor - initialize a instance.
        /// </summary>
        /// <param name="lineStyle"> the line style.</param>
        /// <param name="lineWidth"> the line width.</param>
        /// <param name="lineColor"> the line color.</param>

        public LineProperties(LineStyle lineStyle, float lineWidth, Color lineColor)
        {
            _lineStyle = lineStyle;
            // A new instance always starts with a solid dash style, no user pattern and no
            // filling, whatever line style is passed in.
            _penStyle = PenStyle.Solid;
            _lineColor = lineColor;
            // The width is stored as given, in millimetres, without the MinPenWidth clamp that the
            // Width setter applies. A width of 0 or below therefore survives construction.
            _width = lineWidth;
            // The LineStyle setter is bypassed here, so a Filled style from this constructor
            // starts with null FillProperties. CreatePenInternal then falls back to a colour pen.
            _fillProperties = null;
        }

        /// <summary>
        /// .ctor - creates a copy of the given object.
        /// </summary>
        /// <param name="lineProps"> the data to copy
        ///   <para>
        /// The exception that is thrown when a null reference 
        ///   (Nothing in Visual Basic) is passed to a method that 
        ///   does not accept it as a valid argument.
        ///   </para></param>

        public LineProperties(LineProperties lineProps)
            : base(lineProps)
        {
            // The base copy constructor has already run with lineProps by the time this check is
            // reached, so a null argument reaches the base before this exception is thrown.
            if (lineProps == null) throw new BaseArgumentNullException("lineProps");
            lineProps.AssignValuesTo(this);
        }

        /// <summary>
        /// .ctor - Deserialization constructor.
        /// </summary>
        /// <param name="info"> the serialization info.</param>
        /// <param name="context"> the serialization context.</param>

        protected LineProperties(SerializationInfo info, StreamingContext context)
        {
            // Entries are read by name, so the order of entries does not matter and unknown names
            // are ignored. Any entry missing from older data leaves its field at the type default.
            // The end cap is not stored, so a deserialized instance keeps its initial value of
            // Round.
            try
            {
                // Any exception while reading is swallowed, so a damaged entry stops reading only
                // the entries after it. Fields read before the failure are kept.
                SerializationInfoEnumerator enumerator = info.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    switch (enumerator.Name)
                    {
                        case "LineStyle":
                            _lineStyle = (LineStyle)info.GetValue("LineStyle",
                                                                typeof(LineStyle));
                            break;
                        case "PenStyle":
                            _penStyle = (PenStyle)info.GetValue("PenStyle",
                                                                typeof(PenStyle));
                            break;
                        case "LineColor":
                            _lineColor = (Color)info.GetValue("LineColor",
                                                                typeof(Color));
                            break;
                        case "Width":
                            _width = (float)info.GetValue("Width",
                                                                typeof(float));
                            break;
                        case "FillProperties":
                            _fillProperties = (FillProperties)info.GetValue("FillProperties",
                                                                typeof(FillProperties));
                            break;
                        case "userPenstyle":
                            // A user pattern that cannot be read is dropped on its own, so the
                            // rest of the entries are still read.
                            try
                            {
                                _userPenstyle = info.GetValue("userPenstyle", typeof(LineData)) as LineData;
                            }
                            catch
                            {
                            }
                            break;
                        case "useSymbol":
                            _useSymbol = info.GetBoolean("useSymbol");
                            break;
                    }
                }
            }
            catch
            { }
            // A stored user pattern is only a reference by LineGuid. Its values are refreshed from
            // the currently loaded UserLines entry. If no loaded entry has that LineGuid, the
            // pattern is cleared and the dash style falls back to Solid. A stale pattern from the
            // file is therefore never kept.
            if (_userPenstyle != null)
            {
                bool found = false;
                foreach (LineData ld in UserLines)
                {
                    if (ld.LineGuid == _userPenstyle.LineGuid)
                    {
                        // Values are copied into the deserialized LineData, so this instance does
                        // not share the object held in UserLines.
                        _userPenstyle.CopyValuesFrom(ld);
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    _userPenstyle = null;
                    _penStyle = PenStyle.Solid;
                }
            }
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the line style.
        ///   <para>
        /// This Type is a enumeration: 
        /// The style of a line defines whether it is solid, a solid line with
        /// filling or not drawn (empty).  Empty lines aren't drawn at all but
        /// they can have area filling.
        ///   </para>
        /// </summary>

        [AssignableProperty(typeof(ResourceHelper), "strLineStyle", AssignablePropertyType.All)]
        public LineStyle LineStyle
        {
            get { return _lineStyle; }
            set
            {
                this._lineStyle = value;
                // Switching to Filled makes sure a fill exists, so pens and defaults code can rely
                // on it. Switching away keeps the existing fill, so toggling the style back and
                // forth does not lose it.
                if (this._lineStyle == LineStyle.Filled && this._fillProperties == null)
                    this._fillProperties = new FillProperties();
            }
        }

        /// <summary>
        /// Gets or sets the pen style.
        ///   <para>
        /// This Type is a enumeration: 
        ///   </para>
        /// </summary>

        [AssignableProperty(typeof(ResourceHelper), "strPenStyle", AssignablePropertyType.All)]
        public PenStyle PenStyle
        {
            get { return _penStyle; }
            set { this._penStyle = value; }
        }

        /// <summary>
        /// Gets or sets the line color.
        ///   <para>
        /// This Type is a structure: 
        /// Represents an ARGB (alpha, red, green, blue) color.
        ///   </para>
        /// </summary>

        [AssignableProperty(typeof(ResourceHelper), "strColor", AssignablePropertyType.All)]
        public Color LineColor
        {
            get { return _lineColor; }
            set { this._lineColor = value; }
        }

        /// <summary>
        /// Gets or sets the line width.
        ///   <para>
        /// This Type is a floating point: 
        /// Represents a  single-precision floating point number.
        ///   </para>
        /// </summary>

        [AssignableProperty(typeof(ResourceHelper), "strLineWidth", AssignablePropertyType.All)]
        public float Width
        {
            get { return _width; }
            set
            {
                _width = value;
                // Widths are clamped to MinPenWidth (0.01 mm). For example, setting 0 or -1 stores
                // 0.01. The hairline pen is created through a separate path and is not affected.
                if (_width < MinPenWidth)
                {
                    _width = MinPenWidth;
                }
            }
        }

        /// <summary>
        /// Gets or sets the filling properties.
        /// </summary>

        [AssignableProperty(typeof(ResourceHelper), "strFillProperties", AssignablePropertyType.None)]
        public FillProperties FillProperties
        {
            get { return _fillProperties; }
            set
            {
                // Assigning null disposes the current fill. Assigning a value copies it into the
                // existing fill, or into a new one, so this instance never holds the caller's
                // object and the caller keeps ownership of what it passed.
                if (value == null)
                {
                    if (_fillProperties != null)
                    {
                        _fillProperties.Dispose();
                        _fillProperties = null;
                    }
                }
                else
                {
                    if (_fillProperties != null)
                    {
                        _fillProperties.CopyValuesFrom(value);
                    }
                    else
                    {
                        _fillProperties = new FillProperties(value);
                    }
                }
            }
        }

        /// <summary>
        /// Get the last created pen.
        ///   <para>
        /// This Type is a class: 
        /// Defines an object used to draw lines and curves.
        ///   </para>
        /// </summary>

        public Pen LastCreatedPen
        {
            // Only a reference to the most recent pen. This class does not dispose it. It may be
            // null for an Empty style.
            get { return _lastCreatedPen; }
        }

        /// <summary>
        /// Gets or sets if a symbol should be created
        /// </summary>
        public bool UseSymbol
        {
            get { return _useSymbol; }
            set { this._useSymbol = value; }
        }
        #endregion

        #region Methodes


        /// <summary>
        /// Creates a pen for drawing lines and curves.
        ///   <para>
        /// This Type is a class: 
        /// Defines an object used to draw lines and curves.
        ///   </para>
        /// </summary>
        /// <param name="graphics">parameter of type 
        /// <see cref="Graphics"/>, needed to create the pen.
        /// The resulting pen will be destination-independent, and 
        /// suited for Windows Metafiles. For more information about page 
        /// coordinate space and this method, see Transformations.
        /// </param>

        public Pen CreatePen(Graphics graphics)
        {
            // The returned pen belongs to the caller, who must dispose it. It is null when the
            // line style is Empty.
            if (graphics == null) throw new BaseArgumentNullException("graphics");
            float penWidth = this.GetPenWidth(graphics);
            Pen p = this.CreatePenInternal(penWidth);
            _lastCreatedPen = p;
            return p;
        }

        /// <summary>
        /// Creates a pen for hairlines.
        ///   <para>
        /// This Type is a class: 
        /// Defines an object used to draw lines and curves.
        ///   </para>
        /// </summary>

        public Pen CreateHairlinePen(Color curLineColor)
        {
            // A width of 0 makes GDI+ draw the thinnest line the device allows, one pixel,
            // whatever the page unit or scale. For that reason no Graphics is needed here.
            Pen p = this.CreatePenInternal(0f, curLineColor);
            _lastCreatedPen = p;
            return p;
        }

        /// <summary>
        /// Returns an pen created from the attribute values.
        ///   <para>
        /// This Type is a class: 
        /// Defines an object used to draw lines and curves.
        ///   </para>
        /// </summary>
        /// <param name="graphics">parameter of type 
        /// <see cref="Graphics"/>, needed to create the pen.
        /// The resulting pen will be destination-independent, and 
        /// suited for Windows Metafiles. For more information about page 
        /// coordinate space and this method, see Transformations.
        /// </param>

        public Pen GetPen(Graphics graphics)
        {
            if (graphics == null) throw new BaseArgumentNullException("graphics");
            float penWidth = this.GetPenWidth(graphics);
            Pen p = this.CreatePenInternal(penWidth);
            _lastCreatedPen = p;
            return p;
        }

        /// <summary>
        /// Returns an pen created from the attribute values.
        ///   <para>
        /// This Type is a class: 
        /// Defines an object used to draw lines and curves.
        ///   </para>
        /// </summary>
        /// <param name="graphics">parameter of type 
        /// <see cref="Graphics"/>, needed to create the pen.
        /// The resulting pen will be destination-independent, and 
        /// suited for Windows Metafiles. For more information about page 
        /// coordinate space and this method, see Transformations.
        /// </param>
        /// <param name="curLineWidth"> current line width.</param>
        /// <param name="curLineColor"> current line color.</param>

        public Pen GetPen(Graphics graphics, float curLineWidth, Color curLineColor)
        {
            if (graphics == null) throw new BaseArgumentNullException("graphics");
            // The width passed in overrides the stored Width and is converted from millimetres as
            // given, without the MinPenWidth clamp.
            float penWidth = ConvertPenWidth(graphics, curLineWidth);
            Pen p = this.CreatePenInternal(penWidth, curLineColor);
            _lastCreatedPen = p;
            return p;
        }

        /// <summary>
        /// Set the Pen style to the given Pen
        /// </summary>
        /// <param name="pen">the pen.</param>

        public void SetPenStyle(Pen pen)
        {
            if (pen == null) return;
            // A user pattern is used only when it has at least two entries, one dash and one gap.
            // With fewer entries the enumerated PenStyle is used instead.
            if (_userPenstyle == null || _userPenstyle.UserLinePattern == null || _userPenstyle.UserLinePattern.Length < 2)
            {
                switch (this.PenStyle)
                {
                    case PenStyle.Solid:
                        pen.DashStyle = DashStyle.Solid;
                        break;

                    case PenStyle.Dash:
                        pen.DashStyle = DashStyle.Dash;
                        break;

                    case PenStyle.Dot:
                        pen.DashStyle = DashStyle.Dot;
                        break;

                    case PenStyle.DashDot:
                        pen.DashStyle = DashStyle.DashDot;
                        break;

                    case PenStyle.DashDotDot:
                        pen.DashStyle = DashStyle.DashDotDot;
                        break;

                    // Any PenStyle value without its own case is drawn solid, so pens are always
                    // created even for values this switch does not know.
                    default:
                        pen.DashStyle = DashStyle.Solid;
                        break;
                }
            }
            else
            {
                // A user pattern with FixedLength set leaves the pen's dash style untouched, so
                // the pen keeps the Solid style it was created with. Pattern entries are multiples
                // of the pen width, as GDI+ defines for DashPattern.
                if (_userPenstyle != null && _userPenstyle.FixedLength == false)
                    pen.DashPattern = _userPenstyle.UserLinePattern;
            }
        }

        /// <summary>
        /// Load user defined lines if they are existing
        /// </summary>
        public static void LoadUserTypes()
        {
            // The list is replaced each time, so calling this again reloads it instead of adding
            // duplicates. Predefined lines are loaded first, so they come before user lines in the
            // list.
            _lines = new System.Collections.Generic.List<LineData>();
            // read the predefined lines
            LoadTypesFromFile(
                System.IO.Path.Combine(GlobalConfig.AppCulturePath, Strings.filLineTypes), true);
            // read the user lines
            LoadTypesFromFile(
                System.IO.Path.Combine(GlobalConfig.GetLocalStoragePath(CyConfigStorageType.LocalUser, true), Strings.filUserLineTypes), false);

        }

        /// <summary>
        /// Load user defined lines if they are existing
        /// </summary>
        public static void LoadTypesFromFile(string fileName, bool preDefinedLines)
        {
            // A missing file adds nothing and is not an error.
            if (!System.IO.File.Exists(fileName)) return;

            // Each subcategory of the first root category is one line type.
            CyConfigCategory rootCat = new CyConfig(fileName).Categories[0];

            for (int i = 0; i < rootCat.Categories.Count; i++)
            {
                LineData lineData = new LineData(rootCat.Categories[i], preDefinedLines);
                UserLines.Add(lineData);
            }
        }

        /// <summary>
        /// Write user defined lines to config file
        /// </summary>
        public static void WriteUserTypes(bool preDefinedLines)
        {
            // Predefined lines live in the application culture folder and user lines in the local
            // user storage. Only entries whose IsPreDefined matches the argument are written, so
            // each file holds one kind.
            string tmpName = preDefinedLines ? GlobalConfig.AppCulturePath : GlobalConfig.GetLocalStoragePath(CyConfigStorageType.LocalUser, true);
            tmpName = System.IO.Path.Combine(tmpName, preDefinedLines ? Strings.filLineTypes : Strings.filUserLineTypes);

            System.IO.FileInfo fi = new System.IO.FileInfo(tmpName);
            CyConfig config;
            // Only the predefined file is checked for read-only access. The user reports it
            // through the log and a message box, and nothing is written.
            if (preDefinedLines && fi.IsReadOnly)
            {
                string errorMesage = String.Format(Strings.strNoWriteAccess, tmpName);
                Logging.Log("LineProperties", errorMesage, LoggingType.Error);
                System.Windows.Forms.MessageBox.Show(errorMesage);
                return;
            }
            else if (!fi.Exists)
            {
                // A new file gets one root category so that Categories[0] below exists.
                config = new CyConfig(new CyConfigBase("UserLineTypes"));
                config.Path = tmpName;
                config.ToXml();  // provides a valid xml file
                config.Configuration.Categories.Add(new CyConfigCategory("LineTypes"));
            }
            else
            {
                config = new CyConfig(tmpName);
            }

            CyConfigCategory userLines = config.Categories[0];
            // The category is cleared and then fully rewritten, so entries removed from the list
            // also disappear from the file.
            userLines.Categories.Clear();

            for (int i = 0; i < _lines.Count; i++)
            {
                if (_lines[i].IsPreDefined == preDefinedLines)
                    _lines[i].Write(userLines);
            }
            config.PersistChanges();
        }

        /// <summary>
        /// Add a new user line.
        /// </summary>
        /// <param name="lineData">the line properties</param>
        public static void AddUserLinePen(LineData lineData)
        {
            // The whole user file is rewritten on every add or remove.
            _lines.Add(lineData);
            WriteUserTypes(false);
        }

        /// <summary>
        /// Removes the user line at the specified position.
        /// </summary>
        /// <param name="index">the specified index</param>
        public static void RemoveUserLinePen(int index)
        {
            // An index at or beyond the end is ignored. A negative index reaches RemoveAt, which
            // throws ArgumentOutOfRangeException.
            if (index >= _lines.Count) return;
            _lines.RemoveAt(index);
            WriteUserTypes(false);
        }

        /// <summary>
        /// Determines whether specified line props are the same.
        /// </summary>
        /// <param name="lineProps1">the line props1.</param>
        /// <param name="lineProps2">the line props2.</param>
        /// <returns>
        /// 	<c>true</c> if the specified line props are the same; otherwise, <c>false</c>.
        /// </returns>
        public static bool operator ==(LineProperties lineProps1,
                              LineProperties lineProps2)
        {
            // If both are null, or both are same instance, return true.
            if (System.Object.ReferenceEquals(lineProps1, lineProps2))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if (((object)lineProps1 == null) || ((object)lineProps2 == null))
            {
                return false;
            }

            // Return true if the fields match:
            return lineProps1.Equals(lineProps2);
        }

        /// <summary>
        /// Determines whether specified line props are not the same.
        /// </summary>
        /// <param name="lineProps1">the line props1.</param>
        /// <param name="lineProps2">the line props2.</param>
        /// <returns>
        /// 	<c>true</c> if the specified line props are not the same; otherwise, <c>false</c>.
        /// </returns>
        public static bool operator !=(LineProperties lineProps1,
                              LineProperties lineProps2)
        {
            // Defined through == so that null handling stays the same for both operators.
            return !(lineProps1 == lineProps2);
        }

        /// <summary>
        /// Determines whether the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <param name="obj">The <see cref="T:System.Object"/> to compare with the current <see cref="T:System.Object"/>.</param>
        /// <returns>
        /// true if the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>; otherwise, false.
        /// </returns>
        public override bool Equals(object obj)
        {
            LineProperties lp = obj as LineProperties;
            if (lp != null)
            {
                if (this._lineStyle != lp._lineStyle)
                    return false;
                // Two lines with a user pattern are equal only if their LineGuid values match. The
                // pattern values themselves are not compared.
                if ((this._userPenstyle != null && lp._userPenstyle == null) ||
                    (this._userPenstyle == null && lp._userPenstyle != null))
                    return false;
                if (this._userPenstyle != null && this._userPenstyle.LineGuid != lp._userPenstyle.LineGuid)
                    return false;

                // Which fields count depends on the style. Empty lines compare equal whatever
                // their colour and width. Solid lines compare width within Util.NearEqual, colour
                // and PenStyle. Filled lines compare width, PenStyle and fill, but not colour.
                switch (lp.LineStyle)
                {
                    case LineStyle.Empty:
                        return true;
                    case LineStyle.Solid:
                        return (Util.NearEqual(this._width, lp._width) &&
                                    this._lineColor == lp._lineColor &&
                                    this._penStyle == lp._penStyle);

                    case LineStyle.Filled:
                        return Util.NearEqual(this._width, lp._width) &&
                                    this._penStyle == lp._penStyle &&
                                    this._fillProperties == lp._fillProperties;
                }
            }
            // Non-LineProperties objects, null, and styles without a case compare unequal.
            return false;
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>
        /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table. 
        /// </returns>
        public override int GetHashCode()
        {
            // Per style this hashes the fields that Equals uses, except that Width is left out,
            // because Equals compares it with a tolerance.
            switch (this.LineStyle)
            {
                case LineStyle.Empty:
                    return this.LineStyle.GetHashCode();

                case LineStyle.Solid:
                    return this.LineStyle.GetHashCode() ^
                                            this.LineColor.GetHashCode() ^
                                            this.PenStyle.GetHashCode();

                case LineStyle.Filled:
                    return this.LineStyle.GetHashCode() ^
                                            this.PenStyle.GetHashCode() ^
                                            (this.FillProperties != null ? this.FillProperties.GetHashCode() : 0);
            }
            return this.LineStyle.GetHashCode();

        }


        /// <summary>
        /// Represents the title of the associated dialog.
        /// </summary>

        public override string DialogTitle
        {
            get
            {
                return ResourceHelper.GetString("strLineProperties");
            }
        }

        /// <summary>
        /// Gets or Sets the line end caps
        /// </summary>
        public System.Drawing.Drawing2D.LineCap EndCap
        {
            get { return _endCap; }
            set { this._endCap = value; }
        }



        /// <summary>
        /// Returns or sets the user defined lineStyle
        /// </summary>
        public LineData UserPenstyle
        {
            get { return _userPenstyle; }
            set { _userPenstyle = value; }
        }

        #endregion

        #region Interface Overrides

        /// <summary>
        /// Copies the settings of this instance to the specified destination instance.
        /// </summary>
        /// <param name="destination">the destination instance</param>

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            // Copying onto itself is a no-op, so values are not disposed and then read back.
            if (destination == this) return;
            if (!(destination is LineProperties))
                throw new BaseArgumentException(
                     "Parameter has not type 'LineProperties'.", "destination");
            this.AssignValuesTo((LineProperties)destination);

        }

        /// <summary>
        /// reads all properties from the given configuration category.
        /// </summary>
        /// <param name="eventArgs"> data for defaults events
        /// </param>

        /// <returns>
        /// return true, if successful.
        /// </returns>

        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            // For an embedded category, a subcategory specific to this instance is created at
            // PrefixIndex and used instead.
            if (GlobalConfig.IsEmbeddedCategory(configCategory, this))
            {
                configCategory = GlobalConfig.CreateSubCategory(
                                                        configCategory,
                                                        this,
                                                        eventArgs.PrefixIndex);
            }
            if (configCategory == null) return false;

            // Each missing or null option falls back to the constructor default: Solid, Solid,
            // black and 0.25 mm. A partial category therefore still gives a complete line. The
            // width read here is not clamped to MinPenWidth.
            CyConfigOption option = configCategory.Options["LineStyle"];
            if (option != null && option.Value != null)
                this._lineStyle = (LineStyle)option.Value;
            else
                this._lineStyle = LineStyle.Solid;

            option = configCategory.Options["PenStyle"];
            if (option != null && option.Value != null)
                this._penStyle = (PenStyle)option.Value;
            else
                this._penStyle = PenStyle.Solid;


            option = configCategory.Options["LineColor"];
            if (option != null && option.Value != null)
                this._lineColor = (Color)option.Value;
            else
                this._lineColor = Color.Black;

            option = configCategory.Options["Width"];
            if (option != null && option.Value != null)
                this._width = (float)option.Value;
            else
                this._width = 0.25f;

            // The fill is read from the same category as the line. The event arguments are pointed
            // at it with PrefixIndex -1 and restored afterwards, so the caller's arguments come
            // back unchanged. An exception inside FillProperties.ReadDefaults would skip that
            // restore.
            if (this._lineStyle == LineStyle.Filled)
            {
                if (this._fillProperties == null)
                    this._fillProperties = new FillProperties();

                CyConfigCategory tmpCfg = eventArgs.ConfigCategory;
                int tmpIndex = eventArgs.PrefixIndex;
                eventArgs.ConfigCategory = configCategory;
                eventArgs.PrefixIndex = -1;
                this._fillProperties.ReadDefaults(eventArgs);
                eventArgs.ConfigCategory = tmpCfg;
                eventArgs.PrefixIndex = tmpIndex;
            }

            return true;
        }

        /// <summary>
        /// Writes all properties to the given configuration category.
        /// </summary>
        /// <param name="eventArgs"> data for defaults events
        /// </param>

        /// <returns>
        /// return true, if successful.
        /// </returns>

        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (GlobalConfig.IsEmbeddedCategory(configCategory, this))
            {
                configCategory = GlobalConfig.CreateSubCategory(
                                                        configCategory,
                                                        this,
                                                        eventArgs.PrefixIndex);
            }

            if (configCategory == null) return false;

            // The second index argument asks for the option to be created when it is absent, so
            // every value is written even into a fresh category.
            CyConfigOption option = configCategory.Options["LineStyle", true];
            if (option != null) option.Value = this._lineStyle;

            option = configCategory.Options["PenStyle", true];
            if (option != null) option.Value = this._penStyle;

            option = configCategory.Options["LineColor", true];
            if (option != null) option.Value = this._lineColor;

            option = configCategory.Options["Width", true];
            if (option != null) option.Value = this._width;

            // The fill is written only for Filled lines. A fill is created if needed so that the
            // stored defaults are complete.
            if (this._lineStyle == LineStyle.Filled)
            {
                if (this._fillProperties == null)
                    this._fillProperties = new FillProperties();

                CyConfigCategory tmpCfg = eventArgs.ConfigCategory;
                int tmpIndex = eventArgs.PrefixIndex;
                eventArgs.ConfigCategory = configCategory;
                eventArgs.PrefixIndex = -1;
                this._fillProperties.WriteDefaults(eventArgs);
                eventArgs.ConfigCategory = tmpCfg;
                eventArgs.PrefixIndex = tmpIndex;
            }

            // Changes are persisted at once, so the return value reports whether saving succeeded.
            return configCategory.Configuration.PersistChanges();
        }

        /// <summary>
        /// Return a selfmade copy. The method should be overridden.
        /// </summary>
        /// <returns>the copy on the object</returns>

        public override object Clone()
        {
            return new LineProperties(this);
        }

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before 
        /// the <see cref="T:System.Drawing.Pen"/> is reclaimed by garbage collection.
        /// </summary>
        /// <param name="disposing">
        /// true, if the dispose method was called.
        /// </param>

        protected override void Dispose(bool disposing)
        {
            try
            {
                // The fill is disposed only on an explicit Dispose, never from a finalizer, and
                // only once. The base Dispose always runs through the finally block.
                if (!_wasDisposed)
                {
                    if (disposing &&
                        this._fillProperties != null)
                    {
                        this._fillProperties.Dispose();
                    }
                }
                _wasDisposed = true;   // Indicates that this instance has been  disposed.
            }
            finally
            {
                base.Dispose(disposing);
            }
        }



        /// <summary>
        /// Returns the data needed to serialize the target object.
        /// </summary>
        /// <param name="info"> the storage where the data is stored.
        ///   <para>
        /// A data storage object. This type of object is used to transmit data for 
        /// remote procedure calls, and stores all of the data required to serialize 
        /// or reconstruct an object.
        ///   </para></param>
        /// <param name="context"> the destination context of the serialization.
        ///   <para>
        /// A value that specifies the destination for a particular serialized stream.
        ///   </para></param>

        public override void GetObjectData(SerializationInfo info,
                                        StreamingContext context)
        {
            // Every save is marked as version 10, matching CurrentDataVersion, before the base
            // class writes its own data.
            this.DataVersion = 10;  // set the new data version

            base.GetObjectData(info, context);
            info.AddValue("LineStyle", this._lineStyle);
            info.AddValue("PenStyle", this._penStyle);
            info.AddValue("LineColor", this._lineColor);
            info.AddValue("Width", this._width);
            info.AddValue("FillProperties", this._fillProperties);

            // The whole LineData is written, but loading keeps only its LineGuid as a reference
            // and takes the values from UserLines.
            info.AddValue("userPenstyle", this._userPenstyle);
            info.AddValue("useSymbol", this._useSymbol);
        }
        /// <summary>
        /// Assigns all values to the specified target instance.
        /// </summary>
        /// <param name="c">the destination instance</param>

        private void AssignValuesTo(LineProperties c)
        {  // do default copy stuff without destination check
            // Writes into the shared Empty and Default instances are dropped without notice.
            if (IsStaticInstance(c)) return;

            // The public setters are used, so Filled creates a fill and Width is clamped to
            // MinPenWidth on the copy.
            c.LineStyle = this.LineStyle;
            c.PenStyle = this.PenStyle;
            c.LineColor = this.LineColor;
            c.Width = this.Width;

            // The fill is copied by value: the target's own fill is reused or cloned, never shared
            // with the source.
            if (this.FillProperties == null)
            {
                if (c.FillProperties != null)
                {
                    c.FillProperties.Dispose();
                    c.FillProperties = null;
                }
            }
            else
            {
                if (c.FillProperties == null)
                {
                    c.FillProperties = (FillProperties)this.FillProperties.Clone();
                }
                else
                {
                    c.FillProperties.CopyValuesFrom(this.FillProperties);
                }
            }

            c._endCap = this._endCap;
            if (this._userPenstyle != null)
            {
                if (c._userPenstyle == null)
                {
                    c._userPenstyle = new LineData(this._userPenstyle);
                }
                else
                {
                    c._userPenstyle.CopyValuesFrom(this._userPenstyle);
                }
                // The identity is copied explicitly so that equality, which compares LineGuid,
                // holds between the source and the copy.
                c._userPenstyle.LineGuid = this._userPenstyle.LineGuid;
            }
            else
            {
                c._userPenstyle = null;
            }
            c._useSymbol = this._useSymbol;

        }

        /// <summary>
        /// Returns the pen width converted in the graphics context.
        /// </summary>
        /// <param name="graphics"> the graphics context of an output device.
        ///   <para>
        /// Encapsulates a GDI+ drawing surface. This class cannot be inherited.
        ///   </para></param>
        /// 
        /// <returns>
        /// return the pen width.
        /// </returns>

        private float GetPenWidth(Graphics graphics)
        {
            return ConvertPenWidth(graphics, this.Width);
        }

        /// <summary>
        /// The width in the page unit of the graphics (the width is kept in millimetres).
        /// </summary>
        public float SetGraphicsUnitWidth(Graphics graphics)
        {
            return GetPenWidth(graphics);
        }

        /// <summary>
        /// Return a Pen .
        /// </summary>
        /// <param name="penWidth"> the pen width.
        ///   <para>
        /// A  single-precision floating-point number.
        ///   </para></param>
        /// 
        /// <returns>
        /// return the pen.
        /// </returns>

        private Pen CreatePenInternal(float penWidth)
        {
            return this.CreatePenInternal(penWidth, this._lineColor);
        }

        /// <summary>
        /// Return a Pen .
        /// </summary>
        /// <param name="penWidth"> the pen width.
        ///   <para>
        /// A  single-precision floating-point number.
        ///   </para></param>
        /// <param name="curLineColor"> the current line color.
        ///   <para>
        /// A structure that represents an ARGB (alpha, red, green, blue) color.
        ///   </para></param>
        /// 
        /// <returns>
        /// return the pen.
        /// </returns>
        /// <exception cref="ArgumentException">Thrown when one of the arguments provided to a method is not valid.
        /// </exception>
        private Pen CreatePenInternal(float penWidth, Color curLineColor)
        {
            switch (_lineStyle)
            {
                case LineStyle.Empty:
                    // An Empty line yields no pen. Callers must check for null before drawing.
                    return null;

                case LineStyle.Solid:
                case LineStyle.Simple:
                case LineStyle.HDASHED:
                case LineStyle.Continuous:
                case LineStyle.SolidLine:
                case LineStyle.Dotted:
                case LineStyle.Dash:


                    Pen pen = new Pen(curLineColor, penWidth);
                    this.SetPenStyle(pen);
                    // Both ends use the same cap, by default Round.
                    pen.StartCap = pen.EndCap = _endCap;
                    return pen;

                case LineStyle.Filled:
                    Brush brush = null;
                    // A fill with style Empty, or a missing fill, is treated as no brush, and the
                    // pen falls back to a plain colour.
                    if (_fillProperties != null && _fillProperties.FillStyle != FillStyle.Empty)
                    {
                        brush = _fillProperties.CreateBrush();
                    }
                    Pen p;
                    if (brush != null)
                    {
                        // The brush is created only for this pen. The pen keeps its own copy,
                        // so the brush is disposed here, unless it is the shared system brush.
                        p = new Pen(brush, penWidth);
                        if (brush != Brushes.Transparent)
                            brush.Dispose();
                    }
                    else
                    {
                        p = new Pen(curLineColor, penWidth);
                    }
                    SetPenStyle(p);
                    p.StartCap = p.EndCap = _endCap;
                    return p;

                default:
                    // A style without a case gets a transparent pen of its own: the callers
                    // dispose the pen they get.
                    return new Pen(Color.Transparent, penWidth);
            }
        }

        /// <summary>
        /// Return a Pen .
        /// </summary>
        /// <param name="penWidth"> the pen width.
        ///   <para>
        /// A  single-precision floating-point number.
        ///   </para></param>
        /// 
        /// <returns>
        /// return the pen.
        /// </returns>
        /// <exception cref="ArgumentException">Thrown when one of the arguments provided to a method is not valid.
        /// </exception>
        private Pen GetCachedPen(float penWidth)
        {
            switch (_lineStyle)
            {
                case LineStyle.Empty:
                    _lastCreatedPen = null;
                    return null;

                case LineStyle.Solid:
                case LineStyle.Simple:
                case LineStyle.HDASHED:
                case LineStyle.Continuous:
                case LineStyle.SolidLine:
                case LineStyle.Dotted:
                case LineStyle.Dash:

                    // The pen comes from the shared GdiCache and is changed in place, so width and
                    // dash style stay on it for other users of the cache. LastCreatedPen is
                    // cleared so that the cached pen is never exposed through it.
                    Pen pen = GdiCache.Instance.GetPen(_lineColor);
                    pen.Width = penWidth;
                    this.SetPenStyle(pen);
                    _lastCreatedPen = null;
                    return pen;

                case LineStyle.Filled:
                    Brush brush = null;
                    if (_fillProperties != null && _fillProperties.FillStyle != FillStyle.Empty)
                    {
                        brush = _fillProperties.CreateBrush();
                    }
                    Pen p;
                    if (brush != null)
                    {
                        p = new Pen(brush, penWidth);
                        if (brush != Brushes.Transparent)
                            brush.Dispose();
                    }
                    else
                    {
                        p = new Pen(this.LineColor, penWidth);
                    }
                    SetPenStyle(p);
                    // This path uses Round caps whatever EndCap is set to.
                    p.StartCap = p.EndCap = LineCap.Round;
                    _lastCreatedPen = p;
                    return p;

                default:
                    _lastCreatedPen = null;
                    return Pens.Transparent;
            }
        }
        /// <summary>
        /// Return is the specified instance is the <see cref="Empty"/>
        /// instance or the <see cref="Default"/> instance.
        /// </summary>
        /// <param name="c"> the instance to check</param>

        /// <returns>
        /// true, if the specified instance is the Empty instance or the Default instance.
        /// </returns>

        private static bool IsStaticInstance(LineProperties c)
        {
            // Compared by reference, because == is overloaded to compare values.
            return ((object)c == (object)LineProperties.Empty) ||
                        ((object)c == (object)LineProperties.Default);
        }

        /// <summary>
        /// Represents the pen width converted in the graphics context.
        /// </summary>
        /// <param name="graphics"> the graphics context of an output device
        ///   <para>
        /// required whenever drawing.
        ///   </para></param>
        /// <param name="curLineWidth"> the pen width to convert.
        ///   <para>
        /// The pen width to convert, in millimeter.
        ///   </para></param>

        /// <returns>
        /// returns the pen width converted in the graphics context.
        /// </returns>

        private static float ConvertPenWidth(Graphics graphics, float curLineWidth)
        {
            float retVal;
            // Widths are stored in millimetres (25.4 mm per inch). For example, 0.25 mm becomes
            // 0.945 at 96 dpi, rounded to 1 pixel, 2.95 document units, 0.709 points or 0.00984
            // inch. Pixel widths are rounded to whole pixels, so widths under about half a pixel
            // become 0, which draws a hairline.
            switch (graphics.PageUnit)
            {
                case GraphicsUnit.Display: // device dependent, normal e.g. 1/75 inch
                case GraphicsUnit.Pixel: // device dependent, normal 1/96 inch or 1/72
                    retVal = (float)Util.Round(
                        (curLineWidth / 25.4 * graphics.DpiX), 0);
                    break;

                case GraphicsUnit.Document: // 1/300 inch
                    retVal = (curLineWidth / 25.4f * 300.0f);
                    break;

                case GraphicsUnit.Point: // 1/72 inch
                    retVal = (curLineWidth / 25.4f * 72.0f);
                    break;

                case GraphicsUnit.Inch: // 1 inch
                    retVal = (curLineWidth / 25.4f);
                    break;

                // Millimeter, and World or any other unit, use the value unchanged.
                default: // -> Millimeter
                    retVal = curLineWidth;
                    break;
            }
            return retVal;
        }

        public void TransferProperty(string propertyName, object sourceData)
        {
            // Only a LineStyle transfer also carries the user pattern over, by value. UseSymbol is
            // only ever switched on here, never off.
            if (propertyName == "LineStyle")
            {
                // Synchronize the UserPenstyle
                LineProperties lp = sourceData as LineProperties;
                if (lp != null)
                {
                    if (lp.UserPenstyle == null)
                        this.UserPenstyle = null;
                    else
                    {
                        if (this.UserPenstyle == null)
                            this.UserPenstyle = new LineData(lp.UserPenstyle);
                        else
                            this.UserPenstyle.CopyValuesFrom(lp.UserPenstyle);
                    }
                    if (lp.UseSymbol)
                        this.UseSymbol = true;
                }
            }
        }

        #endregion

        #region Members

        private LineStyle _lineStyle;
        private PenStyle _penStyle;
        private Color _lineColor;
        private float _width;
        private FillProperties _fillProperties;
        private Pen _lastCreatedPen;
        private bool _wasDisposed;
        private System.Drawing.Drawing2D.LineCap _endCap = LineCap.Round;
        private LineData _userPenstyle;
        private bool _useSymbol;

        private const int CurrentDataVersion = 10; // current Data Version.
        public const float MinPenWidth = 0.01f;
        #endregion
    }
}
