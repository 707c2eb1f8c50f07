/*
 * Declares the colour-changed handler signature and the orders a colour list can sort by.
 */
namespace Torvolio.CyGUI.Controls.ColorSelection
{
	public delegate void ColorChangedEventHandler(object sender, ColorChangedEventArgs e);

	public enum ColorsSortOrder
	{
		None,
		Alphabetical,
		HSB
	}
}
