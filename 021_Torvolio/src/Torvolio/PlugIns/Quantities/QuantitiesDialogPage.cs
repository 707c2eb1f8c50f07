using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.Quantities
{
	/// <summary>
	/// Base of the plug-in's dialog pages (visualizer settings and room book pages): a user dialog
	/// page that a data object adds to a page dialog.
	/// </summary>
	public class QuantitiesDialogPage : CyUserDialogPage
	{
	}
}
