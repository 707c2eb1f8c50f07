using System;
using System.Collections.Generic;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The dimension lines of a measure, in the order of the measured points.
	/// </summary>
	[Serializable]
	public class MeasureLineList : List<BMeasureLine>
	{
		public MeasureLineList()
		{
		}
	}
}
