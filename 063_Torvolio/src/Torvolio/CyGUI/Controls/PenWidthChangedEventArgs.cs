using System;


namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Event args for a pen-width-changing event.
	/// </summary>
	public class PenWidthChangedEventArgs : EventArgs
	{
		/// <summary>
		/// Old pen width.
		/// </summary>
		private float oldPenWidth;
		/// <summary>
		/// New pen width.
		/// </summary>
		private float newPenWidth;


		/// <summary>
		/// Ctor.
		/// </summary>
		/// <param name="oldPenWidth">Old pen width.</param>
		/// <param name="newPenWidth">New pen width.</param>
		public PenWidthChangedEventArgs(float oldPenWidth, float newPenWidth)
		{
			// Both widths are stored as given, without a range check, and are read-only after
			// construction.
			this.oldPenWidth = oldPenWidth;
			this.newPenWidth = newPenWidth;
		}
		/// <summary>
		/// Old pen width.
		/// </summary>
		public float OldPenWidth
		{
			get
			{
				return this.oldPenWidth;
			}
		}
		/// <summary>
		/// New pen width.
		/// </summary>
		public float NewPenWidth
		{
			get
			{
				return this.newPenWidth;
			}
		}
	}
}
