using System;
using System.Drawing;

namespace Torvolio.CyGUI.Controls.ColorSelection
{
	/// <summary>
	/// Event data of a color list's or picker's color change: the color now chosen.
	/// </summary>
	public class ColorChangedEventArgs : EventArgs
	{
		private readonly Color currentColor;

		public ColorChangedEventArgs(Color currentColor)
		{
			this.currentColor = currentColor;
		}

		public Color CurrentColor
		{
			get { return currentColor; }
		}
	}
}
