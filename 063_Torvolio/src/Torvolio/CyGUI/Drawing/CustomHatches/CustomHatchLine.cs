using System;

namespace Torvolio.CyGUI.Drawing.CustomHatches
{
	/// <summary>
	/// One line of a custom hatch design: its line properties, whether it is drawn, its distance
	/// from the design's previous line and, for deviation lines, the deviation height.
	/// </summary>
	[Serializable()]
	public class CustomHatchLine
	{
		private LineProperties lineProps = new LineProperties();
		private bool bCreate = true;
		private double dDeviation;
		private double dDistance;

		public CustomHatchLine()
		{
		}

		/// <summary>
		/// Create a copy of source.
		/// </summary>
		public CustomHatchLine(CustomHatchLine source)
		{
			lineProps = (LineProperties)source.lineProps.Clone();
			bCreate = source.bCreate;
			dDeviation = source.dDeviation;
			dDistance = source.dDistance;
		}

		public LineProperties LineProps
		{
			get { return lineProps; }
			set { lineProps = value; }
		}

		/// <summary>
		/// Only lines set to be created are drawn.
		/// </summary>
		public bool BCreate
		{
			get { return bCreate; }
			set { bCreate = value; }
		}

		/// <summary>
		/// The height of a deviation line's pattern.
		/// </summary>
		public double DDeviation
		{
			get { return dDeviation; }
			set { dDeviation = value; }
		}

		/// <summary>
		/// The distance to the previous line of the design.
		/// </summary>
		public double DDistance
		{
			get { return dDistance; }
			set { dDistance = value; }
		}
	}
}
