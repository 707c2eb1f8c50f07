// Stand-in for Infragistics.Win.Appearance: the look (colours, font, image, alignment) that a control or tool takes on.
using System;
using System.Drawing;
using Infragistics.Shared;

namespace Infragistics.Win
{
    public class Appearance : KeyedSubObjectBase
    {
        private readonly FontData fontData = new FontData();

        public Appearance() { }

        public Appearance(string key) { Key = key; }

        public Color BackColor { get; set; } = Color.Empty;
        public Color BackColor2 { get; set; } = Color.Empty;
        public Color BackColorDisabled { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public Color BorderColor2 { get; set; } = Color.Empty;
        public Color BackColorDisabled2 { get; set; } = Color.Empty;
        public Alpha ForegroundAlpha { get; set; }
        public Alpha BackColorAlpha { get; set; }
        public int AlphaLevel { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public GradientAlignment BackGradientAlignment { get; set; }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }
        public TextTrimming TextTrimming { get; set; }
        internal HAlign TextHAlign { get; set; }
        internal VAlign TextVAlign { get; set; }

        /// <summary>An Image, or an index/key into the owner's image list.</summary>
        public object Image { get; set; }

        public FontData FontData { get { return fontData; } }

        public string TextHAlignAsString
        {
            get { return TextHAlign.ToString(); }
            set { TextHAlign = ParseEnum(value, HAlign.Default); }
        }

        public string TextVAlignAsString
        {
            get { return TextVAlign.ToString(); }
            set { TextVAlign = ParseEnum(value, VAlign.Default); }
        }

        internal static T ParseEnum<T>(string text, T fallback) where T : struct
        {
            T result;
            return Enum.TryParse(text, true, out result) ? result : fallback;
        }

        /// <summary>The image this appearance names, looked up in <paramref name="images"/> when it is an index or key.</summary>
        internal Image GetImage(System.Windows.Forms.ImageList images)
        {
            if (Image is Image img) return img;
            if (images == null || Image == null) return null;
            if (Image is int index) return index >= 0 && index < images.Images.Count ? images.Images[index] : null;
            if (Image is string key && images.Images.ContainsKey(key)) return images.Images[key];
            return null;
        }

        /// <summary>Puts the colours and font of this appearance on a WinForms control.</summary>
        internal void ApplyTo(System.Windows.Forms.Control control)
        {
            if (control == null) return;
            if (!BackColor.IsEmpty && BackColor.A == 255) control.BackColor = BackColor;
            if (!ForeColor.IsEmpty) control.ForeColor = ForeColor;
            Font font = fontData.CreateFont(control.Font);
            if (font != null) control.Font = font;
        }
    }

    public class FontData
    {
        public string Name { get; set; }
        public float SizeInPoints { get; set; }
        public DefaultableBoolean Bold { get; set; }
        public DefaultableBoolean Italic { get; set; }
        public DefaultableBoolean Underline { get; set; }
        public DefaultableBoolean Strikeout { get; set; }

        public string BoldAsString { get { return Bold.ToString(); } set { Bold = Appearance.ParseEnum(value, DefaultableBoolean.Default); } }
        public string ItalicAsString { get { return Italic.ToString(); } set { Italic = Appearance.ParseEnum(value, DefaultableBoolean.Default); } }
        public string UnderlineAsString { get { return Underline.ToString(); } set { Underline = Appearance.ParseEnum(value, DefaultableBoolean.Default); } }
        public string StrikeoutAsString { get { return Strikeout.ToString(); } set { Strikeout = Appearance.ParseEnum(value, DefaultableBoolean.Default); } }

        /// <summary>A font made from <paramref name="baseFont"/> with what this data sets; null when it sets nothing.</summary>
        public Font CreateFont(Font baseFont)
        {
            if (string.IsNullOrEmpty(Name) && SizeInPoints <= 0 && Bold == DefaultableBoolean.Default && Italic == DefaultableBoolean.Default
                && Underline == DefaultableBoolean.Default && Strikeout == DefaultableBoolean.Default)
                return null;
            FontStyle style = baseFont.Style;
            style = Set(style, FontStyle.Bold, Bold);
            style = Set(style, FontStyle.Italic, Italic);
            style = Set(style, FontStyle.Underline, Underline);
            style = Set(style, FontStyle.Strikeout, Strikeout);
            return new Font(string.IsNullOrEmpty(Name) ? baseFont.FontFamily.Name : Name, SizeInPoints > 0 ? SizeInPoints : baseFont.SizeInPoints, style, GraphicsUnit.Point);
        }

        private static FontStyle Set(FontStyle style, FontStyle flag, DefaultableBoolean value)
        {
            if (value == DefaultableBoolean.True) return style | flag;
            if (value == DefaultableBoolean.False) return style & ~flag;
            return style;
        }
    }
}
