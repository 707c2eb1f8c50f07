using System;
using System.Collections.Generic;

namespace Torvolio.CyGUI.Drawing.CustomHatches
{
	/// <summary>
	/// A design of a custom hatch: parallel lines at an angle (in radians), repeated across the
	/// filled area.
	/// </summary>
	[Serializable()]
	public class CustomHatchDesign
	{
		private List<CustomHatchLine> cHatchLineList = new List<CustomHatchLine>();
		private double dAngle;

		public CustomHatchDesign()
		{
		}

		/// <summary>
		/// Create a copy of source (with copies of its lines).
		/// </summary>
		public CustomHatchDesign(CustomHatchDesign source)
		{
			foreach (CustomHatchLine line in source.cHatchLineList)
				cHatchLineList.Add(new CustomHatchLine(line));
			dAngle = source.dAngle;
		}

		public List<CustomHatchLine> CHatchLineList
		{
			get { return cHatchLineList; }
		}

		/// <summary>
		/// The angle of the lines, in radians.
		/// </summary>
		public double DAngle
		{
			get { return dAngle; }
			set { dAngle = value; }
		}
	}
}
