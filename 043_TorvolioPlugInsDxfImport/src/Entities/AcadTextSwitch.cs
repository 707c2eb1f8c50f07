using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.DxfImport.Entities
{
	/// <summary>
	/// Represents a text switch object wrapping TeighaX switch strings.
	/// </summary>
	[Serializable]
	public class AcadTextSwitch :
		ICloneable, ICopyable<AcadTextSwitch>, ISerializable
	{
		#region Variables

		/// <summary>
		/// The field is reset to versionNumber whenever the object is serialized.
		/// </summary>
		private int version;

		/// <summary>
		/// The string.
		/// </summary>
		internal string str;

		/// <summary>
		/// First index.
		/// </summary>
		internal int indexStart;

		/// <summary>
		/// End index.
		/// </summary>
		internal int indexEnd;

		// V1.0 Initial version.
		private const int versionNumber = 0;

		internal static string decimalSeparator = ",";

		/// <summary>
		/// Font str occurrence prefix.
		/// </summary>
		internal const string FontStrPrefix = "\\F";

		/// <summary>
		/// Font str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string FontStrPrefixLowerCase = "\\f";

		/// <summary>
		/// Height str occurrence prefix.
		/// </summary>
		internal const string HeightStrPrefix = "\\H";

		/// <summary>
		/// Height str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string HeightStrPrefixLowerCase = "\\h";

		/// <summary>
		/// Script str occurrence prefix.
		/// </summary>
		internal const string ScriptStrPrefix = "\\S";

		/// <summary>
		/// Script str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string ScriptStrPrefixLowerCase = "\\s";

		/// <summary>
		/// Align str occurrence prefix.
		/// </summary>
		internal const string AlignStrPrefix = "\\A";

		/// <summary>
		/// Align str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string AlignStrPrefixLowerCase = "\\a";

		/// <summary>
		/// Colour str occurrence prefix.
		/// </summary>
		internal const string ColourStrPrefix = "\\pt";

		/// <summary>
		/// Pitch str occurrence prefix.
		/// </summary>
		internal const string PitchStrPrefix = "\\Q";

		/// <summary>
		/// Pitch str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string PitchStrPrefixLowerCase = "\\q";

		/// <summary>
		/// Width str occurrence prefix.
		/// </summary>
		internal const string WidthStrPrefix = "\\W";

		/// <summary>
		/// Width str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string WidthStrPrefixLowerCase = "\\w";

		/// <summary>
		/// Underline str occurrence prefix.
		/// </summary>
		internal const string UnderlineStrPrefix = "\\L";

		/// <summary>
		/// Underline str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string UnderlineStrPrefixLowerCase = "\\l";

		/// <summary>
		/// Overline str occurrence prefix.
		/// </summary>
		internal const string OverlineStrPrefix = "\\O";

		/// <summary>
		/// Overline str occurrence prefix (CASE INSENSITIVE).
		/// </summary>
		internal const string OverlineStrPrefixLowerCase = "\\o";

		#endregion

		#region Constructors

		/// <summary>
		/// Creates a new instance of type 'AcadTextSwitch'.
		/// </summary>
		public AcadTextSwitch()
		{
			this.version = versionNumber;
		}

		/// <summary>
		/// Creates a new instance of type 'AcadTextSwitch' as a copy of the referenced instance.
		/// </summary>
		/// <param name="source">The instance from which to clone.</param>
		public AcadTextSwitch(AcadTextSwitch source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			this.version = source.version;
			// Strings are immutable, so sharing the reference gives an independent copy.
			this.str = source.str;
			this.indexStart = source.indexStart;
			this.indexEnd = source.indexEnd;
		}

		/// <summary>
		/// Creates a new instance of type 'AcadTextSwitch' from serialized data.
		/// </summary>
		/// <param name="info">The 'SerializationInfo'-instance.</param>
		/// <param name="context">The 'StreamingContext'.</param>
		protected AcadTextSwitch(SerializationInfo info, StreamingContext context)
		{
			this.version = info.GetInt32("version");
			this.str = info.GetString("string");
			this.indexStart = info.GetInt32("indexStart");
			this.indexEnd = info.GetInt32("indexEnd");
		}

		#endregion

		#region Methods

		/// <summary>
		/// Creates a copy of this instance.
		/// </summary>
		/// <returns>A newly created instance.</returns>
		public virtual object Clone()
		{
			return new AcadTextSwitch(this);
		}

		/// <summary>
		/// Copies the values from the passed source instance to this one.
		/// </summary>
		/// <param name="source">The instance from which to copy the data.</param>
		public void CopyValuesFrom(AcadTextSwitch source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			// Same instance, no copy needed.
			if (source == this)
			{
				return;
			}

			this.version = source.version;
			this.str = source.str;
			this.indexStart = source.indexStart;
			this.indexEnd = source.indexEnd;
		}

		/// <summary>
		/// Copies the values from this instance to the destination instance.
		/// </summary>
		/// <param name="target">The destination instance.</param>
		public void CopyValuesTo(AcadTextSwitch target)
		{
			if (target == null)
			{
				throw new BaseArgumentNullException("target");
			}

			// Same instance, no copy needed.
			if (target == this)
			{
				return;
			}

			target.CopyValuesFrom(this);
		}

		/// <summary>
		/// Fills the passed 'SerializationInfo' object with the data needed to serialize the instance.
		/// </summary>
		/// <param name="info">The 'SerializationInfo'-instance.</param>
		/// <param name="context">The 'StreamingContext'.</param>
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Always writes the current format version, whatever version was read in.
			this.version = versionNumber;

			info.AddValue("version", this.version);
			info.AddValue("string", this.str);
			info.AddValue("indexStart", this.indexStart);
			info.AddValue("indexEnd", this.indexEnd);
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets a value indicating whether the switch is a font switch.
		/// </summary>
		public bool IsFontSwitch
		{
			get
			{
				return !String.IsNullOrEmpty(this.str) && (this.str.StartsWith("\\f") || this.str.StartsWith("\\F"));
			}
		}

		/// <summary>
		/// Gets a value indicating whether the switch is a height switch.
		/// </summary>
		public bool IsHeightSwitch
		{
			get
			{
				return !String.IsNullOrEmpty(this.str) && (this.str.StartsWith("\\h") || this.str.StartsWith("\\H"));
			}
		}

		/// <summary>
		/// Gets a value indicating whether the switch is a script switch.
		/// </summary>
		public bool IsScriptSwitch
		{
			get
			{
				return !String.IsNullOrEmpty(this.str) && (this.str.StartsWith("\\s") || this.str.StartsWith("\\S"));
			}
		}

		/// <summary>
		/// Gets a value indicating whether the switch is a pitch switch.
		/// </summary>
		public bool IsPitchSwitch
		{
			get
			{
				return !String.IsNullOrEmpty(this.str) && (this.str.StartsWith("\\Q") || this.str.StartsWith("\\q"));
			}
		}

		/// <summary>
		/// Gets a value indicating whether the switch is a width switch.
		/// </summary>
		public bool IsWidthSwitch
		{
			get
			{
				return !String.IsNullOrEmpty(this.str) && (this.str.StartsWith("\\W") || this.str.StartsWith("\\w"));
			}
		}
		#endregion

		#region Methods

		/// <summary>
		/// Evaluates the switch.
		/// </summary>
		/// <returns>
		/// The text within the switch.
		/// </returns>
		public string Parse()
		{
			// Font and height switches contribute no visible text; indexEnd = -1 marks them as
			// having no span of their own.
			if (this.IsFontSwitch)
			{
				this.indexEnd = -1;
				return null;
			}
			else if (this.IsHeightSwitch)
			{
				this.indexEnd = -1;
				return null;
			}
			else if (this.IsScriptSwitch)
			{
				int hatIndex = this.str.IndexOf('^');

				// The caret comes right after the prefix, as in "\s^x". The text after the caret
				// is returned and the span is set from the string length.
				if (hatIndex == "\\s".Length)
				{
					// "\sabc^def" is equals "abc^\sdef"
					this.indexEnd = this.indexStart + (str.Length - "\\s".Length - 2);
					return str.Substring(hatIndex + 1, this.str.Length - "\\s".Length - 1);
				}
				else if (hatIndex == this.str.Length - 1)
				{
					// "\sabc^def" is equals "abc^\sdef"
					this.indexEnd = this.indexStart + (this.str.Length - "\\s".Length - 2);
					return str.Substring("\\s".Length, this.str.Length - "\\s".Length - 1);
				}
				else
				{
					return str.Substring("\\s".Length, this.str.Length - "\\s".Length);
				}
			}
			else if (this.str.StartsWith("\\Q") || this.str.StartsWith("\\q"))
			{
				return null;
			}
			else if (this.str.StartsWith("\\W") || this.str.StartsWith("\\w"))
			{
				return null;
			}
			else if (this.str.StartsWith("\\a") || this.str.StartsWith("\\A"))
			{
				return null;
			}
			else if (this.str.StartsWith("\\pt"))
			{
				return null;
			}

			return null;
		}

		/// <summary>
		/// Creates the corresponding textual modification, if one is needed.
		/// </summary>
		/// <returns>
		/// The 'V2DTextModification' instance if the modification is needed; null otherwise.
		/// </returns>
		public V2DTextModification CreateTextModification()
		{
			// A switch whose end lies before its start (for example the -1 set by Parse) gives no
			// modification.
			if (this.indexStart > this.indexEnd)
			{
				return null;
			}

			if (this.IsHeightSwitch)
			{
				// Find height.
				double scale = 1.0;
				// The height is the text between the prefix and the first 'x'. For example,
				// "\H2.5x" gives the scale 2.5.
				int xIndex = this.str.IndexOf('x');

				// Get height.
				if (xIndex >= 0)
				{
					string scaleStr = this.str.Substring("\\h".Length, xIndex - "\\h".Length);

					if (String.Compare(".", decimalSeparator) != 0)
					{
						scaleStr = scaleStr.Replace(".", decimalSeparator);
					}

					// A value that cannot be parsed is logged as a warning and falls back to a
					// scale of 1.0 instead of failing the import.
					try
					{
						scale = Convert.ToDouble(scaleStr);
					}
					catch (Exception ex)
					{
						Logging.Log(this, "CreateTextModification", ex.Message, LoggingType.Warning);
						scale = 1.0;
					}
				}

				// Assume scaling = "perpendicular".
				return new V2DTextModification(
					this.indexStart, this.indexEnd,
					V2DTextModificationType.HtScale,
					scale);
				}
			else if (this.IsScriptSwitch)
			{
				return new V2DTextModification(
					this.indexStart,
					this.indexEnd,
					V2DTextModificationType.Script,
					1.0);
			}

			return null;
		}
		#endregion
	}
}
