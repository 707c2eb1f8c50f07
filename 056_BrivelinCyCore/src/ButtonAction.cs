namespace Torvolio.CyCore
{
	/// <summary>
	/// What a <see cref="ViewMapButton"/> does when it is used.
	/// </summary>
	public enum ButtonAction
	{
		/// <summary>the button is clicked</summary>
		Click,
		/// <summary>the button is dragged</summary>
		Drag,
		/// <summary>the mouse goes down on a measure's button (to edit the measured length)</summary>
		MeasureMouseDown,
		/// <summary>the button starts the renovation of the object</summary>
		Renovate,
		/// <summary>the button turns the object's direction round</summary>
		ReverseDirection
	}
}
