using System;
using System.Drawing;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// Draws plot items: the graphics to draw on, the world-to-device mapping of its owner and
    /// the colour scale of the temperatures.
    /// </summary>
    public class PlotManager
    {
        /// <summary>
        /// Number of steps of the colour scale; a plot's scaleT maps its temperature range onto it.
        /// </summary>
        public const int ColorSteps = 1000;

        public enum eColor
        {
            R,
            G,
            B,
        }

        private readonly Graphics g;
        private readonly MeFemThermEvents.OnPlotWtoDcEventHandler wcToDc;

        public PlotManager(Graphics g, MeFemThermEvents.OnPlotWtoDcEventHandler wcToDc)
        {
            this.g = g;
            this.wcToDc = wcToDc;
        }

        public Graphics G
        {
            get { return g; }
        }

        public Point WCtoDC(float x, float y)
        {
            Point pt;
            wcToDc(this, x, y, out pt);
            return pt;
        }

        /// <summary>
        /// Colour part (0..1) of scale step n: blue, cyan, green, yellow, red from 0 to ColorSteps;
        /// steps outside are clamped.
        /// </summary>
        public static float GetColor(eColor c, int n)
        {
            float t = Math.Max(0f, Math.Min(1f, n / (float)ColorSteps)) * 4f;
            float r, gr, b;
            if (t < 1f) { r = 0f; gr = t; b = 1f; }
            else if (t < 2f) { r = 0f; gr = 1f; b = 2f - t; }
            else if (t < 3f) { r = t - 2f; gr = 1f; b = 0f; }
            else { r = 1f; gr = 4f - t; b = 0f; }
            switch (c)
            {
            case eColor.R:
                return r;
            case eColor.G:
                return gr;
            default:
                return b;
            }
        }

        /// <summary>
        /// Colour of a temperature, with the scale start minT and the steps per kelvin scaleT.
        /// </summary>
        public static Color CalcColor(float temperature, float minT, float scaleT)
        {
            int n = (int)((temperature - minT) * scaleT);
            return Color.FromArgb((int)(255 * GetColor(eColor.R, n)), (int)(255 * GetColor(eColor.G, n)), (int)(255 * GetColor(eColor.B, n)));
        }
    }
}
