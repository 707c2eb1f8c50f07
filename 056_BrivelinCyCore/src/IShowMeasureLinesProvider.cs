using System;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that shows measure lines to its neighbours while it is selected or placed.
	/// </summary>
	public interface IShowMeasureLinesProvider
	{
		/// <summary>
		/// The measure lines of the object with the given plan outline in the 2D view; with
		/// onlyLines the lines alone, without drawing them.
		/// </summary>
		Line2List GetMeasuring(ViewMan2D viewMan, Poly3 topViewPoly, bool onlyLines);
	}
}
