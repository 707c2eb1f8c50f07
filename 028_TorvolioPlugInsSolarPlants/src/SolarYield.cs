using System.Windows.Forms;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants
{
	/// <summary>
	/// This stuct holds the information for the solar yield. It holds minimum and maximum value and provides tooltip functionality.
	/// </summary>
	internal struct SolarYield
	{
		/// <summary>
		/// Initialized to zero values.
		/// </summary>
		public static SolarYield Empty = new SolarYield(0,0);

		private readonly float min;
		private readonly float max;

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
			// The values are scaled by 1/1000 and truncated toward zero for display. For example,
			// 12345 shows as 12.
			return string.Format(Strings.strToolTipText, (int) (0.001f * min), (int) (0.001f * max));
		}
	}
}
