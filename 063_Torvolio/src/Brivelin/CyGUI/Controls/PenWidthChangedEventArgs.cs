using System;

namespace Brivelin.CyGUI.Controls
{
	/// <summary>
	/// Contains event data of pen width changed events.
	/// </summary>
	public class PenWidthChangedEventArgs : EventArgs
	{
		#region Fields

		/// <summary>
		/// Both widths are in millimetres.
		/// </summary>
		private float oldPenWidth;
		private float newPenWidth;

		#endregion

		#region Constructor

		/// <summary>
		/// Constructs a new <see cref="T:Brivelin.CyGUI.Controls.PenWidthChangedEventArgs"/> initialized with pen widths (unit: mm).
		/// </summary>
		/// <param name="oldPenWidth">Represents the value the pen width had before the event.</param>
		/// <param name="newPenWidth">Represents the value the pen width has after the event.</param>
		public PenWidthChangedEventArgs(float oldPenWidth, float newPenWidth)
		{
			this.oldPenWidth = oldPenWidth;
			this.newPenWidth = newPenWidth;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Returns the pen width the control had before the event. (unit: mm)
		/// </summary>
		public float OldPenWidth
		{
			get { return oldPenWidth; }
		}

		/// <summary>
		/// Returns the state pen width the control has after the event. (unit: mm)
		/// </summary>
		public float NewPenWidth
		{
			get
			{
				return this.newPenWidth;
			}
		}
		
		#endregion
	}
}
