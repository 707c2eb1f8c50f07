/*
 * Turns an imported multiline text entity into a 2D text object. The constructor first splits the
 * raw string at braces into substrings. It then strips control codes, collects backslash switches
 * with their character ranges in the final text, and takes the first font switch as font family
 * and style. The attachment point becomes a horizontal and vertical alignment. Before
 * CreateV2DObject, callers measure the box with UpdateWorldDimensions and then call
 * UpdatePosition, which moves the insertion point to the top-left corner that AddBounds and the
 * created text rely on. Copying, deserialization and UpdateFont build the font anew from the text
 * data rather than sharing or storing it.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;

using TeighaX;


namespace Torvolio.PlugIns.DxfImport.Entities
{
	#region Class 'AcadImportMText'

	/// <summary>
	/// Holds the insertion point, the parsed text and the measured box size; Dispose releases only
	/// the font.
	/// </summary>
	[Serializable]
	public class AcadImportMText : AcadImportEntity, IDisposable
	{
		#region Fields

		/// <summary>
		/// Insertion point from the import; UpdatePosition shifts it in place from the attachment
		/// point to the top-left corner of the text box.
		/// </summary>
		private readonly Vector3 mPoint;
		/// <summary>
		/// Family, style, alignment, scaling and colour settings; every font this object holds is
		/// built from it, so UpdateFont must run after it changes.
		/// </summary>
		private readonly TextData mTextData;
		/// <summary>
		/// Display text with control codes removed and paragraph breaks turned into
		/// Environment.NewLine; switch indexes point into this string.
		/// </summary>
		private string mText;
		/// <summary>
		/// Owned by this object and disposed by Dispose and UpdateFont; it is not serialized but
		/// rebuilt from mTextData.
		/// </summary>
		private Font mWorldFont;
		/// <summary>
		/// Box height and width in world units; the import constructor sets both to 0.1 until
		/// UpdateWorldDimensions measures the text.
		/// </summary>
		private double mWorldHeight;
		private double mWorldWidth;
		private double mAngle;
		/// <summary>
		/// Formatting switches with start and end indexes into mText; null when the text had none.
		/// </summary>
		private BaseList<AcadTextSwitch> mSwitches;
		/// <summary>
		/// Number of lines in mText, one more than its line breaks; not serialized but recounted
		/// when read back.
		/// </summary>
		private int mLineCount;
		private bool mIsDisposed = false;

		#endregion Fields

		#region Constants

		/// <summary>
		/// Written by GetObjectData; streams of version 10 or later also carry the angle and the
		/// switch list.
		/// </summary>
		[NonSerialized()]
		private const int cCurrVersion = 10;

		/// <summary>
		/// Braces enclose a formatted group; GetSubstrings splits the raw text at them without
		/// nesting.
		/// </summary>
		private const string cSwitchStartString = "{";
		private const string cSwitchEndString = "}";
		/// <summary>
		/// A switch runs from a backslash up to the next semicolon, and the semicolon is not part
		/// of the stored switch string.
		/// </summary>
		private const string cSwitchSeparatorString = "\\";
		private const string cSubstringEndString = ";";
		private const string cNewLineString = "\\P";
		/// <summary>
		/// Prefixes of the '|'-separated parts after the font name in a font switch, such as b1 or
		/// i0.
		/// </summary>
		private const string cStartBoldTextString = "b";
		private const string cStartItalicTextString = "i";
		private const string cStartTextCharSetString = "c";
		private const string cStartTextPitchAndFamilyString = "p";

		#endregion Constants

		#region Constructors

		/// <summary>
		/// Throws when the entity is not multiline text. The order matters: mTextData must exist
		/// before ParseTextString writes italic and font settings into it, the font is built only
		/// after parsing, and the line count needs mText.
		/// </summary>
		public AcadImportMText(IAcadEntity entity, Vector3 point)
			: base(entity)
		{
			Version = cCurrVersion;
			IAcadMText text = entity as IAcadMText;
			if (text == null)
			{
				throw new BaseArgumentException("Entity is not an 'IAcadMText'.", "entity");
			}
			mSwitches = null;
			// Static value shared by every AcadTextSwitch, refreshed from the current culture on
			// each import.
			AcadTextSwitch.decimalSeparator = System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			mPoint = point;
			mTextData = new TextData();
			mText = ParseTextString(text.TextString);
			mWorldFont = mTextData.CreateFont();
			mLineCount = CalculateLineCount();
			ParseAttachmentPoint(text);
			mAngle = text.Rotation;
			mWorldHeight = 0.1;
			mWorldWidth = 0.1;
		}

		/// <summary>
		/// The copy makes its own font from the cloned text data instead of sharing the source
		/// font, so disposing one object never disposes the other's font. mLineCount is copied
		/// too.
		/// </summary>
		public AcadImportMText(AcadImportMText source)
			: base(source)
		{
			mPoint = (source.mPoint != null)
				? (Vector3)source.mPoint.Clone()
				: null;
			mText = (source.mText != null)
				? (string)source.mText.Clone()
				: null;
			if (source.mTextData != null)
			{
				mTextData = (TextData)source.mTextData.Clone();
				mWorldFont = mTextData.CreateFont();
			}
			else
			{
				mTextData = null;
				mWorldFont = null;
			}
			mWorldHeight = source.mWorldHeight;
			mWorldWidth = source.mWorldWidth;
			mAngle = source.mAngle;
			mLineCount = source.mLineCount;
			if (source.mSwitches != null)
			{
				mSwitches = (BaseList<AcadTextSwitch>)source.mSwitches.Copy();
			}
			else
			{
				mSwitches = null;
			}
		}

		#endregion Constructors

		#region Serialization-Constructor

		/// <summary>
		/// Streams older than version 10 leave the angle at 0 and no switches. A cast or
		/// serialization error while reading those two is logged at debug level, and a value read
		/// before the error is kept.
		/// </summary>
		protected AcadImportMText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			mPoint = (Vector3)info.GetValue("point", typeof(Vector3));
			mText = info.GetString("text");
			// The line count is recounted from the stored text rather than read.
			mLineCount = CalculateLineCount();
			mTextData = (TextData)info.GetValue("textData", typeof(TextData));
			mWorldHeight = info.GetDouble("worldHeight");
			mWorldWidth = info.GetDouble("worldWidth");
			mAngle = 0.0;
			mSwitches = null;
			try
			{
				if (Version >= 10)
				{
					mAngle = info.GetDouble("Angle");
					mSwitches = (BaseList<AcadTextSwitch>)info.GetValue("Switches", typeof(BaseList<AcadTextSwitch>));
				}
			}
			catch (InvalidCastException caughtEx)
			{
				Logging.Log(this, "Deserialization constructor", caughtEx.Message, LoggingType.Debug);
			}
			catch (SerializationException caughtEx)
			{
				Logging.Log(this, "Deserialization constructor", caughtEx.Message, LoggingType.Debug);
			}

			// The font was not stored, so it is built again from the text data just read.
			mWorldFont = mTextData.CreateFont();
		}

		#endregion Serialization-Constructor

		#region Clone

		/// <summary>
		/// Goes through the copy constructor, so the clone gets a font of its own.
		/// </summary>
		public override object Clone()
		{
			return new AcadImportMText(this);
		}

		#endregion Clone

		#region Dispose

		/// <summary>
		/// Only the font is released, and only when called with true; the flag makes later calls do
		/// nothing. After disposal the font is null until UpdateFont builds a new one.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!mIsDisposed)
			{
				if (disposing)
				{
					if (mWorldFont != null)
					{
						mWorldFont.Dispose();
						mWorldFont = null;
					}
				}
			}
			mIsDisposed = true;
		}

		public void Dispose()
		{
			Dispose(true);
		}

		#endregion Dispose

		#region ISerializable-Implementation (ISerializable-Members)

		/// <summary>
		/// Version is set to the current value before the base call; the deserialization
		/// constructor reads Angle and Switches only for version 10 or later. The font and the line
		/// count are not written, since the reader rebuilds both.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			Version = cCurrVersion;

			base.GetObjectData(info, context);
			info.AddValue("point", mPoint);
			info.AddValue("text", mText);
			info.AddValue("textData", mTextData);
			info.AddValue("worldHeight", mWorldHeight);
			info.AddValue("worldWidth", mWorldWidth);
			info.AddValue("Angle", mAngle);
			info.AddValue("Switches", mSwitches);
		}

		#endregion ISerializable-Implementation (ISerializable-Members)

		#region CopyValuesTo (AcadImportEntity-Implementation)

		/// <summary>
		/// The point and text data fields are readonly, so their values go into the destination's
		/// existing objects. Copying onto itself does nothing, and any other entity type throws.
		/// The destination keeps its old font object; UpdateFont builds one from the copied text
		/// data.
		/// </summary>
		public override void CopyValuesTo(AcadImportEntity destEntity)
		{
			if (destEntity == null)
			{
				throw new BaseArgumentNullException("destEntity");
			}

			if (destEntity == this)
			{
				return;
			}
			AcadImportMText text = destEntity as AcadImportMText;
			if (text == null)
			{
				throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportMText'!");
			}

			base.CopyValuesTo(destEntity);
			text.mPoint.CopyValuesFrom(mPoint);
			text.mText = mText;
			text.mTextData.CopyValuesFrom(mTextData);
			text.mWorldHeight = mWorldHeight;
			text.mWorldWidth = mWorldWidth;
			text.mAngle = mAngle;
			text.mLineCount = mLineCount;
			// A null source list sets the destination's list to null; otherwise the destination
			// reuses its own list or gets a new one.
			if (mSwitches != null)
			{
				if (text.mSwitches == null)
				{
					text.mSwitches = new BaseList<AcadTextSwitch>();
				}
				text.mSwitches.CopyValuesFrom(mSwitches);
			}
			else
			{
				text.mSwitches = null;
			}
		}

		#endregion CopyValuesTo (AcadImportEntity-Implementation)

		#region Translate (AcadImportEntity-Implementation)

		/// <summary>
		/// Moves only x and y; z stays as it is.
		/// </summary>
		public override void Translate(Vector2 translation)
		{
			mPoint.Translate(translation.x, translation.y, 0.0);
		}

		#endregion Translate (AcadImportEntity-Implementation)

		#region AddBounds (AcadImportEntity-Implementation)

		/// <summary>
		/// Treats mPoint as the top-left corner with y growing upward, so the text spans x to x +
		/// width and y - height to y. For point (10, 20), width 5 and height 2 it covers x 10..15
		/// and y 18..20. The bounding box is only grown, never shrunk.
		/// </summary>
		public override void AddBounds(BBox2 boundingBox)
		{
			Vector3 min = new Vector3(mPoint);
			min.y -= mWorldHeight;
			Vector3 max = new Vector3(mPoint);
			max.x += mWorldWidth;
			if (min.x < boundingBox.min.x)
			{
				boundingBox.min.x = min.x;
			}
			if (min.y < boundingBox.min.y)
			{
				boundingBox.min.y = min.y;
			}
			if (max.x > boundingBox.max.x)
			{
				boundingBox.max.x = max.x;
			}
			if (max.y > boundingBox.max.y)
			{
				boundingBox.max.y = max.y;
			}
		}

		#endregion AddBounds (AcadImportEntity-Implementation)

		#region CreateV2DObject (AcadImportEntity-Implementation)

		/// <summary>
		/// Builds left-top aligned text and turns each switch into a text modification. Switches
		/// that yield no modification are skipped, and a modifier is created only if at least one
		/// modification remains.
		/// </summary>
		public override V2DObject CreateV2DObject()
		{
			// UpdatePosition has turned the point into the box's top-left corner
			V2DText result = new V2DText(new Vector2(mPoint), mText,
				mWorldFont, mWorldHeight, mWorldWidth, mTextData.Scaled, mAngle, mTextData.Color, mLineCount,
				HAlignment.Left, VAlignment.Top, V2DObjectBehaviorFlags.SnapAllowed | V2DObjectBehaviorFlags.SelectAllowed, cCurrVersion);

			if (mSwitches != null)
			{
				V2DTextModificationList modificationList = new V2DTextModificationList(mSwitches.Count);
				foreach (AcadTextSwitch textSwitch in mSwitches)
				{
					V2DTextModification modification = textSwitch.CreateTextModification();
					if (modification != null)
					{
						modificationList.Add(modification);
					}
				}

				if (modificationList.Count > 0)
				{
					if (result.TextModifier == null)
					{
						result.TextModifier = new V2DTextModifier();
					}
					// Exactly two modifications at the same start index, one of them setting the
					// scale, are merged into one with the other one's type and the scale
					// modification's scale. For example, SetScale 0.5 and another type at index 3
					// become a single modification of that type at index 3 with scale 0.5. Any
					// other list is added entry by entry.
					if ((modificationList.Count == 2) && (modificationList[0].StartIndex == modificationList[1].StartIndex) &&
						((modificationList[0].ModificationType == V2DTextModificationType.SetScale) || (modificationList[1].ModificationType == V2DTextModificationType.SetScale)))
					{
						if (modificationList[0].ModificationType == V2DTextModificationType.SetScale)
						{
							result.TextModifier.AddModification(modificationList[1].StartIndex, modificationList[1].ModificationType, modificationList[0].Scale);
						}
						else
						{
							result.TextModifier.AddModification(modificationList[0].StartIndex, modificationList[0].ModificationType, modificationList[1].Scale);
						}
					}
					else
					{
						foreach (V2DTextModification modification in modificationList)
						{
							result.TextModifier.AddModification(modification.StartIndex, modification.ModificationType, modification.Scale);
						}
					}
				}
			}

			return result;
		}

		#endregion CreateV2DObject (AcadImportEntity-Implementation)

		#region Properties

		public TextData TextData
		{
			get { return mTextData; }
		}

		public int LineCount
		{
			get { return mLineCount; }
		}

		#endregion Properties

		#region Member Functions (Public)

		/// <summary>
		/// Disposes the current font before building a new one from mTextData; it is needed after
		/// changing the text data through the TextData property.
		/// </summary>
		public void UpdateFont()
		{
			if (mWorldFont != null)
			{
				mWorldFont.Dispose();
				mWorldFont = null;
			}
			mWorldFont = mTextData.CreateFont();
		}

		/// <summary>
		/// Measures the output text with a Graphics from the view's form, or from the main MDI form
		/// when the view is not a form; with neither, the sizes stay as they were. wpr starts at
		/// 1.0 and is passed on to the measurement by reference.
		/// </summary>
		public void UpdateWorldDimensions(IView view)
		{
			Form form = view as Form;
			if (form == null)
			{
				form = Torvolio.CyCore.Application.MDIForm;
			}
			if (form != null)
			{
				Graphics graphics = form.CreateGraphics();
				double wpr = 1.0;
				V2DText.GetTextBoxDIN(graphics, mWorldFont, V2DText.GetOutputText(mText, (view != null ? view.Document : null), view), ref mWorldHeight, ref mWorldWidth, ref wpr, false);
				graphics.Dispose();
				// For scaled text the height comes from the text data and the width keeps the
				// measured aspect ratio. Measured height 2 and width 8 give ratio 0.25, so with
				// wpr 1 and WorldHeight 5 the box becomes 5 high and 20 wide. A zero measured
				// width uses ratio 1, making width equal height.
				if (mTextData.Scaled == true)
				{
					double ratio = mWorldWidth != 0.0 ? (mWorldHeight / mWorldWidth) : 1.0;
					mWorldHeight = wpr * mTextData.WorldHeight;
					mWorldWidth = mWorldHeight / ratio;
				}
			}
		}

		/// <summary>
		/// Moves the insertion point from the attachment point to the top-left corner that
		/// CreateV2DObject and AddBounds expect, so it needs the measured sizes from
		/// UpdateWorldDimensions first. Each call shifts the point again, since the alignment stays
		/// as it is. Left-top text, or missing text data, is left alone.
		/// </summary>
		public void UpdatePosition()
		{
			if ((mTextData == null) || ((mTextData.HAlign == HAlignment.Left) && (mTextData.VAlign == VAlignment.Top)))
			{
				return;
			}

			if (mTextData.HAlign == HAlignment.Center)
			{
				mPoint.x -= 0.5 * mWorldWidth;
			}
			else if (mTextData.HAlign == HAlignment.Right)
			{
				mPoint.x -= mWorldWidth;
			}

			// Y grows upward, so the top lies above a middle or bottom anchor: a bottom-right
			// anchor at (10, 0) with width 4 and height 2 moves to (6, 2).
			if (mTextData.VAlign == VAlignment.VCenter)
			{
				mPoint.y += 0.5 * mWorldHeight;
			}
			else if (mTextData.VAlign == VAlignment.Bottom)
			{
				mPoint.y += mWorldHeight;
			}
		}

		#endregion Member Functions (Public)

		#region Member Functions (Private)

		/// <summary>
		/// Maps the nine attachment points to horizontal and vertical alignment; any other value,
		/// or a null entity, leaves the alignment in mTextData unchanged.
		/// </summary>
		private void ParseAttachmentPoint(IAcadMText entity)
		{
			if (entity == null)
			{
				return;
			}
			switch (entity.AttachmentPoint)
			{
				case TeighaX.AcAttachmentPoint.acAttachmentPointBottomCenter:
					mTextData.HAlign = HAlignment.Center;
					mTextData.VAlign = VAlignment.Bottom;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointBottomLeft:
					mTextData.HAlign = HAlignment.Left;
					mTextData.VAlign = VAlignment.Bottom;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointBottomRight:
					mTextData.HAlign = HAlignment.Right;
					mTextData.VAlign = VAlignment.Bottom;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointMiddleCenter:
					mTextData.HAlign = HAlignment.Center;
					mTextData.VAlign = VAlignment.VCenter;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointMiddleLeft:
					mTextData.HAlign = HAlignment.Left;
					mTextData.VAlign = VAlignment.VCenter;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointMiddleRight:
					mTextData.HAlign = HAlignment.Right;
					mTextData.VAlign = VAlignment.VCenter;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointTopCenter:
					mTextData.HAlign = HAlignment.Center;
					mTextData.VAlign = VAlignment.Top;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointTopLeft:
					mTextData.HAlign = HAlignment.Left;
					mTextData.VAlign = VAlignment.Top;
					break;
				case TeighaX.AcAttachmentPoint.acAttachmentPointTopRight:
					mTextData.HAlign = HAlignment.Right;
					mTextData.VAlign = VAlignment.Top;
					break;
			}
		}

		/// <summary>
		/// Parses each brace group or plain run on its own, then joins them into one string. Within
		/// a substring, each switch's non-empty replacement text is appended to its end, and a
		/// pitch switch turns italic on. A switch with a negative end index is stretched to the
		/// substring's last character. Only the first font switch in the whole text sets the font
		/// attributes. mSwitches is refilled from the joined switches and stays null when none was
		/// found.
		/// </summary>
		private string ParseTextString(string entityTextString)
		{
			StringCollection substrings = GetSubstrings(entityTextString);
			BaseList<BaseList<AcadTextSwitch>> switchLists = new BaseList<BaseList<AcadTextSwitch>>(substrings.Count);
			bool hasSetFontType = false;
			int totalSwitchCount = 0;
			for (int i = 0; i < substrings.Count; ++i)
			{
				switchLists.Add(new BaseList<AcadTextSwitch>());
				substrings[i] = ParseTextSubString(substrings[i], switchLists[i]);
				totalSwitchCount += switchLists[i].Count;
				foreach (AcadTextSwitch textSwitch in switchLists[i])
				{
					string switchReplacementString = textSwitch.Parse();
					if (!String.IsNullOrEmpty(switchReplacementString))
					{
						substrings[i] += switchReplacementString;
					}
					if (textSwitch.IsPitchSwitch == true)
					{
						mTextData.Italic = true;
					}
				}
				foreach (AcadTextSwitch textSwitch in switchLists[i])
				{
					if (textSwitch.indexEnd < 0)
					{
						textSwitch.indexEnd = substrings[i].Length - 1;
					}
					if ((hasSetFontType == false) && (textSwitch.IsFontSwitch == true))
					{
						ParseSwitchAttributes(textSwitch.str, mTextData);
						hasSetFontType = true;
					}
				}
			}

			if (mSwitches != null)
			{
				mSwitches.Clear();
			}
			if ((mSwitches == null) && (totalSwitchCount > 0))
			{
				mSwitches = new BaseList<AcadTextSwitch>(totalSwitchCount);
			}
			string formattedString = String.Empty;
			// Switch indexes are shifted by the length already joined so they point into the final
			// string: a switch at 0 in substring "cd" after "ab" ends up at 2. Switches of
			// substrings that end up empty are dropped along with them.
			for (int i = 0; i < substrings.Count; ++i)
			{
				if (String.IsNullOrEmpty(substrings[i]) == false)
				{
					foreach (AcadTextSwitch textSwitch in switchLists[i])
					{
						textSwitch.indexStart += formattedString.Length;
						textSwitch.indexEnd += formattedString.Length;
						mSwitches.Add(textSwitch);
					}
					formattedString += substrings[i];
				}
			}

			// An empty result is logged as a warning with the raw text but still returned.
			if (String.IsNullOrEmpty(formattedString) == true)
			{
				Logging.Log(this, "ParseTextString", String.Format("Empty text string resulting from:{0}{1}", Environment.NewLine, entityTextString), LoggingType.Warning);
			}

			return formattedString;
		}

		/// <summary>
		/// Splits the raw text into plain runs and brace contents without the braces:
		/// "ab{\fArial;cd}ef" gives "ab", "\fArial;cd" and "ef". Braces do not nest, since the
		/// first closing brace ends a group, and an unclosed group runs to the end of the text. An
		/// empty text gives no substrings.
		/// </summary>
		private static StringCollection GetSubstrings(string entityTextString)
		{
			StringCollection substrings = new StringCollection();
			int currentIndex = 0;
			int length = entityTextString.Length;
			while (currentIndex < length)
			{
				int startIndex = entityTextString.IndexOf(cSwitchStartString, currentIndex);
				if (startIndex < 0)
				{
					substrings.Add(entityTextString.Substring(currentIndex, length - currentIndex));
					currentIndex = length;
				}
				else
				{
					if (startIndex > currentIndex)
					{
						substrings.Add(entityTextString.Substring(currentIndex, startIndex - currentIndex));
						currentIndex = startIndex;
					}
					int endIndex = entityTextString.IndexOf(cSwitchEndString, currentIndex);
					if (endIndex < 0)
					{
						endIndex = length;
					}
					substrings.Add(entityTextString.Substring(startIndex + 1, endIndex - startIndex - 1));
					currentIndex = endIndex + 1;
				}
			}
			return substrings;
		}

		/// <summary>
		/// Turns \P into a line break and \~ into a space and drops the overline and underline
		/// codes. It then cuts out each remaining switch from a backslash to the next semicolon,
		/// with the output length at that position as both start and end index. So \fArial|b1;cd
		/// gives output cd and one switch at 0. A backslash with no later semicolon ends parsing,
		/// and the text from there on is dropped.
		/// </summary>
		private static string ParseTextSubString(string textString, BaseList<AcadTextSwitch> textSwitches)
		{
			string message = textString.Replace("\\P", Environment.NewLine);
			message = message.Replace("\\~", " ");	// blank non-wrapping space

			message = message.Replace("\\O", String.Empty);	// turn overscore mode on
			message = message.Replace("\\o", String.Empty);	// turn overscore mode off
			message = message.Replace("\\L", String.Empty);	// start text underline
			message = message.Replace("\\l", String.Empty);	// end text underline

			string formattedString = String.Empty;
			textSwitches.Clear();
			int currentIndex = 0;
			int length = message.Length;
			while (currentIndex < length)
			{
				int startIndex = message.IndexOf(cSwitchSeparatorString, currentIndex);
				if (startIndex < 0)
				{
					formattedString += message.Substring(currentIndex, length - currentIndex);
					break;
				}
				if (startIndex > currentIndex)
				{
					formattedString += message.Substring(currentIndex, startIndex - currentIndex);
				}
				int endIndex = message.IndexOf(cSubstringEndString, startIndex);
				if (endIndex < 0)
				{
					break;
				}
				AcadTextSwitch textSwitch = new AcadTextSwitch();
				textSwitch.indexStart = formattedString.Length;
				textSwitch.indexEnd = formattedString.Length;
				textSwitch.str = message.Substring(startIndex, endIndex - startIndex);
				textSwitches.Add(textSwitch);
				currentIndex = endIndex + 1;
			}

			return formattedString;
		}

		/// <summary>
		/// Reads the '|'-separated parts of a font switch: \fArial|b1|i0|c0|p34 sets family Arial,
		/// bold on, italic off, character set 0 and pitch and family 34. The f or F prefix is two
		/// characters long and is cut off, and b and i are on only when the part ends in 1.
		/// Convert.ToByte throws on a value that is not a whole number from 0 to 255.
		/// </summary>
		private static void ParseSwitchAttributes(string attributeString, TextData textData)
		{
			string[] attributeArray = attributeString.Split('|');
			foreach (string attribute in attributeArray)
			{
				if (attribute.StartsWith("\\f") || attribute.StartsWith("\\F"))
				{
					textData.FamilyName = attribute.Substring("\\f".Length, attribute.Length - "\\f".Length);
				}
				else if (attribute.StartsWith(cStartBoldTextString))
				{
					textData.Bold = attribute.EndsWith("1");
				}
				else if (attribute.StartsWith(cStartItalicTextString))
				{
					textData.Italic = attribute.EndsWith("1");
				}
				else if (attribute.StartsWith(cStartTextCharSetString))
				{
					textData.GdiCharSet = Convert.ToByte(attribute.Substring(cStartTextCharSetString.Length, attribute.Length - cStartTextCharSetString.Length));
				}
				else if (attribute.StartsWith(cStartTextPitchAndFamilyString))
				{
					textData.GdiPitchAndFamily = Convert.ToByte(attribute.Substring(cStartTextCharSetString.Length, attribute.Length - cStartTextCharSetString.Length));
				}
			}
		}

		/// <summary>
		/// Counts the parts between Environment.NewLine breaks, so an empty text counts as one line
		/// and a trailing break adds an empty last line.
		/// </summary>
		private int CalculateLineCount()
		{
			string[] lines = mText.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);
			return lines.Length;
		}

		#endregion Member Functions (Private)
	}

	#endregion Class 'AcadImportMText'
}
