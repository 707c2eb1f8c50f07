/*
 * Print options for quantity survey reports: opening disregard settings and a fill color, gray by
 * default.
 */
using System.Drawing;

namespace Torvolio.PlugIns.QuantitySurvey.Export
{
    public class PrintSelection
    { 
        public bool IsOpeningDisregarded { get; set; }

        public double DisregardedOpeningSize { get; set; }

        public Color FillColor = Color.Gray;
    }
}
