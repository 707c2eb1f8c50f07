using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyVisu.Public
{
	/// <summary>
	/// This is a container for holding 3d text creation information. It holds a font,
	/// world height, picture height, text and a font color.
	/// </summary>
	[Serializable]
	[ClassVersion( Text3DData.currentVersion )]
	public class Text3DData
	{
		#region Constants
		/// <summary>
		/// The reference height of the text within the entire image in millimeters.
		/// </summary>
		public const float defaultHeight = 3.5f;

		/// <summary>
		/// The reference height of the text within the entire image in cm.
		/// </summary>
		public const double defaultWorldHeight = 0.1;

		/// <summary>
		/// The current serialisation version of this class.
		/// </summary>
		private const int currentVersion = 3;

		/// <summary>
		/// The default font family name.
		/// </summary>
		private const string defaultFontFamilyName = "Arial";

		/// <summary>
		/// The default fontstyle.
		/// </summary>
		private const FontStyle defaultFontStyle = FontStyle.Regular;

		/// <summary>
		/// The minimal text height.
		/// </summary>
		private const float minimalHeight = 0.5f;

		/// <summary>
		/// The minimal world text height.
		/// </summary>
		private const double minimalWorldHeight = 0.001;
		#endregion

		#region Fields
		/// <summary>
		/// Holds the family for the font.
		/// </summary>
		private string fontFamilyName;
		
		/// <summary>
		/// Holds the font-color.
		/// </summary>
		private Color fontColor;
		
		/// <summary>
		/// Holds the fontstyle.
		/// </summary>
		private FontStyle fontStyle;
		
		/// <summary>
		/// Determines whether text is screen- or worldscaled.
		/// </summary>
		private bool isScaled;
		
		/// <summary>
		/// Holds the font height if the text is screenscaled or dummy if worldscaled.
		/// </summary>
		private float height;
		
		/// <summary>
		/// Holds font height in cm if the text is world scaled, else dummy.
		/// </summary>
		private double worldHeight;

		/// <summary>
		/// Holds a position being a dummy in our application.
		/// </summary>
		private Vector3 worldPosition = new Vector3();

		/// <summary>
		/// Holds the font charset.
		/// </summary>
		private byte fontCharset;

		/// <summary>
		/// The text which is stored.
		/// </summary>
		private string text;
		#endregion

		#region Constructor
		/// <summary>
		/// Constructor creating a default text3D.
		/// </summary>
		public Text3DData()
		{
			// Starts from Arial, black, regular, screen-scaled at 3.5 with a world height of 0.1.
			// The text stays null and the charset 0 until they are set.
			fontFamilyName = defaultFontFamilyName;
			fontColor = Color.Black;
			fontStyle = defaultFontStyle;
			isScaled = false;
			height = defaultHeight;
			worldHeight = defaultWorldHeight;
			fontCharset = 0;
		}

		/// <summary>
		/// Constructor for Text3dData with all necessary attributes.
		/// </summary>
		/// <param name="text">The text which should be created in 3d.</param>
		/// <param name="theFont">Font to display the text with.</param>
		/// <param name="fontColor">Color of the font.</param>
		/// <param name="scaled">Flag determining whether text should be screen- or worldscaled.</param>
		/// <param name="worldHeight">Fontheight in cm for worldscaled texts.</param>
		public Text3DData( string text, Font theFont, Color fontColor, bool scaled, double worldHeight )
		{
			// Sizes and flags are taken as given and not clamped to the minimal heights.
			// CreateFontInternally clamps them again when a font is built.
			this.text = text;
			this.fontFamilyName = theFont.Name;
			this.fontColor = fontColor;
			this.fontStyle = theFont.Style;
			this.isScaled = scaled;
			// The size is converted from points to millimetres, the unit CreateFontInternally
			// always builds with.
			this.height = theFont.SizeInPoints * 25.4f / 72f;
			this.worldHeight = worldHeight;
			this.fontCharset = theFont.GdiCharSet;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="textData">instance to copy from</param>
		public Text3DData( Text3DData textData )
		{ 
			if ( textData == null )
			{
				throw new BaseArgumentNullException( "Text3DData" );
			}
			// The copy runs from the source into this instance. The world position is not copied,
			// so the new instance keeps its own zero vector.
			textData.CopyFields( this );
		}

		/// <summary>
		/// Constructor needed for deserializing.
		/// </summary>
		/// <param name="info"> The used serialization-info.</param>
		/// <param name="context"> The used stream-context.</param>
		protected Text3DData( SerializationInfo info, StreamingContext context )
		{
			fontFamilyName	 = (string)	info.GetValue( "FamilyName",		 	typeof( string ) );
			fontColor		 = (Color)	info.GetValue( "Color",					typeof( Color ) );
			fontStyle		 = (FontStyle)	info.GetValue( "Style",				typeof( FontStyle ) );
			isScaled		 = (bool)		info.GetValue( "Scaled",				typeof( bool ) );
			height			 = (float)		info.GetValue( "Height",				typeof( float ) );
			worldHeight		 = (double)	info.GetValue( "WorldHeight",			typeof( double ) );
			text			 = (string)	info.GetValue( "text",					typeof( string ) );
			// The charset is restored when "CharSet" is present; data without it keeps charset 0.
			fontCharset		 = 0;
			foreach ( SerializationEntry entry in info )
			{
				if ( entry.Name == "CharSet" )
				{
					fontCharset = Convert.ToByte( entry.Value );
				}
			}
		}
		#endregion

		#region Properties
		/// <summary>
		/// Gets or sets the font family name.
		/// </summary>
		public string FamilyName
		{
			get
			{
				return fontFamilyName;
			}
			set
			{
				fontFamilyName = value;
			}
		}

		/// <summary>
		/// Gets or sets the wanted font color.
		/// </summary>
		public Color Color
		{
			get
			{
				return fontColor;
			}
			set
			{
				fontColor = value;
			}
		}

		/// <summary>
		/// Gets a flag whether the Font is Bold.
		/// </summary>
		public bool Bold
		{
			get
			{
				// True when Bold is set, whatever other style bits are present.
				return FlagSet.AnyFlagsSet( fontStyle, FontStyle.Bold );
			}
			set
			{
				// Only the Bold bit is changed and the other style bits stay as they are. The same
				// holds for Italic and Underline.
				int flags = (int) this.fontStyle;
				if( value == true )
				{
					FlagSet.SetFlag( ref flags, (int) FontStyle.Bold );
				}
				else
				{
					FlagSet.RemoveFlag( ref flags, (int) FontStyle.Bold );
				}
				this.fontStyle = (FontStyle) flags;
			}
		}

		/// <summary>
		/// Gets a flag whether the Font is Italic.
		/// </summary>
		public bool Italic
		{
			get
			{
				return FlagSet.AnyFlagsSet( fontStyle, FontStyle.Italic );
			}
			set
			{
				int flags = (int) this.fontStyle;
				if( value == true )
				{
					FlagSet.SetFlag( ref flags, (int) FontStyle.Italic );
				}
				else
				{
					FlagSet.RemoveFlag( ref flags, (int) FontStyle.Italic );
				}
				this.fontStyle = (FontStyle) flags;
			}
		}

		/// <summary>
		/// Gets a flag whether the Font is Underlined.
		/// </summary>
		public bool Underline
		{
			get
			{
				return FlagSet.AnyFlagsSet( fontStyle, FontStyle.Underline );
			}
			set
			{
				int flags = (int) this.fontStyle;
				if( value == true )
				{
					FlagSet.SetFlag( ref flags, (int) FontStyle.Underline );
				}
				else
				{
					FlagSet.RemoveFlag( ref flags, (int) FontStyle.Underline );
				}
				this.fontStyle = (FontStyle) flags;
			}
		}

		/// <summary>
		/// Gets or sets the flag whether the font is world-scaled or screen-scaled. If the flag is set to
		/// true then the font is world-scaled, else it is screen-scaled.
		/// </summary>
		public bool Scaled
		{
			get
			{
				return isScaled;
			}
			set
			{
				isScaled = value;
			}
		}

		/// <summary>
		/// Gets or sets the desired font height of this font if font is not scaled.
		/// </summary>
		public float Height
		{
			get
			{
				return height;
			}
			set
			{
				// Clamps from below only, to 0.5. For example, 0.2 is stored as 0.5, while 200 is
				// stored as 200.
				height = Util.Max( value, minimalHeight );
			}
		}

		/// <summary>
		/// Gets or sets the desired font height of this font if font is scaled.
		/// </summary>
		public double WorldHeight
		{
			get
			{
				return worldHeight;
			}
			set
			{
				// Clamps from below only, to 0.001.
				worldHeight = Util.Max( value, minimalWorldHeight );
			}
		}

		/// <summary>
		/// Gets or sets the desired font style.
		/// </summary>
		public FontStyle Style
		{
			get
			{
				return fontStyle;
			}
			set
			{
				fontStyle = value;
			}
		}

		/// <summary>
		/// Gets or sets the text.
		/// </summary>
		public string Text
		{
			get
			{
				return text;
			}
			set
			{
				text = value;
			}
		}

		/// <summary>
		/// Gets or sets the font charset.
		/// </summary>
		public byte GdiCharSet
		{
			get
			{
				return fontCharset;
			}
			set
			{
				fontCharset = value;
			}
		}

		/// <summary>
		/// Gets the world position.
		/// </summary>
		public Vector3 WorldPosition
		{
			get
			{
				return worldPosition;
			}
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// This method always returns a desired font because there is no way to generate fonts without errors
		/// in WIN32. If a font cannot be generated the default font (Arial, Regular, MM) is generated.
		/// </summary>
		/// <returns>The generated font.</returns>
		public Font CreateFont()
		{
			// On failure the family and style are reset on this instance itself, so later
			// CreateFont calls and equality checks see Arial Regular. The size and charset are
			// kept, so the second attempt can still return null.
			Font theFont = CreateFontInternally();
			if ( theFont == null )
			{
				fontFamilyName = defaultFontFamilyName;
				fontStyle = FontStyle.Regular;
				theFont = CreateFontInternally();
			}
			return theFont;
		}

		/// <summary>
		/// Create a sample text.
		/// </summary>
		/// <returns>the text</returns>
		public string CreateSampleText()
		{
			// make sure a text is generated
			string hText;
			if ( isScaled == true )
			{
				// World heights are printed with three decimals in metres, for example 0.1 prints
				// "Text, 0.100 m". Screen heights print as, for example, "Text, 3.5 mm".
				hText = string.Format( "{0:f3} m", worldHeight );
			} 
			else
			{
				hText = string.Format( "{0:f1} mm", height );
			}
			return "Text, " + hText;
		}

		/// <summary>
		/// Checking for equality.
		/// </summary>
		/// <param name="text3DData1">text 1</param>
		/// <param name="text3DData2">text 2</param>
		/// <returns>true, if both are set equal</returns>
		public static bool operator == ( Text3DData text3DData1, Text3DData text3DData2 )
		{
			// Identical references, including two nulls, count as equal before any null check.
			if ( object.ReferenceEquals( text3DData1, text3DData2 ) )
			{
				return true;
			}
			if ( object.ReferenceEquals( text3DData1, null ) || object.ReferenceEquals( text3DData2, null ) )
			{
				return false;
			}

			return text3DData1.Equals( text3DData2 );
		}

		/// <summary>
		/// Checking for inequality.
		/// </summary>
		/// <param name="text3DData1">text 1</param>
		/// <param name="text3DData2">text 2</param>
		/// <returns>true, if both are not set equal</returns>
		public static bool operator !=( Text3DData text3DData1, Text3DData text3DData2 )
		{
			return !( text3DData1 == text3DData2 );
		}

		/// <summary>
		/// Checking for equality with another object.
		/// </summary>
		/// <param name="obj">to check for equality.</param>
		/// <returns>true, if they are set equal, else false.</returns>
		public override bool Equals( object obj )
		{
			if ( obj == null )
			{
				return false;
			}
			Text3DData hTextData = obj as Text3DData;
			if( hTextData != null )
			{
				// The family is compared without regard to case, and the charset and text are
				// ignored. Only the height that applies to the current scaling mode is compared,
				// so the height that is not in use never affects equality.
				if ( ( string.Compare( fontFamilyName, hTextData.fontFamilyName, StringComparison.OrdinalIgnoreCase) == 0 ) &&
					( fontColor == hTextData.fontColor ) &&
					( fontStyle == hTextData.fontStyle ) &&
					( isScaled == hTextData.isScaled ) )
				{
					if ( !isScaled )
					{
						return Util.NearEqual( height, hTextData.height );
					}
					else
					{
						return Util.NearEqual( worldHeight, hTextData.worldHeight );
					}
				}
				else
				{
					return false;	
				}
			}
			else
			{
				return false;
			}
			
		}

		/// <summary>
		/// Creates the hashcode for this class.
		/// </summary>
		/// <returns>the hashcode</returns>
		public override int GetHashCode()
		{
			// Mirrors Equals by hashing only the height of the active mode. Like Equals, the family
			// is hashed without regard to case.
			return ( fontFamilyName == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode( fontFamilyName ) ) ^ fontColor.GetHashCode() ^ fontStyle.GetHashCode() ^
				(isScaled ? worldHeight.GetHashCode() : height.GetHashCode() );  
		}

		/// <summary>
		/// Copies the values into the destination.
		/// </summary>
		/// <param name="destination">destination of copy process</param>
		public void CopyValuesTo( Text3DData destination )
		{
			if ( destination == null )
			{
				throw new BaseArgumentNullException( "destination" );
			}
			// Copying onto itself is skipped.
			if( object.ReferenceEquals( destination, this ) )
			{
				return;
			}

			CopyFields( destination );
		}

		/// <summary>
		/// Returns a copy of this Text3DData.
		/// </summary>
		/// <returns>The copied Text3DData.</returns>
		public object Clone()
		{
			return new Text3DData( this );
		}

		/// <summary>
		/// Writes the values of this object into the serialization info.
		/// </summary>
		/// <param name="info"> The serialize-info to use.</param>
		/// <param name="context">The serialize-context to use.</param>
		public void GetObjectData( SerializationInfo info,
			StreamingContext context )
		{
			info.AddValue( "FamilyName", fontFamilyName );
			info.AddValue( "Color",      fontColor );
			info.AddValue( "Style",      fontStyle );
			info.AddValue( "Scaled",     isScaled );
			info.AddValue( "Height",     height  );
			info.AddValue( "WorldHeight",worldHeight );
			// The version is written but never read back by the deserialising
			// constructor.
			info.AddValue( "currentDataVersion",  currentVersion );
			info.AddValue( "CharSet", fontCharset );
			info.AddValue( "text", text );
		} 
		#endregion

		#region Private Methods
		/// <summary>
		/// Creates a font. It either returns null or a desired font because there is no way to generate fonts
		/// without errors in WIN32.
		/// </summary>
		/// <returns>The generated font or null</returns>
		private Font CreateFontInternally()
		{
			try
			{
				Font theFont;

				if ( isScaled == true )
				{
					// The world height is turned into a font size in millimetres by a factor of
					// 20. For example, 0.1 gives a 2 mm font and 0.001 gives 0.02 mm.
					theFont = new Font( fontFamilyName, (float) ( 20.0 * Util.Max( worldHeight, minimalWorldHeight ) ),
						fontStyle, GraphicsUnit.Millimeter, fontCharset );
				} 
				else
				{
					theFont = new Font( fontFamilyName, Util.Max( height, minimalHeight ),
						fontStyle, GraphicsUnit.Millimeter, fontCharset );
				}

				return theFont; 
			}
			catch ( Exception e )
			{
				// Failures are logged and reported as null so that CreateFont can retry with
				// defaults instead of throwing.
				Logging.Log( this, "CreateFontInternally", e, LoggingType.Error );
				return null;
			}
		}

		/// <summary>
		/// Copies all field values into the destination.
		/// </summary>
		/// <param name="destination">destination of copy process</param>
		private void CopyFields( Text3DData destination )
		{
			// copy values
			destination.fontFamilyName = fontFamilyName;
			destination.fontColor = fontColor;
			destination.fontStyle = fontStyle;
			destination.isScaled = isScaled;
			destination.height = height;
			destination.worldHeight = worldHeight;
			// This goes through the Text property, which returns the same field.
			destination.text = Text;
			destination.fontCharset = fontCharset;
		}
		#endregion
	}
}
