/*
 * Declares two delegate types: one taking MeFemEventArgs, and one taking two floats and returning
 * a Point through out.
 */
using System.Drawing;

namespace DraraLio
{
	public class MeFemThermEvents
	{
		public delegate void OnCalculateEventHandler(MeFemEventArgs args);

		public delegate void OnPlotWtoDcEventHandler(object sender, float wcX, float wcY, out Point pt);
	}
}
