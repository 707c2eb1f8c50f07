using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// Properties of font including style for text.
	/// </summary>
	[Serializable]
	[ClassVersion(3)]
	public class TextData : CyDialogData, ICyDialogDefaultsProvider
	{
		#region private fields

		private string _familyName;
		private Color _color;
		private FontStyle _style;
		private bool _scaled;
		private float _height;
		private double _worldHeight;
		private HAlignment _hAlign;
		private VAlignment _vAlign;
		private byte _gdiCharSet;
		private byte _gdiPitchAndFamily;

		#endregion

		#region public constants

		/// <summary>
		/// Default font height in millimetres: 3.5.
		/// </summary>
		public const float defaultHeight = 3.5f;

		/// <summary>
		/// Default scaled height of the font: 0.1 (world units).
		/// </summary>
		public const double defaultWorldHeight = 0.1;

		#endregion

		#region private constants

		private const int CurrentVersion = 3; // Object data version
		private const string DefaultFamilyName = "Arial"; // Default font family name
		private const FontStyle DefaultStyle = FontStyle.Regular; // Default font style
		private const float MinHeight = 0.5f; // Minimum allowed font height
		private const double MinWorldHeight = 0.001; // Minimum allowed scaled font height

		#endregion

		#region constructors

		/// <summary>
		/// Creates instance with default settings.
		/// </summary>
		public TextData()
		{
			DataVersion = CurrentVersion;
			_familyName = DefaultFamilyName;
			_color = Color.Black;
			_style = DefaultStyle;
			_scaled = false;
			_height = defaultHeight;
			_worldHeight = defaultWorldHeight;
			_hAlign = HAlignment.Left;
			_vAlign = VAlignment.Top;
			_gdiCharSet = 0;
			_gdiPitchAndFamily = 0;
		}

		/// <summary>
		/// Creates instance using given settings.
		/// </summary>
		/// <param name="theFont">A font.</param>
		/// <param name="fontColor">A font color.</param>
		/// <param name="scaled">Is the font scaled to the world with the new size?</param>
		/// <param name="worldHeight">A height in world units, if the font is scaled; otherwise ignored.</param>
		/// <param name="hAlign">Horizontal alignment.</param>
		/// <param name="vAlign">Vertical alignment.</param>
		public TextData(Font theFont, Color fontColor, bool scaled, double worldHeight, HAlignment hAlign, VAlignment vAlign)
		{
			DataVersion = CurrentVersion;
			_familyName = theFont.Name;
			_color = fontColor;
			_style = theFont.Style;
			_scaled = scaled;
			_height = theFont.Size;
			_worldHeight = worldHeight;
			_hAlign = hAlign;
			_vAlign = vAlign;
			// The pitch-and-family byte is not taken from the font and starts at 0.
			_gdiCharSet = theFont.GdiCharSet;
			_gdiPitchAndFamily = 0;
		}

		/// <summary>
		/// Creates copy of given properties.
		/// </summary>
		/// <param name="textData">A template properties.</param>
		/// <exception cref="CyUtil.BaseArgumentNullException">textData is null.</exception>
		public TextData(TextData textData) : base(textData)
		{
			// The base constructor has already received textData before this check runs, so what a
			// null does there happens first.
			if (textData == null)
				throw new BaseArgumentNullException("textData");
			// The base copy constructor runs first, then every field, including the two GDI bytes,
			// is copied from the template.
			textData.CopyFieldsTo(this);
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		protected TextData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			_familyName = (string) info.GetValue("FamilyName", typeof (string));
			_color = (Color) info.GetValue("Color", typeof (Color));
			_style = (FontStyle) info.GetValue("Style", typeof (FontStyle));
			_scaled = (bool) info.GetValue("Scaled", typeof (bool));
			_height = (float) info.GetValue("Height", typeof (float));
			_worldHeight = (double) info.GetValue("WorldHeight", typeof (double));
			// The defaults are set before the versioned reads so that a failed or skipped read
			// leaves known values in place.
			_hAlign = HAlignment.Left;
			_vAlign = VAlignment.Top;
			// Alignment was first stored in version 1. Older data keeps Left/Top, and a missing
			// entry is logged rather than thrown, so the object can still be loaded.
			if (DataVersion >= 1)
			{
				try
				{
					_hAlign = (HAlignment) info.GetValue("HAlign", typeof (HAlignment));
					_vAlign = (VAlignment) info.GetValue("VAlign", typeof (VAlignment));
				}
				catch (SerializationException e)
				{
					Logging.Log(this, "Deserialization constructor", e.Message, LoggingType.Error);
				}
			}
			_gdiCharSet = 0;
			_gdiPitchAndFamily = 0;
			// The character set and pitch-and-family entries exist only from version 3 on. Older
			// data gets 0 for both.
			if (DataVersion >= 3)
			{
				try
				{
					_gdiCharSet = info.GetByte("CharSet");
					_gdiPitchAndFamily = info.GetByte("PitchAndFamily");
				}
				catch (SerializationException e)
				{
					Logging.Log(this, "Deserialization constructor", e.Message, LoggingType.Error);
				}
			}
		}

		#endregion

		#region public properties

		/// <summary>
		/// Font family name.
		/// </summary>
		/// <value>
		/// A name for generic font family.
		/// The default value is "Arial".
		/// </value>
		public string FamilyName
		{
			get => _familyName;
			set => _familyName = value;
		}

		/// <summary>
		/// Font color.
		/// </summary>
		/// <value>
		/// A color. The default value is black.
		/// </value>
		public Color Color
		{
			get => _color;
			set => _color = value;
		}

		/// <summary>
		/// Style bold.
		/// </summary>
		/// <value>
		/// <b>True</b> if font must be in bold style, otherwise <b>False</b>.
		/// Default value is <b>False</b>.
		/// </value>
		public bool Bold
		{
			get => FlagSet.AnyFlagsSet(_style, FontStyle.Bold);
			set
			{
				// Only the one style flag is changed and the other style bits are kept. The same
				// pattern is used for Italic and Underline.
				int f = (int) _style;
				if (value)
					FlagSet.SetFlag(ref f, (int) FontStyle.Bold);
				else
					FlagSet.RemoveFlag(ref f, (int) FontStyle.Bold);
				_style = (FontStyle) f;
			}
		}

		/// <summary>
		/// Style italic.
		/// </summary>
		/// <value>
		/// <b>True</b> if font must be in italic style, otherwise <b>False</b>.
		/// Default value is <b>False</b>.
		/// </value>
		public bool Italic
		{
			get => FlagSet.AnyFlagsSet(_style, FontStyle.Italic);
			set
			{
				int f = (int) _style;
				if (value)
					FlagSet.SetFlag(ref f, (int) FontStyle.Italic);
				else
					FlagSet.RemoveFlag(ref f, (int) FontStyle.Italic);
				_style = (FontStyle) f;
			}
		}

		/// <summary>
		/// Style underline.
		/// </summary>
		/// <value>
		/// <b>True</b> if font must be in underlined style, otherwise <b>False</b>.
		/// Default value is <b>False</b>.
		/// </value>
		public bool Underline
		{
			get => FlagSet.AnyFlagsSet(_style, FontStyle.Underline);
			set
			{
				int f = (int) _style;
				if (value)
					FlagSet.SetFlag(ref f, (int) FontStyle.Underline);
				else
					FlagSet.RemoveFlag(ref f, (int) FontStyle.Underline);
				_style = (FontStyle) f;
			}
		}

		/// <summary>
		/// Is font scaled with the model space.
		/// </summary>
		/// <value>
		/// <b>True</b> if scaled, otherwise <b>False</b>.
		/// Default value is <b>False</b>.
		/// </value>
		public bool Scaled
		{
			get => _scaled;
			set => _scaled = value;
		}

		/// <summary>
		/// Font height in millimetres.
		/// </summary>
		/// <value>
		/// A font height in millimetres if <see cref="Scaled"/> is <b>False</b>;
		/// otherwise the height is ignored.
		/// Default value is 3.5 mm. Values less 0.5 mm are not allowed and will be increased to minimum.
		/// </value>
		public float Height
		{
			get => _height;
			// Values below 0.5 mm are raised to 0.5, so setting 0.2 stores 0.5.
			set => _height = Util.Max(value, MinHeight);
		}

		/// <summary>
		/// Font height in world units.
		/// </summary>
		/// <value>
		/// A font height in world units if <see cref="Scaled"/> is <b>True</b>;
		/// otherwise the height is ignored.
		/// Default value is 0.1 m. Values less 0.001 m are not allowed and will be increased to minimum.
		/// </value>
		public double WorldHeight
		{
			get => _worldHeight;
			// Values below 0.001 are raised to 0.001.
			set => _worldHeight = Util.Max(value, MinWorldHeight);
		}

		/// <summary>
		/// Font style.
		/// </summary>
		/// <value>
		/// Font style. Default value is <see cref="System.Drawing.FontStyle.Regular"/>.
		/// </value>
		public FontStyle Style
		{
			get => _style;
			set => _style = value;
		}

		/// <summary>
		/// Horizontal alignment.
		/// </summary>
		/// <value>
		/// Horizontal alignment. Default value is <see cref="HAlignment.Left"/>.
		/// </value>
		public HAlignment HAlign
		{
			get => _hAlign;
			set => _hAlign = value;
		}

		/// <summary>
		/// Vertical alignment.
		/// </summary>
		/// <value>
		/// Vertical alignment. Default value is <see cref="VAlignment.Top"/>.
		/// </value>
		public VAlignment VAlign
		{
			get => _vAlign;
			set => _vAlign = value;
		}

		/// <summary>
		/// A Win32 LOGFONT character set identifier.
		/// </summary>
		/// <value>
		/// A Win32 LOGFONT character set identifier.
		/// Default value is 0.
		/// </value>
		public byte GdiCharSet
		{
			get => _gdiCharSet;
			set => _gdiCharSet = value;
		}

		/// <summary>
		/// A Win32 LOGFONT pitch and family member identifier.
		/// </summary>
		/// <value>
		/// A Win32 LOGFONT pitch and family member identifier.
		/// Default value is 0.
		/// </value>
		public byte GdiPitchAndFamily
		{
			get => _gdiPitchAndFamily;
			set => _gdiPitchAndFamily = value;
		}

		#endregion

		#region public methods

		/// <summary>
		/// Create usable object for necessary settings.
		/// </summary>
		/// <returns>Object <see cref="System.Drawing.Font"/>.</returns>
		/// <remarks>
		/// The caller should <see cref="System.IDisposable.Dispose()">Dispose</see> the result.
		/// </remarks>
		public Font CreateFont()
		{
			// If the font cannot be built, for example because the family is unknown, the family
			// and style are reset to Arial Regular and the font is built once more. The reset
			// changes this instance for good. If the second attempt fails too, null is returned.
			Font result = CreateFontInternal();
			if (result == null)
			{
				_familyName = TextData.DefaultFamilyName;
				_style = TextData.DefaultStyle;
				result = CreateFontInternal();
			}
			return result;
		}

		/// <summary>
		/// Create instance of sample text.
		/// </summary>
		/// <returns>Sample text.</returns>
		public string CreateSampleText()
		{
			string fs;
			if (_scaled)
				fs = string.Format("{0:f3} m", _worldHeight);
			else
				fs = string.Format("{0:f1} mm", _height);
			return "Text, " + fs;
		}

		#endregion

		#region operators

		/// <summary>
		/// Two nulls are equal, a single null is not, and otherwise Equals decides.
		/// </summary>
		public static bool operator ==(TextData lineProps1, TextData lineProps2)
		{
			if (ReferenceEquals(lineProps1, lineProps2))
				return true;
			if (lineProps1 is null || lineProps2 is null)
				return false;
			return lineProps1.Equals(lineProps2);
		}

		public static bool operator !=(TextData lineProps1, TextData lineProps2)
		{
			return !(lineProps1 == lineProps2);
		}

		#endregion

		#region overrides

		/// <summary>
		/// Compares for equality.
		/// </summary>
		/// <param name="obj">An object for comparison.</param>
		/// <returns>True if contains the same values, otherwise false.</returns>
		public override bool Equals(object obj)
		{
			if (obj is null)
				return false;
			if (obj is TextData lp)
			{
				// Family names are compared without regard to case. Only the height that matches
				// the Scaled mode takes part, so two scaled instances with different millimetre
				// heights are equal. GdiCharSet and GdiPitchAndFamily are ignored.
				if (string.Compare(_familyName, lp._familyName, true) == 0 &&
				    _color == lp._color &&
				    _style == lp._style &&
				    _scaled == lp._scaled &&
				    (_scaled ? Util.NearEqual(_worldHeight, lp._worldHeight) : Util.NearEqual(_height, lp._height)) &&
				    _hAlign == lp._hAlign &&
				    _vAlign == lp._vAlign)
				    return true;
			}
			return false;
		}

		/// <summary>
		/// Serves as hash function.
		/// </summary>
		/// <returns>A hash code.</returns>
		public override int GetHashCode()
		{
			// This must follow the same rule as Equals. Heights are compared with a tolerance, so
			// they are left out of the hash. The family name is hashed without regard to case,
			// as Equals compares it.
			return StringComparer.CurrentCultureIgnoreCase.GetHashCode(_familyName) ^ _color.GetHashCode() ^ _style.GetHashCode() ^ _scaled.GetHashCode() ^
			       _hAlign.GetHashCode() ^ _vAlign.GetHashCode();
		}

		/// <summary>
		/// Copies values from this to given instance.
		/// </summary>
		/// <param name="destination">A destination instance of type <see cref="Torvolio.CyGUI.Base.CyDialogData">CyDialogData</see>.</param>
		/// <exception cref="Torvolio.CyUtil.BaseArgumentNullException">Parameter destination is null.</exception>
		/// <exception cref="Torvolio.CyUtil.BaseArgumentException">Parameter destination has a wrong type.</exception>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			// Copying onto itself changes nothing, so it returns early.
			if (ReferenceEquals(destination, this))
				return;
			if (!(destination is TextData textData))
				throw new BaseArgumentException(string.Format("Parameter has not type '{0}'.", "TextData"), "destination");
			CopyFieldsTo(textData);
		}

		/// <summary>
		/// Reads parameters from Configuration using prefixIndex argument.
		/// </summary>
		/// <param name="eventArgs">The event arguments.</param>
		/// <returns><b>True</b> if successful, otherwise <b>False</b>.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory cat = eventArgs.ConfigCategory;
			// In an embedded category the settings are kept in a sub-category chosen by
			// PrefixIndex. A null category means there is nothing to read or write.
			if (GlobalConfig.IsEmbeddedCategory(cat, this))
				cat = GlobalConfig.CreateSubCategory(cat, this, eventArgs.PrefixIndex);
			if (cat == null)
				return false;
			CyConfigOption option;
			// Options that are missing or have a null value leave the current field unchanged.
			// Heights read here skip the minimum clamp of the setters. The GDI bytes are not part
			// of the defaults.
			option = cat.Options["FamilyName"];
			if (option != null && option.Value != null)
				_familyName = (string) option.Value;
			option = cat.Options["Color"];
			if (option != null && option.Value != null)
				_color = (Color) option.Value;
			option = cat.Options["Style"];
			if (option != null && option.Value != null)
				_style = (FontStyle) option.Value;
			option = cat.Options["Scaled"];
			if (option != null && option.Value != null)
				_scaled = (bool) option.Value;
			option = cat.Options["Height"];
			if (option != null && option.Value != null)
				_height = (float) option.Value;
			option = cat.Options["WorldHeight"];
			if (option != null && option.Value != null)
				_worldHeight = (double) option.Value;
			option = cat.Options["HAlign"];
			if (option != null && option.Value != null)
				_hAlign = (HAlignment) option.Value;
			option = cat.Options["VAlign"];
			if (option != null && option.Value != null)
				_vAlign = (VAlignment) option.Value;
			return true;
		}

		/// <summary>
		/// Writes parameters to Configuration using prefixIndex argument.
		/// </summary>
		/// <param name="eventArgs">The event arguments.</param>
		/// <returns><b>True</b> if successful, otherwise <b>False</b>.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (GlobalConfig.IsEmbeddedCategory(cat, this))
				cat = GlobalConfig.CreateSubCategory(cat, this, eventArgs.PrefixIndex);
			if (cat == null)
				return false;
			CyConfigOption option;
			// The true argument appears to create the option when it is missing. Because of the
			// null check, an option that is still absent is skipped quietly.
			option = cat.Options["FamilyName", true];
			if (option != null)
				option.Value = _familyName;
			option = cat.Options["Color", true];
			if (option != null)
				option.Value = _color;
			option = cat.Options["Style", true];
			if (option != null)
				option.Value = _style;
			option = cat.Options["Scaled", true];
			if (option != null)
				option.Value = _scaled;
			option = cat.Options["Height", true];
			if (option != null)
				option.Value = _height;
			option = cat.Options["WorldHeight", true];
			if (option != null)
				option.Value = _worldHeight;
			option = cat.Options["HAlign", true];
			if (option != null)
				option.Value = _hAlign;
			option = cat.Options["VAlign", true];
			if (option != null)
				option.Value = _vAlign;
			// Success is decided only by whether the configuration could persist the changes.
			return cat.Configuration.PersistChanges();
		}

		/// <summary>
		/// Creates a copy of properties.
		/// </summary>
		/// <returns>A copy.</returns>
		public override object Clone()
		{
			return new TextData(this);
		}

		/// <summary>
		/// Method for collecting data serialization according given flags.
		/// </summary>
		/// <param name="info">A serialization info.</param>
		/// <param name="context">A streaming context.</param>
		/// <exception cref="CyUtil.BaseArgumentNullException">Parameter info is null.</exception>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// DataVersion is raised to the current version before the base class writes it,
			// because the fields below are always written in the version 3 layout.
			DataVersion = CurrentVersion;
			base.GetObjectData(info, context);
			info.AddValue("FamilyName", _familyName);
			info.AddValue("Color", _color);
			info.AddValue("Style", _style);
			info.AddValue("Scaled", _scaled);
			info.AddValue("Height", _height);
			info.AddValue("WorldHeight", _worldHeight);
			info.AddValue("HAlign", _hAlign);
			info.AddValue("VAlign", _vAlign);
			info.AddValue("CharSet", _gdiCharSet);
			info.AddValue("PitchAndFamily", _gdiPitchAndFamily);
		}

		#endregion

		#region private methods

		/// <summary>
		/// Every exception from the Font constructor is logged and turned into null, so callers
		/// only have to check for null.
		/// </summary>
		private Font CreateFontInternal()
		{
			try
			{
				if (_scaled)
				{
					// Scaled fonts are built at 20 times the world height in millimetres. The
					// default 0.1 world units gives a 2 mm font, and the 0.001 minimum gives 0.02
					// mm.
					return new Font(_familyName, (float) (20 * Util.Max(_worldHeight, MinWorldHeight)), _style, GraphicsUnit.Millimeter, _gdiCharSet);
				}
				else
				{
					// The height is clamped again here because fields can be set without going
					// through the Height setter: by ReadDefaults, the serialization constructor
					// and CopyFieldsTo. A stored 0.2 therefore still produces a 0.5 mm font.
					return new Font(_familyName, Util.Max(_height, MinHeight), _style, GraphicsUnit.Millimeter, _gdiCharSet);
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, "CreateFontInternally", e, LoggingType.Exception);
				return null;
			}
		}

		private void CopyFieldsTo(TextData c)
		{
			c._familyName = _familyName;
			c._color = _color;
			c._style = _style;
			c._scaled = _scaled;
			c._height = _height;
			c._worldHeight = _worldHeight;
			c._hAlign = _hAlign;
			c._vAlign = _vAlign;
			c._gdiCharSet = _gdiCharSet;
			c._gdiPitchAndFamily = _gdiPitchAndFamily;
		}

		#endregion
	}
}
