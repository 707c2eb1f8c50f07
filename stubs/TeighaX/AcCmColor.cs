// Stand-in for the DWG/DXF COM server: a colour of the drawing, from an AutoCAD colour index or a
// 24-bit true colour.
using System;
using TeighaX;

namespace TeighaXServer
{
    public class AcCmColor : IAcadAcCmColor
    {
        private readonly int red;
        private readonly int green;
        private readonly int blue;

        internal AcCmColor(int red, int green, int blue)
        {
            this.red = red;
            this.green = green;
            this.blue = blue;
        }

        public int Red { get { return red; } }

        public int Green { get { return green; } }

        public int Blue { get { return blue; } }

        internal static AcCmColor FromTrueColor(int rgb)
        {
            return new AcCmColor((rgb >> 16) & 0xFF, (rgb >> 8) & 0xFF, rgb & 0xFF);
        }

        /// <summary>
        /// Colour index 1..255: 1..9 the named colours, 250..255 greys, 10..249 24 hues in steps
        /// of 15 degrees with five brightnesses, each full and half saturated.
        /// </summary>
        internal static AcCmColor FromIndex(int aci)
        {
            aci = Math.Abs(aci);
            switch (aci)
            {
            case 1: return new AcCmColor(255, 0, 0);
            case 2: return new AcCmColor(255, 255, 0);
            case 3: return new AcCmColor(0, 255, 0);
            case 4: return new AcCmColor(0, 255, 255);
            case 5: return new AcCmColor(0, 0, 255);
            case 6: return new AcCmColor(255, 0, 255);
            case 7: return new AcCmColor(255, 255, 255);
            case 8: return new AcCmColor(128, 128, 128);
            case 9: return new AcCmColor(192, 192, 192);
            }
            if (aci >= 250 && aci <= 255)
            {
                int grey = 51 + (aci - 250) * 41;
                return new AcCmColor(grey, grey, grey);
            }
            if (aci < 10 || aci > 249)
            {
                return new AcCmColor(255, 255, 255);
            }
            // The hue colours are computed from hue, saturation and brightness rather than read
            // from the standard colour-index table, so some differ by one: index 11 gives hue 0, v
            // 1.0, s 0.5, c 0.5, m 0.5, so (255, 128, 128) here, where the table has (255, 127,
            // 127).
            double hue = (aci / 10 - 1) * 15.0;
            int shade = aci % 10;
            double[] brightness = { 1.0, 0.65, 0.5, 0.3, 0.15 };
            double v = brightness[shade / 2];
            double s = shade % 2 == 0 ? 1.0 : 0.5;
            double c = v * s;
            double h = hue / 60.0;
            double x = c * (1 - Math.Abs(h % 2 - 1));
            double r = 0, g = 0, b = 0;
            if (h < 1) { r = c; g = x; }
            else if (h < 2) { r = x; g = c; }
            else if (h < 3) { g = c; b = x; }
            else if (h < 4) { g = x; b = c; }
            else if (h < 5) { r = x; b = c; }
            else { r = c; b = x; }
            double m = v - c;
            return new AcCmColor((int)Math.Round((r + m) * 255), (int)Math.Round((g + m) * 255), (int)Math.Round((b + m) * 255));
        }
    }
}
