/*
 * A 2D view object that keeps a text, a box in view manager units, an alignment and an angle, and
 * draws the text stretched to fill that box. GetBoxOffset places the box's bottom left corner
 * relative to the position, and GetCorners turns the four corners around the position. Bounding
 * boxes, hit tests and the dotted selection frame are all built from those corners. Draw and
 * DrawSelected pick a colour and call DrawText, which maps the corners to device pixels, sizes a
 * pixel font so the lines share the box height, and stretches the widest line to the box width.
 * DrawLine splits each line into runs by the text modifier. The copy constructor, the
 * serialization constructor and GetObjectData carry the same fields, under the same keys for
 * serialization.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Text;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A text in a 2D view. Its box (<see cref="WorldHeight"/> x <see cref="WorldWidth"/>, in view
	/// manager units) hangs at <see cref="Position"/> by its alignment and is turned by
	/// <see cref="Angle"/> (radians) around it; the text is drawn to fill the box.
	/// </summary>
	[Serializable]
	public class V2DText : V2DObject
	{
		/// <summary>
		/// The point the box hangs at; Transform replaces it, while ClipBounds clamps it in place.
		/// </summary>
		private Vector2 position;
		private string text;
		private Font font;
		private double worldHeight;
		private double worldWidth;
		private bool scaled;
		private double angle;
		private Color color;
		/// <summary>
		/// When the constructor gets a count that is not positive, it counts the lines of the text
		/// it was given.
		/// </summary>
		private int lineCount;
		private HAlignment hAlign;
		private VAlignment vAlign;
		/// <summary>
		/// Null means no run is changed; its character indices run across the whole text, and each
		/// line break counts as one character (see DrawText).
		/// </summary>
		private V2DTextModifier textModifier;
		private bool hideSelectedRectangle;

		#region constructors

		/// <summary>
		/// Uses left and top alignment, a box that is not scaled, and no text modifier.
		/// </summary>
		public V2DText(Vector2 position, string text, Font font, double worldHeight, double worldWidth,
			double angle, Color color, int lineCount, V2DObjectBehaviorFlags behaviorFlags, int priority)
			: this(position, text, font, worldHeight, worldWidth, false, angle, color, lineCount,
				HAlignment.Left, VAlignment.Top, behaviorFlags, priority)
		{
		}

		/// <param name="doAlignText">Whether the text is scaled with the plan (its box is given in
		/// world units) rather than kept at its size on paper.</param>
		public V2DText(Vector2 position, string text, Font font, double worldHeight, double worldWidth,
			bool doAlignText, double angle, Color color, int lineCount, HAlignment hAlign, VAlignment vAlign,
			V2DObjectBehaviorFlags behaviorFlags, int priority)
			: base(behaviorFlags, priority)
		{
			if (position == null)
				throw new BaseArgumentNullException("position");

			// A new vector, so the object does not share the caller's vector.
			this.position = new Vector2(position);
			// A null text becomes empty, so the string calls later need no null checks.
			this.text = text ?? string.Empty;
			// Keeps a clone of the font, so the caller's font can be disposed apart from it; a
			// null font falls back to the system default font.
			this.font = font != null ? (Font)font.Clone() : SystemFonts.DefaultFont;
			this.worldHeight = worldHeight;
			this.worldWidth = worldWidth;
			this.scaled = doAlignText;
			this.angle = angle;
			this.color = color;
			// Example: "A\nB" with a lineCount of 0 gives 2.
			this.lineCount = lineCount > 0 ? lineCount : GetLineCount(this.text);
			this.hAlign = hAlign;
			this.vAlign = vAlign;
		}

		/// <summary>
		/// Makes new position, font and modifier objects, so changing or transforming the copy
		/// leaves the source as it was.
		/// </summary>
		public V2DText(V2DText source)
			: base(source)
		{
			this.position = new Vector2(source.position);
			this.text = source.text;
			this.font = (Font)source.font.Clone();
			this.worldHeight = source.worldHeight;
			this.worldWidth = source.worldWidth;
			this.scaled = source.scaled;
			this.angle = source.angle;
			this.color = source.color;
			this.lineCount = source.lineCount;
			this.hAlign = source.hAlign;
			this.vAlign = source.vAlign;
			this.textModifier = source.textModifier != null ? new V2DTextModifier(source.textModifier) : null;
			this.hideSelectedRectangle = source.hideSelectedRectangle;
		}

		/// <summary>
		/// Reads the keys written by GetObjectData; both lists must keep the same names and types.
		/// </summary>
		protected V2DText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.position = (Vector2)info.GetValue("Position", typeof(Vector2));
			this.text = info.GetString("Text");
			this.font = (Font)info.GetValue("Font", typeof(Font));
			this.worldHeight = info.GetDouble("WorldHeight");
			this.worldWidth = info.GetDouble("WorldWidth");
			this.scaled = info.GetBoolean("Scaled");
			this.angle = info.GetDouble("Angle");
			this.color = (Color)info.GetValue("Color", typeof(Color));
			this.lineCount = info.GetInt32("LineCount");
			this.hAlign = (HAlignment)info.GetValue("HAlign", typeof(HAlignment));
			this.vAlign = (VAlignment)info.GetValue("VAlign", typeof(VAlignment));
			this.textModifier = (V2DTextModifier)info.GetValue("TextModifier", typeof(V2DTextModifier));
			this.hideSelectedRectangle = info.GetBoolean("HideSelectedRectangle");
		}

		#endregion

		#region properties

		/// <summary>
		/// The point the text hangs at (view manager coordinates).
		/// </summary>
		public Vector2 Position
		{
			get { return this.position; }
		}

		public string Text
		{
			get { return this.text; }
			// A null value is stored as an empty text, the same as in the constructor.
			set { this.text = value ?? string.Empty; }
		}

		public Font TheFont
		{
			get { return this.font; }
		}

		public double WorldHeight
		{
			get { return this.worldHeight; }
		}

		public double WorldWidth
		{
			get { return this.worldWidth; }
		}

		/// <summary>
		/// Whether the text scales with the plan.
		/// </summary>
		public bool Scaled
		{
			get { return this.scaled; }
		}

		/// <summary>
		/// The angle of the base line (radians, counterclockwise).
		/// </summary>
		public double Angle
		{
			get { return this.angle; }
		}

		public Color Color
		{
			get { return this.color; }
		}

		public int LineCount
		{
			get { return this.lineCount; }
		}

		public HAlignment HAlign
		{
			get { return this.hAlign; }
		}

		public VAlignment VAlign
		{
			get { return this.vAlign; }
		}

		/// <summary>
		/// The changed runs of characters (superscripts...); null for none.
		/// </summary>
		public V2DTextModifier TextModifier
		{
			get { return this.textModifier; }
			set { this.textModifier = value; }
		}

		/// <summary>
		/// Whether the selected text is drawn without the frame around its box.
		/// </summary>
		public bool HideSelectedRectangle
		{
			get { return this.hideSelectedRectangle; }
			set { this.hideSelectedRectangle = value; }
		}

		#endregion

		#region static helpers

		/// <summary>
		/// The number of lines of a text (1 for an empty text).
		/// </summary>
		public static int GetLineCount(string text)
		{
			// An empty text still fills one line of its box.
			if (string.IsNullOrEmpty(text))
			{
				return 1;
			}
			return SplitLines(text).Length;
		}

		private static string[] SplitLines(string text)
		{
			// Turns CRLF into LF first, so no '\r' is left at the end of a line; a trailing break
			// gives one more empty line ("A\n" gives 2).
			return text.Replace("\r\n", "\n").Split('\n');
		}

		/// <summary>
		/// The text with its text variables ([$Key], see DrawUtil.GlobalTextVariables) replaced by
		/// their values for the document and view.
		/// </summary>
		public static string GetOutputText(string text, Document document, IView view)
		{
			// Fast path: a text without "[$" is returned as given, and a null text stays null.
			if (string.IsNullOrEmpty(text) || text.IndexOf("[$", StringComparison.Ordinal) < 0)
			{
				return text;
			}

			TextVariableList variables = DrawUtil.GlobalTextVariables;
			if (variables == null)
			{
				return text;
			}

			CoreTextVariableArgs args = new CoreTextVariableArgs(document, view);
			string result = text;
			foreach (TextVariable variable in variables)
			{
				if (variable == null || string.IsNullOrEmpty(variable.Key))
				{
					continue;
				}
				// A key may be stored in bracket form or bare; a bare key such as "Page" is looked
				// up as "[$Page]".
				string placeholder = variable.Key.StartsWith("[$", StringComparison.Ordinal) ? variable.Key : "[$" + variable.Key + "]";
				if (result.IndexOf(placeholder, StringComparison.Ordinal) >= 0)
				{
					// Replaces every occurrence and uses empty for a null value; the variables go
					// in list order, so a later variable may replace placeholders that an earlier
					// value inserted.
					result = result.Replace(placeholder, variable.GetValue(args) ?? string.Empty);
				}
			}
			return result;
		}

		public static bool GetTextBoxDIN(Graphics graphics, Font font, string text, ref double height, ref double width)
		{
			double capScale = 1.0;
			// The cap scale of this overload is computed and then dropped.
			return GetTextBoxDIN(graphics, font, text, ref height, ref width, ref capScale, true);
		}

		public static bool GetTextBoxDIN(Graphics graphics, Font font, string text, ref double height, ref double width, bool addDescent)
		{
			double capScale = 1.0;
			return GetTextBoxDIN(graphics, font, text, ref height, ref width, ref capScale, addDescent);
		}

		/// <summary>
		/// The box of a text in metres on paper, measured as DIN measures texts: the
		/// height runs from the base line of the last line to the top of the capitals of the first
		/// (and down to the descent when asked); the width is the widest line.
		/// </summary>
		/// <param name="capScale">The height of the box per height of the capitals.</param>
		/// <returns>false (nothing changed) without graphics, font or text.</returns>
		public static bool GetTextBoxDIN(Graphics graphics, Font font, string text, ref double height, ref double width,
			ref double capScale, bool addDescent)
		{
			// Leaves height and width untouched when it returns false.
			if (graphics == null || font == null || string.IsNullOrEmpty(text))
			{
				return false;
			}

			FontFamily family = font.FontFamily;
			// Font metrics in design units, divided by the em height and multiplied by the size,
			// give lengths in the font's own size unit.
			double emHeight = family.GetEmHeight(font.Style);
			double ascent = family.GetCellAscent(font.Style) / emHeight * font.Size;
			double descent = family.GetCellDescent(font.Style) / emHeight * font.Size;
			double lineSpacing = family.GetLineSpacing(font.Style) / emHeight * font.Size;
			// the capitals reach the ascent less the room the font keeps above them
			double internalLeading = ascent + descent - font.Size;
			// Example: size 10 with ascent 9 and descent 2 gives an internal leading of 1 and a
			// cap height of 8.
			double capHeight = ascent - Math.Max(0.0, internalLeading);

			string[] lines = SplitLines(text);
			// The em size in device pixels: points times dpi over 72, so 12 pt at 96 dpi gives 16
			// px.
			double emPixels = font.SizeInPoints * graphics.DpiY / 72.0;
			double maxWidth = 0.0;
			// A typographic format adds no padding, and with trailing spaces measured the width
			// matches the glyphs drawn.
			using (StringFormat format = (StringFormat)StringFormat.GenericTypographic.Clone())
			{
				format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
				foreach (string line in lines)
				{
					SizeF size = graphics.MeasureString(line, font, PointF.Empty, format);
					maxWidth = Math.Max(maxWidth, size.Width);
				}
			}

			// metres per unit of the font's size (a point is 1/72 inch)
			double metres = font.SizeInPoints / font.Size * 0.0254 / 72.0;
			// Turns the widest measured line from pixels to ems, then to font units, then to
			// metres; a zero em size gives a width of 0.
			width = emPixels > 0.0 ? maxWidth / emPixels * font.Size * metres : 0.0;
			// Example: 2 lines with line spacing 12 and cap height 8, without descent, give 20
			// font units before conversion to metres.
			height = ((lines.Length - 1) * lineSpacing + capHeight + (addDescent ? descent : 0.0)) * metres;
			// For that example, 20 / 8 = 2.5; a cap height of zero gives 1.
			capScale = capHeight > 0.0 ? height / (capHeight * metres) : 1.0;
			return true;
		}

		#endregion

		#region geometry

		/// <summary>
		/// The offset of the box's bottom left corner from the position (before turning).
		/// </summary>
		private Vector2 GetBoxOffset()
		{
			// Left alignment, and any value not listed, keeps dx at 0. Example: a centred box 10
			// wide gives dx = -5.
			double dx = 0.0;
			switch (this.hAlign)
			{
				case HAlignment.Center: case HAlignment.Centre: case HAlignment.HACenter: case HAlignment.Middle: case HAlignment.eCenter:
				case HAlignment.eHACenter: case HAlignment.enmCenter: case HAlignment.e1_HAlignCenter:
				case HAlignment.HAlign_CENTER: dx = -0.5 * this.worldWidth; break;
				case HAlignment.Right: case HAlignment.Far: dx = -this.worldWidth; break;
			}
			double dy = 0.0;
			// Top makes the box hang below the position; any vertical value not listed keeps dy at
			// 0, so the position is the bottom edge.
			switch (this.vAlign)
			{
				case VAlignment.Top: dy = -this.worldHeight; break;
				case VAlignment.Center: case VAlignment.Middle: case VAlignment.VCenter: case VAlignment.VACenter: dy = -0.5 * this.worldHeight; break;
			}
			return new Vector2(dx, dy);
		}

		/// <summary>
		/// The corners of the turned box (view manager coordinates), counterclockwise from the
		/// bottom left.
		/// </summary>
		public Vector2[] GetCorners()
		{
			Vector2 offset = this.GetBoxOffset();
			// The order bottom left, bottom right, top right, top left is what DrawText relies on
			// when it reads indices 0, 1 and 3.
			Vector2[] corners = new Vector2[]
			{
				new Vector2(offset.x, offset.y),
				new Vector2(offset.x + this.worldWidth, offset.y),
				new Vector2(offset.x + this.worldWidth, offset.y + this.worldHeight),
				new Vector2(offset.x, offset.y + this.worldHeight)
			};
			double cos = Math.Cos(this.angle);
			double sin = Math.Sin(this.angle);
			for (int i = 0; i < corners.Length; i++)
			{
				double x = corners[i].x;
				double y = corners[i].y;
				// Turns each offset by the angle around the position. Example: angle π/2 takes the
				// offset (10, 0) to position + (0, 10).
				corners[i] = new Vector2(this.position.x + x * cos - y * sin, this.position.y + x * sin + y * cos);
			}
			return corners;
		}

		private Poly2 GetBoxPoly()
		{
			Poly2 poly = new Poly2();
			foreach (Vector2 corner in this.GetCorners())
			{
				poly.Points.Add(corner);
			}
			// A closed polygon, so IsPointInside tests the whole turned box.
			poly.Closed = true;
			return poly;
		}

		public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			// Covers the turned corners, so a text at an angle gets an axis-aligned box larger
			// than its own.
			V2DBoundingBox box = new V2DBoundingBox();
			foreach (Vector2 corner in this.GetCorners())
			{
				box.Add(corner);
			}
			return box;
		}

		public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			return this.GetBoundingBox(viewMan, viewMap);
		}

		/// <summary>
		/// A text gives no lines to snap or to cursor lines.
		/// </summary>
		public override Line2List GetLines()
		{
			return null;
		}

		/// <summary>
		/// A copy of the text object that owns this text, placed at its position.
		/// </summary>
		public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			if (viewMan2D == null)
				throw new BaseArgumentNullException("viewMan2D");

			BText owner = this.owner as BText;
			// Without an owning BText, or when the object is kept out of symbols, no document
			// object is made.
			if (owner == null || this.DontSaveToSymbol)
			{
				return null;
			}
			IView view = viewMan2D.Count > 0 ? viewMan2D[0].View : null;
			// Takes the first view if there is one; the position is lifted to 3D and converted
			// from view manager to world coordinates.
			return new BText(viewMan2D.ViewManDoc, view, true, viewMan2D.ViewManCtoWC(new Vector3(this.position)), owner.TextProps);
		}

		public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			// Snaps only to the position, and a distance exactly equal to the limit still counts;
			// snapPoint is filled in place.
			if (distance >= point.GetDistanceTo(this.position))
			{
				snapPoint.CopyValuesFrom(this.position);
				return true;
			}
			return false;
		}

		public override bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance)
		{
			return false;
		}

		public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
		{
			Poly2 box = this.GetBoxPoly();
			// Only a point inside the turned box selects, at distance 0; a point near the outline
			// does not.
			if (box.IsPointInside(point))
			{
				distance = 0.0;
				return true;
			}
			return false;
		}

		public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			// All four turned corners must lie in the rectangle, so a text only partly covered is
			// not selected.
			foreach (Vector2 corner in this.GetCorners())
			{
				if (!rect.ContainsPoint(corner))
				{
					return false;
				}
			}
			distance = 0.0;
			return true;
		}

		/// <summary>
		/// Clamps the position into [minVal, maxVal].
		/// </summary>
		public override void ClipBounds(double minVal, double maxVal)
		{
			// Only the position is clamped; the box may still reach past the limits.
			this.position.Clamp(minVal, maxVal);
		}

		/// <summary>
		/// Moves the position; the angle turns and the box scales with the matrix.
		/// </summary>
		public override void Transform(Matrix4 matrix)
		{
			Vector3 p0 = new Vector3(this.position.x, this.position.y, 0.0);
			// Points one unit along the base line (px) and one unit across it (py) show how the
			// matrix turns and stretches the box's own axes.
			Vector3 px = new Vector3(this.position.x + Math.Cos(this.angle), this.position.y + Math.Sin(this.angle), 0.0);
			Vector3 py = new Vector3(this.position.x - Math.Sin(this.angle), this.position.y + Math.Cos(this.angle), 0.0);
			p0.Transform(matrix);
			px.Transform(matrix);
			py.Transform(matrix);
			Vector2 ex = new Vector2(px.x - p0.x, px.y - p0.y);
			Vector2 ey = new Vector2(py.x - p0.x, py.y - p0.y);
			this.position = new Vector2(p0.x, p0.y);
			// The new angle follows the transformed base line direction.
			this.angle = Math.Atan2(ex.y, ex.x);
			// Example: a uniform scale of 2 makes both axis lengths 2, so width and height double.
			this.worldWidth *= ex.Length;
			this.worldHeight *= ey.Length;
		}

		#endregion

		#region drawing

		public override void Draw(ViewMap2D viewMap, Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
			if (!this.Visible)
			{
				return;
			}
			// An object marked to be drawn only when selected is drawn here only when it is also
			// marked for highlight and its owner is highlighted.
			if (this.DrawSelectedOnly && !(this.DrawHighlightedOnly && this.owner != null && this.owner.IsHighlighted))
			{
				return;
			}
			// Without an owner the highlight check is skipped, and the text is drawn.
			if (this.DrawHighlightedOnly && this.owner != null && !this.owner.IsHighlighted)
			{
				return;
			}

			Color drawColor = this.color;
			// Highlight replaces the colour first, and paleness is applied to the result, so both
			// flags together give a pale highlight colour.
			if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Highlighted))
				drawColor = DrawUtil.HighlightColor;
			if (FlagSet.AllFlagsSet(drawingFlags, V2DObjectDrawingFlags.Pale))
				drawColor = DrawUtil.PaleColorFrom(drawColor);

			this.DrawText(viewMap, graphics, drawColor);
		}

		public override void DrawSelected(ViewMap2D viewMap, Graphics graphics)
		{
			// Selected objects are drawn when visible, or when they are only drawn while selected.
			if (!this.Visible && !this.DrawSelectedOnly)
			{
				return;
			}
			// Objects drawn always normal keep their own colour even when selected.
			Color drawColor = this.DrawAlwaysNormal ? this.color : Application.Settings.Selection.SelectionColor;
			this.DrawText(viewMap, graphics, drawColor);
			if (!this.hideSelectedRectangle)
			{
				// The frame goes through the turned corners in device pixels, dotted, in the
				// colour the text uses.
				Vector2[] corners = this.GetCorners();
				Point[] points = new Point[corners.Length];
				for (int i = 0; i < corners.Length; i++)
				{
					points[i] = viewMap.ViewManCtoDC(corners[i]);
				}
				using (Pen pen = new Pen(drawColor, 1.0f))
				{
					pen.DashStyle = DashStyle.Dot;
					graphics.DrawPolygon(pen, points);
				}
			}
		}

		/// <summary>
		/// Draws the text filling its box: each line gets an equal share of the box's height and
		/// the widest line the box's width.
		/// </summary>
		private void DrawText(ViewMap2D viewMap, Graphics graphics, Color drawColor)
		{
			string output = this.text;
			// With a view as the tag, the text variables are replaced for that view's document.
			if (this.tag is IView)
			{
				IView view = (IView)this.tag;
				output = GetOutputText(this.text, view.Document, view);
			}
			// Nothing is drawn for an empty output or for a box with no positive size.
			if (string.IsNullOrEmpty(output) || this.worldHeight <= 0.0 || this.worldWidth <= 0.0)
			{
				return;
			}

			Vector2[] corners = this.GetCorners();
			Point bottomLeft = viewMap.ViewManCtoDC(corners[0]);
			Point bottomRight = viewMap.ViewManCtoDC(corners[1]);
			Point topLeft = viewMap.ViewManCtoDC(corners[3]);
			// Measured after mapping to device pixels, so the zoom and any turn of the mapping are
			// part of the sizes.
			double devWidth = Math.Sqrt(Math.Pow(bottomRight.X - bottomLeft.X, 2) + Math.Pow(bottomRight.Y - bottomLeft.Y, 2));
			double devHeight = Math.Sqrt(Math.Pow(topLeft.X - bottomLeft.X, 2) + Math.Pow(topLeft.Y - bottomLeft.Y, 2));
			// A box smaller than one pixel in either direction is not drawn.
			if (devHeight < 1.0 || devWidth < 1.0)
			{
				return;
			}

			string[] lines = SplitLines(output);
			FontFamily family = this.font.FontFamily;
			double lineShare = devHeight / lines.Length;
			// Sizes the em so one line's spacing equals its share. Example: 60 px for 3 lines
			// gives a 20 px share, and with em height 2048 and line spacing 2400 the em is about
			// 17.1 px.
			float emPixels = (float)(lineShare * family.GetEmHeight(this.font.Style) / family.GetLineSpacing(this.font.Style));
			if (emPixels < 1.0f)
			{
				return;
			}

			// Restored in finally, so the transform and smoothing mode do not carry over to later
			// drawing, even if drawing throws.
			GraphicsState state = graphics.Save();
			try
			{
				graphics.SmoothingMode = SmoothingMode.AntiAlias;
				// The origin goes to the top left corner, since strings are drawn downward from
				// their top.
				graphics.TranslateTransform(topLeft.X, topLeft.Y);
				// The angle of the bottom edge in device axes, where y points down.
				double deviceAngle = Math.Atan2(bottomRight.Y - bottomLeft.Y, bottomRight.X - bottomLeft.X);
				graphics.RotateTransform((float)(deviceAngle * 180.0 / Math.PI));

				using (Font drawFont = new Font(family, emPixels, this.font.Style, GraphicsUnit.Pixel))
				using (StringFormat format = (StringFormat)StringFormat.GenericTypographic.Clone())
				using (Brush brush = new SolidBrush(drawColor))
				{
					format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
					double measuredWidth = 0.0;
					foreach (string line in lines)
					{
						measuredWidth = Math.Max(measuredWidth, graphics.MeasureString(line, drawFont, PointF.Empty, format).Width);
					}
					if (measuredWidth > 0.0)
					{
						// A scale along x only stretches or squeezes the widest line to the box
						// width; example: widest 120 px in a 90 px box gives 0.75.
						graphics.ScaleTransform((float)(devWidth / measuredWidth), 1.0f);
					}
					// Kept in unscaled units, the same units the lines are measured in below, so
					// the alignment offsets match.
					float boxWidth = (float)measuredWidth;

					int characterIndex = 0;
					for (int i = 0; i < lines.Length; i++)
					{
						float lineWidth = graphics.MeasureString(lines[i], drawFont, PointF.Empty, format).Width;
						float x = 0.0f;
						if (this.hAlign == HAlignment.Center)
							x = 0.5f * (boxWidth - lineWidth);
						else if (this.hAlign == HAlignment.Right)
							x = boxWidth - lineWidth;
						// Each line starts one share below the last; the x-only scale leaves y in
						// pixels.
						float y = (float)(i * lineShare);
						this.DrawLine(graphics, lines[i], characterIndex, drawFont, format, brush, x, y);
						// The +1 counts the removed line break. Example: in "AB\nCD" the second
						// line starts at index 3.
						characterIndex += lines[i].Length + 1;
					}
				}
			}
			finally
			{
				graphics.Restore(state);
			}
		}

		/// <summary>
		/// Draws one line; runs of characters changed by the text modifier are drawn smaller,
		/// raised or lowered.
		/// </summary>
		private void DrawLine(Graphics graphics, string line, int firstIndex, Font font, StringFormat format, Brush brush, float x, float y)
		{
			// Without modifications the whole line is drawn in one call.
			if (this.textModifier == null || this.textModifier.Modifications.Count == 0)
			{
				graphics.DrawString(line, font, brush, x, y, format);
				return;
			}

			int start = 0;
			while (start < line.Length)
			{
				V2DTextModification modification = this.textModifier.GetModificationAt(firstIndex + start);
				int end = start + 1;
				// Groups the following characters that map to the same modification object into
				// one run. Example: a modification from index 2 splits "abcd" into "ab" and "cd".
				while (end < line.Length && this.textModifier.GetModificationAt(firstIndex + end) == modification)
				{
					end++;
				}
				string run = line.Substring(start, end - start);

				float scale = 1.0f;
				float dy = 0.0f;
				if (modification != null)
				{
					switch (modification.ModificationType)
					{
						case V2DTextModificationType.Superscript:
							// Superscript only shrinks the run, which keeps its top at the line's
							// top.
							scale = 0.6f;
							break;
						case V2DTextModificationType.Subscript:
							scale = 0.6f;
							// Shifts are measured in the line font's pixel size: 0.4 em down for
							// subscript, and 0.2 em for script.
							dy = 0.4f * font.Size;
							break;
						case V2DTextModificationType.Script:
							scale = 0.6f;
							dy = 0.2f * font.Size;
							break;
						case V2DTextModificationType.SetScale:
						case V2DTextModificationType.HtScale:
							scale = modification.Scale > 0.0 ? (float)modification.Scale : 1.0f;
							// A scale that is not positive falls back to 1. Example: scale 0.5 at
							// 20 px gives a shift of 10 px down.
							dy = (1.0f - scale) * font.Size;
							break;
					}
				}

				// At least 1 pixel high; x moves on by the run's measured width, so the next run
				// follows it.
				using (Font runFont = new Font(font.FontFamily, Math.Max(1.0f, font.Size * scale), font.Style, GraphicsUnit.Pixel))
				{
					graphics.DrawString(run, runFont, brush, x, y + dy, format);
					x += graphics.MeasureString(run, runFont, PointF.Empty, format).Width;
				}
				start = end;
			}
		}

		#endregion

		public override object Clone()
		{
			// Goes through the copy constructor, so the clone shares no mutable parts.
			return new V2DText(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The keys must match the ones the serialization constructor reads.
			base.GetObjectData(info, context);
			info.AddValue("Position", this.position);
			info.AddValue("Text", this.text);
			info.AddValue("Font", this.font);
			info.AddValue("WorldHeight", this.worldHeight);
			info.AddValue("WorldWidth", this.worldWidth);
			info.AddValue("Scaled", this.scaled);
			info.AddValue("Angle", this.angle);
			info.AddValue("Color", this.color);
			info.AddValue("LineCount", this.lineCount);
			info.AddValue("HAlign", this.hAlign);
			info.AddValue("VAlign", this.vAlign);
			info.AddValue("TextModifier", this.textModifier);
			info.AddValue("HideSelectedRectangle", this.hideSelectedRectangle);
		}
	}
}
