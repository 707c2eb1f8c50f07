using System;
using System.Windows.Forms;

namespace Torvolio.PlugIns.SolarPlants
{
	/// <summary>
	/// This is the event arguments in case a new solar yield needs to be provided.
	/// </summary>
	internal class SolarYieldEventArgs : EventArgs
	{
		private readonly SolarYield solarYield;
		public SolarYieldEventArgs(SolarYield solarYield)
		{
			this.solarYield = solarYield;
		}

		/// <summary>
		/// The new solar yield.
		/// </summary>
		public SolarYield SolarYield 
		{
			get { return solarYield; }
		}
	}
}
