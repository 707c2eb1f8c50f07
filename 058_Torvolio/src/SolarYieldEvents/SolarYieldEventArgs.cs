/*
 * Event data that carries one SolarYield value, read back through the SolarYield property.
 */
using System;
using Torvolio.PlugIns.SolarPlants;

namespace SolarYieldEvents
{
    class SolarYieldEventArgs : EventArgs
    {
        private readonly SolarYield solarYield;

        public SolarYieldEventArgs(SolarYield solarYield)
        {
            this.solarYield = solarYield;
        }

        public SolarYield SolarYield { get{ return solarYield; } }
    }
}
