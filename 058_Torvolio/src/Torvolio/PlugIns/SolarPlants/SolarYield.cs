/*
 * Stores a minimum and maximum yield; Mid averages them and ToolTipText formats both, scaled down
 * by 1000.
 */
using System;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants
{
    /// <summary>
    /// Holds the estimated energy yield per module per year.
    /// </summary>
    struct SolarYield
    {
        public static SolarYield Empty = new SolarYield(0.0f, 0.0f);

        private readonly float min, max;

        public SolarYield(float min, float max)
        {
            this.min = min;
            this.max = max;
        }

        public float Mid()
        {
            return 0.5f * (min + max);
        }

        public string ToolTipText()
        {
            // Scaling truncates toward zero, so 1999.9 shows as 1.
            return String.Format(Strings.strToolTipText, (int)(0.001f * min), (int)(0.001f * max));
        }
    }
}
