/*
 * Describes how a line is drawn and turns that description into GDI+ pens: style, dash pattern,
 * colour, width and, for filled lines, a nested FillProperties. Width is held in millimetres and
 * converted to the Graphics page unit only when a pen is built. The same object also serves as
 * dialog data. It can be copied, cloned, compared, serialized, and read from or written to
 * configuration defaults, and each path carries the nested fill settings along when the line style
 * is Filled.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Runtime.Serialization;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;
using Brivelin.PrilaZo.Attributes;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using System.Windows.Forms;

namespace Brivelin.CyGUI.Drawing
{
    [Serializable]
    public class LineProperties : CyDialogData, ICyDialogDefaultsProvider, ICloneable
    {
        /// <summary>
        /// Floor applied by the Width setter: zero or a negative value becomes 0.01.
        /// </summary>
        public const float MinPenWidth = 0.01f;
        /// <summary>
        /// Shared instances: Empty yields a null pen from CreatePen, and Default draws a solid
        /// black 0.25 line.
        /// </summary>
        public static readonly LineProperties Empty = new LineProperties(LineStyle.Empty);
        public static readonly LineProperties Default = new LineProperties();   

        /// <summary>
        /// Offset of the pen style's numeric value from 100; for example, a PenStyle whose value is
        /// 105 gives 5.
        /// </summary>
        public int   TableIndex
        {
            get {return (int)penStyle-100;}
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strLineStyle", AssignablePropertyType.Mandatory)]
        public LineStyle   LineStyle
        {
            get {return lineStyle;}
            set 
            {
                lineStyle = value;
                // Switching to Filled creates a default FillProperties when none exists. Switching
                // to another style keeps any existing fill.
                if(lineStyle == LineStyle.Filled)
                {

                    if(fillProperties == null)
                    {
                        fillProperties = new FillProperties();
                    }
                }
            }
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strPenStyle", AssignablePropertyType.Mandatory)]
        public PenStyle PenStyle
        {
            get {return penStyle;}
            set {penStyle = value;}
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strColor", AssignablePropertyType.Mandatory)]
        public Color  LineColor
        {
            get {return lineColor;}
            set {lineColor = value;}
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strLineWidth", AssignablePropertyType.Mandatory)]
        public float Width
        {
            get {return width;}
            set 
            {
                width = value;
                // The clamp applies only through this setter. The constructors, the serialization
                // constructor and ReadDefaults assign the field directly.
                if(width < MinPenWidth)
                {
                    width = MinPenWidth;
                }
            }
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strFillProperties", AssignablePropertyType.Normal)]
        public FillProperties FillProperties
        {
            get {return fillProperties;}
            set {fillProperties = value;}
        }

        private LineStyle lineStyle;
        private PenStyle penStyle;
        private Color lineColor;
        private float width;
        private FillProperties fillProperties;
        private bool disposed;

        public LineProperties() : this(LineStyle.Solid, 0.25f, Color.Black) {}

        public LineProperties(LineStyle lineStyle)  : this(lineStyle, 0.25f, Color.Black) {}

        public LineProperties(float lineWidth, Color lineColor)  : this(LineStyle.Solid, lineWidth, lineColor) {}

        /// <summary>
        /// Pen style always starts Solid and fill starts null, even for LineStyle.Filled, because
        /// the fields are set directly and not through the LineStyle setter.
        /// </summary>
        public LineProperties(LineStyle lineStyle, float lineWidth, Color lineColor) 
        {
            this.lineStyle = lineStyle;
            this.penStyle  = PenStyle.Solid;
            this.lineColor = lineColor;
            this.width = lineWidth;
            this.fillProperties = null;
        }

        /// <summary>
        /// AssignTo writes through this new instance's setters. For a Filled source, the LineStyle
        /// setter creates a fill first, so the source fill's values are copied into it with
        /// CopyValuesFrom. For other styles, a source fill is cloned.
        /// </summary>
        public LineProperties(LineProperties lineProps) : base(lineProps)
        {
            if(lineProps == null)
                throw new BaseArgumentNullException("lineProps");

            lineProps.AssignTo(this);
        }

       /// <summary>
       /// Reads the same keys that GetObjectData writes; FillProperties can come back null.
       /// </summary>
       protected LineProperties(SerializationInfo info, StreamingContext context)
        {
            lineStyle		= (LineStyle) info.GetValue("LineStyle", typeof(LineStyle));
            penStyle		= (PenStyle) info.GetValue("PenStyle", typeof(PenStyle));
            lineColor       = (Color)    info.GetValue("LineColor", typeof(Color));
            width			= (float)    info.GetValue("Width", typeof(float));
            fillProperties	= (FillProperties)info.GetValue("FillProperties", typeof(FillProperties));
        }

        public Pen CreatePen(Graphics graphics)
        {
            if(graphics == null)
                throw new BaseArgumentNullException("graphics");

            // Width is converted first, so the pen's width is expressed in the Graphics' current
            // page unit.
            float width = SetGraphicsUnitWidth(graphics);
            return CreatePenWithWidth(width);
        }

		/// <summary>
		/// Converts Width from millimetres to the page unit: it divides by 25.3998 to get inches,
		/// then multiplies by units per inch. For Width 0.25, Pixel or Display at 96 dpi gives
		/// about 0.945, Point about 0.709, Document about 2.95 and Inch about 0.0098. Millimetre
		/// and every other unit return 0.25 unchanged. Any exception is logged and the unconverted
		/// Width is returned.
		/// </summary>
		public float SetGraphicsUnitWidth(Graphics graphics)
		{
			try
			{
				float width;
				switch( graphics.PageUnit )
				{
					case GraphicsUnit.Display:
					case GraphicsUnit.Pixel:
						width = (float)(Width / 25.3998 * graphics.DpiX);
						break;
					case GraphicsUnit.Document:
						width = (Width / 25.3998f * 300);
						break;
					case GraphicsUnit.Point:
						width = (Width / 25.3998f * 72);
						break;
					case GraphicsUnit.Inch:
						width = Width / 25.3998f;
						break;
					default:
					    width = Width;
						break;
				}

				return width;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return Width;
			}
		}

        /// <summary>
        /// Width 0 makes GDI+ draw the thinnest line the device can show, whatever the page
        /// transform.
        /// </summary>
        public Pen CreateHairlinePen()
        {
            return CreatePenWithWidth(0);
        }

        public void SetPenStyle(Pen pen)
        {
            // A null pen is ignored, not rejected.
            if(pen == null)
                return;

            switch (PenStyle)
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
				
				case PenStyle.ISO128_02:
				case PenStyle.ISO128_04:
				case PenStyle.ISO128_05:
				case PenStyle.ISO128_07:
				case PenStyle.ISO128_08:
				case PenStyle.ISO128_09:
                    // ISO 128 styles only get DashStyle.Custom here; the DashPattern itself is
                    // left to the caller.
                    pen.DashStyle = DashStyle.Custom;
					break;

                default:
                    // Any pen style not listed falls back to a solid line.
                    pen.DashStyle = DashStyle.Solid;
                    break;
            }//switch()
        }
		
		#region Comparison

		public static bool operator == (LineProperties lineProps1, LineProperties lineProps2)
		{
			// The reference checks come first so null operands never reach Equals. Two references
			// to one instance compare equal here, even for styles where Equals itself returns
			// false.
			if(ReferenceEquals(lineProps1, lineProps2)) return true;
	
			if(ReferenceEquals(lineProps1,null) || ReferenceEquals(lineProps2, null))
				return false;
			
			return lineProps1.Equals(lineProps2);
		}

		public static bool operator != (LineProperties lineProps1, LineProperties lineProps2)
		{
			return !(lineProps1 == lineProps2);
		}

		public override bool Equals(object obj)
		{
			if(ReferenceEquals(obj, null))
				return false;

			LineProperties other = obj as LineProperties;
			if(other != null)
			{
				if(lineStyle != other.lineStyle)
					return false;

				// Line styles other than Empty, Solid and Filled never compare equal, even to an
				// identical instance, so x.Equals(x) is false for them.
				switch (other.lineStyle)
				{

				case LineStyle.Solid:
					// Solid lines match on near-equal width, equal colour and equal pen style.
					if(Util.NearEqual(width, other.width) && 
						lineColor == other.lineColor && 
						penStyle == other.penStyle)
						return true;
					
					return false;

				case LineStyle.Filled:
					// Filled lines ignore colour and compare the nested fills with the == operator
					// instead.
					if(Util.NearEqual(width, other.width) && 
						penStyle == other.penStyle && 
						fillProperties == other.fillProperties)
						return true;

					return false;
				// All Empty lines are equal, whatever their other fields hold.
				case LineStyle.Empty:
					return true;
				default:
					return false;

				}//switch()
			}//if(props)

			return false;
		}

		/// <summary>
		/// Solid and Filled hashes ignore width, since Equals compares width with a tolerance.
		/// </summary>
		public override int GetHashCode()
		{
		    switch (LineStyle)
		    {
		        case LineStyle.Empty:
		            return LineStyle.GetHashCode();

		        case LineStyle.Solid:
		            return LineStyle.GetHashCode() ^ LineColor.GetHashCode() ^ PenStyle.GetHashCode();

		        case LineStyle.Filled:
		            return LineStyle.GetHashCode() ^ PenStyle.GetHashCode() ^ (FillProperties != null ? FillProperties.GetHashCode() : 0);

		        default:
		            return LineStyle.GetHashCode();
		    }
		}

		#endregion

        public override string DialogTitle
        {
            get {return ResourceHelper.GetString("LineProperties");}
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if(destination == null)
                throw new BaseArgumentNullException("destination");

            if(ReferenceEquals(destination, this)) return;

            LineProperties dataLineProps = destination as LineProperties;
            // A destination that is not a LineProperties throws an exception and is not silently
            // ignored.
            if(dataLineProps == null) 
                throw new BaseArgumentException("destination", "destination");

            AssignTo(dataLineProps);
        }

        /// <summary>
        /// Loads settings from a configuration category, first narrowing it to a sub-category when
        /// the category is embedded for this object. Each missing or null option falls back to the
        /// parameterless constructor's value: Solid, Solid, black, 0.25. Only Filled lines read
        /// fill settings. Returns false only when no category is available.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCat = eventArgs.ConfigCategory;

            if(GlobalConfig.IsEmbeddedCategory(configCat, this))
            {
                configCat = GlobalConfig.CreateSubCategory(configCat, this, eventArgs.PrefixIndex);
            }

            if(configCat == null)
                return false;

            CyConfigOption config = configCat.Options["LineStyle"];
            if(config != null && config.Value != null)
            {
                lineStyle = (LineStyle)config.Value;
            }
            else
            {
                lineStyle = LineStyle.Solid;
            }

            config = configCat.Options["PenStyle"];
            if(config != null && config.Value != null)
            {
                penStyle = (PenStyle)config.Value;
            }
            else
            {
                penStyle = PenStyle.Solid;
            }

            config = configCat.Options["LineColor"];
            if(config != null && config.Value != null)
            {
                lineColor = (Color)config.Value;
            }
            else
            {
                lineColor = Color.Black;
            }

            config = configCat.Options["Width"];
            if(config != null && config.Value != null)
            {
                width = (float)config.Value;
            }
            else
            {
                width  = 0.25f;
            }

            if(lineStyle == LineStyle.Filled)
            {
                if(fillProperties == null)
                {
                    fillProperties = new FillProperties();
                }

                CyConfigCategory oldConfigCat = eventArgs.ConfigCategory;
                int oldPrefixIndex = eventArgs.PrefixIndex;

                // The shared event args are pointed at this line's category with prefix index -1
                // for the nested fill, then set back to the caller's values afterwards.
                eventArgs.ConfigCategory = configCat;
                eventArgs.PrefixIndex    = -1;
                bool ret = fillProperties.ReadDefaults(eventArgs);
                eventArgs.ConfigCategory = oldConfigCat;
                eventArgs.PrefixIndex    = oldPrefixIndex;
            }

            return true;
        }

        /// <summary>
        /// Mirror of ReadDefaults: writes the four line options and, for Filled lines, the nested
        /// fill into the same category, creating a default fill first if none exists. The result is
        /// whatever PersistChanges returns.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCat = eventArgs.ConfigCategory;

            if(GlobalConfig.IsEmbeddedCategory(configCat, this))
            {
                configCat = GlobalConfig.CreateSubCategory(configCat, this, eventArgs.PrefixIndex);
            }

            if(configCat == null)
                return false;

            CyConfigOption config = configCat.Options["LineStyle", true];
            if(config != null)
            {
                config.Value = lineStyle;
            }

            config = configCat.Options["PenStyle", true];
            if(config != null)
            {
                config.Value = penStyle;
            }

            config = configCat.Options["LineColor", true];
            if(config != null)
            {
                config.Value = lineColor;
            }

            config = configCat.Options["Width", true];
            if(config != null)
            {
                config.Value = width;
            }

            if(lineStyle == LineStyle.Filled)
            {
                if(fillProperties == null)
                {
                    fillProperties = new FillProperties();
                }

                CyConfigCategory oldConfigCat = eventArgs.ConfigCategory;
                int oldPrefixIndex = eventArgs.PrefixIndex;

                eventArgs.ConfigCategory = configCat;
                eventArgs.PrefixIndex    = -1;
                bool ret = fillProperties.WriteDefaults(eventArgs);
                eventArgs.ConfigCategory = oldConfigCat;
                eventArgs.PrefixIndex    = oldPrefixIndex;
            }

            return configCat.Configuration.PersistChanges();
        }

        /// <summary>
        /// Goes through the copy constructor, so fill handling follows AssignTo.
        /// </summary>
        public override object Clone()
        {
            return new LineProperties(this);
        }

        #region Serialization

        /// <summary>
        /// The disposed flag stops the fill from being disposed again on a later call. The finally
        /// block makes base Dispose run even if the fill's Dispose throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if(!disposed)
                {
                    if(disposing)
                    {
                        
                        if(fillProperties != null)
                        {
                            fillProperties.Dispose();
                        }
                    }
                }
                disposed = true;
            }
            finally
            {
                base.Dispose (disposing);
            }
        }
        /// <summary>
        /// These key names must stay in step with the serialization constructor.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("LineStyle", lineStyle);
            info.AddValue("PenStyle", penStyle);
            info.AddValue("LineColor", lineColor);
            info.AddValue("Width", width);
            info.AddValue("FillProperties", fillProperties);
        }
        #endregion Serialization
	
		/// <summary>
		/// Copies every field through the target's setters, so Width is clamped and a Filled style
		/// gives the target a fill. If the source has no fill, the target's fill is disposed and
		/// dropped. Otherwise the target's existing fill is overwritten in place, or a clone is
		/// made when the target has none. Example: with a Filled source that has no fill, the
		/// setter first creates a fill on the target, and the null branch then disposes and clears
		/// it.
		/// </summary>
		private void AssignTo(LineProperties target)
		{
			target.LineStyle =  this.LineStyle;
			target.PenStyle =  this.PenStyle;

			target.LineColor = this.LineColor;
			target.Width = this.Width;

			if(this.FillProperties == null)
			{
				if(target.FillProperties != null)
				{
					target.FillProperties.Dispose();
					target.FillProperties = null;
				}
                
			}
			else
			{
				if(target.FillProperties == null)
				{
				  target.FillProperties = (FillProperties) this.FillProperties.Clone();
				}
				else
				{
				  target.FillProperties.CopyValuesFrom(this.FillProperties);
				}
			}
        }

        /// <summary>
        /// Builds the pen for the current line style at a width that is already converted. Empty
        /// gives null, and styles other than Empty, Solid and Filled give the shared
        /// Pens.Transparent. Solid and Filled pens get round caps and their dash style from
        /// SetPenStyle.
        /// </summary>
        private Pen CreatePenWithWidth(float width)
        {
            switch (lineStyle)
            {
                case LineStyle.Empty:
                    return null;

                case LineStyle.Solid:
                {
                    Pen pen = new Pen(lineColor, width);
                    SetPenStyle(pen);
                    pen.StartCap = pen.EndCap = LineCap.Round;
                    return pen;
                }

                case LineStyle.Filled:
                {
                    Brush brush = null;
                    // A Filled line paints with its fill's brush, falling back to LineColor when
                    // there is no fill or the fill style is Empty.
                    if(fillProperties != null)
                    {
                        if(fillProperties.FillStyle != FillStyle.Empty)
                        {
                            brush = fillProperties.CreateBrush();
                        }
                    }

                    Pen pen;
                    if(brush != null)
                    {
                        pen = new Pen(brush, width);
                        // The brush is disposed as soon as the pen is built, except for the shared
                        // transparent brush.
                        if(brush != Brushes.Transparent)
                            brush.Dispose();
                    }
                    else
                    {
                        pen = new Pen(LineColor, width);    
                    }	

                    SetPenStyle(pen);
                    pen.StartCap = pen.EndCap = LineCap.Round;
                    return pen;
                }

                default:
                    return Pens.Transparent;
            }
        }
    }
}
