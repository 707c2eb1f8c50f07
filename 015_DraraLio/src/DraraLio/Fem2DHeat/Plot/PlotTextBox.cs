/*
 * Pairs an isotherm label's text with the rectangle it takes, so that two labels can be tested for
 * overlap.
 */
using System;
using System.Drawing;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// The rectangle taken by one isotherm label.
    /// </summary>
    [Serializable]
    public class PlotTextBox
    {
        public RectangleF box;

        public string text;

        public PlotTextBox(RectangleF box, string text)
        {
            this.box = box;
            this.text = text;
        }

        /// <summary>
        /// Rectangles that only share an edge do not count as overlapping.
        /// </summary>
        public static bool Overlapping(PlotTextBox a, PlotTextBox b)
        {
            return a.box.IntersectsWith(b.box);
        }
    }
}
